Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>Runs parameterised SQL against the database of the MainDb connection string.</summary>
    Friend Module Db

        Private Function Open() As NpgsqlConnection
            Dim conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("MainDb").ConnectionString)
            conn.Open()
            Return conn
        End Function

        Private Function Command(ByVal conn As NpgsqlConnection, ByVal sql As String, ByVal params As Object()) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(sql, conn)
            For i As Integer = 0 To params.Length - 1 Step 2
                cmd.Parameters.AddWithValue(CStr(params(i)), params(i + 1))
            Next
            Return cmd
        End Function

        ''' <summary>The rows of a query; params are name, value pairs.</summary>
        Public Function Query(ByVal sql As String, ByVal ParamArray params As Object()) As DataTable
            Dim table As New DataTable
            Using conn As NpgsqlConnection = Open(), cmd As NpgsqlCommand = Command(conn, sql, params)
                Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                    table.Load(reader)
                End Using
            End Using
            Return table
        End Function

        ''' <summary>The count of rows a statement changed; params are name, value pairs.</summary>
        Public Function Execute(ByVal sql As String, ByVal ParamArray params As Object()) As Integer
            Using conn As NpgsqlConnection = Open(), cmd As NpgsqlCommand = Command(conn, sql, params)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

    End Module

End Namespace
