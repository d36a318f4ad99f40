Imports System.IO
Imports Microsoft.Data.SqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets its own database file made from the program's scripts.
''' </summary>
Public MustInherit Class Base
    Implements IDisposable

    Private ReadOnly _Fichier As String = Path.Combine(Path.GetTempPath(), $"lordaren-{Guid.NewGuid():N}.db")

    Protected Sub New()
        Environment.SetEnvironmentVariable("LORDAREN_BASE", _Fichier)
        Assert.Equal(0, Lancer("creer-base").Code)
    End Sub

    ''' <summary>
    ''' Runs the start with these arguments; returns its exit code and what it printed.
    ''' </summary>
    Protected Shared Function Lancer(ParamArray args() As String) As (Code As Integer, Sortie As String)
        Dim ancienne As TextWriter = Console.Out
        Using sortie As New StringWriter
            Console.SetOut(sortie)
            Try
                Return (Program.Main(args), sortie.ToString())
            Finally
                Console.SetOut(ancienne)
            End Try
        End Using
    End Function

    Protected Shared Sub Executer(sql As String)
        Lordaren.Data.NewInterServicesDataWorker.NewInstance().ExecuteNonQuery(CommandType.Text, sql)
    End Sub

    Protected Shared Function Lire(sql As String) As DataTable
        Return Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text, sql)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools()
        File.Delete(_Fichier)
    End Sub

End Class
