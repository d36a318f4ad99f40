' Stand-in for the maker's GallaTor.Objets.Editions library: the contracts of the editions
' (history, one-off and reminder editions, replies), their event arguments and modes.

Namespace GallaTor.Objets.Editions

    ''' <summary>
    ''' How an edition runs. Each family of editions names the modes its own way; names of the same
    ''' role share one value: first edition, re-edition (reprint or preview, nothing recorded),
    ''' reminder (next rank recorded), re-edition of a reminder, and the replay at the recorded date
    ''' and time, in which some documents produce nothing.
    ''' </summary>
    Public Enum ModeEditionDocument
        Normal = 1
        Edit = 1
        PremierePrise = 1
        Reedition = 2
        Preview = 2
        RePrise = 2
        Rappel = 3
        Edit_2eEdition = 3
        PremierRappel = 3
        RéeditionRappel = 4
        Preview_2eEdition = 4
        DeuxiemeRappel = 4
        DateHeureEditionEnregistree = 5
    End Enum

    ''' <summary>
    ''' Which model of a document to print: its position among the models of the document, or
    ''' Aucun for none.
    ''' </summary>
    Public Enum NumeroModeleDocument
        Aucun = 0
        Document1 = 1
        Document2 = 2
        Document3 = 3
        Document4 = 4
        Document5 = 5
    End Enum

    ''' <summary>
    ''' A group of documents printed together for each entity of an edition.
    ''' </summary>
    Public MustInherit Class BaseGroupeDocument(Of T)
    End Class

    ''' <summary>
    ''' The groups of documents an edition prints in a mode; handlers add or clear them.
    ''' </summary>
    Public Class LoadingGroupeDocumentsEventArgs(Of T)
        Inherits EventArgs

        Public Sub New(mode As ModeEditionDocument)
            Me.Mode = mode
        End Sub

        Public ReadOnly Property Mode As ModeEditionDocument
        Public ReadOnly Property Groupes As New List(Of BaseGroupeDocument(Of T))

    End Class

    ''' <summary>
    ''' One edition (rank 0) or reminder (rank 1 and up) recorded in an edition history.
    ''' </summary>
    Public Interface IEditHistoSuivi
        ReadOnly Property Rang As Byte
        ReadOnly Property DateHeureEdition As Date
    End Interface

    Public NotInheritable Class EditHistoView
        Implements IEditHistoSuivi

        Public Sub New(rang As Byte, dateHeureEdition As Date, Optional codeReponse As String = Nothing)
            Me.Rang = rang
            Me.DateHeureEdition = dateHeureEdition
            Me.CodeReponse = codeReponse
        End Sub

        Public ReadOnly Property Rang As Byte Implements IEditHistoSuivi.Rang
        Public ReadOnly Property DateHeureEdition As Date Implements IEditHistoSuivi.DateHeureEdition
        Public ReadOnly Property CodeReponse As String

    End Class

    ''' <summary>
    ''' An entry of the edition history.
    ''' </summary>
    Public Interface IEditHisto
        ReadOnly Property EditHistoViewCollection As IReadOnlyList(Of EditHistoView)
    End Interface

    ''' <summary>
    ''' An edition history entry with its editions and reminders in rank order.
    ''' </summary>
    Public MustInherit Class BaseEditHisto
        Implements IEditHisto

        Protected Sub New(vues As IEnumerable(Of EditHistoView))
            EditHistoViewCollection = vues.OrderBy(Function(v) v.Rang).ToList()
        End Sub

        Public ReadOnly Property EditHistoViewCollection As IReadOnlyList(Of EditHistoView) Implements IEditHisto.EditHistoViewCollection

    End Class

    Public Interface IEditionPonctuelle(Of T)
        Sub AjouterElement(entity As T)
        Sub SupprimerElement(entity As T)
    End Interface

    ''' <summary>
    ''' An edition whose letters get a reply: the reply to the letters of its elements is recorded,
    ''' and the letters of a department with no reply are searched.
    ''' </summary>
    Public Interface ISuiviReponse
        Sub EnregistreReponse(codeReponse As String)
        Sub RechercheNonReponse(dept As GallaTor.Objets.References.Departement)
    End Interface

    ''' <summary>
    ''' An edition that sends reminders: the letters with no reply sent long enough ago are
    ''' searched, and history entries are added to or removed from the reminder run.
    ''' </summary>
    Public Interface IEditionRelance
        Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer)
        Sub AjouterElementRelance(edit As BaseEditHisto)
        Sub SupprimerElementRelance(edit As BaseEditHisto)
    End Interface

    Public Class LoadingDocumentsInteropEventArgs
        Inherits EventArgs

        Public Property ModeleFileName As String = String.Empty

    End Class

    ''' <summary>
    ''' The filling of one document for one entity: Cancel skips the document for it, Handled says
    ''' the data was written.
    ''' </summary>
    Public Class DocumentWriteDataEventArgs(Of TEntity, TDocument)
        Inherits EventArgs

        Public Sub New(dataEntity As TEntity, document As TDocument, modeEdition As ModeEditionDocument, editHistoView As EditHistoView)
            Me.DataEntity = dataEntity
            Me.Document = document
            Me.ModeEdition = modeEdition
            Me.EditHistoView = editHistoView
        End Sub

        Public ReadOnly Property DataEntity As TEntity
        Public ReadOnly Property Document As TDocument
        Public ReadOnly Property ModeEdition As ModeEditionDocument
        Public ReadOnly Property EditHistoView As EditHistoView
        Public Property Cancel As Boolean
        Public Property Handled As Boolean

    End Class

    Public MustInherit Class BaseDocument
        Implements IDisposable

        Public MustOverride ReadOnly Property Description As String

        Protected Overridable Sub Dispose(disposing As Boolean)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace

Namespace GallaTor.Domain.Entities

    Public Interface IAdresse
        ReadOnly Property Destinataire1 As String
        ReadOnly Property AdresseSeuleFormatted As String
        ReadOnly Property CodePostalCommune As String
    End Interface

End Namespace
