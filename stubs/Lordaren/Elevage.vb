' Stand-in for the maker's Lordaren.Elevage.Objets library: herds, dairy units, milk-recording
' (CL) weighing contracts and visits, the yearly service cards and the herd complements, read
' from the InfoCentre tables of Sql/InfoCentre.sql.
Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Core.Entities
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Lordaren.Elevage.Objets.Arsoe

    Public Enum TypageProtocolePeseeCL
        Vide = 1
        Robot = 2
        RobotCapteur = 3
        simple_total = 4
        simple_SICT = 5
        Robot_SICT = 6
        Controle_laitier_robot_RSX = 7
    End Enum

    Public Enum TypageConseilCL
        Vide = 1
        SimagriJP = 2
        ValorMPM = 3
    End Enum

    ''' <summary>
    ''' A herd number; it carries the number of the holder active when it was read, which takes no
    ''' part in equality.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class IdentifiantCheptel
        Inherits IdentifiantTiers

        Private ReadOnly _NumeroDetenteur As String

        Public Sub New(numero As String, Optional numeroDetenteur As String = Nothing)
            MyBase.New(numero, TypeTiersEnum.Eleveur)
            _NumeroDetenteur = numeroDetenteur
        End Sub

        ''' <summary>
        ''' The herd of a breeder's tiers number.
        ''' </summary>
        Public Sub New(id As IdentifiantTiers)
            Me.New(id.Numero)
        End Sub

        Public Overrides ReadOnly Property NumeroDetenteur As String
            Get
                Return If(_NumeroDetenteur, Numero)
            End Get
        End Property

    End Class

    Friend Module Lecture

        Friend Function Lire(texte As String, ParamArray parameters() As SqlParameter) As DataTable
            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text, texte, parameters)
        End Function

    End Module

    ''' <summary>
    ''' A herd with its holder as of a date (one row of TIERS per activity period), with its
    ''' milk-recording and production data.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Cheptel
        Inherits Belterex.Cheptel

        Private Sub New(row As DataRow)
            MyBase.New(New IdentifiantCheptel(row.GetString("Numero"), row.GetString("NumeroDetenteur")), row)
            DateDebutActivite = row.GetDateOnly("DateDebutActivite")
        End Sub

        Public ReadOnly Property NumeroCheptel As IdentifiantCheptel
            Get
                Return CType(NumeroTiers, IdentifiantCheptel)
            End Get
        End Property

        Public ReadOnly Property DateDebutActivite As DateOnly

        Public ReadOnly Property Telephone1Formatted As String
            Get
                Return Champ("Telephone1")
            End Get
        End Property

        Public ReadOnly Property Telephone2Formatted As String
            Get
                Return Champ("Telephone2")
            End Get
        End Property

        Public ReadOnly Property FaxFormatted As String
            Get
                Return Champ("Fax")
            End Get
        End Property

        Public ReadOnly Property Mail As String
            Get
                Return Champ("Mail")
            End Get
        End Property

        Private Function Champ(colonne As String) As String
            Return Lire($"SELECT {colonne} FROM TIERS WHERE Numero = @Numero AND TypeTiers = @TypeTiers AND DateDebutActivite = @Debut",
                        New SqlParameter("@Numero", NumeroCheptel.Numero), New SqlParameter("@TypeTiers", CInt(NumeroCheptel.TypeTiers)), New SqlParameter("@Debut", DateDebutActivite)).Rows(0).GetString(colonne)
        End Function

        ''' <summary>
        ''' The herd's active sheep and goat indicative, or Nothing.
        ''' </summary>
        Public ReadOnly Property IndicatifOvinCaprinActif As IndicatifCheptel
            Get
                Dim t As DataTable = Lire("SELECT NumIndicatif FROM CHEPTEL_INDICATIF WHERE NumeroCheptel = @Numero AND CodeEspece = 'OC' AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date)",
                                          New SqlParameter("@Numero", NumeroCheptel.Numero), New SqlParameter("@Date", DateOnly.FromDateTime(Date.Today)))
                Return If(t.Rows.Count = 0, Nothing, New IndicatifCheptel(t.Rows(0).GetString("NumIndicatif")))
            End Get
        End Property

        ''' <summary>
        ''' The documents the herd register service printed for the herd.
        ''' </summary>
        Public ReadOnly Property EditionsArsoe As HistoArsoeEditCollection
            Get
                Return New HistoArsoeEditCollection(NumeroCheptel)
            End Get
        End Property

        Public ReadOnly Property UniteLaitiereActive As UniteLaitiere
            Get
                Return UniteLaitiere.Load(NumeroCheptel)
            End Get
        End Property

        ''' <summary>
        ''' The herd's production of that species active today, or Nothing.
        ''' </summary>
        Public Function GetProductionActive(codeEspece As String) As ProductionCheptel
            Dim t As DataTable = Lire("SELECT * FROM CHEPTEL_PRODUCTION WHERE NumeroCheptel = @Numero AND CodeEspece = @Espece AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date)",
                                      New SqlParameter("@Numero", NumeroCheptel.Numero), New SqlParameter("@Espece", codeEspece), New SqlParameter("@Date", DateOnly.FromDateTime(Date.Today)))
            Return If(t.Rows.Count = 0, Nothing, New ProductionCheptel(codeEspece, t.Rows(0).GetDateOnly("DateDebut")))
        End Function

        Public Overrides ReadOnly Property TiersActuel As Tiers
            Get
                Return Load(NumeroCheptel, DateOnly.FromDateTime(Date.Today))
            End Get
        End Property

        ''' <summary>
        ''' The herd's sites of that species active today (table CHEPTEL_ENTITE).
        ''' </summary>
        Public Function GetEntitesActives(codeEspece As String) As List(Of EntiteCheptel)
            Return Lire("SELECT * FROM CHEPTEL_ENTITE WHERE NumeroCheptel = @Numero AND CodeEspece = @Espece AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date) ORDER BY DateDebut",
                        New SqlParameter("@Numero", NumeroCheptel.Numero), New SqlParameter("@Espece", codeEspece), New SqlParameter("@Date", DateOnly.FromDateTime(Date.Today))).
                Rows.Cast(Of DataRow).Select(Function(r) New EntiteCheptel(r.GetString("PaysEntite"), r.GetString("NumEntite"))).ToList()
        End Function

        Public Overloads Shared Function Load(id As IdentifiantCheptel, dateRef As DateOnly) As Cheptel
            Dim row As DataRow = LireTiers(id, dateRef)
            Return If(row Is Nothing, Nothing, New Cheptel(row))
        End Function

    End Class

    Public NotInheritable Class IndicatifCheptel

        Friend Sub New(numIndicatif As String)
            Me.NumIndicatif = numIndicatif
        End Sub

        Public ReadOnly Property NumIndicatif As String

    End Class

    ''' <summary>
    ''' A document printed for a herd (table HISTO_ARSOE_EDIT).
    ''' </summary>
    Public NotInheritable Class HistoArsoeEdit

        Friend Sub New(row As DataRow)
            NombrePages = row.GetInteger("NombrePages")
            DateEdition = row.GetDateOnly("DateEdition")
        End Sub

        Public ReadOnly Property NombrePages As Integer
        Public ReadOnly Property DateEdition As DateOnly

    End Class

    Public NotInheritable Class HistoArsoeEditCollection

        Private ReadOnly _NumeroCheptel As IdentifiantCheptel

        Friend Sub New(numeroCheptel As IdentifiantCheptel)
            _NumeroCheptel = numeroCheptel
        End Sub

        ''' <summary>
        ''' The last herd register ("LIVRE_BOVIN") printed for the year, or Nothing; with
        ''' complet, only a complete register counts.
        ''' </summary>
        Public Function GetLastEditionLivreBovin(an As Annee, complet As Boolean) As HistoArsoeEdit
            Dim t As DataTable = Lire("SELECT * FROM HISTO_ARSOE_EDIT WHERE NumeroCheptel = @Numero AND TypeEdition = 'LIVRE_BOVIN' AND Annee = @Annee AND (@Complet = 0 OR Complet = 1) ORDER BY DateEdition DESC LIMIT 1",
                                      New SqlParameter("@Numero", _NumeroCheptel.Numero), New SqlParameter("@Annee", an.Valeur), New SqlParameter("@Complet", complet))
            Return If(t.Rows.Count = 0, Nothing, New HistoArsoeEdit(t.Rows(0)))
        End Function

    End Class

    Public NotInheritable Class EntiteCheptel

        Friend Sub New(paysEntite As String, numEntite As String)
            Me.PaysEntite = paysEntite
            Me.NumEntite = numEntite
        End Sub

        Public ReadOnly Property PaysEntite As String
        Public ReadOnly Property NumEntite As String

    End Class

    Public NotInheritable Class ProductionCheptel

        Friend Sub New(codeEspece As String, dateDebut As DateOnly)
            Me.CodeEspece = codeEspece
            Me.DateDebut = dateDebut
        End Sub

        Public ReadOnly Property CodeEspece As String
        Public ReadOnly Property DateDebut As DateOnly

    End Class

    ''' <summary>
    ''' A milk-recording sector and its controller (table SECTEUR_CL).
    ''' </summary>
    Public NotInheritable Class Secteur

        Private Sub New(row As DataRow)
            NumeroSecteur = row.GetString("NumeroSecteur")
            NomControleur = row.GetString("NomControleur")
        End Sub

        Public ReadOnly Property NumeroSecteur As String
        Public ReadOnly Property NomControleur As String

        Public Shared Function SecteurExists(code As String) As Boolean
            Return GetSecteur(code) IsNot Nothing
        End Function

        Public Shared Function GetSecteur(code As String) As Secteur
            Dim t As DataTable = Lire("SELECT * FROM SECTEUR_CL WHERE NumeroSecteur = @Code", New SqlParameter("@Code", code))
            Return If(t.Rows.Count = 0, Nothing, New Secteur(t.Rows(0)))
        End Function

    End Class

    ''' <summary>
    ''' The dairy unit of a herd (view CL_UL), with the planned passes of its advisory type.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class UniteLaitiere

        Private Sub New(row As DataRow)
            TypeAdhesion = CType(row.GetInteger("TypeAdhesion"), TypageConseilCL)
            LibelleTypeAdhesion = row.GetString("LibelleTypeAdhesion")
            NombrePassage = row.GetInteger("NombrePassage")
            ConseilNombrePassages = row.GetInteger("ConseilNombrePassages")
            CodeNombreTraiteObserve = row.GetString("CodeNombreTraiteObserve")
            NumSecteur = row.GetString("NumSecteur")
        End Sub

        Public ReadOnly Property TypeAdhesion As TypageConseilCL
        Public ReadOnly Property LibelleTypeAdhesion As String
        Public ReadOnly Property NombrePassage As Integer
        Public ReadOnly Property ConseilNombrePassages As Integer
        Public ReadOnly Property CodeNombreTraiteObserve As String
        Public ReadOnly Property NumSecteur As String

        Public Shared Function Load(id As IdentifiantCheptel) As UniteLaitiere
            Dim t As DataTable = Lire("SELECT ul.*, COALESCE(tc.NombrePassages, 0) AS ConseilNombrePassages FROM CL_UL ul LEFT JOIN TYPE_CONSEIL_CL tc ON tc.Code = ul.TypeAdhesion WHERE ul.NumeroCheptel = @Numero",
                                      New SqlParameter("@Numero", id.Numero))
            If t.Rows.Count = 0 Then Return Nothing
            Return New UniteLaitiere(t.Rows(0))
        End Function

    End Class

    ''' <summary>
    ''' A weighing contract (view V_CONTRAT_PESEE_CL): its protocol is the one whose raw fields
    ''' match in TYPE_PROTOCOLE_PESEE_CL, else 0.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class ContratPeseeCL
        Inherits DataEntity

        Private Sub New()
        End Sub

        Public Property NumeroCheptel As IdentifiantCheptel
        Public Property DateDebutContrat As DateOnly
        Public Property DateFinContrat As DateOnly
        Public Property Secteur As String
        Public Property ResponsableMesure As String
        Public Property CodeNombreTraiteObserve As String
        Public Property FrequencePassage As String
        Public Property PresenceRobot As Boolean
        Public Property TypeProtocolePeseeCL As TypageProtocolePeseeCL
        Public Property LibelleTypeProtocolePeseeCL As String

        Public ReadOnly Property ContratClos As Boolean
            Get
                Return DateFinContrat <> Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return $"{NumeroCheptel} {DateDebutContrat}"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Contrat de pesée CL"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            NumeroCheptel = New IdentifiantCheptel(dRow.GetString("NumeroCheptel"))
            DateDebutContrat = dRow.GetDateOnly("DateDebutContrat")
            DateFinContrat = dRow.GetDateOnly("DateFinContrat")
            Secteur = dRow.GetString("Secteur")
            ResponsableMesure = dRow.GetString("ResponsableMesure")
            CodeNombreTraiteObserve = dRow.GetString("CodeNombreTraiteObserve")
            FrequencePassage = dRow.GetString("FrequencePassage")
            PresenceRobot = dRow.GetBoolean("PresenceRobot")
            TypeProtocolePeseeCL = CType(dRow.GetInteger("TypeProtocole"), TypageProtocolePeseeCL)
            LibelleTypeProtocolePeseeCL = dRow.GetString("LibelleTypeProtocole")
        End Sub

        ''' <summary>
        ''' The herd's contract in force on that day (the latest started), or Nothing.
        ''' </summary>
        Public Shared Function Load(id As IdentifiantCheptel, d As DateOnly) As ContratPeseeCL
            Dim c As ContratPeseeCLCollection = ContratPeseeCLCollection.NewInstance()
            c.Fill(False, Lire("SELECT * FROM V_CONTRAT_PESEE_CL WHERE NumeroCheptel = @Numero AND DateDebutContrat <= @Date AND (DateFinContrat IS NULL OR DateFinContrat >= @Date) ORDER BY DateDebutContrat DESC LIMIT 1",
                                 New SqlParameter("@Numero", id.Numero), New SqlParameter("@Date", d)))
            Return c.FirstOrDefault()
        End Function

    End Class

    <Serializable>
    Public NotInheritable Class ContratPeseeCLCollection
        Inherits BaseDataEntityCollection(Of ContratPeseeCL)

        Private Sub New()
        End Sub

        Public Shared Function NewInstance() As ContratPeseeCLCollection
            Return New ContratPeseeCLCollection()
        End Function

    End Class

    ''' <summary>
    ''' One milk-recording visit of a herd.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class RefletCL
        Inherits DataEntity

        Private Sub New()
        End Sub

        Public Property NumeroCheptel As IdentifiantCheptel
        Public Property DateControle As DateOnly
        Public Property NombreVachesPresentes As Integer

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return $"{NumeroCheptel} {DateControle}"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Contrôle laitier"
            End Get
        End Property

        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            NumeroCheptel = New IdentifiantCheptel(dRow.GetString("NumeroCheptel"))
            DateControle = dRow.GetDateOnly("DateControle")
            NombreVachesPresentes = dRow.GetInteger("NombreVachesPresentes")
        End Sub

    End Class

    <Serializable>
    Public NotInheritable Class RefletCLCollection
        Inherits BaseDataEntityCollection(Of RefletCL)

        Private Sub New()
        End Sub

        Public Shared Function NewInstance(items As IEnumerable(Of RefletCL)) As RefletCLCollection
            Dim c As New RefletCLCollection()
            c.InitializeCollection(items)
            Return c
        End Function

        ''' <summary>
        ''' The herd's visits between the two dates, both included.
        ''' </summary>
        Public Shared Function Load(ch As Cheptel, dtDeb As DateOnly, dtFin As DateOnly, raiseEvents As Boolean) As RefletCLCollection
            Dim c As New RefletCLCollection()
            c.Fill(raiseEvents, Lire("SELECT * FROM REFLET_CL WHERE NumeroCheptel = @Numero AND DateControle BETWEEN @Debut AND @Fin",
                                      New SqlParameter("@Numero", ch.NumeroCheptel.Numero), New SqlParameter("@Debut", dtDeb), New SqlParameter("@Fin", dtFin)))
            Return c
        End Function

    End Class

End Namespace

Namespace Lordaren.Elevage.Objets.Belterex

    ''' <summary>
    ''' A herd as a billed tiers; the milk-recording herd of Arsoe derives from it.
    ''' </summary>
    <Serializable>
    Public MustInherit Class Cheptel
        Inherits Tiers

        Protected Sub New(numeroTiers As IdentifiantTiers, row As DataRow)
            MyBase.New(numeroTiers, row)
        End Sub

    End Class

End Namespace

Namespace Lordaren.Elevage.Objets.Arsoe.DictionarySpecialized

    ''' <summary>
    ''' Labels of the weighing protocols: all of them, or those of a year's service card.
    ''' </summary>
    Public NotInheritable Class TypeProtocolePeseeCLDictionary
        Inherits Dictionary(Of TypageProtocolePeseeCL, String)

        Public Sub New()
            Remplir(Me, "TYPE_PROTOCOLE_PESEE_CL", "PROTOCOLE", Nothing)
        End Sub

        Public Sub New(an As Annee)
            Remplir(Me, "TYPE_PROTOCOLE_PESEE_CL", "PROTOCOLE", an)
        End Sub

        Friend Shared Sub Remplir(Of TCle)(d As Dictionary(Of TCle, String), table As String, nature As String, an As Annee)
            Dim texte As String = $"SELECT Code, MIN(Libelle) AS Libelle FROM {table}" &
                If(an Is Nothing, String.Empty, " WHERE Code IN (SELECT Code FROM CARTE_SERVICE_CL WHERE Annee = @Annee AND Nature = @Nature)") & " GROUP BY Code"
            For Each row As DataRow In Lire(texte, New SqlParameter("@Annee", If(an Is Nothing, 0, an.Valeur)), New SqlParameter("@Nature", nature)).Rows
                d.Add(CType([Enum].ToObject(GetType(TCle), row.GetInteger("Code")), TCle), row.GetString("Libelle"))
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Labels of the advisory types: all of them, or those of a year's service card.
    ''' </summary>
    Public NotInheritable Class TypeConseilCLDictionary
        Inherits Dictionary(Of TypageConseilCL, String)

        Public Sub New()
            TypeProtocolePeseeCLDictionary.Remplir(Me, "TYPE_CONSEIL_CL", "CONSEIL", Nothing)
        End Sub

        Public Sub New(an As Annee)
            TypeProtocolePeseeCLDictionary.Remplir(Me, "TYPE_CONSEIL_CL", "CONSEIL", an)
        End Sub

    End Class

End Namespace

Namespace Lordaren.Elevage.Objets.Statistiques

    ''' <summary>
    ''' The livestock units of a herd's bovines over a year (table CALCUL_UBE): days of presence of
    ''' cows, heifers and males, and their livestock units.
    ''' </summary>
    Public NotInheritable Class CalculUbe

        Private Sub New(row As DataRow)
            NombreJoursVache = row.GetInteger("NombreJoursVache")
            NombreJoursGenisse = row.GetInteger("NombreJoursGenisse")
            NombreJoursMale = row.GetInteger("NombreJoursMale")
            UbeVache = row.GetDecimal("UbeVache")
            UbeAutresBovins = row.GetDecimal("UbeAutresBovins")
        End Sub

        Public ReadOnly Property NombreJoursVache As Integer
        Public ReadOnly Property NombreJoursGenisse As Integer
        Public ReadOnly Property NombreJoursMale As Integer
        Public ReadOnly Property UbeVache As Decimal
        Public ReadOnly Property UbeAutresBovins As Decimal

        Public Shared Function Load(id As Arsoe.IdentifiantCheptel, an As Annee) As CalculUbe
            Dim t As DataTable = Arsoe.Lire("SELECT * FROM CALCUL_UBE WHERE NumeroCheptel = @Numero AND Annee = @Annee", New SqlParameter("@Numero", id.Numero), New SqlParameter("@Annee", an.Valeur))
            Return If(t.Rows.Count = 0, Nothing, New CalculUbe(t.Rows(0)))
        End Function

    End Class

End Namespace

Namespace Lordaren.Elevage.Objets.GestionCheptel

    ''' <summary>
    ''' A kind of complement an organisation records on herds for a period.
    ''' </summary>
    Public NotInheritable Class TypeComplementCheptel

        Private ReadOnly _Code As String
        Private ReadOnly _CodeOrganisme As String

        Private Sub New(code As String, codeOrganisme As String)
            _Code = code
            _CodeOrganisme = codeOrganisme
        End Sub

        Public Shared Function Load(code As String, codeOrganisme As String) As TypeComplementCheptel
            If Arsoe.Lire("SELECT Code FROM TYPE_COMPLEMENT_CHEPTEL WHERE Code = @Code AND CodeOrganisme = @Organisme",
                    New SqlParameter("@Code", code), New SqlParameter("@Organisme", codeOrganisme)).Rows.Count = 0 Then Return Nothing
            Return New TypeComplementCheptel(code, codeOrganisme)
        End Function

        Public Function IsComplementActif(ch As Arsoe.Cheptel, d As DateOnly) As Boolean
            Return Arsoe.Lire("SELECT 1 FROM CHEPTEL_COMPLEMENT WHERE NumeroCheptel = @Numero AND Code = @Code AND CodeOrganisme = @Organisme AND DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date)",
                        New SqlParameter("@Numero", ch.NumeroCheptel.Numero), New SqlParameter("@Code", _Code), New SqlParameter("@Organisme", _CodeOrganisme), New SqlParameter("@Date", d)).Rows.Count > 0
        End Function

    End Class

End Namespace
