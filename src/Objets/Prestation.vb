Imports GallaTor.Data
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' A billable service of an organisation (table PRESTATION).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Prestation

        ''' <summary>
        ''' Only the Load functions build a Prestation, each from the single row that LireLigne
        ''' returns; the columns are read by name, so they must keep these names in PRESTATION
        ''' because the query selects with *.
        ''' </summary>
        Private Sub New(row As DataRow)
            IdPrestation = row.GetInteger("IdPrestation")
            CodeOrganisme = row.GetString("CodeOrganisme")
            CodePrestation = row.GetString("CodePrestation")
            CodeCategorie = row.GetString("CodeCategorie")
            LibellePrestationForPrint = row.GetString("LibellePrestationForPrint")
            TypeSpecial = row.GetString("TypeSpecial")
        End Sub

        ''' <summary>
        ''' Each property is set once in the constructor, so an instance keeps the values of the row
        ''' as they were at load time and never sees later changes to the table.
        ''' </summary>
        Public ReadOnly Property IdPrestation As Integer
        Public ReadOnly Property CodeOrganisme As String
        Public ReadOnly Property CodePrestation As String
        Public ReadOnly Property CodeCategorie As String
        Public ReadOnly Property LibellePrestationForPrint As String
        Public ReadOnly Property TypeSpecial As String

        ''' <summary>
        ''' The service of that code in the organisation, or Nothing.
        ''' </summary>
        Public Shared Function Load(codeOrganisme As String, codePrestation As String) As Prestation
            ' The pair of codes selects the service. If several rows match, LireLigne keeps the
            ' first one the server returns. If none matches, the function gives Nothing instead of
            ' failing.
            Dim row As DataRow = LireLigne("SELECT * FROM PRESTATION WHERE CodeOrganisme = @CodeOrganisme AND CodePrestation = @CodePrestation",
                                           New SqlParameter("@CodeOrganisme", codeOrganisme), New SqlParameter("@CodePrestation", codePrestation))
            Return If(row Is Nothing, Nothing, New Prestation(row))
        End Function

        Public Shared Function Load(idPrestation As Integer) As Prestation
            ' The lookup by id gives Nothing for an unknown id, just like the lookup by codes.
            Dim row As DataRow = LireLigne("SELECT * FROM PRESTATION WHERE IdPrestation = @Id", New SqlParameter("@Id", idPrestation))
            Return If(row Is Nothing, Nothing, New Prestation(row))
        End Function

    End Class

    ''' <summary>
    ''' A category of services of an organisation (table CATEGORIE_PRESTATION).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CategoriePrestation

        Private Sub New(row As DataRow)
            CodeOrganisme = row.GetString("CodeOrganisme")
            CodeCategorie = row.GetString("CodeCategorie")
        End Sub

        Public ReadOnly Property CodeOrganisme As String
        Public ReadOnly Property CodeCategorie As String

        ''' <summary>
        ''' The category of that code in the organisation, or Nothing (also without organisation).
        ''' </summary>
        Public Shared Function GetCategoriePrestation(org As Organisme, codeCategorie As String) As CategoriePrestation
            ' The check comes before the query because org.CodeOrganisme would fail on Nothing. A
            ' missing organisation therefore gives Nothing without touching the database.
            If org Is Nothing Then Return Nothing
            Dim row As DataRow = LireLigne("SELECT * FROM CATEGORIE_PRESTATION WHERE CodeOrganisme = @CodeOrganisme AND CodeCategorie = @CodeCategorie",
                                           New SqlParameter("@CodeOrganisme", org.CodeOrganisme), New SqlParameter("@CodeCategorie", codeCategorie))
            Return If(row Is Nothing, Nothing, New CategoriePrestation(row))
        End Function

    End Class

    ''' <summary>
    ''' A direct-debit mandate of a tiers for a category of services (table ADHESION_PREL_AUTO).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class AdhesionPrelAuto

        ''' <summary>
        ''' The bounds stay private and feed only Tiers and EstActif. EstActif treats a _DateFin
        ''' equal to the default DateOnly (Nothing) as a mandate with no end.
        ''' </summary>
        Private ReadOnly _DateDebut As DateOnly
        Private ReadOnly _DateFin As DateOnly

        Private Sub New(row As DataRow)
            IdAdhesion = row.GetInteger("IdAdhesion")
            ' TypeTiers is stored as an integer and cast to the enum without a range check. The
            ' mandate's tiers is identified by that pair, Numero and TypeTiers.
            NumeroTiers = New IdentifiantTiers(row.GetString("Numero"), CType(row.GetInteger("TypeTiers"), Lordaren.Core.Entities.TypeTiersEnum))
            CodeOrganisme = row.GetString("CodeOrganisme")
            NomBanque = row.GetString("NomBanque")
            RibComplet = row.GetString("Rib")
            _DateDebut = row.GetDateOnly("DateDebut")
            _DateFin = row.GetDateOnly("DateFin")
        End Sub

        Public ReadOnly Property IdAdhesion As Integer
        Public ReadOnly Property NumeroTiers As IdentifiantTiers
        Public ReadOnly Property CodeOrganisme As String
        Public ReadOnly Property NomBanque As String
        Public ReadOnly Property RibComplet As String

        ''' <summary>
        ''' The tiers who signed the mandate, as recorded when it started.
        ''' </summary>
        Public ReadOnly Property Tiers As Tiers
            Get
                ' Each read loads the tiers again through ChargerTiers, with no caching. A
                ' breeder's herd is taken as it was on the start date. A start date equal to the
                ' default DateOnly is replaced by today inside ChargerTiers.
                Return ChargerTiers(NumeroTiers, _DateDebut)
            End Get
        End Property

        ''' <summary>
        ''' Whether the mandate is in force today.
        ''' </summary>
        Public ReadOnly Property EstActif As Boolean
            Get
                ' Today is taken afresh on each read. Both bounds are inclusive: a mandate that
                ' ends today is still active, and one that ended yesterday is not.
                Dim aujourdhui As DateOnly = DateOnly.FromDateTime(Date.Today)
                Return _DateDebut <= aujourdhui AndAlso (_DateFin = Nothing OrElse _DateFin >= aujourdhui)
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            ' Two objects loaded separately for the same IdAdhesion are equal. List operations
            ' such as Contains or Except therefore treat them as the same mandate.
            Dim autre As AdhesionPrelAuto = TryCast(obj, AdhesionPrelAuto)
            Return autre IsNot Nothing AndAlso autre.IdAdhesion = IdAdhesion
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash is the id itself, which keeps it consistent with Equals.
            Return IdAdhesion
        End Function

        Public Overrides Function ToString() As String
            Return $"adhésion {IdAdhesion}"
        End Function

        Public Shared Function Load(idAdhesion As Integer) As AdhesionPrelAuto
            Dim row As DataRow = LireLigne("SELECT * FROM ADHESION_PREL_AUTO WHERE IdAdhesion = @Id", New SqlParameter("@Id", idAdhesion))
            Return If(row Is Nothing, Nothing, New AdhesionPrelAuto(row))
        End Function

        ''' <summary>
        ''' Mandates of the tiers for the category; those active on dateRef only when asked. A herd
        ''' number counts only the mandates signed by its current holder, a tiers number every one.
        ''' </summary>
        Public Shared Function GetCount(id As IdentifiantTiers, cat As CategoriePrestation, dateRef As DateOnly, actifsSeulement As Boolean) As Integer
            ArgumentNullException.ThrowIfNull(id)
            ArgumentNullException.ThrowIfNull(cat)
            ' The holder number is taken only when the identifier is a herd identifier; for any
            ' other identifier it stays Nothing.
            Dim detenteur As String = If(TypeOf id Is Lordaren.Elevage.Objets.Arsoe.IdentifiantCheptel, id.NumeroDetenteur, Nothing)
            ' COUNT(*) always yields a scalar, which is converted to Integer. When @Actifs is
            ' false, the test @Actifs = 0 holds and dates are ignored. When it is true, only rows
            ' whose inclusive range covers @Date count, and a NULL DateFin means no end.
            Return Convert.ToInt32(Lordaren.Data.NewInterServicesDataWorker.NewInstance().ExecuteScalar(CommandType.Text,
                "SELECT COUNT(*) FROM ADHESION_PREL_AUTO WHERE Numero = @Numero AND TypeTiers = @TypeTiers" &
                " AND CodeOrganisme = @CodeOrganisme AND CodeCategorie = @CodeCategorie" &
                " AND (@Detenteur IS NULL OR NumeroDetenteur = @Detenteur)" &
                " AND (@Actifs = 0 OR (DateDebut <= @Date AND (DateFin IS NULL OR DateFin >= @Date)))",
                New SqlParameter("@Numero", id.Numero), New SqlParameter("@TypeTiers", CInt(id.TypeTiers)),
                New SqlParameter("@CodeOrganisme", cat.CodeOrganisme), New SqlParameter("@CodeCategorie", cat.CodeCategorie),
                New SqlParameter("@Detenteur", detenteur), New SqlParameter("@Actifs", actifsSeulement), New SqlParameter("@Date", dateRef)))
        End Function

    End Class

    <Serializable>
    Public NotInheritable Class AdhesionPrelAutoCollection
        Inherits List(Of AdhesionPrelAuto)

        ''' <summary>
        ''' Every mandate of the tiers, of any organisation, active or not.
        ''' </summary>
        Public Shared Function Load(t As Tiers) As AdhesionPrelAutoCollection
            ArgumentNullException.ThrowIfNull(t)
            Dim c As New AdhesionPrelAutoCollection
            ' Only the ids are read here, in ascending order. Each mandate is then loaded by its
            ' own query, so a tiers with n mandates costs n + 1 queries.
            For Each row As DataRow In Lire("SELECT IdAdhesion FROM ADHESION_PREL_AUTO WHERE Numero = @Numero AND TypeTiers = @TypeTiers ORDER BY IdAdhesion",
                                            New SqlParameter("@Numero", t.NumeroTiers.Numero), New SqlParameter("@TypeTiers", CInt(t.NumeroTiers.TypeTiers))).Rows
                c.Add(AdhesionPrelAuto.Load(row.GetInteger("IdAdhesion")))
            Next
            Return c
        End Function

    End Class

End Namespace
