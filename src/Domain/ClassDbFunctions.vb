Imports System.Configuration
Imports Npgsql

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Data access shared by the BLL classes: parameterised SQL on the CAS connection string.
    ''' The arguments after the SQL text are parameter name and value pairs; a value of Nothing
    ''' (a request value that was not sent) goes to the query as an empty string.
    ''' </summary>
    Public Class ClassDbFunctions

        Private Function OpenCommand(ByVal sql As String, ByVal args() As Object) As NpgsqlCommand
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            Dim cmd As New NpgsqlCommand(sql, con)
            For i As Integer = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), ""))
            Next
            con.Open()
            Return cmd
        End Function

        Public Function GetDataTable(ByVal sql As String, ByVal ParamArray args() As Object) As DataTable
            Dim dt As New DataTable()
            Using cmd As NpgsqlCommand = OpenCommand(sql, args)
                Using cmd.Connection
                    Call New NpgsqlDataAdapter(cmd).Fill(dt)
                End Using
            End Using
            Return dt
        End Function

        Public Function ExecuteNonQuery(ByVal sql As String, ByVal ParamArray args() As Object) As Integer
            Using cmd As NpgsqlCommand = OpenCommand(sql, args)
                Using cmd.Connection
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

    End Class

End Namespace
