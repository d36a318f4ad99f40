Imports System.IO
Imports GallaTor.Data
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Arsoe
Imports Microsoft.Data.SqlClient

Namespace Global.Lordaren.Elevage.Editions

    ''' <summary>
    ''' A letter sent to a herd and archived when it was sent: an entry of the edition history
    ''' (TypeLien 'Cheptel') that keeps the text of the letter.
    ''' </summary>
    Public NotInheritable Class EditHistoElevage
        Inherits BaseEditHisto

        Private ReadOnly _NumeroCheptel As String

        Private Sub New(row As DataRow, suivis As DataTable)
            MyBase.New(suivis.Rows.Cast(Of DataRow).Select(Function(s) New EditHistoView(CByte(s.GetInteger("Rang")), s.GetDateTime("DateHeureEdition"))))
            IdEditHisto = row.GetInteger("IdEditHisto")
            CodeModele = row.GetInteger("CodeModele")
            Annee = New Annee(row.GetInteger("Annee"))
            Archive = row.GetString("Archive")
            _NumeroCheptel = row.GetString("IdLien")
        End Sub

        Public ReadOnly Property IdEditHisto As Integer
        Public ReadOnly Property CodeModele As Integer
        Public ReadOnly Property Annee As Annee

        ''' <summary>
        ''' The text of the letter as it was sent.
        ''' </summary>
        Public ReadOnly Property Archive As String

        ''' <summary>
        ''' The herd the letter was sent to, with its holder as of today.
        ''' </summary>
        Public ReadOnly Property LinkedCheptel As Cheptel
            Get
                Return Cheptel.Load(New IdentifiantCheptel(_NumeroCheptel), DateOnly.FromDateTime(Date.Today))
            End Get
        End Property

        ''' <summary>
        ''' The archived letter of that history entry, or Nothing when the entry is not one.
        ''' </summary>
        Public Shared Function Load(idEditHisto As Integer) As EditHistoElevage
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            Dim t As DataTable = worker.GetDataTable(Nothing, CommandType.Text, "SELECT * FROM EDIT_HISTO WHERE IdEditHisto = @Id AND TypeLien = 'Cheptel'", New SqlParameter("@Id", idEditHisto))
            If t.Rows.Count = 0 Then Return Nothing
            Return New EditHistoElevage(t.Rows(0), worker.GetDataTable(Nothing, CommandType.Text, "SELECT * FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = @Id ORDER BY Rang", New SqlParameter("@Id", idEditHisto)))
        End Function

    End Class

    ''' <summary>
    ''' An archived letter of the breeding service: its entities come from their history entries,
    ''' and a run prints again, for each, the letter kept in the entry. Nothing new is recorded.
    ''' </summary>
    Public MustInherit Class ElevageBaseArchivePublipostage(Of T As Class)

        Private ReadOnly _Elements As New List(Of T)
        Private ReadOnly _Archives As New Dictionary(Of T, String)

        Protected Sub New(annee As Annee)
            ArgumentNullException.ThrowIfNull(annee)
            Me.Annee = annee
        End Sub

        Protected ReadOnly Property Annee As Annee

        Public MustOverride ReadOnly Property CodeModele As Integer
        Public MustOverride ReadOnly Property Titre As String
        Public MustOverride ReadOnly Property TypeDocument As Lordaren.Facturation.Editions.TypeDocEdit
        Public MustOverride ReadOnly Property Annees As AnneeCollection
        Public MustOverride ReadOnly Property CodeOrganisme As String

        ''' <summary>
        ''' Archived letters are reprinted from the history, not offered in the list of editions.
        ''' </summary>
        Public ReadOnly Property ShowInList As Boolean
            Get
                Return False
            End Get
        End Property

        Protected MustOverride Function LoadEntity(edit As IEditHisto) As T

        Public ReadOnly Property Elements As IReadOnlyList(Of T)
            Get
                Return _Elements
            End Get
        End Property

        ''' <summary>
        ''' Adds the entity of a history entry of this model with the letter archived in it.
        ''' </summary>
        Public Sub AjouterElementHistorique(edit As IEditHisto)
            Dim entity As T = LoadEntity(edit)
            If CType(edit, EditHistoElevage).CodeModele <> CodeModele Then Throw New ArgumentException($"Cet historique n'est pas un courrier {CodeModele}.", NameOf(edit))
            If entity Is Nothing Then Throw New ArgumentException("Le cheptel de cet historique n'existe plus.", NameOf(edit))
            If Not _Elements.Contains(entity) Then _Elements.Add(entity)
            _Archives(entity) = CType(edit, EditHistoElevage).Archive
        End Sub

        ''' <summary>
        ''' Writes again the archived letter of each entity, one output document each. Returns the
        ''' files written.
        ''' </summary>
        Public Function Editer(mode As ModeEditionDocument) As IReadOnlyList(Of String)
            Dim fichiers As New List(Of String)
            If _Elements.Count = 0 Then Return fichiers
            Directory.CreateDirectory(Lordaren.Facturation.Parametres.DossierSortie)
            Dim nom As String = Path.Combine(Lordaren.Facturation.Parametres.DossierSortie, $"{CodeModele}_{Date.Now:yyyyMMdd-HHmmss-fffffff}")
            For i As Integer = 0 To _Elements.Count - 1
                fichiers.Add($"{nom}_{i + 1}.txt")
                File.WriteAllText(fichiers.Last(), $"===== {Titre} ====={Environment.NewLine}{_Archives(_Elements(i))}{Environment.NewLine}")
            Next
            Return fichiers
        End Function

    End Class

End Namespace
