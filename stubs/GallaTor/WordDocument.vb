' Stand-in for GallaTor.Office.Interop.WordDocument, the maker's wrapper of Microsoft Word (a host
' program that is not rebuilt here). A template is a UTF-8 text file: a form field stands as
' «Name», a table as a line [Tableau_X], its rows with cells separated by " | ", then [/Tableau_X].
' Like Word, it raises an error for a field or a table that the template lacks.
Imports System.IO
Imports System.Text.RegularExpressions

Namespace GallaTor.Office.Interop

    Public NotInheritable Class WordDocument

        Private Shared ReadOnly Champ As New Regex("«([^»]+)»")

        Private ReadOnly _Modele As String
        ' Each part is a text line (String) or the name of a table.
        Private ReadOnly _Parties As New List(Of String)
        Private ReadOnly _EstTableau As New List(Of Boolean)
        Private ReadOnly _Champs As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Private ReadOnly _Tableaux As New Dictionary(Of String, List(Of List(Of String)))(StringComparer.Ordinal)

        Public Sub New(modeleFileName As String)
            _Modele = modeleFileName
            Dim tableau As List(Of List(Of String)) = Nothing
            For Each ligne As String In File.ReadAllLines(modeleFileName, Text.Encoding.UTF8)
                If tableau Is Nothing AndAlso ligne.StartsWith("[Tableau_", StringComparison.Ordinal) AndAlso ligne.EndsWith("]", StringComparison.Ordinal) Then
                    Dim nom As String = ligne.Substring(1, ligne.Length - 2)
                    tableau = New List(Of List(Of String))
                    _Tableaux.Add(nom, tableau)
                    _Parties.Add(nom)
                    _EstTableau.Add(True)
                ElseIf tableau IsNot Nothing AndAlso ligne.StartsWith("[/Tableau_", StringComparison.Ordinal) Then
                    tableau = Nothing
                ElseIf tableau IsNot Nothing Then
                    tableau.Add(ligne.Split("|"c).Select(Function(c) c.Trim()).ToList())
                Else
                    _Parties.Add(ligne)
                    _EstTableau.Add(False)
                    For Each m As Match In Champ.Matches(ligne)
                        _Champs(m.Groups(1).Value) = String.Empty
                    Next
                End If
            Next
        End Sub

        Public Sub FormFieldSetValue(fieldName As String, value As String)
            If Not _Champs.ContainsKey(fieldName) Then Throw New InvalidOperationException($"Le champ de formulaire '{fieldName}' n'existe pas dans le modèle '{_Modele}'.")
            _Champs(fieldName) = If(value, String.Empty)
        End Sub

        Private Function Tableau(tableName As String) As List(Of List(Of String))
            Dim t As List(Of List(Of String)) = Nothing
            If Not _Tableaux.TryGetValue(tableName, t) Then Throw New InvalidOperationException($"Le tableau '{tableName}' n'existe pas dans le modèle '{_Modele}'.")
            Return t
        End Function

        ''' <summary>
        ''' Rows and columns are numbered from 1, as in Word.
        ''' </summary>
        Private Function Ligne(tableName As String, rowIndex As Integer) As List(Of String)
            Dim t As List(Of List(Of String)) = Tableau(tableName)
            If rowIndex < 1 OrElse rowIndex > t.Count Then Throw New ArgumentOutOfRangeException(NameOf(rowIndex), $"Le tableau '{tableName}' n'a pas de ligne {rowIndex}.")
            Return t(rowIndex - 1)
        End Function

        Public Function TableauNombreLignes(tableName As String) As Integer
            Return Tableau(tableName).Count
        End Function

        Public Sub TableauSupprimeLigne(tableName As String, rowIndex As Integer)
            Tableau(tableName).Remove(Ligne(tableName, rowIndex))
        End Sub

        Public Sub TableauEffaceContenuLigne(tableName As String, rowIndex As Integer)
            Dim l As List(Of String) = Ligne(tableName, rowIndex)
            For i As Integer = 0 To l.Count - 1
                l(i) = String.Empty
            Next
        End Sub

        Public Sub TableauEffaceContenuColonne(tableName As String, columnIndex As Integer)
            For Each l As List(Of String) In Tableau(tableName)
                If columnIndex >= 1 AndAlso columnIndex <= l.Count Then l(columnIndex - 1) = String.Empty
            Next
        End Sub

        Public Sub TableauAjouterLignesDessous(tableName As String, afterRow As Integer, count As Integer)
            Dim colonnes As Integer = Ligne(tableName, afterRow).Count
            For i As Integer = 1 To count
                Tableau(tableName).Insert(afterRow, Enumerable.Repeat(String.Empty, colonnes).ToList())
            Next
        End Sub

        Public Sub TableauSetValeurCellule(tableName As String, row As Integer, column As Integer, value As String)
            Dim l As List(Of String) = Ligne(tableName, row)
            If column < 1 OrElse column > l.Count Then Throw New ArgumentOutOfRangeException(NameOf(column), $"Le tableau '{tableName}' n'a pas de colonne {column}.")
            l(column - 1) = If(value, String.Empty)
        End Sub

        ''' <summary>
        ''' The document as it stands: fields replaced by their values, tables row by row.
        ''' </summary>
        Public Function Texte() As String
            Dim sb As New Text.StringBuilder
            For i As Integer = 0 To _Parties.Count - 1
                If _EstTableau(i) Then
                    sb.AppendLine($"[{_Parties(i)}]")
                    For Each l As List(Of String) In _Tableaux(_Parties(i))
                        sb.AppendLine(String.Join(" | ", l))
                    Next
                    sb.AppendLine($"[/{_Parties(i)}]")
                Else
                    sb.AppendLine(Champ.Replace(_Parties(i), Function(m) _Champs(m.Groups(1).Value)))
                End If
            Next
            Return sb.ToString()
        End Function

    End Class

End Namespace
