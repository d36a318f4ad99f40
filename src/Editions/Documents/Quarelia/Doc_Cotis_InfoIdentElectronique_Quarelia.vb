' Selects an electronic identification information note for sheep or goats, for 2010 or 2011, and
' prints the template unchanged, since no form field is written. The year and model are fixed at
' construction and pick the description and the per-year template folder. Write2010 and Write2011
' apply the same herd rule and only decide, through Cancel, whether the note is kept. In replay
' mode at the recorded date the note is cancelled before any herd check.
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia
 Friend NotInheritable Class Doc_Cotis_InfoIdentElectronique_Quarelia
  Inherits LordarenWordDocument(Of Cotisation)

  Private ReadOnly _Annee As Annee
  Private ReadOnly _NumModele As NumeroModeleDocument

  Public Sub New(services As IServiceProvider, nombreExemplaires As Integer,
          annee As Annee, numModele As NumeroModeleDocument)
   MyBase.New(services, nombreExemplaires)
   ArgumentNullException.ThrowIfNull(annee, NameOf(annee))
   _Annee = annee
   _NumModele = numModele
  End Sub

  Public Overrides ReadOnly Property Description As String
   Get
    ' Both years share the same descriptions: Document1 is the sheep note, Document2 the goat
    ' note, and any other value gives the error marker.
    If _Annee = 2010 Or _Annee = 2011 Then
     If _NumModele = NumeroModeleDocument.Document1 Then
      Return "Information identification �lectronique - Ovins"
     ElseIf _NumModele = NumeroModeleDocument.Document2 Then
      Return "Information identification �lectronique - Caprins"
     Else
      Return "!! ERROR !!"
     End If
    Else
     Return "!! ERROR !!"
    End If
   End Get
  End Property

  Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
   MyBase.OnLoadingDocuments(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' The two years use the same file names in separate year folders; other years or models set no
   ' template.
   If _Annee = 2010 Then
    If _NumModele = NumeroModeleDocument.Document1 Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2010",
      "Note Information Identification Electronique - Ovins.doc")
    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2010",
      "Note Information Identification Electronique - Caprins.doc")
    End If

   ElseIf _Annee = 2011 Then
    If _NumModele = NumeroModeleDocument.Document1 Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2011",
      "Note Information Identification Electronique - Ovins.doc")
    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
     e.ModeleFileName = IO.Path.Combine(
      ModeleDirectory.FullName, "Cotisation", "2011",
      "Note Information Identification Electronique - Caprins.doc")
    End If
   End If
  End Sub

  Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentBeginWriteData(e)
   ArgumentNullException.ThrowIfNull(e, NameOf(e))

   ' In a replay at the recorded date and time the note is cancelled without checking the herd.
   If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
    e.Cancel = True
    e.Handled = True

   ElseIf _Annee = 2010 Then
    Write2010(e)
    e.Handled = True

   ElseIf _Annee = 2011 Then
    ' A year other than 2010 or 2011 reaches none of these branches, so neither flag is set.
    Write2011(e)
    e.Handled = True
   End If
  End Sub

  ''' <summary>
  ''' Nothing is written: the method returns early to keep the note and falls through to Cancel
  ''' otherwise.
  ''' </summary>
  Private Sub Write2010(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   Dim Cotiz = e.DataEntity

   ' Ovins
   If _NumModele = NumeroModeleDocument.Document1 Then
    ' The sheep note is kept unless the herd has at least 20 breeding goats and no breeding sheep;
    ' 20 goats with 0 sheep drops it, while 19 goats with 0 sheep keeps it.
    If Not (Cotiz.TotalCaprinsReproducteurs >= 20 And Cotiz.TotalOvinsReproducteurs = 0) Then
     Exit Sub
    End If

    ' Caprins
   ElseIf _NumModele = NumeroModeleDocument.Document2 Then
    ' The goat note is kept from 20 breeding goats, whatever the sheep count.
    If Cotiz.TotalCaprinsReproducteurs >= 20 Then
     Exit Sub
    End If
   End If

   ' Reached by a model whose condition is unmet, or by any model other than Document1 and
   ' Document2.
   e.Cancel = True
  End Sub

  ''' <summary>
  ''' Uses the same counts and thresholds as Write2010; only the template year differs.
  ''' </summary>
  Private Sub Write2011(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   Dim Cotiz = e.DataEntity

   ' Ovins
   If _NumModele = NumeroModeleDocument.Document1 Then
    If Not (Cotiz.TotalCaprinsReproducteurs >= 20 And Cotiz.TotalOvinsReproducteurs = 0) Then
     Exit Sub
    End If

    ' Caprins
   ElseIf _NumModele = NumeroModeleDocument.Document2 Then
    If Cotiz.TotalCaprinsReproducteurs >= 20 Then
     Exit Sub
    End If
   End If

   e.Cancel = True
  End Sub

  Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, Office.Interop.WordDocument))
   MyBase.OnDocumentResetWrittenData(e)
   e.Handled = True
  End Sub
 End Class
End Namespace
