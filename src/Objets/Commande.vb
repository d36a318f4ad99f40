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

        Private Sub New(row As DataRow)
            IdTarifArticle = row.GetInteger("IdTarifArticle")
            CodeGroupe = row.GetString("CodeGroupe")
            CodeReference = row.GetString("CodeReference")
            Libelle = row.GetString("Libelle")
            MontantUnitHT = row.GetDecimal("MontantUnitHT")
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
            Dim t As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT * FROM TARIF_ARTICLE WHERE CodeOrganisme = @CodeOrganisme AND CodeGroupe = @CodeGroupe AND CodeReference = @CodeReference" &
                " AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date) ORDER BY DateDebut DESC LIMIT 1",
                New SqlParameter("@CodeOrganisme", codeOrganisme), New SqlParameter("@CodeGroupe", codeGroupe),
                New SqlParameter("@CodeReference", codeReference), New SqlParameter("@Date", dateValeur))
            If t.Rows.Count = 0 Then Return Nothing
            Return New TarifArticle(t.Rows(0))
        End Function

    End Class

    ''' <summary>
    ''' A line of an order: a quantity of a tariff article.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CdeArticle

        Public Property CodeCommande As Integer
        Public Property NombreElement As Decimal
        Public Property TarifArticle As TarifArticle

        Public ReadOnly Property MontantHT As Decimal
            Get
                Return If(TarifArticle Is Nothing, 0D, Math.Round(NombreElement * TarifArticle.MontantUnitHT, 2))
            End Get
        End Property

        Public ReadOnly Property MontantTva As Decimal
            Get
                Return If(TarifArticle Is Nothing, 0D, Math.Round(MontantHT * TarifArticle.TauxTva, 2))
            End Get
        End Property

    End Class

    <Serializable>
    Public NotInheritable Class CdeArticleCollection
        Inherits Collection(Of CdeArticle)
    End Class

    ''' <summary>
    ''' An order of a tiers for a service (tables COMMANDE and CDE_ARTICLE).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Commande

        Public ReadOnly Property IdCommande As Integer
        Public Property DateValeur As DateOnly
        Public Property Annee As Annee
        Public Property Prestation As Prestation
        Public Property NumeroTiers As IdentifiantTiers
        Public Property Organisme As Organisme
        Public Property TypeFacture As String
        Public Property TypePaiement As String
        Public ReadOnly Property Articles As New CdeArticleCollection
        Public ReadOnly Property MontantHT As Decimal
        Public ReadOnly Property MontantTva As Decimal

        Public ReadOnly Property CodeOrganisme As String
            Get
                Return Organisme?.CodeOrganisme
            End Get
        End Property

        Public ReadOnly Property MontantTtc As Decimal
            Get
                Return MontantHT + MontantTva
            End Get
        End Property

        ''' <summary>
        ''' Totals of the order from its articles.
        ''' </summary>
        Public Sub RecalculTotaux()
            _MontantHT = Articles.Sum(Function(a) a.MontantHT)
            _MontantTva = Articles.Sum(Function(a) a.MontantTva)
        End Sub

        ''' <summary>
        ''' Inserts the order, then its articles, which take the new order's id.
        ''' </summary>
        Public Sub SaveToDatabase()
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            _IdCommande = Convert.ToInt32(worker.ExecuteScalar(CommandType.Text,
                "INSERT INTO COMMANDE (Annee, Numero, TypeTiers, IdPrestation, CodeOrganisme, TypeFacture, TypePaiement, DateValeur, DateCreation, MontantHT, MontantTva, MontantTtc)" &
                " VALUES (@Annee, @Numero, @TypeTiers, @IdPrestation, @CodeOrganisme, @TypeFacture, @TypePaiement, @DateValeur, @DateCreation, @MontantHT, @MontantTva, @MontantTtc) RETURNING IdCommande",
                New SqlParameter("@Annee", Annee?.Valeur), New SqlParameter("@Numero", NumeroTiers?.Numero), New SqlParameter("@TypeTiers", CType(NumeroTiers?.TypeTiers, Integer?)),
                New SqlParameter("@IdPrestation", Prestation?.IdPrestation), New SqlParameter("@CodeOrganisme", CodeOrganisme),
                New SqlParameter("@TypeFacture", TypeFacture), New SqlParameter("@TypePaiement", TypePaiement),
                New SqlParameter("@DateValeur", DateValeur), New SqlParameter("@DateCreation", DateOnly.FromDateTime(Date.Today)),
                New SqlParameter("@MontantHT", MontantHT), New SqlParameter("@MontantTva", MontantTva), New SqlParameter("@MontantTtc", MontantTtc)))
            For Each article As CdeArticle In Articles
                article.CodeCommande = IdCommande
                worker.ExecuteNonQuery(CommandType.Text,
                    "INSERT INTO CDE_ARTICLE (IdCommande, IdTarifArticle, NombreElement, MontantHT) VALUES (@IdCommande, @IdTarifArticle, @NombreElement, @MontantHT)",
                    New SqlParameter("@IdCommande", IdCommande), New SqlParameter("@IdTarifArticle", article.TarifArticle?.IdTarifArticle),
                    New SqlParameter("@NombreElement", article.NombreElement), New SqlParameter("@MontantHT", article.MontantHT))
            Next
        End Sub

    End Class

End Namespace
