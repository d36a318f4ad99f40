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
            Return If(dep = GallaTor.Objets.References.Departement.Departement67 OrElse dep = GallaTor.Objets.References.Departement.Departement68, CInt(dep) & "%", "%")
        End Function

        ''' <summary>
        ''' The tiers of a billing object as recorded today: a herd for a breeder, a plain tiers
        ''' otherwise.
        ''' </summary>
        Friend Function ChargerTiers(id As IdentifiantTiers, Optional dateRef As DateOnly = Nothing) As Tiers
            If id Is Nothing Then Return Nothing
            If dateRef = Nothing Then dateRef = DateOnly.FromDateTime(Date.Today)
            If id.TypeTiers = Lordaren.Core.Entities.TypeTiersEnum.Eleveur Then Return Cheptel.Load(New IdentifiantCheptel(id.Numero), dateRef)
            Return Tiers.Load(id, dateRef)
        End Function

    End Module

End Namespace
