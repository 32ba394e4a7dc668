Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Runs the BAL's stored procedures and SQL text on SQL Server. The connection string is the
''' "ConnectionString" entry of the calling program's .config file.
''' </summary>
Public Class SqlHelper
    ''' <summary>
    ''' Gives an empty string when the config has no "ConnectionString" entry, so the failure shows
    ''' only later, when a SqlConnection built from that string is opened.
    ''' </summary>
    Public Shared Function GetConnection() As String
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("ConnectionString")
        If setting Is Nothing Then Return String.Empty
        Return setting.ConnectionString
    End Function

    ''' <summary>The same server, with database master.</summary>
    Public Shared Function GetMasterConnection() As String
        ' The builder keeps every other key of the configured string, server and credentials
        ' included, and replaces only the database; with no entry the result names master and no
        ' server.
        Dim builder As New SqlConnectionStringBuilder(GetConnection())
        builder.InitialCatalog = "master"
        Return builder.ConnectionString
    End Function

    ''' <summary>
    ''' Used by ExecuteNonQuery, ExecuteDataset and ExecuteScalar: the command runs on the caller's
    ''' already open connection, with the parameters added in array order.
    ''' </summary>
    Private Shared Function NewCommand(ByVal connection As SqlConnection, ByVal commandType As CommandType, ByVal commandText As String, ByVal commandParameters() As SqlParameter) As SqlCommand
        Dim command As New SqlCommand(commandText, connection)
        command.CommandType = commandType
        If commandParameters IsNot Nothing Then
            For Each p As SqlParameter In commandParameters
                ' Nothing entries of a parameter array are skipped.
                If p IsNot Nothing Then command.Parameters.Add(p)
            Next
        End If
        Return command
    End Function

    Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
        ' Keeps the SqlCommand default timeout of 30 seconds.
        Return ExecuteNonQuery(False, connectionString, commandType, commandText, commandParameters)
    End Function

    ''' <summary>With longScript True the command has no time limit, for long scripts.</summary>
    Public Shared Function ExecuteNonQuery(ByVal longScript As Boolean, ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As SqlCommand = NewCommand(connection, commandType, commandText, commandParameters)
                ' A timeout of 0 lets the command run however long the script takes.
                If longScript Then command.CommandTimeout = 0
                Dim result As Integer = command.ExecuteNonQuery()
                ' Detaches the parameters so the same SqlParameter objects can be added to a later
                ' command, which would otherwise throw because a parameter belongs to one
                ' collection at a time; output values stay readable on the objects.
                command.Parameters.Clear()
                Return result
            End Using
        End Using
    End Function

    Public Shared Function ExecuteDataset(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataSet
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As SqlCommand = NewCommand(connection, commandType, commandText, commandParameters)
                Dim ds As New DataSet()
                Using adapter As New SqlDataAdapter(command)
                    ' The connection is already open, so Fill leaves it open; each result set of
                    ' the command becomes one table, in order, the first as Tables(0).
                    adapter.Fill(ds)
                End Using
                command.Parameters.Clear()
                Return ds
            End Using
        End Using
    End Function

    Public Shared Function ExecuteDataTable(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As DataTable
        ' A command that returns no result set gives a DataSet with no tables, and Tables(0) then
        ' throws.
        Return ExecuteDataset(connectionString, commandType, commandText, commandParameters).Tables(0)
    End Function

    Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal commandType As CommandType, ByVal commandText As String, ByVal ParamArray commandParameters() As SqlParameter) As Object
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As SqlCommand = NewCommand(connection, commandType, commandText, commandParameters)
                ' Gives the first column of the first row, Nothing when there are no rows and
                ' DBNull.Value when that cell is NULL.
                Dim result As Object = command.ExecuteScalar()
                command.Parameters.Clear()
                Return result
            End Using
        End Using
    End Function
End Class
