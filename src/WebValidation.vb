''' <summary>
''' Each method wraps a call to a web-service object found by reflection. It sends a
''' &lt;method&gt;_req XML request and reads the XML reply.
''' </summary>
Public Class WebValidation

    ''' <summary>
    ''' Returns the status row_count. It returns -1 when the reply has no status element or on any
    ''' error. Outputs assigned before a failure keep their new values.
    ''' </summary>
    Public Shared Function validateUserRequest(ByRef pds_obj As Object,
                                                ByVal web_settings_sql_connection As String,
                                                ByVal web_token As String,
                                                ByRef return_agent_org_site As String,
                                                ByRef return_agent_uuid As String,
                                                ByRef return_agent_name As String,
                                                ByRef return_client_aes_key As String,
                                                ByRef return_server_aes_key As String,
                                                ByVal webSettings_enable_token_timeout As Boolean,
                                                ByVal webSettings_alotted_token_intervals As Long) As Integer
        Dim method_name As String = "validateUserRequest"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim sessionToken() As String
        Dim enable_token_timeout_tiny_int As Integer = 0
        Dim error_str As String = ""

        Dim row_count As Integer = 0
        Dim ackNode As Xml.XmlNode

        Dim AESKey64Str As String = ""

        Try
            ' web_token must be "session_id;token". Without a ';' the index 1 throws and -1 is
            ' returned. Parts after the second are ignored.
            sessionToken = web_token.Split(";")

            ' The flag is sent as 1 or 0, not as the Boolean text "True"/"False" used for
            ' renew_token.
            If webSettings_enable_token_timeout Then enable_token_timeout_tiny_int = 1
            ' Each string value is escaped because it sits inside a single-quoted attribute.
            ' Numbers are concatenated as they are.
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
            "<belmemex_interface>" &
            "<validateUserRequest_req>" &
            "<param sConnectToken='" & Security.SecurityElement.Escape(web_settings_sql_connection) & "' session_id='" & Security.SecurityElement.Escape(sessionToken(0)) & "' token='" & Security.SecurityElement.Escape(sessionToken(1)) & "' token_interval='" & webSettings_alotted_token_intervals & "' enable_token_timeout='" & enable_token_timeout_tiny_int & "'/>" &
            "</validateUserRequest_req>" &
            "</belmemex_interface>"

            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            ' Matching ignores case and includes static and non-public members. A missing method
            ' leaves m Nothing, and the next line then throws and -1 is returned.
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            ' The argument array matches the target's parameter count. Only the first slot gets
            ' the request, and the rest stay Nothing.
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            ' The Object result is converted to XmlDocument here, and any other return type throws
            ' into the catch.
            r = m.Invoke(ws, o)
            ' The reply must contain a validateUserRequest_ack element with a param child, or the
            ' reads below throw.
            ackNode = r.GetElementsByTagName(method_name & "_ack").Item(0)

            ' The org site is always empty on this path, unlike validateCCOMRequest, which reads
            ' agent_org_site.
            return_agent_org_site = ""
            return_agent_uuid = ackNode.Item("param").Attributes("agent_uuid").Value()
            return_agent_name = ackNode.Item("param").Attributes("agent_name").Value()
            return_client_aes_key = ackNode.Item("param").Attributes("payload").Value()
            return_server_aes_key = ackNode.Item("param").Attributes("db_payload").Value()

            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                ' A non-numeric row_count makes CInt throw, giving -1.
                row_count = CInt(oXmlNodeList.Item(0).Attributes("row_count").Value())
            Else
                row_count = -1
            End If

            error_str &= "count = " & oXmlNodeList.Count
        Catch ex As Exception
            error_str &= Environment.NewLine & "ERROR - " & Environment.NewLine & ex.Message
            row_count = -1
        End Try

        ' Written on every call, including failures.
        Console.WriteLine("VALID USER REQ - " & error_str)
        Return row_count
    End Function

    ''' <summary>
    ''' Calls the service method updateAgentInfoToken. Returns True only when status success is
    ''' exactly "1", and only then is new_token assigned. Otherwise new_token keeps its prior value.
    ''' </summary>
    Public Shared Function updateUserToken(ByRef pds_obj As Object,
                                           ByVal session_id_and_token As String,
                                           ByRef new_token As String,
                                           ByVal webSettings_sql_connection As String,
                                           ByVal webSettings_alotted_token_intervals As Long,
                                           ByVal webSetting_renew_token As Boolean) As Boolean
        'Purpose: Token is valid up to a user set time called alloted_token_interval.  
        '         This interval is stored in the tokenTimeoutInterval column of the table called Enterprise_Preferences.
        '         Performing a tasks that involve a communication with the EMAX will initiate a call to 
        '         thL updateAgentInfoToken subroutine.  The Web Services method updateAgentInfoToken is called to either 
        '         update the token of check the expiration of the token.  If the token expired then the user will need to 
        '         login on the Setting page to get a new token.  The new token is obtain in the pds_Agent_Info table.
        '         The checking of the token could have desired effects.  Take, for example, a user given enough alloted
        '         intervals.  Clicking on an EMAX that is updating the CPU application will prevent the from increasing
        '         time and causing the token to expire before it is due.  This will prevent the update from causing
        '         cause a token timeout.

        Dim method_name As String = "updateAgentInfoToken"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim session_tokens() As String
        Dim token_is_set As Boolean = False

        Try
            ' Needs the "session_id;token" form. A missing ';' throws and the method returns
            ' False.
            session_tokens = session_id_and_token.Split(";")

            ' renew_token is concatenated as a Boolean, so it is sent as "True" or "False", not
            ' 1/0.
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
            "<belmemex_interface>" &
            "<updateAgentInfoToken_req>" &
            "<param sConnectToken='" & Security.SecurityElement.Escape(webSettings_sql_connection) & "' session_id='" & Security.SecurityElement.Escape(session_tokens(0)) & "' token='" & Security.SecurityElement.Escape(session_tokens(1)) & "' tokenTimeoutInterval='" & webSettings_alotted_token_intervals & "' renew_token='" & webSetting_renew_token & "'/>" &
            "</updateAgentInfoToken_req>" &
            "</belmemex_interface>"

            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            r = m.Invoke(ws, o)
            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                ' A status element without a success attribute throws here, giving False.
                If oXmlNodeList.Item(0).Attributes("success").Value = "1" Then
                    new_token = oXmlNodeList.Item(0).Attributes("new_token").Value
                    token_is_set = True
                End If
            End If
        Catch ex As Exception
            token_is_set = False
        End Try
        Return token_is_set
    End Function
    ''' <summary>
    ''' Returns "" when the reply has no status element, has no enterprise_id element, or the call
    ''' fails.
    ''' </summary>
    Public Shared Function getEnterpriseID(ByRef pds_obj As Object,
                                           ByVal web_settings_sql_connection As String) As String
        ' Purpose: get field tester's enterprise_id from site table
        ' Returns enterprise_id

        Dim method_name As String = "getTableDataList"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim enterprise_id As String = ""

        Try
            ' The filter sits in a double-quoted attribute because it contains single quotes.
            ' &lt;&gt; is parsed back to <>. Rows are sorted by enterprise_id descending, and only
            ' the first is used.
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
                               "<belmemex_interface>" &
                               "<getTableDataList_req>" &
                               "<param sConnectToken='" & Security.SecurityElement.Escape(web_settings_sql_connection) &
                                      "' sTablesName='site' whereFilter=""where site_code&lt;&gt;'0000000000000000' and site_code&lt;&gt;'000003F0066FD34F' and st_type_code='2' and rstat_type_code&lt;&gt;'2' order by enterprise_id desc "" " & " />" &
                               "</getTableDataList_req>" &
                               "</belmemex_interface>"
            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            r = m.Invoke(ws, o)
            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                Dim tableDataNodes As Xml.XmlNodeList = r.GetElementsByTagName("enterprise_id")
                ' A status element with no enterprise_id rows leaves index 0 Nothing, which throws
                ' and returns "".
                enterprise_id = CStr(tableDataNodes(0).InnerXml)
            End If
        Catch ex As Exception
            enterprise_id = ""
        End Try
        Return enterprise_id
    End Function
    ''' <summary>
    ''' Returns the decoded key bytes. It returns Nothing when there is no status element, no
    ''' aes_string rows, invalid base64 or any error.
    ''' </summary>
    Public Shared Function getAESKey(ByRef pds_obj As Object,
                                     ByVal web_settings_sql_connection As String,
                                     ByVal enterprise_id As String) As Byte()
        Dim method_name As String = "getTableDataList"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim b64_bytes() As Byte = Nothing

        Dim b64 As String = ""

        Try
            ' [Call A Web Service] Set Up XML For the Call 
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
            "<belmemex_interface>" &
            "<getTableDataList_req>" &
                              "<param sConnectToken='" & Security.SecurityElement.Escape(web_settings_sql_connection) & "' sTablesName='aes' whereFilter=""where enterprise_id='" & Security.SecurityElement.Escape(Replace(enterprise_id, "'", "''")) & "'"" />" &
                              "</getTableDataList_req>" &
            "</belmemex_interface>"
            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            r = m.Invoke(ws, o)
            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                Dim tableDataNodes As Xml.XmlNodeList = r.GetElementsByTagName("aes_string")

                ' Each row is decoded in turn and overwrites b64_bytes, so with several rows the
                ' last one is returned. One bad base64 row makes the result Nothing.
                For Idx As Integer = 0 To tableDataNodes.Count - 1
                    b64 = CStr(tableDataNodes(Idx).InnerXml)
                    b64_bytes = Convert.FromBase64String(b64)

                Next
            End If

        Catch ex As Exception
            b64_bytes = Nothing
        End Try
        Return b64_bytes
    End Function

    ''' <summary>
    ''' Same contract as validateUserRequest. It also returns agent_org_site, returns no AES keys,
    ''' and takes the timeout arguments before the outputs.
    ''' </summary>
    Public Shared Function validateCCOMRequest(ByRef pds_obj As Object,
                                                ByVal web_settings_sql_connection As String,
                                                ByVal web_token As String,
                                                ByVal web_settings_enable_token_timeout As Boolean,
                                                ByVal web_settings_alotted_token_intervals As Long,
                                                ByRef return_agent_org_site As String,
                                                ByRef return_agent_uuid As String,
                                                ByRef return_agent_name As String) As Integer
        Dim method_name As String = "validateCCOMRequest"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim sessionToken() As String
        Dim enable_token_timeout_tiny_int As Integer = 0
        Dim error_str As String = ""

        Dim row_count As Integer = 0
        Dim ackNode As Xml.XmlNode

        Dim AESKey64Str As String = ""

        Try
            sessionToken = web_token.Split(";")

            If web_settings_enable_token_timeout Then enable_token_timeout_tiny_int = 1
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
            "<belmemex_interface>" &
            "<validateCCOMRequest_req>" &
            "<param sConnectToken='" & Security.SecurityElement.Escape(web_settings_sql_connection) & "' session_id='" & Security.SecurityElement.Escape(sessionToken(0)) & "' token='" & Security.SecurityElement.Escape(sessionToken(1)) & "' token_interval='" & web_settings_alotted_token_intervals & "' enable_token_timeout='" & enable_token_timeout_tiny_int & "'/>" &
            "</validateCCOMRequest_req>" &
            "</belmemex_interface>"

            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            r = m.Invoke(ws, o)
            ackNode = r.GetElementsByTagName(method_name & "_ack").Item(0)

            ' The reply's param element must carry agent_org_site here, or the call returns -1.
            return_agent_org_site = ackNode.Item("param").Attributes("agent_org_site").Value()
            return_agent_uuid = ackNode.Item("param").Attributes("agent_uuid").Value()
            return_agent_name = ackNode.Item("param").Attributes("agent_name").Value()

            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                row_count = CInt(oXmlNodeList.Item(0).Attributes("row_count").Value())
            Else
                row_count = -1
            End If

            error_str &= "count = " & oXmlNodeList.Count
        Catch ex As Exception
            error_str &= Environment.NewLine & "ERROR - " & Environment.NewLine & ex.Message
            row_count = -1
        End Try

        ' Uses the same console prefix as validateUserRequest.
        Console.WriteLine("VALID USER REQ - " & error_str)
        Return row_count
    End Function

    ''' <summary>
    ''' Same contract as updateUserToken, but calls updateCCOMInfoToken. return_new_token is set
    ''' only when success is "1".
    ''' </summary>
    Public Shared Function updateCCOMInfoToken(ByRef pds_obj As Object,
                                               ByVal session_id_and_token As String,
                                               ByRef return_new_token As String,
                                               ByVal web_settings_sql_connection As String,
                                               ByVal web_settings_alotted_token_intervals As Long,
                                               ByVal web_setting_renew_token As Boolean) As Boolean
        'Purpose: Token is valid up to a user set time called alloted_token_interval.  
        '         This interval is stored in the tokenTimeoutInterval column of the table called Enterprise_Preferences.
        '         Performing a tasks that involve a communication with the EMAX will initiate a call to 
        '         thL updateAgentInfoToken subroutine.  The Web Services method updateAgentInfoToken is called to either 
        '         update the token of check the expiration of the token.  If the token expired then the user will need to 
        '         login on the Setting page to get a new token.  The new token is obtain in the pds_Agent_Info table.
        '         The checking of the token could have desired effects.  Take, for example, a user given enough alloted
        '         intervals.  Clicking on an EMAX that is updating the CPU application will prevent the from increasing
        '         time and causing the token to expire before it is due.  This will prevent the update from causing
        '         cause a token timeout.

        Dim method_name As String = "updateCCOMInfoToken"
        Dim t As Type = Nothing
        Dim ws As Object = Nothing

        Dim oXmlDoc As New Xml.XmlDocument
        Dim oXmlNodeList As Xml.XmlNodeList
        Dim session_tokens() As String
        Dim token_is_set As Boolean = False

        Try
            session_tokens = session_id_and_token.Split(";")

            ' renew_token is sent as "True" or "False", as in updateUserToken.
            oXmlDoc.InnerXml = "<?xml version=""1.0""?>" &
            "<belmemex_interface>" &
            "<updateCCOMInfoToken_req>" &
            "<param sConnectToken='" & Security.SecurityElement.Escape(web_settings_sql_connection) & "' session_id='" & Security.SecurityElement.Escape(session_tokens(0)) & "' token='" & Security.SecurityElement.Escape(session_tokens(1)) & "' tokenTimeoutInterval='" & web_settings_alotted_token_intervals & "' renew_token='" & web_setting_renew_token & "'/>" &
            "</updateCCOMInfoToken_req>" &
            "</belmemex_interface>"

            t = pds_obj.GetType
            ws = pds_obj

            ' Call a web 
            Dim Flags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.FlattenHierarchy
            Dim m As Reflection.MethodInfo = t.GetMethod(method_name, Flags)
            Dim p As Reflection.ParameterInfo() = m.GetParameters()
            Dim o(p.Length - 1) As Object
            Dim r As New Xml.XmlDocument
            o(0) = oXmlDoc
            r = m.Invoke(ws, o)
            oXmlNodeList = r.GetElementsByTagName("status")
            If oXmlNodeList.Count > 0 Then
                If oXmlNodeList.Item(0).Attributes("success").Value = "1" Then
                    return_new_token = oXmlNodeList.Item(0).Attributes("new_token").Value
                    token_is_set = True
                End If
            End If
        Catch ex As Exception
            token_is_set = False
        End Try
        Return token_is_set
    End Function
End Class
