Imports System.IO
Imports GallaTor.Data
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Arsoe
Imports Microsoft.Data.SqlClient

Namespace Global.Lordaren.Elevage.Editions

    ''' <summary>
    ''' A letter sent to a herd: an entry of the edition history (TypeLien 'Cheptel') that links
    ''' the herd and the model of the letter.
    ''' </summary>
    Public NotInheritable Class EditHistoElevage
        Inherits BaseEditHisto

        Private ReadOnly _NumeroCheptel As String

        Private Sub New(row As DataRow, suivis As DataTable)
            MyBase.New(suivis.Rows.Cast(Of DataRow).Select(Function(s) New EditHistoView(CByte(s.GetInteger("Rang")), s.GetDateTime("DateHeureEdition"))))
            IdEditHisto = row.GetInteger("IdEditHisto")
            CodeModele = row.GetInteger("CodeModele")
            Annee = New Annee(row.GetInteger("Annee"))
            _NumeroCheptel = row.GetString("IdLien")
        End Sub

        Public ReadOnly Property IdEditHisto As Integer
        Public ReadOnly Property CodeModele As Integer
        Public ReadOnly Property Annee As Annee

        ''' <summary>
        ''' The herd the letter was sent to, with its holder as of today.
        ''' </summary>
        Public ReadOnly Property LinkedCheptel As Cheptel
            Get
                Return Cheptel.Load(New IdentifiantCheptel(_NumeroCheptel), DateOnly.FromDateTime(Date.Today))
            End Get
        End Property

        ''' <summary>
        ''' The herd letter of that history entry, or Nothing when the entry is not one.
        ''' </summary>
        Public Shared Function Load(idEditHisto As Integer) As EditHistoElevage
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            Dim t As DataTable = worker.GetDataTable(Nothing, CommandType.Text, "SELECT * FROM EDIT_HISTO WHERE IdEditHisto = @Id AND TypeLien = 'Cheptel'", New SqlParameter("@Id", idEditHisto))
            If t.Rows.Count = 0 Then Return Nothing
            Return New EditHistoElevage(t.Rows(0), worker.GetDataTable(Nothing, CommandType.Text, "SELECT * FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = @Id ORDER BY Rang", New SqlParameter("@Id", idEditHisto)))
        End Function

    End Class

    ''' <summary>
    ''' An archived letter of the breeding service: its entities, herds, come from their history
    ''' entries, and a run merges each again into the template of the model (Modeles/Elevage/
    ''' CodeModele.doc), dated as the entry. Nothing new is recorded.
    ''' </summary>
    Public MustInherit Class ElevageBaseArchivePublipostage(Of T As Class)

        Private ReadOnly _Elements As New List(Of T)
        Private ReadOnly _Historiques As New Dictionary(Of T, EditHistoElevage)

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
        ''' Adds the entity of a history entry of this model.
        ''' </summary>
        Public Sub AjouterElementHistorique(edit As IEditHisto)
            Dim entity As T = LoadEntity(edit)
            If CType(edit, EditHistoElevage).CodeModele <> CodeModele Then Throw New ArgumentException($"Cet historique n'est pas un courrier {CodeModele}.", NameOf(edit))
            If entity Is Nothing Then Throw New ArgumentException("Le cheptel de cet historique n'existe plus.", NameOf(edit))
            If Not _Elements.Contains(entity) Then _Elements.Add(entity)
            _Historiques(entity) = CType(edit, EditHistoElevage)
        End Sub

        ''' <summary>
        ''' Writes again the letter of each herd, with its current holder, one output document each.
        ''' Returns the files written.
        ''' </summary>
        Public Function Editer(mode As ModeEditionDocument) As IReadOnlyList(Of String)
            Dim fichiers As New List(Of String)
            If _Elements.Count = 0 Then Return fichiers
            Directory.CreateDirectory(Lordaren.Facturation.Parametres.DossierSortie)
            Dim nom As String = Path.Combine(Lordaren.Facturation.Parametres.DossierSortie, $"{CodeModele}_{Date.Now:yyyyMMdd-HHmmss-fffffff}")
            For i As Integer = 0 To _Elements.Count - 1
                Dim herd As Cheptel = CType(CObj(_Elements(i)), Cheptel)
                Dim document As New GallaTor.Office.Interop.WordDocument(Path.Combine(Lordaren.Core.Editions.ParametresEditions.DossierModeles, "Elevage", $"{CodeModele}.doc"))
                document.FormFieldSetValue("NumCheptel", herd.NumeroCheptel.Numero)
                document.FormFieldSetValue("NomEleveur", herd.Destinataire1)
                document.FormFieldSetValue("Adresse", herd.AdresseSeuleFormatted)
                document.FormFieldSetValue("CPVille", herd.CodePostalCommune)
                document.FormFieldSetValue("DtEdition", _Historiques(_Elements(i)).EditHistoViewCollection.First().DateHeureEdition.ToShortDateString())
                fichiers.Add($"{nom}_{i + 1}.txt")
                File.WriteAllText(fichiers.Last(), $"===== {Titre} ====={Environment.NewLine}{document.Texte()}")
            Next
            Return fichiers
        End Function

    End Class

End Namespace
