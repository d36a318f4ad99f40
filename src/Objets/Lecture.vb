Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.InterServices.Objets
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' Reads of the billing objects through the data worker.
    ''' </summary>
    Friend Module Lecture

        Friend Function Lire(texte As String, ParamArray parameters() As SqlParameter) As DataTable
            Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text, texte, parameters)
        End Function

        ''' <summary>
        ''' The first row of the query, or Nothing.
        ''' </summary>
        Friend Function LireLigne(texte As String, ParamArray parameters() As SqlParameter) As DataRow
            Dim t As DataTable = Lire(texte, parameters)
            Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
        End Function

        ''' <summary>
        ''' The pattern of the tiers numbers of a department: "67%" or "68%", "%" for any other value.
        ''' </summary>
        Friend Function MotifDepartement(dep As GallaTor.Objets.References.Departement) As String
            Return If(dep = GallaTor.Objets.References.Departement.Bas_Rhin OrElse dep = GallaTor.Objets.References.Departement.Haut_Rhin, CInt(dep) & "%", "%")
        End Function

        ''' <summary>
        ''' The joins and the condition that keep the herds (their number in the column given) in the
        ''' membership categories asked for over @Debut–@Fin: neither C.L nor meat performance (@Hcp),
        ''' C.L only (@Cpl), meat performance only (@Cpv), both (@Cplv).
        ''' </summary>
        Friend Function FiltreCategories(numeroCheptel As String) As (Jointures As String, Condition As String)
            Return ($" LEFT JOIN ADHESION_SERVICE cl ON cl.NumeroCheptel = {numeroCheptel} AND cl.CodeService = 'CL' AND cl.DateDebut <= @Fin AND (cl.DateFin IS NULL OR cl.DateFin >= @Debut)" &
                    $" LEFT JOIN ADHESION_SERVICE cpv ON cpv.NumeroCheptel = {numeroCheptel} AND cpv.CodeService = 'CPV' AND cpv.DateDebut <= @Fin AND (cpv.DateFin IS NULL OR cpv.DateFin >= @Debut)",
                    " AND ((cl.NumeroCheptel IS NULL AND cpv.NumeroCheptel IS NULL AND @Hcp) OR (cl.NumeroCheptel IS NOT NULL AND cpv.NumeroCheptel IS NULL AND @Cpl)" &
                    "   OR (cl.NumeroCheptel IS NULL AND cpv.NumeroCheptel IS NOT NULL AND @Cpv) OR (cl.NumeroCheptel IS NOT NULL AND cpv.NumeroCheptel IS NOT NULL AND @Cplv))")
        End Function

        ''' <summary>
        ''' The tiers of a billing object as recorded on that day (today by default): a herd for a
        ''' breeder, a plain tiers otherwise.
        ''' </summary>
        Friend Function ChargerTiers(id As IdentifiantTiers, Optional dateRef As DateOnly = Nothing) As Tiers
            If id Is Nothing Then Return Nothing
            If dateRef = Nothing Then dateRef = DateOnly.FromDateTime(Date.Today)
            If id.TypeTiers = Lordaren.Core.Entities.TypeTiersEnum.Eleveur Then Return Cheptel.Load(New IdentifiantCheptel(id.Numero), dateRef)
            Return Tiers.Load(id, dateRef)
        End Function

    End Module

End Namespace
