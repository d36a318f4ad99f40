Imports System.Collections.ObjectModel
Imports GallaTor.Data
Imports GallaTor.Objets.References
Imports Lordaren.Core.Entities
Imports Lordaren.Facturation.Editions
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' Kinds of invoice (Facture.TypeFacture).
    ''' </summary>
    Public NotInheritable Class CSTTypeFacture

        ''' <summary>
        ''' Private, so the class only holds the constants.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' EstFacture compares TypeFacture with this value, EstPrelevement with Prelevement.
        ''' </summary>
        Public Const Facture As String = "F"
        Public Const Prelevement As String = "P"
        Public Const Recu As String = "R"

    End Class

    ''' <summary>
    ''' An amount before tax, its tax and the total; amounts add up.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Montant

        ''' <summary>
        ''' Starts at zero HT and zero Tva; CvoTotal builds its sum from this.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ht As Decimal, tva As Decimal)
            _HT = ht
            _Tva = tva
        End Sub

        Public ReadOnly Property HT As Decimal
        Public ReadOnly Property Tva As Decimal

        ''' <summary>
        ''' Changes this instance in place by writing the backing fields, though HT and Tva are
        ''' read-only to callers; a Nothing argument raises ArgumentNullException.
        ''' </summary>
        Public Sub Add(montant As Montant)
            ArgumentNullException.ThrowIfNull(montant)
            _HT += montant.HT
            _Tva += montant.Tva
        End Sub

        ''' <summary>
        ''' Computed at each read with no rounding: HT 100.00 and Tva 20.00 give 120.00.
        ''' </summary>
        Public ReadOnly Property Ttc As Decimal
            Get
                Return HT + Tva
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A line of an invoice (table FACTURE_ARTICLE) with the tariff it was billed at; the unit
    ''' price is the gross one less the invoice's discount.
    ''' </summary>
    <Serializable>
    Public Class Article

        ''' <summary>
        ''' tauxRemise is a fraction, taken as 1 minus the rate. The row must carry the
        ''' FACTURE_ARTICLE columns plus the tariff columns Libelle, MontantUnitHT, CodeTva,
        ''' TauxTva, IdSecteurTva and RefTypeSpecial.
        ''' </summary>
        Friend Sub New(row As DataRow, tauxRemise As Decimal)
            NombreElement = row.GetDecimal("NombreElement")
            Observations = row.GetString("Observations")
            MontantUnitBrutHT = row.GetDecimal("MontantUnitBrutHT")
            ' A gross unit price of 12.50 with a rate of 0.1 gives 12.50 × 0.9 = 11.25. Math.Round
            ' keeps 3 decimals here and rounds a midpoint to even, so the unit price stays finer
            ' than the 2-decimal amounts of Net.
            MontantUnitTotalHT = Math.Round(MontantUnitBrutHT * (1D - tauxRemise), 3)
            CodeTarifArticle = row.GetInteger("IdTarifArticle")
            TarifArticleLibelle = row.GetString("Libelle")
            TarifArticleMontantUnitHT = row.GetDecimal("MontantUnitHT")
            TarifArticleCodeTva = row.GetString("CodeTva")
            TarifArticleCodeIdSecteurTva = row.GetInteger("IdSecteurTva")
            TarifArticleRefTypeSpecial = row.GetString("RefTypeSpecial")
            TauxTva = row.GetDecimal("TauxTva")
        End Sub

        Public ReadOnly Property NombreElement As Decimal
        Public ReadOnly Property CodeTarifArticle As Integer
        Public ReadOnly Property Observations As String
        Public ReadOnly Property MontantUnitBrutHT As Decimal
        Public ReadOnly Property MontantUnitTotalHT As Decimal
        Public ReadOnly Property TarifArticleLibelle As String
        Public ReadOnly Property TarifArticleMontantUnitHT As Decimal
        Public ReadOnly Property TarifArticleCodeTva As String
        Public ReadOnly Property TarifArticleCodeIdSecteurTva As Integer
        Public ReadOnly Property TarifArticleRefTypeSpecial As String
        Public ReadOnly Property TauxTva As Decimal

        Public ReadOnly Property NombreElementAvecDecimales As Boolean
            Get
                ' True when the count has a fractional part: 2.5 gives True, 3.0 gives False.
                Return NombreElement <> Math.Truncate(NombreElement)
            End Get
        End Property

        ''' <summary>
        ''' A new Montant is built at each read. HT is rounded to 2 decimals first and the tax is
        ''' taken from that rounded HT, TauxTva being a fraction: 3 × 11.25 = 33.75, and at 0.2 the
        ''' tax is 6.75.
        ''' </summary>
        Public ReadOnly Property Net As Montant
            Get
                Dim ht As Decimal = Math.Round(NombreElement * MontantUnitTotalHT, 2)
                Return New Montant(ht, Math.Round(ht * TauxTva, 2))
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A line of a levy (table COTISATION_ARTICLE): optional lines and the lines chosen are marked.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CotisationArticle
        Inherits Article

        ''' <summary>
        ''' Levy lines pass a zero discount, so MontantUnitTotalHT is the gross unit price rounded
        ''' to 3 decimals. The row needs the Selectionne and Facultatif columns besides the base
        ''' ones.
        ''' </summary>
        Friend Sub New(row As DataRow)
            MyBase.New(row, 0D)
            Selectionne = row.GetBoolean("Selectionne")
            Facultatif = row.GetBoolean("Facultatif")
        End Sub

        Public ReadOnly Property Selectionne As Boolean
        Public ReadOnly Property Facultatif As Boolean

    End Class

    <Serializable>
    Public NotInheritable Class ArticleCollection
        Inherits Collection(Of Article)

        Public Function NombreElementsContainsDecimales() As Boolean
            ' False for an empty collection.
            Return Me.Any(Function(a) a.NombreElementAvecDecimales)
        End Function

    End Class

    ''' <summary>
    ''' The totals of one VAT code; groups sort by code.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class GroupeTva
        Implements IComparable(Of GroupeTva)

        ''' <summary>
        ''' In the shown code a group is created by GroupeTvaDictionary.AddArticle, from the first
        ''' article of a VAT sector.
        ''' </summary>
        Friend Sub New(codeTva As String, tauxTva As Decimal)
            Me.CodeTva = codeTva
            Me.TauxTva = tauxTva
        End Sub

        Public ReadOnly Property CodeTva As String
        Public ReadOnly Property TauxTva As Decimal
        ''' <summary>
        ''' TotalHT and TotalTva are accumulated by AddArticle.
        ''' </summary>
        Public Property TotalHT As Decimal
        Public Property TotalTva As Decimal

        Public Function CompareTo(other As GroupeTva) As Integer Implements IComparable(Of GroupeTva).CompareTo
            ' Ordinal comparison of the code, so "10" sorts before "2" and capitals before lower
            ' case.
            Return String.CompareOrdinal(CodeTva, other.CodeTva)
        End Function

    End Class

    ''' <summary>
    ''' The VAT groups of articles, keyed by the VAT sector of their tariff.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class GroupeTvaDictionary
        Inherits Dictionary(Of Integer, GroupeTva)

        ''' <summary>
        ''' Groups are keyed by the sector id, not by the code: the first article of a sector fixes
        ''' the group's CodeTva and TauxTva, and later articles of that sector add to it whatever
        ''' their code. Totals add the rounded amounts of each line, so the group tax can differ
        ''' from the tax of the group HT: two lines of 0.03 at 0.2 each give a tax of 0.01, 0.02 in
        ''' all, while 0.06 × 0.2 rounds to 0.01.
        ''' </summary>
        Public Sub AddArticle(article As Article)
            ArgumentNullException.ThrowIfNull(article)
            Dim groupe As GroupeTva = Nothing
            If Not TryGetValue(article.TarifArticleCodeIdSecteurTva, groupe) Then
                groupe = New GroupeTva(article.TarifArticleCodeTva, article.TauxTva)
                Add(article.TarifArticleCodeIdSecteurTva, groupe)
            End If
            ' Net builds a new Montant on each read; both reads give the same values.
            groupe.TotalHT += article.Net.HT
            groupe.TotalTva += article.Net.Tva
        End Sub

    End Class

    <Serializable>
    Public NotInheritable Class Paiement

        ''' <summary>
        ''' LibelleTypePaiement is taken from the TypePaiement column of the PAIEMENT row.
        ''' </summary>
        Friend Sub New(row As DataRow)
            DatePaiement = row.GetDateOnly("DatePaiement")
            LibelleTypePaiement = row.GetString("TypePaiement")
            Montant = row.GetDecimal("Montant")
        End Sub

        Public ReadOnly Property DatePaiement As DateOnly
        Public ReadOnly Property LibelleTypePaiement As String
        Public ReadOnly Property Montant As Decimal

    End Class

    ''' <summary>
    ''' The payments of an invoice; a position past the last payment reads as Nothing.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class PaiementCollection
        Inherits Collection(Of Paiement)

        ''' <summary>
        ''' Reading past Count gives Nothing instead of an exception, but a negative index still
        ''' goes to the base indexer. This property shadows the base one, so it applies only when
        ''' the collection is used through a PaiementCollection reference.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(index As Integer) As Paiement
            Get
                Return If(index < Count, MyBase.Item(index), Nothing)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A billing request: the run that validated the invoices and the day they are debited.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class DemandeFacturation

        Private Sub New(row As DataRow)
            NumeroDemande = row.GetInteger("NumeroDemande")
            ' NumeroDemande 42 gives "DF 000042".
            LibelleNumeroDemandeComplet = $"DF {NumeroDemande:000000}"
            DateValidation = row.GetDateOnly("DateValidation")
            DateReglement = row.GetDateOnly("DateReglement")
        End Sub

        Public ReadOnly Property NumeroDemande As Integer
        Public ReadOnly Property LibelleNumeroDemandeComplet As String
        Public ReadOnly Property DateValidation As DateOnly
        Public ReadOnly Property DateReglement As DateOnly

        ''' <summary>
        ''' Returns Nothing when LireLigne finds no row for the id.
        ''' </summary>
        Friend Shared Function Load(idDemande As Integer) As DemandeFacturation
            Dim row As DataRow = LireLigne("SELECT * FROM DEMANDE_FACTURATION WHERE IdDemande = @Id", New SqlParameter("@Id", idDemande))
            Return If(row Is Nothing, Nothing, New DemandeFacturation(row))
        End Function

    End Class

    ''' <summary>
    ''' An invoice (table FACTURE) with its own postal block, lines, payments and edition history.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Facture
        Implements GallaTor.Domain.Entities.IAdresse

        ''' <summary>
        ''' A zero _IdCommande or _IdAdhesion means none: Commande and AdhesionPrelevement then
        ''' return Nothing without a query.
        ''' </summary>
        Private ReadOnly _IdCommande As Integer
        Private ReadOnly _IdDemande As Integer
        Private ReadOnly _IdAdhesion As Integer
        Private ReadOnly _IdPrestation As Integer
        Private ReadOnly _NumeroOrdre As Integer
        ''' <summary>
        ''' Zero means the invoice has no title; see HasTitre.
        ''' </summary>
        Private ReadOnly _NumeroTitre As Integer
        Private ReadOnly _MoisCL As String
        ''' <summary>
        ''' _Net and _GroupesTva are set by RecalculTotaux and read by Net and GroupesTva.
        ''' </summary>
        Private _Net As Montant
        Private _GroupesTva As GroupeTvaDictionary

        ''' <summary>
        ''' Reads the invoice row, then runs two more queries, one for the articles and one for the
        ''' payments, and ends with RecalculTotaux so that Net and GroupesTva are set before the
        ''' constructor returns.
        ''' </summary>
        Private Sub New(row As DataRow)
            IdFacture = row.GetInteger("IdFacture")
            _IdCommande = row.GetInteger("IdCommande")
            _IdDemande = row.GetInteger("IdDemande")
            _IdAdhesion = row.GetInteger("IdAdhesion")
            _IdPrestation = row.GetInteger("IdPrestation")
            _NumeroOrdre = row.GetInteger("NumeroOrdre")
            _NumeroTitre = row.GetInteger("NumeroTitre")
            AnneeTitre = row.GetInteger("AnneeTitre")
            DateLimitePaiement = row.GetDateOnly("DateLimitePaiement")
            DateMiseFacturation = row.GetDateOnly("DateMiseFacturation")
            CodePostal = row.GetString("CodePostal")
            Commune = row.GetString("Commune")
            _MoisCL = row.GetString("MoisCL")
            Annee = New Annee(row.GetInteger("Annee"))
            NumeroTiers = New IdentifiantTiers(row.GetString("Numero"), CType(row.GetInteger("TypeTiers"), TypeTiersEnum))
            CodeOrganisme = row.GetString("CodeOrganisme")
            TypeFacture = row.GetString("TypeFacture")
            DateCreation = row.GetDateOnly("DateCreation")
            Destinataire1 = row.GetString("Destinataire1")
            AdresseSeuleFormatted = row.GetString("AdresseSeule")
            ' Trim drops the joining space when a part is empty: an empty postal code and a
            ' commune "X" give "X".
            CodePostalCommune = $"{row.GetString("CodePostal")} {row.GetString("Commune")}".Trim()
            ' Must be set before the article loop, which passes it to each Article.
            TauxRemiseFacture = row.GetDecimal("TauxRemiseFacture")
            SecteurCL = row.GetString("SecteurCL")
            ' Articles come in fa.Ligne order; the inner join to V_TARIF_ARTICLE supplies the
            ' tariff columns Article reads, so a line with no matching tariff row is left out.
            For Each article As DataRow In Lire("SELECT fa.*, t.Libelle, t.MontantUnitHT, t.CodeTva, t.TauxTva, t.IdSecteurTva, t.RefTypeSpecial FROM FACTURE_ARTICLE fa JOIN V_TARIF_ARTICLE t ON t.IdTarifArticle = fa.IdTarifArticle WHERE fa.IdFacture = @Id ORDER BY fa.Ligne",
                                                New SqlParameter("@Id", IdFacture)).Rows
                Articles.Add(New Article(article, TauxRemiseFacture))
            Next
            ' Payments come in date order, which is the order of the PaiementCollection positions.
            For Each paiement As DataRow In Lire("SELECT * FROM PAIEMENT WHERE IdFacture = @Id ORDER BY DatePaiement", New SqlParameter("@Id", IdFacture)).Rows
                Paiements.Add(New Paiement(paiement))
            Next
            ' Totals reflect Articles at this point; if the collection is changed later, Net and
            ' GroupesTva stay as they were until RecalculTotaux is called again.
            RecalculTotaux()
        End Sub

        Public Shared Function Load(idFacture As Integer) As Facture
            Dim row As DataRow = LireLigne("SELECT * FROM FACTURE WHERE IdFacture = @Id", New SqlParameter("@Id", idFacture))
            ' Nothing when no invoice has this id.
            Return If(row Is Nothing, Nothing, New Facture(row))
        End Function

        ''' <summary>
        ''' The invoice of an order, or Nothing while it is not billed.
        ''' </summary>
        Public Shared Function LoadParCommande(idCommande As Integer) As Facture
            Dim row As DataRow = LireLigne("SELECT * FROM FACTURE WHERE IdCommande = @Id", New SqlParameter("@Id", idCommande))
            Return If(row Is Nothing, Nothing, New Facture(row))
        End Function

        Public ReadOnly Property IdFacture As Integer
        Public ReadOnly Property Annee As Annee
        Public ReadOnly Property NumeroTiers As IdentifiantTiers
        Public ReadOnly Property CodeOrganisme As String
        Public ReadOnly Property TypeFacture As String
        Public ReadOnly Property DateCreation As DateOnly
        Public ReadOnly Property Destinataire1 As String Implements GallaTor.Domain.Entities.IAdresse.Destinataire1
        Public ReadOnly Property AdresseSeuleFormatted As String Implements GallaTor.Domain.Entities.IAdresse.AdresseSeuleFormatted
        Public ReadOnly Property CodePostalCommune As String Implements GallaTor.Domain.Entities.IAdresse.CodePostalCommune
        Public ReadOnly Property TauxRemiseFacture As Decimal
        Public ReadOnly Property SecteurCL As String
        Public ReadOnly Property AnneeTitre As Integer
        Public ReadOnly Property DateLimitePaiement As DateOnly
        Public ReadOnly Property DateMiseFacturation As DateOnly
        Public ReadOnly Property CodePostal As String
        Public ReadOnly Property Commune As String
        ''' <summary>
        ''' Both collections are created with the instance and filled by the constructor.
        ''' </summary>
        Public ReadOnly Property Articles As New ArticleCollection
        Public ReadOnly Property Paiements As New PaiementCollection

        Public ReadOnly Property EstFacture As Boolean
            Get
                Return TypeFacture = CSTTypeFacture.Facture
            End Get
        End Property

        Public ReadOnly Property EstPrelevement As Boolean
            Get
                Return TypeFacture = CSTTypeFacture.Prelevement
            End Get
        End Property

        Public ReadOnly Property HasTitre As Boolean
            Get
                ' Zero means no title, and LibelleNumeroTitreComplet is then empty.
                Return _NumeroTitre <> 0
            End Get
        End Property

        Public ReadOnly Property LibelleNumeroOrdre As String
            Get
                ' Six digits with leading zeros: 1234 gives "001234".
                Return _NumeroOrdre.ToString("000000", Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Public ReadOnly Property LibelleNumeroOrdreComplet As String
            Get
                ' The year part uses Annee's own text form; with order number 1234 the last part
                ' is "001234".
                Return $"{CodeOrganisme}/{Annee}/{LibelleNumeroOrdre}"
            End Get
        End Property

        Public ReadOnly Property LibelleNumeroTitreComplet As String
            Get
                ' A title number of 57 gives "T000057" after the title year.
                Return If(HasTitre, $"{AnneeTitre}/T{_NumeroTitre:000000}", String.Empty)
            End Get
        End Property

        ''' <summary>
        ''' The campaign of the levy the invoice bills, else the invoice's year.
        ''' </summary>
        Public ReadOnly Property Campagne As Annee
            Get
                ' ComplementCotisation queries at each read, so the result is kept in a local and
                ' loaded once here.
                Dim cotisation As Cotisation = ComplementCotisation
                Return If(cotisation Is Nothing, Annee, cotisation.TypeCotisation.Campagne)
            End Get
        End Property

        Public ReadOnly Property HasComplementCotisation As Boolean
            Get
                ' Each read loads the levy again.
                Return ComplementCotisation IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Whether the invoice carries CVO articles (tariffs of special type CVOV).
        ''' </summary>
        Public ReadOnly Property HasCvo As Boolean
            Get
                ' Exact, case-sensitive comparison with "CVOV".
                Return Articles.Any(Function(a) a.TarifArticleRefTypeSpecial = "CVOV")
            End Get
        End Property

        Public ReadOnly Property CvoTotal As Montant
            Get
                ' Starts at zero, so an invoice with no CVO articles gives 0 HT and 0 Tva.
                Dim total As New Montant
                For Each article As Article In Articles.Where(Function(a) a.TarifArticleRefTypeSpecial = "CVOV")
                    total.Add(article.Net)
                Next
                Return total
            End Get
        End Property

        ''' <summary>
        ''' Whether the CVO debt of the invoice's levy was transferred to the A.T.M.
        ''' </summary>
        Public ReadOnly Property HasCvoRetiree As Boolean
            Get
                ' The null-conditional gives Nothing when there is no levy, so the result is then
                ' False.
                Return ComplementCotisation?.CotisationTransfertAtm IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The milk-recording month billed ("2015-03"), empty when the invoice has none.
        ''' </summary>
        Public ReadOnly Property LibelleAnneeMoisCL As String
            Get
                ' Both an empty value and "00" mean no month; a month "03" gives the year text
                ' followed by "-03".
                Return If(String.IsNullOrEmpty(_MoisCL) OrElse _MoisCL = "00", String.Empty, $"{Annee}-{_MoisCL}")
            End Get
        End Property

        ''' <summary>
        ''' The tiers the invoice was made for, as it was on the day it was made.
        ''' </summary>
        Public ReadOnly Property Tiers As Tiers
            Get
                ' Loaded again at each read.
                Return ChargerTiers(NumeroTiers, DateCreation)
            End Get
        End Property

        Public ReadOnly Property Prestation As Prestation
            Get
                ' Each read queries again; CodeCategoriePrestation gives Nothing when this returns
                ' Nothing.
                Return Prestation.Load(_IdPrestation)
            End Get
        End Property

        Public ReadOnly Property CodeCategoriePrestation As String
            Get
                Return Prestation?.CodeCategorie
            End Get
        End Property

        Public ReadOnly Property Commande As Commande
            Get
                Return If(_IdCommande = 0, Nothing, Commande.Load(_IdCommande))
            End Get
        End Property

        Public ReadOnly Property DemandeFacturation As DemandeFacturation
            Get
                ' No zero check here; DemandeFacturation.Load gives Nothing when no request has
                ' the id.
                Return DemandeFacturation.Load(_IdDemande)
            End Get
        End Property

        Public ReadOnly Property AdhesionPrelevement As AdhesionPrelAuto
            Get
                Return If(_IdAdhesion = 0, Nothing, AdhesionPrelAuto.Load(_IdAdhesion))
            End Get
        End Property

        Public ReadOnly Property ComplementCotisation As Cotisation
            Get
                ' The levy is looked up by the invoice id, and every read queries again.
                Return Cotisation.Load(IdFacture)
            End Get
        End Property

        Public ReadOnly Property Net As Montant
            Get
                ' The value from the last RecalculTotaux call.
                Return _Net
            End Get
        End Property

        ''' <summary>
        ''' What is left to pay once the payments are deducted.
        ''' </summary>
        Public ReadOnly Property RestePayer As Decimal
            Get
                ' The total with tax less the sum of payments, with no payments summing to 0:
                ' 120.00 with payments of 50.00 and 30.00 gives 40.00. The result is negative when
                ' more was paid than billed.
                Return Net.Ttc - Paiements.Sum(Function(p) p.Montant)
            End Get
        End Property

        Public ReadOnly Property GroupesTva As GroupeTvaDictionary
            Get
                Return _GroupesTva
            End Get
        End Property

        ''' <summary>
        ''' Totals and VAT groups from the articles.
        ''' </summary>
        Public Sub RecalculTotaux()
            ' A fresh dictionary on each call, so calling again never counts an article twice.
            _GroupesTva = New GroupeTvaDictionary
            For Each article As Article In Articles
                _GroupesTva.AddArticle(article)
            Next
            ' Net is the sum of the group totals, that is of the rounded amounts of each line.
            _Net = New Montant(_GroupesTva.Values.Sum(Function(g) g.TotalHT), _GroupesTva.Values.Sum(Function(g) g.TotalTva))
        End Sub

        Public ReadOnly Property EditionRecu As EditHistoFact
            Get
                ' Each edition property calls EditHistoFact.Charger on every read with its
                ' document type.
                Return EditHistoFact.Charger(Me, TypeDocEdit.Recu)
            End Get
        End Property

        Public ReadOnly Property EditionAppelCotisation As EditHistoFact
            Get
                Return EditHistoFact.Charger(Me, TypeDocEdit.AppelCotisation)
            End Get
        End Property

        Public ReadOnly Property EditionLettreAnomalie As EditHistoFact
            Get
                ' The anomaly letter is looked up under TypeDocEdit.LettreRenvoiCheque.
                Return EditHistoFact.Charger(Me, TypeDocEdit.LettreRenvoiCheque)
            End Get
        End Property

        Public ReadOnly Property EditionLettreAbandonCvo As EditHistoFact
            Get
                Return EditHistoFact.Charger(Me, TypeDocEdit.LettreInfo_AbandonCvo)
            End Get
        End Property

        Public ReadOnly Property HasEditionLettreAbandonCvo As Boolean
            Get
                ' Loads the edition history to test it.
                Return EditionLettreAbandonCvo IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property HasEditionCopieTitre As Boolean
            Get
                Return EditHistoFact.Charger(Me, TypeDocEdit.DetailTitre) IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property EditionAvisPrelevement As EditHistoFact
            Get
                Return EditHistoFact.Charger(Me, TypeDocEdit.AvisPrelevement)
            End Get
        End Property

        Public ReadOnly Property DateEditionRecu As Date
            Get
                Dim histo As EditHistoFact = EditionRecu
                ' In this If, Nothing becomes the default Date value, so an absent edition reads
                ' as that default value, not as a null.
                Return If(histo Is Nothing, Nothing, histo.SuiviInitial.DateHeureEdition)
            End Get
        End Property

        Public ReadOnly Property DateEditionAvisPrelevement As Date
            Get
                Dim histo As EditHistoFact = EditionAvisPrelevement
                ' As for DateEditionRecu, with no notice the result is the default Date value.
                Return If(histo Is Nothing, Nothing, histo.SuiviInitial.DateHeureEdition)
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim autre As Facture = TryCast(obj, Facture)
            ' Equality uses the id alone, so two loads of the same invoice are equal.
            Return autre IsNot Nothing AndAlso autre.IdFacture = IdFacture
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Uses the id, as Equals does, so equal invoices have equal hash codes.
            Return IdFacture
        End Function

        Public Overrides Function ToString() As String
            Return $"facture {IdFacture}"
        End Function

    End Class

End Namespace
