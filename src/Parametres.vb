Imports System.IO

''' <summary>
''' The settings, read once at start from the environment: the database file (LORDAREN_BASE), the
''' template folder (LORDAREN_MODELES) and the folder the editions are written to (LORDAREN_SORTIE).
''' </summary>
Public Module Parametres

    Public Property DossierSortie As String

    Public Sub Charger()
        Lordaren.Core.Data.NewLordarenDataWorker.ConnectionString = "Data Source=" & If(Environment.GetEnvironmentVariable("LORDAREN_BASE"), "lordaren.db")
        Lordaren.Core.Editions.ParametresEditions.DossierModeles = If(Environment.GetEnvironmentVariable("LORDAREN_MODELES"), Path.Combine(AppContext.BaseDirectory, "Modeles"))
        DossierSortie = If(Environment.GetEnvironmentVariable("LORDAREN_SORTIE"), "Editions")
    End Sub

End Module
