' Writes one outgoing traffic entry by building a parameterized SqlCommand for
' ccom_integration_outgoing_traffic and handing it to dbEmployeeTrafficTracking.ExecuteCMD with
' the SQL-authentication connection string. Any exception is caught and discarded, so a failed
' write returns to the caller silently.
Option Strict On


Public Class dbCComTrafficTracking
    Public Shared Sub addOutgoingEntry(ByVal connectionString As belmemex.util.ConnectionToken,
                                ByVal entID As Integer,
                                ByVal agentOrgSite As String,
                                ByVal agentID As Integer,
                                ByVal agentName As String,
                                ByVal currDate As String,
                                ByVal precompressedByteSize As Integer)


        Dim cmd As New SqlClient.SqlCommand("ccom_integration_outgoing_traffic")
        Try
            ' Parameter names and SQL types must line up with what
            ' ccom_integration_outgoing_traffic takes. The date is sent as NChar text, so its
            ' format is whatever string the caller passes.
            cmd.Parameters.Add("@entID", SqlDbType.Int).Value = entID
            cmd.Parameters.Add("@agentOrgSite", SqlDbType.Char).Value = agentOrgSite
            cmd.Parameters.Add("@agentID", SqlDbType.Int).Value = agentID
            cmd.Parameters.Add("@agentName", SqlDbType.NChar).Value = agentName
            cmd.Parameters.Add("@date", SqlDbType.NChar).Value = currDate
            cmd.Parameters.Add("@precompressedBytes", SqlDbType.Int).Value = precompressedByteSize

            dbEmployeeTrafficTracking.ExecuteCMD(connectionString.GetSqlAuthenticationConnectionString, cmd)
        Catch ex As Exception

        End Try

    End Sub
End Class
