Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Linq
Imports System.Text.Json
Imports System.Text.Json.Serialization

Partial Public Class General
#Region "XML Encoding Utils"

    Private Shared Function DecodeWithSpecifiedEncoding(ByVal file_location As String, ByRef return_memory_stream As MemoryStream, ByVal encoding_type As Encoding) As Boolean
        Try
            'Read-in XML
            Dim file_data_array() As Byte = GetBytes(file_location, encoding_type)

            'Write to return stream
            Dim binary_writer As New BinaryWriter(return_memory_stream)
            return_memory_stream.Write(file_data_array, 0, file_data_array.Length)

            'Reset position of return stream
            return_memory_stream.Position = 0

            'Return success
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Shared Function EncodeWithSpecifiedEncoding(ByVal file_location As String, ByVal string_to_encode As String, ByVal incoming_encoding As Encoding) As Boolean
        Try
            ' Encode using 64 bit conversion to string
            Dim normal_byte_array() As Byte = incoming_encoding.GetBytes(string_to_encode)
            Dim encoded_string As String = Convert.ToBase64String(normal_byte_array)
            Dim byte_array() As Byte = incoming_encoding.GetBytes(encoded_string)

            'Create file stream and write lines
            Dim file_stream As New FileStream(file_location, FileMode.Create)
            Dim write_out As New BinaryWriter(file_stream)

            'Add filler characters
            Dim encode_return_value As Long
            ' Base64 text is ASCII, and its highest character 'z' (122) becomes 160, so adding 38
            ' never overflows a byte. Unicode zero bytes become 38.
            For encode_return_value = 0 To (byte_array.Length - 1)
                byte_array(encode_return_value) = byte_array(encode_return_value) + 38
            Next

            'Write encoded array
            For encode_return_value = 0 To (byte_array.Length - 1)
                write_out.Write(byte_array(encode_return_value))
            Next

            ' Close the file
            file_stream.Close()
            write_out.Close()

            'Return success
            Return True
        Catch ex As Exception
            'Return falure
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a unicode encoded dataset based on a xml file
    ''' </summary>
    ''' <param name="file_location">Path and filename for source xml file</param>
    ''' <param name="return_dataset">An out parameter that contains the dataset contained within the file</param>
    ''' <returns>Boolean indicating success/failure</returns>
    ''' <remarks></remarks>
    Public Shared Function GetUnicodeEncodedXMLFile(ByVal file_location As String, ByRef return_dataset As DataSet) As Boolean
        Return DecodeWithSpecifiedEncoding(file_location, return_dataset, Encoding.Unicode)
    End Function
    Public Shared Function getEncodedXMLFile(ByVal file_location As String, ByRef return_memory_stream As MemoryStream) As Boolean
        Return DecodeWithSpecifiedEncoding(file_location, return_memory_stream, Encoding.ASCII)
    End Function
    Public Shared Function getEncodedXMLFile(ByVal incoming_byte_array() As Byte, ByRef return_memory_stream As MemoryStream) As Boolean
        Try
            ' Subtract filler characters
            Dim byte_array(incoming_byte_array.Length - 1) As Byte
            Dim decode_return_value As Long
            ' This reverses the +38 applied when encoding. A byte below 38 cannot narrow back to
            ' Byte, so the catch returns False for input not made by the encoder.
            For decode_return_value = 0 To (incoming_byte_array.Length - 1)
                byte_array(decode_return_value) = incoming_byte_array(decode_return_value) - 38
            Next

            'Decode using 64 bit conversion to string
            Dim normal_char_array() As Char = Encoding.ASCII.GetChars(byte_array)
            Dim decoded_string As String = Convert.ToString(normal_char_array)
            Dim original_array() As Byte = Convert.FromBase64String(decoded_string)
            Dim original_string As String = Encoding.ASCII.GetString(original_array)

            'Write to return stream
            Dim binary_writer As New BinaryWriter(return_memory_stream)
            return_memory_stream.Write(original_array, 0, original_array.Length)

            'Reset position of return stream
            return_memory_stream.Position = 0

            'Return success
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function getEncodedXMLFile(ByVal incoming_byte_array() As Byte, ByRef return_string As String) As Boolean
        Try
            ' Subtract filler characters
            Dim byte_array(incoming_byte_array.Length - 1) As Byte
            Dim decode_return_value As Long
            For decode_return_value = 0 To (incoming_byte_array.Length - 1)
                byte_array(decode_return_value) = incoming_byte_array(decode_return_value) - 38
            Next

            'Decode using 64 bit conversion to string
            Dim normal_char_array() As Char = Encoding.ASCII.GetChars(byte_array)
            Dim decoded_string As String = Convert.ToString(normal_char_array)
            Dim original_array() As Byte = Convert.FromBase64String(decoded_string)
            Dim original_string As String = Encoding.ASCII.GetString(original_array)
            return_string = original_string

            'Return success
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Shared Function WriteUnicodeEncodedXmlFile(ByRef string_to_encode As String, ByVal file_location As String) As Boolean
        Return EncodeWithSpecifiedEncoding(file_location, string_to_encode, System.Text.Encoding.Unicode)
    End Function
    Public Shared Function WriteEncodedXMLFile(ByRef string_to_encode As String, ByVal file_location As String) As Boolean
        Return EncodeWithSpecifiedEncoding(file_location, string_to_encode, System.Text.Encoding.ASCII)
    End Function
    ''' <summary>
    ''' Gets an encoded byte array from a given ascii string
    ''' </summary>
    ''' <param name="string_to_encode">The string that should be encoded</param>
    ''' <param name="return_byte_array">Byte array that should contain the encoded results</param>
    ''' <returns>Bool indicating success/failure</returns>
    ''' <remarks></remarks>
    Public Shared Function WriteEncodedXMLFile(ByRef string_to_encode As String, ByRef return_byte_array() As Byte) As Boolean
        Try
            ' Encode using 64 bit conversion to string
            Dim normal_byte_array() As Byte = Encoding.ASCII.GetBytes(string_to_encode)
            Dim encoded_string As String = Convert.ToBase64String(normal_byte_array)
            Dim byte_array() As Byte = Encoding.ASCII.GetBytes(encoded_string)

            'Add filler characters
            Dim encode_return_value As Long
            For encode_return_value = 0 To (byte_array.Length - 1)
                byte_array(encode_return_value) = byte_array(encode_return_value) + 38
            Next

            'Pass back results and return success
            return_byte_array = byte_array
            Return True
        Catch ex As Exception
            'Return falure
            Return False
        End Try
    End Function
    Public Shared Function writeAllXml(ByRef source_dataset As DataSet, ByVal file_name As String, Optional ByVal structure_only As Boolean = False) As Boolean
        Dim xml_string As String
        Dim success As Boolean = False

        'Write XML
        Try
            'Get file IO started
            Dim file_stream As New FileStream(file_name, FileMode.Create)
            Dim write_out As New StreamWriter(file_stream)

            'Get XML
            xml_string = getAllXml(source_dataset, structure_only)
            ' The declaration line goes before the dataset XML. The file is overwritten.
            write_out.WriteLine("<?xml version=""1.0"" ?>")
            write_out.WriteLine(xml_string)

            'Reader needs to be closed
            write_out.Close()
            success = True
        Catch ex As Exception
            success = False
        End Try

        'Complete
        Return success
    End Function
#End Region

#Region "Helper methods to get a members value and set a members value using reflection.  Its meant to be used in the setting of properties from the registry in the javascript scripting"
    Public Shared Function getMember(ByVal obj As Object, ByVal invocation() As String, Optional ByVal returnMemberInfo As Boolean = False) As Object
        'Initialize default value for return
        If invocation Is Nothing Then Return Nothing
        If invocation.Length < 1 Then Return Nothing
        If obj Is Nothing Then Return Nothing

        'Render flags to ignore case within reflection
        Dim privateFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        privateFlags = privateFlags Or BindingFlags.FlattenHierarchy 'Set to flatten hierarchy
        privateFlags = privateFlags Or BindingFlags.IgnoreCase 'Ignore case

        'Determine the member type that we are searching for and process acordingly
        Dim membersFound() As MemberInfo = obj.GetType.GetMember(invocation(0), privateFlags)
        Dim returnObject As Object = Nothing
        If membersFound.Length = 0 Then Return Nothing
        ' Only the first member found decides the kind. The member is then looked up again by
        ' name, so an overloaded method name makes GetMethod throw AmbiguousMatchException, and
        ' there is no Try here to catch it.
        Select Case membersFound(0).MemberType
            Case MemberTypes.Field
                Dim objectField As FieldInfo = obj.GetType.GetField(invocation(0), privateFlags)
                ' With returnMemberInfo True, the info for the first segment is returned even when
                ' more segments follow.
                If returnMemberInfo = False Then
                    returnObject = objectField.GetValue(obj)
                Else
                    Return objectField
                End If
            Case MemberTypes.Property
                Dim objectProp As PropertyInfo = obj.GetType.GetProperty(invocation(0), privateFlags)
                If returnMemberInfo = False Then
                    returnObject = objectProp.GetValue(obj, Nothing)
                Else
                    Return objectProp
                End If
            Case MemberTypes.Method
                Dim objectMethod As MethodInfo = obj.GetType.GetMethod(invocation(0), privateFlags)
                If returnMemberInfo = False Then
                    ' Methods are invoked with no arguments, so only parameterless methods can
                    ' appear in a path.
                    returnObject = objectMethod.Invoke(obj, Nothing)
                Else
                    Return objectMethod
                End If
        End Select

        'If the invocation is only one string, then return
        If (invocation.Length = 1) Then Return returnObject

        'Create a new string array excluding the first item for recursion
        Dim recursionInvocation(0 To (invocation.Length - 2)) As String
        For lp As Integer = 1 To recursionInvocation.Length
            recursionInvocation(lp - 1) = invocation(lp)
        Next

        'Make a recursive call using the new
        'array which contains one less item and the value
        'we got above as our starting object
        Return invokeString(returnObject, recursionInvocation)
    End Function
    Public Shared Function setMember(ByRef obj As Object, ByVal invocation() As String, ByVal Value As Object, Optional ByVal Propertyindex As Object = Nothing) As Boolean
        'Initialize default value for return
        Try
            If invocation Is Nothing Then Return False
            If invocation.Length < 1 Then Return False
            If obj Is Nothing Then Return False

            'Render flags to ignore case within reflection
            Dim privateFlags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
            privateFlags = privateFlags Or BindingFlags.FlattenHierarchy 'Set to flatten hierarchy
            privateFlags = privateFlags Or BindingFlags.IgnoreCase 'Ignore case

            'Determine the member type that we are searching for and process acordingly
            Dim membersFound() As MemberInfo = obj.GetType.GetMember(invocation(0), privateFlags)
            If membersFound.Length = 0 Then Return False
            ' Only invocation(0) is used, so deeper segments are ignored. A method name or any
            ' other member kind still returns True without setting anything.
            Select Case membersFound(0).MemberType
                Case MemberTypes.Field
                    Dim objectField As FieldInfo = obj.GetType.GetField(invocation(0), privateFlags)
                    ' A Value of the wrong type throws here, and the catch turns it into False.
                    objectField.SetValue(obj, Value)
                Case MemberTypes.Property
                    Dim objectProp As PropertyInfo = obj.GetType.GetProperty(invocation(0), privateFlags)
                    ' Propertyindex is only for indexed properties. Leave it as Nothing for plain
                    ' ones.
                    objectProp.SetValue(obj, Value, Propertyindex)
            End Select

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Testing and test type related"
    Public Shared Function convertRGBStringToInteger(ByVal display_color As String) As Integer
        ' A missing color falls back to white. Fewer than three comma-separated parts throws
        ' IndexOutOfRangeException.
        If display_color Is Nothing Then display_color = "255,255,255"
        Dim str_array() As String = Split(display_color, ",")
        Dim r_val As Integer = str_array(0)
        Dim g_val As Integer = str_array(1)
        Dim b_val As Integer = str_array(2)
        ' RGB packs the value as R + G*256 + B*65536. For example, "255,0,0" gives 255 and
        ' "0,0,255" gives 16711680.
        Return RGB(r_val, g_val, b_val)
    End Function
    Public Shared Function GetComplimentaryTextColorForSeverityRank(ByVal severity_rank_int As Integer) As System.Drawing.Color
        ' Only ranks 1 and 10 get white text; every other value, including unlisted ones, gets
        ' black.
        Select Case severity_rank_int
            Case -1 'No test?
                Return Color.Black
            Case 0 'By definition, rank of zero is alwayss no recoded rank
                Return Color.Black
            Case 1 'Viewitem to view as default
                Return Color.White
            Case 5 'Urgent
                Return Color.Black
            Case 10 'Danger condition
                Return Color.White
            Case 2, 3, 4 'Various others, set to view-only colors
                Return Color.Black
            Case Else
                Return Color.Black
        End Select
    End Function
    ''' <summary>
    ''' Sets the test date to be unique to the millisecond and test_type_id.  This enables the tests to be ordered chronologically, while providing uniquess
    ''' </summary>
    Public Shared Function convertTestDateTime(ByVal date_string As String, Optional ByVal test_type_id As Integer = 0) As String
        Try
            If date_string = "" Then Return date_string
            If test_type_id > 0 Then
                ' The "s" pattern keeps whole seconds only. For example, an id of 42 appends
                ' ".000000042", so tests sort by time and then by type id.
                Dim return_val As String = DateTime.Parse(date_string).ToString("s") & "." & Format(test_type_id, "000000000")
                Return return_val
            End If

            'For 7 digit minus times, strip to retain sort order
            If Regex.IsMatch(date_string, "-[0-9]{7}") Then
                date_string = date_string.Substring(0, 19)
            End If

            Dim incoming_date As Date = CDate(date_string)
            Return incoming_date.ToString("s")
        Catch ex As Exception
            ' Any parse failure hands back the input as given, so callers can receive a string
            ' that is not a date.
            Return date_string
        End Try
    End Function
    Public Shared Function convertTestDateTimeStandardFormat(ByVal date_string As String, Optional ByVal test_type_id As Integer = 0) As String
        Try
            Dim gmt_date As DateTime = DateTime.Parse(date_string)
            ' Unlike convertTestDateTime, the suffix is always added, so an id of 0 gives
            ' ".000000000".
            Return ConvertDateToStandardFormat(gmt_date) & "." & Format(test_type_id, "000000000")
        Catch ex As Exception
            Return date_string
        End Try
    End Function
    Public Shared Function ConvertDateToStandardFormat(ByVal incoming_date As DateTime) As String
        Try
            Return incoming_date.ToString("yyyy-MM-ddTHH:mm:ss")
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            ' The Date is converted implicitly to String on this path.
            Return incoming_date
        End Try
    End Function

    Public Shared Function PDOtoSQLToken(ByVal pdo_connection_string As String) As String
        Try
            Dim sql_token_array() As String = Split(pdo_connection_string, ":")
            ' This expects at least four colon-separated parts in the order
            ' uid:password:server:catalog, and any extra parts are ignored. A part that contains a
            ' colon shifts every later field.
            Return "data source=" & sql_token_array(2) & ";initial catalog=" & sql_token_array(3) & ";uid=" & sql_token_array(0) & ";password=" & ConnectionToken.QuoteConnectionValue(sql_token_array(1)) & ";"
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Shared Function GetHealthLevel(ByRef pdo_object As Object, ByVal asset_org_site As String, ByVal asset_uuid As String, Optional ByRef health_level As Integer = -2, Optional ByRef health_name As String = "", Optional ByRef str_rgb_color As String = "", Optional ByRef int_color As Integer = -1) As Boolean
        Try
            Dim temp_dataset As New DataSet
            ' This is a late-bound call, so a missing method only shows up at run time, as an
            ' exception that returns False.
            temp_dataset = pdo_object.getAssetsList("", asset_uuid)
            If temp_dataset Is Nothing Then Return False
            ' Only the first row is read. No rows throws and returns False.
            With temp_dataset.Tables("asset").Rows(0)
                ' The ByRef outputs are written one at a time, so a failure on a later field
                ' returns False with the earlier outputs already changed.
                health_level = .Item("lc_health_level_id")
                health_name = .Item("belmemex_health_name")
                str_rgb_color = .Item("lc_color_code")
                int_color = convertRGBStringToInteger(.Item("lc_color_code"))
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Time conversions"
    Public Shared Sub addDisplayTimes(ByRef incoming_dataset As DataSet, Optional ByRef local_timezone_info As TimeZoneInfo = Nothing)
        Try
            'Check that we have a good dataset to work with
            If isValidDataset(incoming_dataset) = False Then Exit Sub

            'Enumerate and invoke for each datatable
            For Each temp_datatable As DataTable In incoming_dataset.Tables
                ' Each table is handled alone, and any exception is rethrown to the caller.
                If isValidDatatable(temp_datatable) Then addDisplayTimes(temp_datatable, local_timezone_info)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Converts all gmt fields in a datatable into local time.  Adds a display column of form of "display_canon_..." with display times for every gmt time in incoming dataset.
    ''' </summary>
    ''' <param name="incoming_datatable"></param>
    ''' <remarks></remarks>
    Public Shared Sub addDisplayTimes(ByRef incoming_datatable As DataTable, Optional ByVal local_timezone_info As TimeZoneInfo = Nothing)
        Dim display_column As String                'String for storing the name of the destination display time
        Dim gmt_column As String                    'String for storing the name of the gmt column

        'Get the number of columns in the dataset
        Dim num_columns As Integer = incoming_datatable.Columns.Count           'Number of columns currently in the dataset

        'Make sure the incoming dataset is valid
        If isValidDatatable(incoming_datatable) = False Then Exit Sub

        Try

            'Get deafult time zone info is none was passed in
            If local_timezone_info Is Nothing Then local_timezone_info = BelmemexTimeZoneInformation.CurrentTimeZone

            'Enumerate through columns looking for gmt columns
            For column As Integer = 0 To (num_columns - 1)

                'Process if we found a gmt column
                If incoming_datatable.Columns(column).ColumnName.ToLower.IndexOf("gmt") >= 0 Then

                    'Make the name of the display column and save the name of the gmt column
                    gmt_column = incoming_datatable.Columns(column).ColumnName
                    display_column = "display_" & gmt_column

                    'Check for the existance of the display column and add it if it doesn't exist
                    If incoming_datatable.Columns.Contains(display_column) = False Then
                        ' The column is typed DateTime, so a row gets a value only when the
                        ' conversion succeeds, and otherwise stays DBNull.
                        incoming_datatable.Columns.Add(display_column, System.Type.GetType("System.DateTime"))
                    End If

                    'Enumerate through the rows and fill in the display time
                    For Each incoming_datarow As DataRow In incoming_datatable.Rows

                        'Get the gmt time and convert it to validate starting data
                        Try
                            If incoming_datarow(gmt_column) IsNot DBNull.Value Then

                                'Add the display value
                                Dim gmt_value As Object = convertTestDateTime(incoming_datarow.Item(gmt_column))
                                ' convertTestDateTime is called without an id, so no suffix is
                                ' added. A value it cannot parse comes back unchanged, fails the
                                ' cast to Date, and is skipped by the InvalidCastException
                                ' handler. Other exception types still reach the outer rethrow.
                                If gmt_value <> "" Then incoming_datarow(display_column) = TimeZoneInfo.ConvertTimeFromUtc(gmt_value, local_timezone_info)
                            End If

                        Catch ex As InvalidCastException
                            'Skip values that cannot be converted
                        End Try
                    Next
                End If
            Next

        Catch ex As Exception

            'Rethrow
            Throw ex
        End Try
    End Sub

    Public Shared Function getDisplayTimeViaTZ(ByVal gmt_val As String, Optional ByVal local_timezone_info As TimeZoneInfo = Nothing) As String
        Dim return_val As String = ""
        Try
            If local_timezone_info Is Nothing Then local_timezone_info = BelmemexTimeZoneInformation.CurrentTimeZone
            If String.IsNullOrWhiteSpace(gmt_val) = False Then
                Dim converted_val As Object = convertTestDateTime(gmt_val)
                If converted_val <> "" Then
                    ' The local DateTime is returned as a String through implicit conversion.
                    ' Blank input or any failure gives "".
                    return_val = TimeZoneInfo.ConvertTimeFromUtc(converted_val, local_timezone_info)
                End If
            End If
            Return return_val
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Sub stripDisplayTimes(ByRef incoming_dataset As DataSet)
        Try
            'Check that we have a good dataset to work with
            If isValidDataset(incoming_dataset) = False Then Exit Sub

            'Enumerate and invoke for each datatable
            For Each temp_datatable As DataTable In incoming_dataset.Tables
                If isValidDatatable(temp_datatable) = True Then stripDisplayTimes(temp_datatable)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Shared Sub stripDisplayTimes(ByRef incoming_datatable As DataTable)
        Dim arrColumns As ArrayList                 'To enum columns to be removed
        Dim column_name As String                   'To manipulate column names during enumeration

        'Validate inputs
        Try
            If isValidDatatable(incoming_datatable) = False Then Exit Sub

            'Enum through columns
            arrColumns = New ArrayList
            ' Names are collected first and removed afterwards, because removing a column inside
            ' For Each over Columns invalidates the enumerator.
            For Each temp_column As DataColumn In incoming_datatable.Columns
                column_name = temp_column.ColumnName.ToLower
                If (column_name.StartsWith("display_") = True) And (column_name.IndexOf("gmt") >= 0) Then arrColumns.Add(column_name)
            Next

            'Enum through and remove columns
            For Each remove_column As String In arrColumns
                incoming_datatable.Columns.Remove(remove_column)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

#Region "Data reformatting"
    ''' <summary>
    ''' Returns a data set containing only the rows who have a pending_val field of other than 0 (default status)
    ''' </summary>
    ''' <param name="incoming_dataset">Source data set to be processed</param>
    ''' <returns>Filtered dataset with only pending values</returns>
    ''' <remarks></remarks>
    Public Shared Function getPending(ByRef incoming_dataset As DataSet, Optional ByVal pending_val_filter As Integer = 0) As DataSet
        ' This runs before the Try, so a Nothing dataset throws to the caller instead of returning
        ' Nothing.
        Dim return_dataset As DataSet = New DataSet(incoming_dataset.DataSetName)             'Dataset to be returned
        Dim working_datatable As DataTable = New DataTable                                    'Internal datatable being processed

        'Get the sub-table
        Dim select_string As String                                 'Used to perform select actions
        Try
            'If pending_val_filter = 0 then it indicates no specified filter so select anything in a state for concern (i.e. 1,2,3), else filter by desired state
            If pending_val_filter = 0 Then
                ' A filter of 0 means any of states 1, 2 or 3. Any other value matches exactly one
                ' state.
                select_string = "lc_ispending IN ('" & 1 & "','" & 2 & "','" & 3 & "')"
            Else

                'Maintain scalar integer filtering for backwards compatibility
                select_string = "lc_ispending = '" & pending_val_filter & "'"
            End If

            'Process all tables in the data set
            For Each temp_datatable As DataTable In incoming_dataset.Tables

                'Copy the selection to a table
                working_datatable = copySelectionToTable(select_string, temp_datatable, Nothing)

                'Add the resulting table if it could be obtained and has rows in it
                If isValidDatatable(working_datatable) Then return_dataset.Tables.Add(working_datatable)

            Next
        Catch ex As Exception

            'Any failure returns a null dataset
            Return Nothing
        End Try

        'Return the result
        Return return_dataset
    End Function
#End Region

#Region "Interconvert xml string and dataset"

    Public Shared Function GetInnerDataSet(ByVal parent_dataSet As DataSet, Optional ByVal field_name As String = "data_value") As DataSet
        'Initialize an ascii encoding object and dataset to return
        Dim enc As New System.Text.ASCIIEncoding
        Dim inner_dataset As New DataSet

        'Add in try/catch wrapper to iterate through the possible subdataset types
        Try
            'Convert and read the encoded data blob to a string that can be loaded to retrieve the subdataset field
            Dim data_blob() As Byte = parent_dataSet.Tables(0).Rows(0)(field_name)
            Dim data_string As String = enc.GetString(data_blob)
            Dim xml_doc As New Xml.XmlDocument
            xml_doc.LoadXml(data_string)
            Dim data_xml As String = xml_doc.InnerXml
            Dim xml_reader As New Xml.XmlTextReader(data_xml, Xml.XmlNodeType.Document, Nothing)
            ' With no resolver, DTDs and external entities referenced by the blob are not fetched.
            xml_reader.XmlResolver = Nothing
            inner_dataset.ReadXml(xml_reader)

        Catch ex As Exception
            'Indicate failure in dataset and return
            inner_dataset = New DataSet
        End Try
        Return inner_dataset
    End Function
    Public Shared Function GetInnerDataSet(ByVal parent_datarow As DataRow, Optional ByVal field_name As String = "data_value") As DataSet
        'Initialize an ascii encoding object and dataset to return
        Dim enc As New System.Text.ASCIIEncoding
        Dim inner_dataset As New DataSet

        'Add in try/catch wrapper to iterate through the possible subdataset types
        Try
            'Convert and read the encoded data blob to a string that can be loaded to retrieve the subdataset field
            Dim data_blob() As Byte = parent_datarow(field_name)
            Dim data_string As String = enc.GetString(data_blob)
            Dim xml_doc As New Xml.XmlDocument
            xml_doc.LoadXml(data_string)
            Dim data_xml As String = xml_doc.InnerXml
            Dim xml_reader As New Xml.XmlTextReader(data_xml, Xml.XmlNodeType.Document, Nothing)
            xml_reader.XmlResolver = Nothing
            inner_dataset.ReadXml(xml_reader)

        Catch ex As Exception
            'Indicate failure in dataset and return
            inner_dataset = New DataSet
        End Try
        Return inner_dataset
    End Function

    Public Shared Function DataSetToByteArray(ByVal inner_dataset As DataSet) As Byte()
        Try
            'Pass the inner dataset as xml string to create the blob
            Dim inner_string As String = inner_dataset.GetXml
            Dim ascii_encoder As New ASCIIEncoding
            ' ASCII turns any non-ASCII character into '?', so such text does not round-trip.
            Dim data_blob() As Byte = ascii_encoder.GetBytes(inner_string)

            'Return the data blob
            Return data_blob
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "Special extraction routines"
    Public Shared Function GetAAFromDataSet(ByVal aa_settings_dataset As DataSet, ByVal asset_org_site As String, ByVal asset_UUID As String, ByVal lc_aa_local_as As String, ByVal user_g_aa_id As String) As DataSet
        'Validate dataset
        Try
            ' The asset list is tried first by asset_UUID. The user list is used only when
            ' lc_aa_local_as is "0".
            If aa_settings_dataset.Tables.Contains("asset_aa_mlocs") = False Then
                ' And does not short-circuit, so the user table is queried even when
                ' lc_aa_local_as is not "0". A missing table then throws, and the catch returns
                ' Nothing.
                If (lc_aa_local_as = "0") And (aa_settings_dataset.Tables("user_aa_mlocs").Select("user_g_aa_id = '" & user_g_aa_id & "'").Length > 0) Then
                    'Return Rulesets from general aa list
                    Return General.copySelectionToNewDataset(aa_settings_dataset.Tables("user_aa_mlocs"), "user_g_aa_id = '" & user_g_aa_id & "'", "NewDataSet")
                Else
                    Return Nothing
                End If
            ElseIf aa_settings_dataset.Tables.Contains("user_aa_mlocs") = False Then
                ' Ids are concatenated into the filter text, so a quote in an id breaks the
                ' expression and the catch returns Nothing.
                If (aa_settings_dataset.Tables("asset_aa_mlocs").Select("asset_UUID = '" & asset_UUID & "'").Length > 0) Then
                    'Return Rulesets from asset aa list
                    Return General.copySelectionToNewDataset(aa_settings_dataset.Tables("asset_aa_mlocs"), "asset_UUID = '" & asset_UUID & "'", "NewDataSet")
                Else
                    Return Nothing
                End If
            Else
                'Logically return first item
                If (aa_settings_dataset.Tables("asset_aa_mlocs").Select("asset_UUID = '" & asset_UUID & "'").Length > 0) Then
                    'Return Rulesets from asset aa list
                    Return General.copySelectionToNewDataset(aa_settings_dataset.Tables("asset_aa_mlocs"), "asset_UUID = '" & asset_UUID & "'", "NewDataSet")
                ElseIf (lc_aa_local_as = "0") And (aa_settings_dataset.Tables("user_aa_mlocs").Select("user_g_aa_id = '" & user_g_aa_id & "'").Length > 0) Then
                    'Return Rulesets from general aa list
                    Return General.copySelectionToNewDataset(aa_settings_dataset.Tables("user_aa_mlocs"), "user_g_aa_id = '" & user_g_aa_id & "'", "NewDataSet")
                Else
                    Return Nothing
                End If
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
