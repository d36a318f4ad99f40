Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.UIWorkers
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' The species a levy is for: ValRef "BO" (bovine) or "OC" (sheep and goats).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Espece

        ''' <summary>
        ''' The code is stored as given; nothing checks it against the known species codes.
        ''' </summary>
        Public Sub New(valRef As String)
            Me.ValRef = valRef
        End Sub

        Public ReadOnly Property ValRef As String

    End Class

    ''' <summary>
    ''' A kind of annual levy for a campaign (table TYPE_COTISATION).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class TypeCotisation

        Private Sub New(row As DataRow)
            IdTypeCotisation = row.GetInteger("IdTypeCotisation")
            Campagne = New Annee(row.GetInteger("Campagne"))
            CodeEspece = row.GetString("CodeEspece")
            ' Espece is built from CodeEspece, so both always carry the same code.
            Espece = New Espece(CodeEspece)
            CodeSousTypeCotisation = row.GetString("CodeSousTypeCotisation")
            AvecArticleFacultatif = row.GetBoolean("AvecArticleFacultatif")
            NombreBovinsArrondi = row.GetBoolean("NombreBovinsArrondi")
            FranchiseRemboursementN98 = row.GetInteger("FranchiseRemboursementN98")
            TauxMinRemiseNotifElectronique = row.GetDecimal("TauxMinRemiseNotifElectronique")
            UtiliserDateMiseFacturation = row.GetBoolean("UtiliserDateMiseFacturation")
        End Sub

        Public ReadOnly Property IdTypeCotisation As Integer
        Public ReadOnly Property Campagne As Annee
        Public ReadOnly Property CodeEspece As String
        Public ReadOnly Property Espece As Espece
        Public ReadOnly Property CodeSousTypeCotisation As String
        Public ReadOnly Property AvecArticleFacultatif As Boolean
        Public ReadOnly Property NombreBovinsArrondi As Boolean
        Public ReadOnly Property FranchiseRemboursementN98 As Integer

        ''' <summary>
        ''' Whether the calls of the levy are dated on the invoices' billing date.
        ''' </summary>
        Public ReadOnly Property UtiliserDateMiseFacturation As Boolean

        ''' <summary>
        ''' The share of electronic notifications, in percent, from which a discount is granted.
        ''' </summary>
        Public ReadOnly Property TauxMinRemiseNotifElectronique As Decimal

        ''' <summary>
        ''' Returns Nothing when no levy type has that id.
        ''' </summary>
        Public Shared Function Load(idTypeCotisation As Integer) As TypeCotisation
            Dim row As DataRow = LireLigne("SELECT * FROM TYPE_COTISATION WHERE IdTypeCotisation = @Id", New SqlParameter("@Id", idTypeCotisation))
            Return If(row Is Nothing, Nothing, New TypeCotisation(row))
        End Function

    End Class

    ''' <summary>
    ''' The levy details of an invoice (table COTISATION, one row per levy invoice).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Cotisation

        ''' <summary>
        ''' These three fields keep raw ids and the raw sequence. TypeCotisation, Facture and
        ''' CotisationTransfertAtm load their objects again on every read instead of keeping them.
        ''' </summary>
        Private ReadOnly _IdTypeCotisation As Integer
        Private ReadOnly _IdFactureTransfertAtm As Integer
        Private ReadOnly _SequenceCodeBarre As String

        ''' <summary>
        ''' Reads the COTISATION row, then every line of the levy joined with its tariff (label,
        ''' unit price, VAT), with one query for the lines.
        ''' </summary>
        Private Sub New(row As DataRow)
            IdFacture = row.GetInteger("IdFacture")
            _IdTypeCotisation = row.GetInteger("IdTypeCotisation")
            _IdFactureTransfertAtm = row.GetInteger("IdFactureTransfertAtm")
            CodeModeSelection = row.GetString("CodeModeSelection")
            NombreBovins = row.GetDecimal("NombreBovins")
            AvecNombreBovins = row.GetBoolean("AvecNombreBovins")
            AvecForfaitBovins = row.GetBoolean("AvecForfaitBovins")
            AvecRemboursementN98 = row.GetBoolean("AvecRemboursementN98")
            NombreRemboursementN98 = row.GetInteger("NombreRemboursementN98")
            NombreTotalN98 = row.GetInteger("NombreTotalN98")
            AdherantNotificationElectronique = row.GetBoolean("AdherantNotificationElectronique")
            AvecRemiseNotifElectronique = row.GetBoolean("AvecRemiseNotifElectronique")
            NombreMouvementElectronique = row.GetInteger("NombreMouvementElectronique")
            NombreMouvementPapier = row.GetInteger("NombreMouvementPapier")
            NombreMouvementIgnore = row.GetInteger("NombreMouvementIgnore")
            AvecFactBouclesN10 = row.GetBoolean("AvecFactBouclesN10")
            AvecFactBouclesR2Elec = row.GetBoolean("AvecFactBouclesR2Elec")
            NombreBouclesN10 = row.GetInteger("NombreBouclesN10")
            NombreBouclesR2Elec = row.GetInteger("NombreBouclesR2Elec")
            DateEditionLivreBovin = row.GetDateOnly("DateEditionLivreBovin")
            AvecForfaitCvoOC = row.GetBoolean("AvecForfaitCvoOC")
            ' A NULL census year gives Nothing rather than an Annee.
            AnneeRecensementOC = If(IsDBNull(row("AnneeRecensementOC")), Nothing, New Annee(row.GetInteger("AnneeRecensementOC")))
            NombreDocumentCirculationOC = row.GetInteger("NombreDocumentCirculationOC")
            OvinsLaitReproducteurs = row.GetInteger("OvinsLaitReproducteurs")
            OvinsViandeReproducteurs = row.GetInteger("OvinsViandeReproducteurs")
            OvinsEngraissesAnneePassee = row.GetInteger("OvinsEngraissesAnneePassee")
            CaprinsLaitReproducteurs = row.GetInteger("CaprinsLaitReproducteurs")
            CaprinsViandeReproducteurs = row.GetInteger("CaprinsViandeReproducteurs")
            CaprinsEngraissesAnneePassee = row.GetInteger("CaprinsEngraissesAnneePassee")
            UbeOvinsReproducteurs = row.GetDecimal("UbeOvinsReproducteurs")
            UbeOvinsEngraissement = row.GetDecimal("UbeOvinsEngraissement")
            UbeCaprinsReproducteurs = row.GetDecimal("UbeCaprinsReproducteurs")
            UbeCaprinsEngraissement = row.GetDecimal("UbeCaprinsEngraissement")
            _SequenceCodeBarre = row.GetString("SequenceCodeBarre")
            For Each article As DataRow In Lire("SELECT ca.*, t.Libelle, t.MontantUnitHT, t.CodeTva, t.TauxTva, t.IdSecteurTva, t.RefTypeSpecial FROM COTISATION_ARTICLE ca JOIN V_TARIF_ARTICLE t ON t.IdTarifArticle = ca.IdTarifArticle WHERE ca.IdFacture = @Id",
                                                New SqlParameter("@Id", IdFacture)).Rows
                ' Lines are keyed by CodeArticle. Dictionary.Add throws if two lines of the levy
                ' share a code.
                ArticlesTous.Add(article.GetString("CodeArticle"), New CotisationArticle(article))
            Next
        End Sub

        ''' <summary>
        ''' How the herd size was taken: "LB" herd register, "SQ" sequence of movements, "DTOC" sheep
        ''' and goat census.
        ''' </summary>
        Public ReadOnly Property CodeModeSelection As String
        Public ReadOnly Property NombreBovins As Decimal
        Public ReadOnly Property AvecNombreBovins As Boolean
        Public ReadOnly Property AvecForfaitBovins As Boolean
        Public ReadOnly Property AvecRemboursementN98 As Boolean
        Public ReadOnly Property NombreRemboursementN98 As Integer
        Public ReadOnly Property NombreTotalN98 As Integer
        Public ReadOnly Property AdherantNotificationElectronique As Boolean
        Public ReadOnly Property AvecRemiseNotifElectronique As Boolean
        Public ReadOnly Property NombreMouvementElectronique As Integer
        Public ReadOnly Property NombreMouvementPapier As Integer
        Public ReadOnly Property NombreMouvementIgnore As Integer
        Public ReadOnly Property AvecFactBouclesN10 As Boolean
        Public ReadOnly Property AvecFactBouclesR2Elec As Boolean
        Public ReadOnly Property NombreBouclesN10 As Integer
        Public ReadOnly Property NombreBouclesR2Elec As Integer
        Public ReadOnly Property DateEditionLivreBovin As DateOnly
        Public ReadOnly Property AvecForfaitCvoOC As Boolean
        Public ReadOnly Property AnneeRecensementOC As Annee
        Public ReadOnly Property NombreDocumentCirculationOC As Integer
        Public ReadOnly Property OvinsLaitReproducteurs As Integer
        Public ReadOnly Property OvinsViandeReproducteurs As Integer
        Public ReadOnly Property OvinsEngraissesAnneePassee As Integer
        Public ReadOnly Property CaprinsLaitReproducteurs As Integer
        Public ReadOnly Property CaprinsViandeReproducteurs As Integer
        Public ReadOnly Property CaprinsEngraissesAnneePassee As Integer
        Public ReadOnly Property UbeOvinsReproducteurs As Decimal
        Public ReadOnly Property UbeOvinsEngraissement As Decimal
        Public ReadOnly Property UbeCaprinsReproducteurs As Decimal
        Public ReadOnly Property UbeCaprinsEngraissement As Decimal

        Public ReadOnly Property TotalOvinsReproducteurs As Integer
            Get
                ' Dairy and meat breeding sheep together; the fattened counts are not included.
                Return OvinsLaitReproducteurs + OvinsViandeReproducteurs
            End Get
        End Property

        Public ReadOnly Property TotalCaprinsReproducteurs As Integer
            Get
                Return CaprinsLaitReproducteurs + CaprinsViandeReproducteurs
            End Get
        End Property

        Public ReadOnly Property TotalReproducteurs As Integer
            Get
                ' All four breeding counts: for example 10 + 5 sheep and 3 + 2 goats give 20.
                Return TotalOvinsReproducteurs + TotalCaprinsReproducteurs
            End Get
        End Property

        Public ReadOnly Property UbeTotalOvins As Decimal
            Get
                ' Breeding and fattening livestock units together, for sheep; the next property
                ' does the same for goats.
                Return UbeOvinsReproducteurs + UbeOvinsEngraissement
            End Get
        End Property

        Public ReadOnly Property UbeTotalCaprins As Decimal
            Get
                Return UbeCaprinsReproducteurs + UbeCaprinsEngraissement
            End Get
        End Property

        ''' <summary>
        ''' The share of the herd's movements notified electronically, a fraction of the electronic
        ''' and paper ones (0 without any).
        ''' </summary>
        Public ReadOnly Property TauxMouvementElectronique As Decimal
            Get
                ' Ignored movements are not counted. With no electronic or paper movement the rate
                ' is 0, which also avoids dividing by zero. CDec makes the division a Decimal one:
                ' 3 electronic and 1 paper give 0.75.
                Dim total As Integer = NombreMouvementElectronique + NombreMouvementPapier
                Return If(total = 0, 0D, CDec(NombreMouvementElectronique) / total)
            End Get
        End Property

        Public ReadOnly Property LibelleTauxMouvementElectronique As String
            Get
                Return TauxMouvementElectronique.ToPourcentString(2)
            End Get
        End Property

        Public ReadOnly Property LibelleTauxMouvementPapier As String
            Get
                ' The paper share is the complement of the electronic share: 0.25 in the example
                ' above. With no movement it is 0 and not 1, so both shares show 0.
                Return If(NombreMouvementElectronique + NombreMouvementPapier = 0, 0D, 1D - TauxMouvementElectronique).ToPourcentString(2)
            End Get
        End Property

        ''' <summary>
        ''' The levy's sequence written for the "Code 128" barcode font (code set B): start
        ''' character, data, check character, stop character.
        ''' </summary>
        Public ReadOnly Property SequenceCodeBarrePourImpression As String
            Get
                ' Starts the text with the start character. The checksum starts at 104, the value
                ' of Code 128's start B.
                Dim sb As New Text.StringBuilder(ChrW(204))
                Dim somme As Integer = 104
                For i As Integer = 0 To _SequenceCodeBarre.Length - 1
                    ' Each data character's value is its code minus 32, weighted by its 1-based
                    ' position.
                    somme += (i + 1) * (AscW(_SequenceCodeBarre(i)) - 32)
                    sb.Append(_SequenceCodeBarre(i))
                Next
                ' The check value is the sum mod 103. Values below 95 map back to code + 32, and
                ' the others to code + 100, to fit the font's characters.
                Dim controle As Integer = somme Mod 103
                ' For the sequence "12": 104 + 1×17 + 2×18 = 157, and 157 mod 103 = 54, giving
                ' character 86 ("V"). The result is ChrW(204) & "12" & "V" & ChrW(206).
                Return sb.Append(ChrW(If(controle < 95, controle + 32, controle + 100))).Append(ChrW(206)).ToString()
            End Get
        End Property

        ''' <summary>
        ''' The days left to pay after a reminder of that rank (table DELAI_PAIEMENT_RAPPEL, 0
        ''' when the rank has none).
        ''' </summary>
        Public Shared Function DonneDelaiPaiementRappel(rang As Byte) As Integer
            ' The rank is passed as an Integer parameter. When no row has that rank, the result is
            ' 0 days.
            Dim row As DataRow = LireLigne("SELECT NombreJours FROM DELAI_PAIEMENT_RAPPEL WHERE Rang = @Rang", New SqlParameter("@Rang", CInt(rang)))
            Return If(row Is Nothing, 0, row.GetInteger("NombreJours"))
        End Function

        Public ReadOnly Property NumeroTiers As IdentifiantTiers
            Get
                ' This and the other properties delegating to Facture (Tiers, CodeOrganisme,
                ' Annee, TypeFacture, Prestation) go through the Facture property, which calls
                ' Facture.Load every time; keep the Facture in a variable when reading several of
                ' them.
                Return Facture.NumeroTiers
            End Get
        End Property

        Public ReadOnly Property Tiers As Tiers
            Get
                Return Facture.Tiers
            End Get
        End Property

        Public ReadOnly Property CodeOrganisme As String
            Get
                Return Facture.CodeOrganisme
            End Get
        End Property

        Public ReadOnly Property Campagne As Annee
            Get
                ' TypeCotisation runs TypeCotisation.Load, one query per read, and so does
                ' CodeEspece below.
                Return TypeCotisation.Campagne
            End Get
        End Property

        Public ReadOnly Property CodeEspece As String
            Get
                Return TypeCotisation.CodeEspece
            End Get
        End Property

        ''' <summary>
        ''' Every line of the levy, optional ones included, by article code.
        ''' </summary>
        Public ReadOnly Property ArticlesTous As New Dictionary(Of String, CotisationArticle)

        ''' <summary>
        ''' The levy the CVO debt of this one was transferred to, or Nothing.
        ''' </summary>
        Public ReadOnly Property CotisationTransfertAtm As Cotisation
            Get
                ' An id of 0 means no transfer. Otherwise the target levy is loaded fresh, with
                ' its lines, on every read.
                Return If(_IdFactureTransfertAtm = 0, Nothing, Load(_IdFactureTransfertAtm))
            End Get
        End Property

        ''' <summary>
        ''' Accumulates the Net amount of each given line into one Montant, from which the callers
        ''' take HT, VAT or TTC.
        ''' </summary>
        Private Function Total(articles As IEnumerable(Of CotisationArticle)) As Montant
            Dim somme As New Montant
            For Each article As CotisationArticle In articles
                somme.Add(article.Net)
            Next
            Return somme
        End Function

        ''' <summary>
        ''' The total of the lines chosen.
        ''' </summary>
        Public ReadOnly Property TotalHT As Decimal
            Get
                ' Only selected lines count. Each total property filters and sums the lines again
                ' on every read.
                Return Total(ArticlesTous.Values.Where(Function(a) a.Selectionne)).HT
            End Get
        End Property

        Public ReadOnly Property TotalTva As Decimal
            Get
                Return Total(ArticlesTous.Values.Where(Function(a) a.Selectionne)).Tva
            End Get
        End Property

        Public ReadOnly Property TotalTtc As Decimal
            Get
                Return Total(ArticlesTous.Values.Where(Function(a) a.Selectionne)).Ttc
            End Get
        End Property

        Public ReadOnly Property TotalTtcSansFacultatif As Decimal
            Get
                ' Filters on Facultatif alone, whether the line is selected or not;
                ' TotalTtcFacultatifSeul does the same for the optional lines. These two can
                ' therefore differ from TotalTtc when some lines are unselected.
                Return Total(ArticlesTous.Values.Where(Function(a) Not a.Facultatif)).Ttc
            End Get
        End Property

        Public ReadOnly Property TotalTtcFacultatifSeul As Decimal
            Get
                Return Total(ArticlesTous.Values.Where(Function(a) a.Facultatif)).Ttc
            End Get
        End Property

        ''' <summary>
        ''' The accounting entity the levy is paid to: its organisation's.
        ''' </summary>
        Public ReadOnly Property Comptabilite As Comptabilite
            Get
                ' Looked up again from the organisation code on each read, and that code itself
                ' loads the invoice.
                Return Comptabilite.GetComptabilite(CodeOrganisme)
            End Get
        End Property

        ''' <summary>
        ''' The levy of an invoice, or Nothing when the invoice is not a levy.
        ''' </summary>
        Public Shared Function Load(idFacture As Integer) As Cotisation
            ' Returns Nothing when the invoice has no COTISATION row.
            Dim row As DataRow = LireLigne("SELECT * FROM COTISATION WHERE IdFacture = @Id", New SqlParameter("@Id", idFacture))
            Return If(row Is Nothing, Nothing, New Cotisation(row))
        End Function

        Friend ReadOnly Property IdFacture As Integer

        Public ReadOnly Property Facture As Facture
            Get
                Return Facture.Load(IdFacture)
            End Get
        End Property

        Public ReadOnly Property TypeCotisation As TypeCotisation
            Get
                Return TypeCotisation.Load(_IdTypeCotisation)
            End Get
        End Property

        Public ReadOnly Property Annee As Annee
            Get
                Return Facture.Annee
            End Get
        End Property

        Public ReadOnly Property TypeFacture As String
            Get
                Return Facture.TypeFacture
            End Get
        End Property

        Public ReadOnly Property Prestation As Prestation
            Get
                Return Facture.Prestation
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim autre As Cotisation = TryCast(obj, Cotisation)
            ' Levies are equal when their invoice ids are equal, and GetHashCode returns that same
            ' id.
            Return autre IsNot Nothing AndAlso autre.IdFacture = IdFacture
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IdFacture
        End Function

        Public Overrides Function ToString() As String
            Return $"cotisation de la facture {IdFacture}"
        End Function

    End Class

    <Serializable>
    Public NotInheritable Class CotisationCollection
        Inherits List(Of Cotisation)

        ''' <summary>
        ''' Shortcut with all four membership categories included.
        ''' </summary>
        Public Shared Function LoadForEdition(maxRecords As Integer, codeModele As Integer, typeCotis As TypeCotisation, dept As Departement, mode As UIWorkers.ModeRechercheMasse) As CotisationCollection
            Return LoadForEdition(maxRecords, codeModele, typeCotis, dept, mode, True, True, True, True)
        End Function

        ''' <summary>
        ''' The levies of the type to edit for the model: not yet edited for it, or already edited,
        ''' as the mode says; of herds of the department (67 or 68, all otherwise) in the membership
        ''' categories asked for (C.L only, meat performance only, neither, both); the first ones
        ''' only when a maximum is given.
        ''' </summary>
        Public Shared Function LoadForEdition(maxRecords As Integer, codeModele As Integer, typeCotis As TypeCotisation, dept As Departement, mode As UIWorkers.ModeRechercheMasse,
                                              estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantHcp As Boolean, estAdherantCplv As Boolean) As CotisationCollection
            ' The campaign of typeCotis gives the @Debut and @Fin bounds passed to the query.
            ArgumentNullException.ThrowIfNull(typeCotis)
            Dim c As New CotisationCollection
            ' Its Jointures and Condition are spliced into the query text, built on the invoice's
            ' f.Numero.
            Dim categories = FiltreCategories("f.Numero")
            ' The EXISTS test compared with @Editees keeps the levies already edited for this
            ' model in mode Editees, and only those never edited for it in any other mode. GROUP
            ' BY keeps one row per invoice even when the joins repeat it. A maxRecords of 0 or
            ' less passes -1 as the limit.
            For Each row As DataRow In Lire("SELECT c.IdFacture FROM COTISATION c JOIN FACTURE f ON f.IdFacture = c.IdFacture" &
                categories.Jointures &
                " WHERE c.IdTypeCotisation = @IdTypeCotisation AND f.Numero LIKE @Departement" &
                " AND (EXISTS (SELECT 1 FROM EDIT_HISTO h WHERE h.TypeLien = 'Facture' AND h.IdLien = CAST(c.IdFacture AS TEXT) AND h.CodeModele = @CodeModele) = @Editees)" &
                categories.Condition &
                " GROUP BY c.IdFacture ORDER BY f.Numero, c.IdFacture LIMIT CASE WHEN @Max > 0 THEN @Max ELSE -1 END",
                New SqlParameter("@IdTypeCotisation", typeCotis.IdTypeCotisation), New SqlParameter("@CodeModele", codeModele),
                New SqlParameter("@Departement", MotifDepartement(dept)),
                New SqlParameter("@Editees", mode = UIWorkers.ModeRechercheMasse.Editees),
                New SqlParameter("@Debut", DateOnly.FromDateTime(typeCotis.Campagne.PremierJour)), New SqlParameter("@Fin", DateOnly.FromDateTime(typeCotis.Campagne.DernierJour)),
                New SqlParameter("@Hcp", estAdherantHcp), New SqlParameter("@Cpl", estAdherantCpl), New SqlParameter("@Cpv", estAdherantCpv), New SqlParameter("@Cplv", estAdherantCplv),
                New SqlParameter("@Max", maxRecords)).Rows
                ' Each id is loaded again through Cotisation.Load: two queries per levy (its row
                ' and its lines), kept in the herd number order of the query.
                c.Add(Cotisation.Load(row.GetInteger("IdFacture")))
            Next
            Return c
        End Function

    End Class

End Namespace
