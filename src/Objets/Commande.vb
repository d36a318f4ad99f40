Imports System.Collections.ObjectModel
Imports GallaTor.Data
Imports GallaTor.Objets.References
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' A priced article of an organisation, valid for a period (table TARIF_ARTICLE).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class TarifArticle

        ''' <summary>
        ''' Only the two Load functions create instances, from a row of V_TARIF_ARTICLE. Every
        ''' property is read-only, so a tariff never changes after it is read.
        ''' </summary>
        Private Sub New(row As DataRow)
            IdTarifArticle = row.GetInteger("IdTarifArticle")
            CodeGroupe = row.GetString("CodeGroupe")
            CodeReference = row.GetString("CodeReference")
            Libelle = row.GetString("Libelle")
            MontantUnitHT = row.GetDecimal("MontantUnitHT")
            ' CdeArticle.MontantTva multiplies the HT amount by this rate directly, so the rate is
            ' a fraction: 0.2 gives a VAT of a fifth of HT.
            TauxTva = row.GetDecimal("TauxTva")
        End Sub

        Public ReadOnly Property IdTarifArticle As Integer
        Public ReadOnly Property CodeGroupe As String
        Public ReadOnly Property CodeReference As String
        Public ReadOnly Property Libelle As String
        Public ReadOnly Property MontantUnitHT As Decimal
        Public ReadOnly Property TauxTva As Decimal

        ''' <summary>
        ''' The tariff of the article valid on dateValeur, or Nothing.
        ''' </summary>
        Public Shared Function Load(dateValeur As DateOnly, codeOrganisme As String, codeGroupe As String, codeReference As String) As TarifArticle
            ' Among the tariffs valid on the date (started on or before it, and either open-ended
            ' or ending on or after it), the one with the latest start wins. For example, with two
            ' open tariffs starting on day 1 and day 180 of a year, a date on day 250 picks the
            ' day-180 one. The result is Nothing when none is valid.
            Dim row As DataRow = LireLigne("SELECT * FROM V_TARIF_ARTICLE WHERE CodeOrganisme = @CodeOrganisme AND CodeGroupe = @CodeGroupe AND CodeReference = @CodeReference" &
                " AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date) ORDER BY DateDebut DESC LIMIT 1",
                New SqlParameter("@CodeOrganisme", codeOrganisme), New SqlParameter("@CodeGroupe", codeGroupe),
                New SqlParameter("@CodeReference", codeReference), New SqlParameter("@Date", dateValeur))
            Return If(row Is Nothing, Nothing, New TarifArticle(row))
        End Function

        ''' <summary>
        ''' Used by CdeArticle to reload the tariff of a stored order line from its id; the result
        ''' is Nothing when no row has that id.
        ''' </summary>
        Friend Shared Function Load(idTarifArticle As Integer) As TarifArticle
            Dim row As DataRow = LireLigne("SELECT * FROM V_TARIF_ARTICLE WHERE IdTarifArticle = @Id", New SqlParameter("@Id", idTarifArticle))
            Return If(row Is Nothing, Nothing, New TarifArticle(row))
        End Function

    End Class

    ''' <summary>
    ''' A line of an order: a quantity of a tariff article.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CdeArticle

        ''' <summary>
        ''' A new line has IdCdeArticle 0, no tariff and zero amounts until TarifArticle and
        ''' NombreElement are set.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' The tariff is read with its own query, so reading an order of n lines runs n extra
        ''' tariff queries.
        ''' </summary>
        Friend Sub New(row As DataRow)
            IdCdeArticle = row.GetInteger("IdCdeArticle")
            CodeCommande = row.GetInteger("IdCommande")
            NombreElement = row.GetDecimal("NombreElement")
            RangGroupe = row.GetInteger("RangGroupe")
            RangArticle = row.GetInteger("RangArticle")
            TarifArticle = TarifArticle.Load(row.GetInteger("IdTarifArticle"))
        End Sub

        ''' <summary>
        ''' An id of 0 marks a line not yet stored. Commande.SaveToDatabase inserts such lines and
        ''' updates the others.
        ''' </summary>
        Friend ReadOnly Property IdCdeArticle As Integer
        Public ReadOnly Property RangGroupe As Integer
        Public ReadOnly Property RangArticle As Integer
        Public Property CodeCommande As Integer
        Public Property NombreElement As Decimal
        Public Property TarifArticle As TarifArticle

        Public ReadOnly Property MontantHT As Decimal
            Get
                ' Quantity times unit price, rounded to 2 decimals with Math.Round's default
                ' midpoint-to-even. For example, 2.5 × 10.125 = 25.3125 gives 25.31. A line
                ' without a tariff is worth 0.
                Return If(TarifArticle Is Nothing, 0D, Math.Round(NombreElement * TarifArticle.MontantUnitHT, 2))
            End Get
        End Property

        Public ReadOnly Property MontantTva As Decimal
            Get
                ' VAT is taken from the already rounded HT and rounded again. For example, 25.31 ×
                ' 0.2 = 5.062 gives 5.06.
                Return If(TarifArticle Is Nothing, 0D, Math.Round(MontantHT * TarifArticle.TauxTva, 2))
            End Get
        End Property

    End Class

    <Serializable>
    Public NotInheritable Class CdeArticleCollection
        Inherits Collection(Of CdeArticle)
    End Class

    ''' <summary>
    ''' An order of a tiers for a service (tables COMMANDE and CDE_ARTICLE), possibly entered on an
    ''' order form (BON_COMMANDE).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Commande

        ''' <summary>
        ''' A new order is dated today and keeps IdCommande 0 until SaveToDatabase inserts it.
        ''' </summary>
        Public Sub New()
            DateCreation = DateOnly.FromDateTime(Date.Today)
        End Sub

        ''' <summary>
        ''' The lines are read in group rank, then article rank. The totals are then recomputed from
        ''' them, so MontantHT and MontantTva come from the lines and not from any amount stored in
        ''' the COMMANDE row.
        ''' </summary>
        Private Sub New(row As DataRow)
            IdCommande = row.GetInteger("IdCommande")
            Annee = New Annee(row.GetInteger("Annee"))
            ' The tiers is identified by its number together with its type. The Integer column is
            ' cast to the enum without a range check.
            NumeroTiers = New IdentifiantTiers(row.GetString("Numero"), CType(row.GetInteger("TypeTiers"), Lordaren.Core.Entities.TypeTiersEnum))
            Prestation = Prestation.Load(row.GetInteger("IdPrestation"))
            Organisme = Organisme.GetOrganisme(row.GetString("CodeOrganisme"))
            TypeFacture = row.GetString("TypeFacture")
            TypePaiement = row.GetString("TypePaiement")
            DateValeur = row.GetDateOnly("DateValeur")
            DateCreation = row.GetDateOnly("DateCreation")
            MoisCL = row.GetString("MoisCL")
            SecteurCL = row.GetString("SecteurCL")
            IdBonCommande = row.GetInteger("IdBonCommande")
            CodeFabricant = row.GetString("CodeFabricant")
            For Each article As DataRow In Lire("SELECT * FROM CDE_ARTICLE WHERE IdCommande = @Id ORDER BY RangGroupe, RangArticle", New SqlParameter("@Id", IdCommande)).Rows
                Articles.Add(New CdeArticle(article))
            Next
            RecalculTotaux()
        End Sub

        ''' <summary>
        ''' Returns Nothing when no order has that id.
        ''' </summary>
        Public Shared Function Load(idCommande As Integer) As Commande
            Dim row As DataRow = LireLigne("SELECT * FROM COMMANDE WHERE IdCommande = @Id", New SqlParameter("@Id", idCommande))
            Return If(row Is Nothing, Nothing, New Commande(row))
        End Function

        Public ReadOnly Property IdCommande As Integer
        Public Property DateValeur As DateOnly
        Public ReadOnly Property DateCreation As DateOnly
        Public Property Annee As Annee
        Public Property Prestation As Prestation
        Public Property NumeroTiers As IdentifiantTiers
        Public Property Organisme As Organisme
        Public Property TypeFacture As String
        Public Property TypePaiement As String
        Public Property MoisCL As String
        Public Property SecteurCL As String
        Public ReadOnly Property IdBonCommande As Integer
        Public ReadOnly Property CodeFabricant As String
        ''' <summary>
        ''' The collection is created once with the order. Adding, removing or changing lines does
        ''' not refresh MontantHT or MontantTva; RecalculTotaux must run before SaveToDatabase for
        ''' the stored totals to match the lines.
        ''' </summary>
        Public ReadOnly Property Articles As New CdeArticleCollection
        ''' <summary>
        ''' These two totals have no setter. Only RecalculTotaux writes them, through their backing
        ''' fields.
        ''' </summary>
        Public ReadOnly Property MontantHT As Decimal
        Public ReadOnly Property MontantTva As Decimal

        Public ReadOnly Property CodeOrganisme As String
            Get
                ' Nothing when the order has no organisation yet.
                Return Organisme?.CodeOrganisme
            End Get
        End Property

        Public ReadOnly Property MontantTtc As Decimal
            Get
                Return MontantHT + MontantTva
            End Get
        End Property

        Public ReadOnly Property Tiers As Tiers
            Get
                ' Each read calls ChargerTiers again with the current NumeroTiers.
                Return ChargerTiers(NumeroTiers)
            End Get
        End Property

        Public ReadOnly Property LibelleNumeroCommande As String
            Get
                ' Pads the id to six digits: 42 gives "000042". Longer ids are kept whole, so
                ' 1234567 gives "1234567". An unsaved order shows "000000".
                Return IdCommande.ToString("000000", Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property LibelleNumeroCommandeComplet As String
            Get
                ' Organisation code, year and padded number, joined by slashes. For id 42 this
                ' ends in "/000042".
                Return $"{CodeOrganisme}/{Annee}/{LibelleNumeroCommande}"
            End Get
        End Property

        ''' <summary>
        ''' Totals of the order from its articles.
        ''' </summary>
        Public Sub RecalculTotaux()
            ' Sums each line's already rounded amounts, so the total is a sum of rounded lines and
            ' not a rounded sum. With no lines, both totals are 0.
            _MontantHT = Articles.Sum(Function(a) a.MontantHT)
            _MontantTva = Articles.Sum(Function(a) a.MontantTva)
        End Sub

        ''' <summary>
        ''' Inserts a new order, then its articles, which take the new order's id. An order read
        ''' from the database is updated instead, with the quantities of its articles.
        ''' </summary>
        Public Sub SaveToDatabase()
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            ' One parameter array serves both the UPDATE and the INSERT. @DateCreation is used
            ' only by the INSERT, so an update never changes the creation date, and IdBonCommande
            ' and CodeFabricant are written by neither statement.
            Dim valeurs() As SqlParameter = {
                New SqlParameter("@IdCommande", IdCommande),
                New SqlParameter("@Annee", Annee?.Valeur), New SqlParameter("@Numero", NumeroTiers?.Numero), New SqlParameter("@TypeTiers", CType(NumeroTiers?.TypeTiers, Integer?)),
                New SqlParameter("@IdPrestation", Prestation?.IdPrestation), New SqlParameter("@CodeOrganisme", CodeOrganisme),
                New SqlParameter("@TypeFacture", TypeFacture), New SqlParameter("@TypePaiement", TypePaiement),
                New SqlParameter("@DateValeur", DateValeur), New SqlParameter("@DateCreation", DateCreation),
                New SqlParameter("@MoisCL", MoisCL), New SqlParameter("@SecteurCL", SecteurCL),
                New SqlParameter("@MontantHT", MontantHT), New SqlParameter("@MontantTva", MontantTva), New SqlParameter("@MontantTtc", MontantTtc)}
            ' A non-zero id means the order is already stored and is updated. Otherwise the INSERT
            ' returns the generated id into _IdCommande, and this must happen before the loop
            ' below so that the lines take the new id.
            If IdCommande <> 0 Then
                worker.ExecuteNonQuery(CommandType.Text,
                    "UPDATE COMMANDE SET Annee = @Annee, Numero = @Numero, TypeTiers = @TypeTiers, IdPrestation = @IdPrestation, CodeOrganisme = @CodeOrganisme," &
                    " TypeFacture = @TypeFacture, TypePaiement = @TypePaiement, DateValeur = @DateValeur, MoisCL = @MoisCL, SecteurCL = @SecteurCL," &
                    " MontantHT = @MontantHT, MontantTva = @MontantTva, MontantTtc = @MontantTtc WHERE IdCommande = @IdCommande", valeurs)
            Else
                _IdCommande = Convert.ToInt32(worker.ExecuteScalar(CommandType.Text,
                    "INSERT INTO COMMANDE (Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, TypePaiement, DateValeur, DateCreation, MoisCL, SecteurCL, MontantHT, MontantTva, MontantTtc)" &
                    " VALUES (@Annee, @Numero, @TypeTiers, @IdPrestation, @CodeOrganisme, @TypeFacture, @TypePaiement, @DateValeur, @DateCreation, @MoisCL, @SecteurCL, @MontantHT, @MontantTva, @MontantTtc) RETURNING IdCommande",
                    valeurs))
            End If
            ' Each line is given the order's id. Lines with id 0 are inserted with their tariff.
            ' Stored lines get only their quantity and HT amount updated; their tariff is left as
            ' it is.
            For Each article As CdeArticle In Articles
                article.CodeCommande = IdCommande
                Dim ligne() As SqlParameter = {New SqlParameter("@IdCdeArticle", article.IdCdeArticle), New SqlParameter("@IdCommande", IdCommande),
                                               New SqlParameter("@IdTarifArticle", article.TarifArticle?.IdTarifArticle), New SqlParameter("@NombreElement", article.NombreElement),
                                               New SqlParameter("@MontantHT", article.MontantHT)}
                If article.IdCdeArticle <> 0 Then
                    worker.ExecuteNonQuery(CommandType.Text, "UPDATE CDE_ARTICLE SET NombreElement = @NombreElement, MontantHT = @MontantHT WHERE IdCdeArticle = @IdCdeArticle", ligne)
                Else
                    worker.ExecuteNonQuery(CommandType.Text, "INSERT INTO CDE_ARTICLE (IdCommande, IdTarifArticle, NombreElement, MontantHT) VALUES (@IdCommande, @IdTarifArticle, @NombreElement, @MontantHT)", ligne)
                End If
            Next
        End Sub

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim autre As Commande = TryCast(obj, Commande)
            ' An unsaved order (id 0) equals only itself, while stored orders are equal when their
            ' ids are equal.
            Return autre IsNot Nothing AndAlso If(IdCommande = 0, autre Is Me, autre.IdCommande = IdCommande)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Matches Equals: every unsaved order hashes to 0. The hash changes once
            ' SaveToDatabase assigns an id, so an unsaved order used as a key in a hash set or
            ' dictionary is not found there after it is saved.
            Return IdCommande
        End Function

        Public Overrides Function ToString() As String
            Return $"commande {IdCommande}"
        End Function

    End Class

End Namespace
