Imports System.IO

''' <summary>
''' The settings, read once at start from the environment: the database file (LORDAREN_BASE), the
''' template folder (LORDAREN_MODELES), the folder the editions are written to (LORDAREN_SORTIE) and
''' a folder of installed fonts besides those of fontconfig (LORDAREN_POLICES).
''' </summary>
Public Module Parametres

    Public Property DossierSortie As String

    Public Sub Charger()
        Lordaren.Core.Data.NewLordarenDataWorker.ConnectionString = "Data Source=" & If(Environment.GetEnvironmentVariable("LORDAREN_BASE"), "lordaren.db")
        Lordaren.Core.Editions.ParametresEditions.DossierModeles = If(Environment.GetEnvironmentVariable("LORDAREN_MODELES"), Path.Combine(AppContext.BaseDirectory, "Modeles"))
        DossierSortie = If(Environment.GetEnvironmentVariable("LORDAREN_SORTIE"), "Editions")
        GallaTor.Common.WindowsFont.DossierPolices = Environment.GetEnvironmentVariable("LORDAREN_POLICES")
    End Sub

End Module
