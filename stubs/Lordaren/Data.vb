' Stand-in for the maker's data workers (Lordaren.Core.Data, Lordaren.Data): the SQL Server
' calls run on one SQLite database file. A stored procedure is the SQL text of the same name
' shipped in Sql/Procedures, run with the call's parameters (names kept, @ included).
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports Microsoft.Data.SqlClient

Namespace Lordaren.Core.Data

    Public Class NewLordarenDataWorker

        ''' <summary>
        ''' The connection string of the database file, set once by the program at start.
        ''' </summary>
        Public Shared Property ConnectionString As String

        Public Event DataProcessing As EventHandler(Of GallaTor.Data.DataProcessingEventArgs)

        Protected Sub New()
        End Sub

        Private Shared Function Ouvrir() As SqliteConnection
            If String.IsNullOrEmpty(ConnectionString) Then Throw New InvalidOperationException("La base de données n'est pas paramétrée.")
            Dim cn As New SqliteConnection(ConnectionString)
            cn.Open()
            Return cn
        End Function

        Private Shared Function Preparer(cn As SqliteConnection, commandType As CommandType, commandText As String, parameters() As SqlParameter) As SqliteCommand
            Dim cmd As SqliteCommand = cn.CreateCommand()
            cmd.CommandText = If(commandType = CommandType.StoredProcedure, TexteProcedure(commandText), commandText)
            For Each p As SqlParameter In If(parameters, Array.Empty(Of SqlParameter)())
                cmd.Parameters.AddWithValue(p.ParameterName, If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Private Shared Function TexteProcedure(nom As String) As String
            Using flux As Stream = GetType(NewLordarenDataWorker).Assembly.GetManifestResourceStream(nom & ".sql")
                If flux Is Nothing Then Throw New InvalidOperationException($"La procédure stockée '{nom}' n'existe pas.")
                Using lecteur As New StreamReader(flux)
                    Return lecteur.ReadToEnd()
                End Using
            End Using
        End Function

        ''' <summary>
        ''' The first result of the command as a table of Object columns, or Nothing when the
        ''' command returns no result set.
        ''' </summary>
        Public Function GetDataTable(handler As EventHandler(Of GallaTor.Data.DataProcessingEventArgs), commandType As CommandType, commandText As String, ParamArray parameters() As SqlParameter) As DataTable
            Using cn As SqliteConnection = Ouvrir(), cmd As SqliteCommand = Preparer(cn, commandType, commandText, parameters), lecteur As SqliteDataReader = cmd.ExecuteReader()
                If lecteur.FieldCount = 0 Then Return Nothing
                Dim table As New DataTable
                For i As Integer = 0 To lecteur.FieldCount - 1
                    table.Columns.Add(lecteur.GetName(i), GetType(Object))
                Next
                Dim valeurs(lecteur.FieldCount - 1) As Object
                While lecteur.Read()
                    lecteur.GetValues(valeurs)
                    table.Rows.Add(valeurs)
                End While
                RaiseEvent DataProcessing(Me, New GallaTor.Data.DataProcessingEventArgs(table.Rows.Count, table.Rows.Count, Guid.Empty))
                Return table
            End Using
        End Function

        Public Function ExecuteScalar(commandType As CommandType, commandText As String, ParamArray parameters() As SqlParameter) As Object
            Using cn As SqliteConnection = Ouvrir(), cmd As SqliteCommand = Preparer(cn, commandType, commandText, parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Function ExecuteNonQuery(commandType As CommandType, commandText As String, ParamArray parameters() As SqlParameter) As Integer
            Using cn As SqliteConnection = Ouvrir(), cmd As SqliteCommand = Preparer(cn, commandType, commandText, parameters)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

    End Class

End Namespace

Namespace Lordaren.Data

    Public NotInheritable Class NewInterServicesDataWorker
        Inherits Lordaren.Core.Data.NewLordarenDataWorker

        Private Sub New()
        End Sub

        Public Shared Function NewInstance() As NewInterServicesDataWorker
            Return New NewInterServicesDataWorker()
        End Function

    End Class

End Namespace

Namespace Lordaren.Core.Entities

    ''' <summary>
    ''' The kind of a tiers: the breeders billed; other kinds have no name here.
    ''' </summary>
    Public Enum TypeTiersEnum
        Eleveur = 1
    End Enum

End Namespace
