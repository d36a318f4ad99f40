Imports System.IO
Imports Microsoft.Data.SqlClient

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets its own database file made from the program's scripts.
''' </summary>
Public MustInherit Class Base
    Implements IDisposable

    Private ReadOnly _Fichier As String = Path.Combine(Path.GetTempPath(), $"lordaren-{Guid.NewGuid():N}.db")
    Protected ReadOnly Sortie As String = Path.Combine(Path.GetTempPath(), $"lordaren-{Guid.NewGuid():N}")

    Protected Sub New()
        Globalization.CultureInfo.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Environment.SetEnvironmentVariable("LORDAREN_BASE", _Fichier)
        Environment.SetEnvironmentVariable("LORDAREN_SORTIE", Sortie)
        Environment.SetEnvironmentVariable("LORDAREN_POLICES", Nothing)
        Assert.Equal(0, Lancer("creer-base").Code)
    End Sub

    ''' <summary>
    ''' Makes the "Code 128" barcode font count as installed (a font file in LORDAREN_POLICES).
    ''' </summary>
    Protected Sub InstallerPoliceCodeBarre()
        Dim polices As String = Path.Combine(Sortie, "Polices")
        Directory.CreateDirectory(polices)
        File.WriteAllText(Path.Combine(polices, "Code 128.ttf"), "")
        Environment.SetEnvironmentVariable("LORDAREN_POLICES", polices)
    End Sub

    ''' <summary>
    ''' The README's example data (exemple.sql at the root of the repository).
    ''' </summary>
    Protected Shared Sub Exemple()
        Dim dossier As DirectoryInfo = New DirectoryInfo(AppContext.BaseDirectory)
        While Not File.Exists(Path.Combine(dossier.FullName, "exemple.sql"))
            dossier = dossier.Parent
        End While
        Executer(File.ReadAllText(Path.Combine(dossier.FullName, "exemple.sql")))
    End Sub

    ''' <summary>
    ''' Runs the start with these arguments; returns its exit code and what it printed on the
    ''' standard output and error.
    ''' </summary>
    Protected Shared Function Lancer(ParamArray args() As String) As (Code As Integer, Sortie As String, Erreurs As String)
        Dim ancienne As TextWriter = Console.Out
        Dim ancienneErreur As TextWriter = Console.Error
        Using sortie As New StringWriter, erreurs As New StringWriter
            Console.SetOut(sortie)
            Console.SetError(erreurs)
            Try
                Dim code As Integer = Program.Main(args)
                Return (code, sortie.ToString(), erreurs.ToString())
            Finally
                Console.SetOut(ancienne)
                Console.SetError(ancienneErreur)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' The documents written by a run of the start, in order.
    ''' </summary>
    Protected Shared Function Documents(sortie As String) As String()
        Return sortie.Split(Environment.NewLine).Where(Function(l) l.StartsWith("Document écrit : ")).Select(Function(l) File.ReadAllText(l.Substring(17))).ToArray()
    End Function

    ''' <summary>
    ''' The history number that a run of the start printed first.
    ''' </summary>
    Protected Shared Function Historique(sortie As String) As String
        Return sortie.Split(Environment.NewLine).First(Function(l) l.StartsWith("Historique ")).Split(" "c)(1)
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
        If Directory.Exists(Sortie) Then Directory.Delete(Sortie, True)
    End Sub

End Class
