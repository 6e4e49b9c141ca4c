Public Class dbEmployeeTrafficTracking
    ''' <summary>
    ''' Opens a connection from the connection string, runs the command as the stored procedure
    ''' its text names, and closes the connection again. Errors reach the caller.
    ''' </summary>
    Public Shared Sub ExecuteCMD(ByVal connectionString As String, ByVal cmd As SqlClient.SqlCommand)
        Using conn As New SqlClient.SqlConnection(connectionString)
            cmd.Connection = conn
            cmd.CommandType = CommandType.StoredProcedure
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
