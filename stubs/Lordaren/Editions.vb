' Stand-in for the maker's Lordaren.Core.Editions library: the Word documents of an edition. A
' document names its template, then fills it for each entity; the filled text is what would be
' printed.
Imports System.IO
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop

Namespace Lordaren.Core.Editions

    ''' <summary>
    ''' The template folder, set once by the program at start.
    ''' </summary>
    Public NotInheritable Class ParametresEditions

        Private Sub New()
        End Sub

        Public Shared Property DossierModeles As String

    End Class

    Public MustInherit Class LordarenWordDocument(Of T)
        Inherits BaseDocument

        Private _Document As WordDocument
        Private _ModeleFileName As String

        Protected Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            Me.NombreExemplaires = nombreExemplaires
        End Sub

        Public ReadOnly Property NombreExemplaires As Integer

        Protected ReadOnly Property ModeleDirectory As DirectoryInfo
            Get
                Return New DirectoryInfo(ParametresEditions.DossierModeles)
            End Get
        End Property

        Protected Overridable Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
        End Sub

        Protected Overridable Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of T, WordDocument))
        End Sub

        Protected Overridable Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of T, WordDocument))
        End Sub

        ''' <summary>
        ''' Opens a blank copy of the template that the document names.
        ''' </summary>
        Private Sub Ouvrir()
            If _ModeleFileName Is Nothing Then
                Dim e As New LoadingDocumentsInteropEventArgs()
                OnLoadingDocuments(e)
                If String.IsNullOrEmpty(e.ModeleFileName) Then Throw New InvalidOperationException($"Le document '{Description}' n'a pas de modèle pour cette édition.")
                _ModeleFileName = e.ModeleFileName
            End If
            _Document = New WordDocument(_ModeleFileName)
        End Sub

        ''' <summary>
        ''' The document filled for the entity, or Nothing when it is cancelled or not written for it.
        ''' The template is named on the first entity; each entity's document starts from it blank.
        ''' </summary>
        Public Function Fusionner(entite As T, mode As ModeEditionDocument, vue As EditHistoView) As String
            Ouvrir()
            Dim e As New DocumentWriteDataEventArgs(Of T, WordDocument)(entite, _Document, mode, vue)
            OnDocumentBeginWriteData(e)
            Dim texte As String = Nothing
            If e.Handled AndAlso Not e.Cancel Then
                texte = _Document.Texte()
            ElseIf Not e.Handled Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Description, $"Le document n'a pas été rempli pour {entite}.")
            End If
            OnDocumentResetWrittenData(New DocumentWriteDataEventArgs(Of T, WordDocument)(entite, _Document, mode, vue))
            Return texte
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            _Document = Nothing
            _ModeleFileName = Nothing
            MyBase.Dispose(disposing)
        End Sub

    End Class

    ''' <summary>
    ''' A Word document of the editions that serve herds of several departments; it fills its
    ''' template as any other.
    ''' </summary>
    Public MustInherit Class BaseMultiDepartementWordDocument(Of T)
        Inherits LordarenWordDocument(Of T)

        Protected Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

    End Class

End Namespace
