Imports GallaTor.Data
Imports GallaTor.Objets.Core
Imports GallaTor.Objets.References
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' A herd to bill for the C.P.B levy of a year, with its E.C.B and C.L memberships.
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CotisationCpb
        Inherits DataEntity

        Private _DateReference As DateOnly

        ''' <summary>
        ''' Private, so callers cannot create an entity directly; entities are populated from the
        ''' query rows by FillEntityFromDataRow.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Property NumCheptel As String
        Public Property NomEleveur As String
        Public Property Commune As String
        Public Property NombreBovins As Integer
        Public Property DateDebutEcb As DateOnly
        Public Property DateFinEcb As DateOnly
        Public Property DateDebutCl As DateOnly
        Public Property DateFinCl As DateOnly
        Public Property AdherentControlePerfViande As Boolean

        ''' <summary>
        ''' The herd with its holder on the last day of the year.
        ''' </summary>
        Public ReadOnly Property Tiers As Tiers
            Get
                ' Nothing is kept: each read calls Cheptel.Load again with the herd number and
                ' _DateReference.
                Return Cheptel.Load(New IdentifiantCheptel(NumCheptel), _DateReference)
            End Get
        End Property

        Public Overrides ReadOnly Property IdentiteEntiteMetier As String
            Get
                Return NumCheptel
            End Get
        End Property

        Public Overrides ReadOnly Property TypeEntiteMetier As String
            Get
                Return "Cheptel à facturer en cotisation C.P.B"
            End Get
        End Property

        ''' <summary>
        ''' These entities exist only as rows of the collection's query, so the getter raises
        ''' through ThrowNoReloadSupportException; the Return Nothing is reached only if that call
        ''' returns.
        ''' </summary>
        Protected Overrides ReadOnly Property ReloadDataRow As DataRow
            Get
                ThrowNoReloadSupportException()
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Column names must match the aliases of the SELECT in CotisationCpbCollection.Load;
        ''' rowPosition is not read.
        ''' </summary>
        Protected Overrides Sub FillEntityFromDataRow(dRow As DataRow, rowPosition As Integer)
            NumCheptel = dRow.GetString("NumCheptel")
            NomEleveur = dRow.GetString("NomEleveur")
            Commune = dRow.GetString("Commune")
            NombreBovins = dRow.GetInteger("NombreBovins")
            DateDebutEcb = dRow.GetDateOnly("DateDebutEcb")
            DateFinEcb = dRow.GetDateOnly("DateFinEcb")
            DateDebutCl = dRow.GetDateOnly("DateDebutCl")
            DateFinCl = dRow.GetDateOnly("DateFinCl")
            ' Comes from cpv.NumeroCheptel IS NOT NULL in the query, so it is true when the
            ' category joins found a cpv row for the herd.
            AdherentControlePerfViande = dRow.GetBoolean("AdherentControlePerfViande")
            ' Read from the query's @Fin column, not from the herd's own data.
            _DateReference = dRow.GetDateOnly("DateReference")
        End Sub

    End Class

    ''' <summary>
    ''' Herds to bill for the C.P.B levy of a year: members of the E.C.B during the year, with no
    ''' order yet for the service, in the membership categories asked for (none of C.L and meat
    ''' performance, C.L only, meat performance only, both).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class CotisationCpbCollection
        Inherits BaseDataEntityCollection(Of CotisationCpb)

        ''' <summary>
        ''' Private, so outside code gets an empty collection through NewInstance or a filled one
        ''' through Load.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function NewInstance() As CotisationCpbCollection
            Return New CotisationCpbCollection()
        End Function

        Public Shared Function Load(an As Annee, prest As Prestation, dep As Departement, nbMax As Integer,
                                    adhHcp As Boolean, adhCpl As Boolean, adhCpv As Boolean, adhCplv As Boolean,
                                    handler As EventHandler(Of DataProcessingEventArgs)) As CotisationCpbCollection
            ArgumentNullException.ThrowIfNull(an)
            ArgumentNullException.ThrowIfNull(prest)
            Dim worker As Lordaren.Core.Data.NewLordarenDataWorker = Lordaren.Data.NewInterServicesDataWorker.NewInstance()
            Dim c As CotisationCpbCollection = NewInstance()
            ' The handler is hooked to the collection and worker before the query and unhooked
            ' after the fill, so it receives the events of this load.
            ConnectDataProcessingEvents(c, worker, handler)
            ' FiltreCategories is given the column its joins key on; its Jointures text is placed
            ' after the TIERS join and its Condition text after the NOT EXISTS test, and both use
            ' the flag parameters below.
            Dim categories = FiltreCategories("ecb.NumeroCheptel")
            ' A herd is kept when it is a breeder active on the last day of the year, has an ECB
            ' membership overlapping the year and a number matching the department pattern, and
            ' has no order yet for this prestation and year. For a year running from the first to
            ' the last day of the year, a membership that ended on the first of March still
            ' counts, while one starting the next year does not.
            Dim t As DataTable = worker.GetDataTable(handler, CommandType.Text,
                "SELECT t.Numero AS NumCheptel, t.Destinataire1 AS NomEleveur, t.Commune, t.NombreBovins," &
                " ecb.DateDebut AS DateDebutEcb, ecb.DateFin AS DateFinEcb, cl.DateDebut AS DateDebutCl, cl.DateFin AS DateFinCl," &
                " cpv.NumeroCheptel IS NOT NULL AS AdherentControlePerfViande, @Fin AS DateReference" &
                " FROM ADHESION_SERVICE ecb" &
                " JOIN TIERS t ON t.Numero = ecb.NumeroCheptel AND t.TypeTiers = @TypeTiers AND t.DateDebutActivite <= @Fin AND (t.DateFinActivite IS NULL OR t.DateFinActivite >= @Fin)" &
                categories.Jointures &
                " WHERE ecb.CodeService = 'ECB' AND ecb.DateDebut <= @Fin AND (ecb.DateFin IS NULL OR ecb.DateFin >= @Debut) AND t.Numero LIKE @Departement" &
                " AND NOT EXISTS (SELECT 1 FROM COMMANDE WHERE Numero = t.Numero AND IdPrestation = @IdPrestation AND Annee = @Annee)" &
                categories.Condition &
                " GROUP BY t.Numero ORDER BY t.Numero LIMIT CASE WHEN @MaxElev > 0 THEN @MaxElev ELSE -1 END",
                New SqlParameter("@Debut", DateOnly.FromDateTime(an.PremierJour)), New SqlParameter("@Fin", DateOnly.FromDateTime(an.DernierJour)),
                New SqlParameter("@TypeTiers", CInt(Lordaren.Core.Entities.TypeTiersEnum.Eleveur)), New SqlParameter("@Departement", MotifDepartement(dep)),
                New SqlParameter("@IdPrestation", prest.IdPrestation), New SqlParameter("@Annee", an.Valeur),
                New SqlParameter("@Hcp", adhHcp), New SqlParameter("@Cpl", adhCpl), New SqlParameter("@Cpv", adhCpv), New SqlParameter("@Cplv", adhCplv),
                New SqlParameter("@MaxElev", nbMax))
            ' Each row of the table goes through CotisationCpb.FillEntityFromDataRow.
            c.Fill(True, t)
            DisconnectDataProcessingEvents(c, worker, handler)
            Return c
        End Function

    End Class

End Namespace
