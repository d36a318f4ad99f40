Imports GallaTor.Data
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Objets
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Editions

    ''' <summary>
    ''' The kind of document of an edition, under which its history is kept: the levy calls of
    ''' every organisation, their reminders included, are one kind.
    ''' </summary>
    Public Enum TypeDocEdit
        Recu = 1
        AvisPrelevement = 2
        AppelCotisation = 3
        LettreRenvoiCheque = 4
        DetailTitre = 5
        LettreInfo_AbandonCvo = 6
        BonCommande = 7
        AdhesionPrelAutoChrQuarelia = 8
        BonCommandeOC = 9
        CourrierInterne = 10
        Secretariat = 11
        Bovins = 12
        OvinCaprinBonCommandePT = 13
        PorcinAttributionMarquageAL = 14
        PorcinBonCommandeEleveur = 15
    End Enum

    ''' <summary>
    ''' The follow-ups of an edition history: the edition (rank 0), then the reminders.
    ''' </summary>
    Public NotInheritable Class EditHistoSuiviFactCollection
        Inherits List(Of IEditHistoSuivi)

        Public Shared Function NewInstance(items As IEnumerable(Of IEditHistoSuivi)) As EditHistoSuiviFactCollection
            Dim c As New EditHistoSuiviFactCollection
            c.AddRange(items)
            Return c
        End Function

    End Class

    ''' <summary>
    ''' The edition history of a billing object for one kind of document (tables EDIT_HISTO and
    ''' EDIT_HISTO_SUIVI): the first edition is rank 0, each reminder the next rank, and a reply is
    ''' recorded on the last one. The object is an invoice (or its levy), an order, a mandate or a
    ''' tiers; the tiers of the object is kept with it.
    ''' </summary>
    Public NotInheritable Class EditHistoFact
        Inherits BaseEditHisto

        Private ReadOnly _TypeLien As String
        Private ReadOnly _IdLien As String
        Private ReadOnly _NumeroTiers As IdentifiantTiers

        Private Sub New(row As DataRow, suivis As DataTable)
            MyBase.New(suivis.Rows.Cast(Of DataRow).Select(Function(s) New EditHistoView(CByte(s.GetInteger("Rang")), s.GetDateTime("DateHeureEdition"), If(IsDBNull(s("CodeReponse")), Nothing, s.GetString("CodeReponse")))))
            IdEditHisto = row.GetInteger("IdEditHisto")
            TypeDocument = CType(row.GetInteger("TypeDocument"), TypeDocEdit)
            CodeModele = row.GetInteger("CodeModele")
            Annee = New Annee(row.GetInteger("Annee"))
            _TypeLien = row.GetString("TypeLien")
            _IdLien = row.GetString("IdLien")
            _NumeroTiers = New IdentifiantTiers(row.GetString("Numero"), CType(row.GetInteger("TypeTiers"), Lordaren.Core.Entities.TypeTiersEnum))
        End Sub

        Public ReadOnly Property IdEditHisto As Integer
        Public ReadOnly Property TypeDocument As TypeDocEdit
        Public ReadOnly Property CodeModele As Integer
        Public ReadOnly Property Annee As Annee

        Public ReadOnly Property LinkedFacture As Facture
            Get
                Return If(_TypeLien = "Facture", Facture.Load(CInt(_IdLien)), Nothing)
            End Get
        End Property

        Public ReadOnly Property LinkedCommande As Commande
            Get
                Return If(_TypeLien = "Commande", Commande.Load(CInt(_IdLien)), Nothing)
            End Get
        End Property

        Public ReadOnly Property LinkedAdhesion As AdhesionPrelAuto
            Get
                Return If(_TypeLien = "Adhesion", AdhesionPrelAuto.Load(CInt(_IdLien)), Nothing)
            End Get
        End Property

        ''' <summary>
        ''' The tiers the edited object belongs to.
        ''' </summary>
        Public ReadOnly Property Tiers As Tiers
            Get
                Return ChargerTiers(_NumeroTiers)
            End Get
        End Property

        Public ReadOnly Property SuiviInitial As EditHistoView
            Get
                Return EditHistoViewCollection.First()
            End Get
        End Property

        Public ReadOnly Property DernierSuivi As EditHistoView
            Get
                Return EditHistoViewCollection.Last()
            End Get
        End Property

        Public ReadOnly Property Suivis As EditHistoSuiviFactCollection
            Get
                Return EditHistoSuiviFactCollection.NewInstance(EditHistoViewCollection)
            End Get
        End Property

        ''' <summary>
        ''' The kind and id of the edited object, and its tiers.
        ''' </summary>
        Private Shared Function Lien(entite As Object) As (TypeLien As String, IdLien As String, NumeroTiers As IdentifiantTiers)
            Select Case True
                Case TypeOf entite Is Facture
                    Return ("Facture", CType(entite, Facture).IdFacture.ToString(), CType(entite, Facture).NumeroTiers)
                Case TypeOf entite Is Cotisation
                    Return ("Facture", CType(entite, Cotisation).IdFacture.ToString(), CType(entite, Cotisation).Facture.NumeroTiers)
                Case TypeOf entite Is Commande
                    Return ("Commande", CType(entite, Commande).IdCommande.ToString(), CType(entite, Commande).NumeroTiers)
                Case TypeOf entite Is AdhesionPrelAuto
                    Return ("Adhesion", CType(entite, AdhesionPrelAuto).IdAdhesion.ToString(), CType(entite, AdhesionPrelAuto).NumeroTiers)
                Case TypeOf entite Is Tiers
                    Return ("Tiers", CType(entite, Tiers).NumeroTiers.Numero, CType(entite, Tiers).NumeroTiers)
                Case Else
                    Throw New NotSupportedException($"Aucun historique d'édition n'est tenu pour {entite}.")
            End Select
        End Function

        Private Shared Function Construire(t As DataTable) As List(Of EditHistoFact)
            Return t.Rows.Cast(Of DataRow).Select(Function(row) New EditHistoFact(row, Lire("SELECT * FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = @Id ORDER BY Rang", New SqlParameter("@Id", row.GetInteger("IdEditHisto"))))).ToList()
        End Function

        Public Shared Function Load(idEditHisto As Integer) As EditHistoFact
            Return Construire(Lire("SELECT * FROM EDIT_HISTO WHERE IdEditHisto = @Id", New SqlParameter("@Id", idEditHisto))).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The history of the object for that kind of document, or Nothing when it was never edited.
        ''' </summary>
        Public Shared Function Charger(entite As Object, typeDocument As TypeDocEdit) As EditHistoFact
            Dim l = Lien(entite)
            Return Construire(Lire("SELECT * FROM EDIT_HISTO WHERE TypeDocument = @TypeDocument AND TypeLien = @TypeLien AND IdLien = @IdLien",
                                   New SqlParameter("@TypeDocument", CInt(typeDocument)), New SqlParameter("@TypeLien", l.TypeLien), New SqlParameter("@IdLien", l.IdLien))).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The histories of an edition of the year whose last sending got no reply, was sent before
        ''' the limit, and belongs to a tiers of the department (67 or 68, any other value for all);
        ''' the first ones only when a maximum is given.
        ''' </summary>
        Public Shared Function Rechercher(typeDocument As TypeDocEdit, codeModele As Integer, annee As Annee, dep As Departement, limite As Date, maxRecords As Integer) As List(Of EditHistoFact)
            Return Construire(Lire("SELECT h.* FROM EDIT_HISTO h JOIN EDIT_HISTO_SUIVI s ON s.IdEditHisto = h.IdEditHisto" &
                " AND s.Rang = (SELECT MAX(Rang) FROM EDIT_HISTO_SUIVI WHERE IdEditHisto = h.IdEditHisto)" &
                " WHERE h.TypeDocument = @TypeDocument AND h.CodeModele = @CodeModele AND h.Annee = @Annee AND s.CodeReponse IS NULL AND h.Numero LIKE @Departement AND s.DateHeureEdition <= @Limite" &
                " ORDER BY h.IdEditHisto LIMIT CASE WHEN @Max > 0 THEN @Max ELSE -1 END",
                New SqlParameter("@TypeDocument", CInt(typeDocument)), New SqlParameter("@CodeModele", codeModele), New SqlParameter("@Annee", annee.Valeur),
                New SqlParameter("@Departement", MotifDepartement(dep)),
                New SqlParameter("@Limite", limite), New SqlParameter("@Max", maxRecords)))
        End Function

        ''' <summary>
        ''' Records the reply to the last sending.
        ''' </summary>
        Public Sub EnregistrerReponse(codeReponse As String)
            Lordaren.Data.NewInterServicesDataWorker.NewInstance().ExecuteNonQuery(CommandType.Text, "UPDATE EDIT_HISTO_SUIVI SET CodeReponse = @Code WHERE IdEditHisto = @Id AND Rang = @Rang",
                New SqlParameter("@Code", codeReponse), New SqlParameter("@Id", IdEditHisto), New SqlParameter("@Rang", CInt(DernierSuivi.Rang)))
        End Sub

        ''' <summary>
        ''' Records an edition of the object: a new history entry for its first edition, a new rank
        ''' otherwise.
        ''' </summary>
        Public Shared Sub Enregistrer(entite As Object, typeDocument As TypeDocEdit, codeModele As Integer, codeOrganisme As String, annee As Annee, vue As EditHistoView)
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            Dim histo As EditHistoFact = Charger(entite, typeDocument)
            Dim id As Integer
            If histo Is Nothing Then
                Dim l = Lien(entite)
                id = Convert.ToInt32(worker.ExecuteScalar(CommandType.Text,
                    "INSERT INTO EDIT_HISTO (TypeDocument, CodeModele, CodeOrganisme, Annee, TypeLien, IdLien, Numero, TypeTiers)" &
                    " VALUES (@TypeDocument, @CodeModele, @CodeOrganisme, @Annee, @TypeLien, @IdLien, @Numero, @TypeTiers) RETURNING IdEditHisto",
                    New SqlParameter("@TypeDocument", CInt(typeDocument)), New SqlParameter("@CodeModele", codeModele), New SqlParameter("@CodeOrganisme", codeOrganisme),
                    New SqlParameter("@Annee", annee.Valeur), New SqlParameter("@TypeLien", l.TypeLien), New SqlParameter("@IdLien", l.IdLien),
                    New SqlParameter("@Numero", l.NumeroTiers.Numero), New SqlParameter("@TypeTiers", CInt(l.NumeroTiers.TypeTiers))))
            Else
                id = histo.IdEditHisto
            End If
            worker.ExecuteNonQuery(CommandType.Text, "INSERT INTO EDIT_HISTO_SUIVI (IdEditHisto, Rang, DateHeureEdition) VALUES (@Id, @Rang, @Date)",
                                   New SqlParameter("@Id", id), New SqlParameter("@Rang", CInt(vue.Rang)), New SqlParameter("@Date", vue.DateHeureEdition))
        End Sub

    End Class

End Namespace
