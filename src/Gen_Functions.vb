' Gathers shared helpers for the General class together with small standalone types. The General
' helpers take an untyped data-access object, call its methods late bound to fetch DataSets, and
' read the first row of the first table. Callers may pass a DataSet they already hold to skip that
' fetch. Other helpers turn a GUID into a digit string, round number text, test e-mail syntax and
' pack event identifiers into XML. Logger appends exception chains to a file chosen at
' construction, GuiItem pairs display text with a tag for list controls, and the nested classes of
' methodInterfaceObjects carry parameters and results between methods.
Imports System
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Drawing
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Collections.Generic


Partial Public Class General

#Region "belmemex.util.General Structures"
    ''' <summary>
    ''' Values match the product type codes Windows reports in the product type byte of
    ''' OSVERSIONINFOEX, so a read wProductType can be compared against them directly.
    ''' </summary>
    Public Enum WinPlatform As Byte
        VER_NT_WORKSTATION = 1
        VER_NT_DOMAIN_CONTROLLER = 2
        VER_NT_SERVER = 3
    End Enum

    ''' <summary>
    ''' Bit flags, so several can be set at once; test one with And, e.g. (mask And
    ''' VER_SUITE_TERMINAL) &lt;&gt; 0. The largest flag, &amp;H4000, still fits the Int16
    ''' wSuiteMask field of OSVERSIONINFOEX.
    ''' </summary>
    Public Enum WinSuiteMask As Integer
        VER_SUITE_SMALLBUSINESS = &H1
        VER_SUITE_ENTERPRISE = &H2
        VER_SUITE_BACKOFFICE = &H4
        VER_SUITE_COMMUNICATIONS = &H8
        VER_SUITE_TERMINAL = &H10
        VER_SUITE_SMALLBUSINESS_RESTRICTED = &H20
        VER_SUITE_EMBEDDEDNT = &H40
        VER_SUITE_DATACENTER = &H80
        VER_SUITE_SINGLEUSERTS = &H100
        VER_SUITE_PERSONAL = &H200
        VER_SUITE_BLADE = &H400
        VER_SUITE_STORAGE_SERVER = &H2000
        VER_SUITE_COMPUTE_SERVER = &H4000&
    End Enum

    ''' <summary>
    ''' Groups Windows major version numbers; major version 5 alone covers three releases, so the
    ''' minor version is needed to tell those apart.
    ''' </summary>
    Public Enum OSMajorVersion As Byte
        VER_OS_NT4 = 4
        VER_OS_2K_XP_2K3 = 5
        VER_OS_VISTA_LONGHORN = 6
    End Enum

    ''' <summary>
    ''' Field order and sizes follow the Win32 OSVERSIONINFO layout, so the structure can be passed
    ''' to native version calls, which expect dwOSVersionInfoSize to hold the marshaled size (for
    ''' instance from Marshal.SizeOf) before the call.
    ''' </summary>
    Structure OSVERSIONINFO
        Dim dwOSVersionInfoSize As Integer
        Dim dwMajorVersion As Integer
        Dim dwMinorVersion As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformID As Integer
        ''' <summary>
        ''' ByValTStr with SizeConst 128 marshals the string as an inline fixed buffer of 128
        ''' characters rather than a pointer, matching the native layout; longer text is cut to fit.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Public szCSDVersion As String
    End Structure

    ''' <summary>
    ''' Extends OSVERSIONINFO with service pack, suite and product fields; the leading fields keep
    ''' the same order so the shared prefix lines up. wSuiteMask holds WinSuiteMask flags and
    ''' wProductType a WinPlatform value.
    ''' </summary>
    Structure OSVERSIONINFOEX
        Dim dwOSVersionInfoSize As Integer
        Dim dwMajorVersion As Integer
        Dim dwMinorVersion As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformID As Integer
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=128)> Dim szCSDVersion As String
        Dim wServicePackMajor As Int16
        Dim wServicePackMinor As Int16
        Dim wSuiteMask As Int16
        Dim wProductType As Byte
        Dim wReserved As Byte
    End Structure

    ''' <summary>
    ''' Sequential Integer fields mirror the native SYSTEM_INFO record; marshaling maps fields by
    ''' position, so their order must not change.
    ''' </summary>
    Structure SYSTEM_INFO
        Dim dwOemID As Integer
        Dim dwPageSize As Integer
        Dim wProcessorArchitecture As Integer
        Dim lpMinimumApplicationAddress As Integer
        Dim lpMaximumApplicationAddress As Integer
        Dim dwActiveProcessorMask As Integer
        Dim dwNumberOrfProcessors As Integer
        Dim dwProcessorType As Integer
        Dim dwAllocationGranularity As Integer
        Dim dwReserved As Integer
    End Structure
#End Region

#Region "Enumerators"
    ''' <summary>
    ''' Severity scale where larger numbers mean worse condition, with gaps (0, 1, 5, 10); negative
    ''' values mark records not tested or not assigned.
    ''' </summary>
    Public Enum enumSeverityName
        NotTested = -2
        NotAssigned = -1
        Good = 0
        Observe = 1
        Caution = 5
        Severe = 10
    End Enum
    ''' <summary>
    ''' Runs the other way from enumSeverityName: Good is 5 and Severe is 2, so higher means
    ''' healthier, and NotAssigned is 0 here but -1 there, so one scale cannot be turned into the
    ''' other by casting the number.
    ''' </summary>
    Public Enum enumHealthLevel
        NotTested = -2
        NotAssigned = 0
        Good = 5
        Observe = 4
        Caution = 3
        Severe = 2
    End Enum
#End Region

#Region "General Functions"
    ''' <summary>
    ''' Compares drive ratings with asset ratings and asks the user, through Yes/No message boxes,
    ''' whether to go on when a drive value lies outside ±10% of the asset's. Returns True when
    ''' there is no drive row, the type id is not 1, 2 or 4, every value is in range, or the user
    ''' answers Yes each time; False on the first No or on any error. The optional DataTable and
    ''' DataSet let callers reuse data they already fetched.
    ''' </summary>
    Private Shared Function checkIfSegmentDriveFieldsAreCompatibleWithAssetFields(ByRef pdo_object As Object, _
                                                                           ByVal belmemex_as_type_id As Integer, _
                                                                           ByVal asset_uuid As String, _
                                                                           ByVal segment_uuid As String, _
                                                                           Optional ByVal asset_num_data_datatable As DataTable = Nothing, _
                                                                           Optional ByVal drive_on_segment_dataset As DataSet = Nothing) As Boolean

        ' Starts True so that skipped checks count as compatible; each No answer sets False and
        ' Exit Try jumps past the remaining checks.
        Dim ret_x = True
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check if a drive is set on the selected Segment/Motor
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim ds_drive As DataSet
            If (Not (drive_on_segment_dataset Is Nothing)) Then
                ds_drive = drive_on_segment_dataset
            Else
                ' Late-bound call; the returned DataSet must have rows in its first table and a
                ' table named drive_on_segment for the checks below to run.
                ds_drive = pdo_object.getDriveOnSegment(segment_uuid)
            End If

            If ds_drive.Tables(0).Rows.Count > 0 Then
                ' Only type ids 1, 2 and 4 are checked; any other id leaves the result True.
                If (belmemex_as_type_id = 1 Or _
                    belmemex_as_type_id = 2 Or _
                    belmemex_as_type_id = 4) Then
                    Dim asset_num_data_dt As DataTable
                    Dim asset_num_data_ds As DataSet
                    If (Not (asset_num_data_datatable Is Nothing)) Then
                        asset_num_data_dt = asset_num_data_datatable
                    Else
                        ' Fetches only the four an_type_code values selected below: 98 and 115 for
                        ' every checked type, 9 and 6 for types 2 and 4. A caller-supplied table
                        ' needs rows for the same codes, since a missing code makes foundrows(0)
                        ' throw and the method return False.
                        asset_num_data_ds = pdo_object.getAssetNumData("", asset_uuid, "98,115,9,6")
                        asset_num_data_dt = asset_num_data_ds.Tables(0)
                    End If

                    ''''
                    ' Check if drive parameters are compatible with selected motor 
                    ''''
                    Dim drive_row As DataRow = ds_drive.Tables("drive_on_segment").Rows(0)
                    Dim voltage_column As String = "stator_voltage"
                    Dim current_column As String = "stator_current"
                    ' Type 4 compares the armature columns instead of the stator columns; the
                    ' variables keep their stator_ names for both.
                    If (belmemex_as_type_id = 4) Then
                        voltage_column = "armature_voltage"
                        current_column = "armature_current"
                    End If
                    ' CInt rounds fractional text to the nearest integer with halves going to the
                    ' even number, so "399.5" becomes 400; an empty or non-numeric cell throws and
                    ' ends in the Catch. Both parses follow the current culture.
                    Dim stator_voltage As Integer = CInt(drive_row(voltage_column).ToString.Trim)
                    Dim stator_current As Double = Double.Parse(drive_row(current_column).ToString.Trim)

                    Dim foundrows() As DataRow
                    Dim module_label As String = "Drive "
                    If (belmemex_as_type_id = 4) Then module_label = "Drive Armature "
                    ''''
                    ' VOLTS
                    ''''
                    foundrows = asset_num_data_dt.Select("an_type_code='" & "98" & "'")
                    ' The asset's value comes from the first row with code 98; any further rows
                    ' with that code are ignored.
                    Dim motor_volts As Integer = CInt(foundrows(0).Item("data_value").ToString.Trim)
                    ' Accepts 90% to 110% of the asset rating inclusive: motor_volts 400 allows
                    ' 360 to 440, so a drive at 350 or 445 triggers the prompt.
                    If (stator_voltage < (0.9 * motor_volts) Or stator_voltage > (1.1 * motor_volts)) Then
                        ' The dialog is modal, so this method waits for the answer; Yes simply
                        ' moves on to the next check.
                        If MessageBox.Show(MultiLang.TranslateFormat("{0} Voltage may not be compatible with this asset.{1}Do you wish to continue?", module_label, Environment.NewLine), _
                                           MultiLang.Translate("Drive Compatibility"), _
                                           MessageBoxButtons.YesNo, _
                                           MessageBoxIcon.Question) = DialogResult.No Then
                            ret_x = False
                            Exit Try
                        End If
                    End If
                    ''''
                    ' CURRENT
                    ''''
                    foundrows = asset_num_data_dt.Select("an_type_code='" & "115" & "'")
                    ' Same band for current, compared as Double: a rating of 12.5 accepts 11.25 to
                    ' 13.75.
                    Dim motor_current As Double = Double.Parse(foundrows(0).Item("data_value").ToString.Trim)
                    If (stator_current < (0.9 * motor_current) Or stator_current > (1.1 * motor_current)) Then
                        If MessageBox.Show(MultiLang.TranslateFormat("{0} Current may not be compatible with this asset.{1}Do you wish to continue?", module_label, Environment.NewLine), _
                                           MultiLang.Translate("Drive Compatibility"), _
                                           MessageBoxButtons.YesNo, _
                                           MessageBoxIcon.Question) = DialogResult.No Then
                            ret_x = False
                            Exit Try
                        End If
                    End If

                    ''''
                    ' Check if Field drive parameters are compatible with selected motor
                    ''''
                    If (belmemex_as_type_id = 2 Or _
                    belmemex_as_type_id = 4) Then
                        ''''
                        ' VOLTS
                        ''''
                        stator_voltage = CInt(drive_row("field_voltage").ToString.Trim)
                        ' Types 2 and 4 also compare the drive's field_voltage and field_current
                        ' columns against codes 9 and 6, reusing the voltage and current
                        ' variables; type 1 ends after the stator checks.
                        foundrows = asset_num_data_dt.Select("an_type_code='" & "9" & "'")
                        motor_volts = CInt(foundrows(0).Item("data_value").ToString.Trim)
                        If (stator_voltage < (0.9 * motor_volts) Or stator_voltage > (1.1 * motor_volts)) Then
                            If MessageBox.Show(MultiLang.TranslateFormat("Drive Field Voltage may not be compatible with this asset.{0}Do you wish to continue?", Environment.NewLine), _
                                               MultiLang.Translate("Drive Compatibility"), _
                                               MessageBoxButtons.YesNo, _
                                               MessageBoxIcon.Question) = DialogResult.No Then
                                ret_x = False
                                Exit Try
                            End If
                        End If
                        ''''
                        ' Current
                        ''''
                        stator_current = Double.Parse(drive_row("field_current").ToString.Trim)
                        foundrows = asset_num_data_dt.Select("an_type_code='" & "6" & "'")
                        motor_current = Double.Parse(foundrows(0).Item("data_value").ToString.Trim)
                        If (stator_current < (0.9 * motor_current) Or stator_current > (1.1 * motor_current)) Then
                            If MessageBox.Show(MultiLang.TranslateFormat("Drive Field Current may not be compatible with this asset.{0}Do you wish to continue?", Environment.NewLine), _
                                               MultiLang.Translate("Drive Compatibility"), _
                                               MessageBoxButtons.YesNo, _
                                               MessageBoxIcon.Question) = DialogResult.No Then
                                ret_x = False
                                Exit Try
                            End If
                        End If
                    End If
                    drive_row = Nothing
                End If
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Catch ex As Exception
            ' Any exception, such as a missing column, a missing code row, an unparsable number or
            ' a null DataSet, is passed to Debug.DisplayError and counted as incompatible.
            Debug.DisplayError(ex, "")
            ret_x = False
        End Try

        Return ret_x

    End Function

    ''' <summary>
    ''' Finds the asset type id tied to a segment from the first row of its connection info, trying
    ''' three columns in a fixed order and returning the first filled value as text. Returns "" when
    ''' there are no rows, the row is a channel, no column has a value, or anything throws. When
    ''' get_asset_type_name is True and an id is found, return_asset_type_name receives the name of
    ''' the first matching type row.
    ''' </summary>
    Public Shared Function getBelmeMexAssetTypeLinkedToSegment(ByRef pdo_object As Object, _
                                                           ByVal segment_uuid As String, _
                                                           Optional ByVal segment_connections_dataset As DataSet = Nothing, _
                                                           Optional ByVal get_asset_type_name As Boolean = False, _
                                                           Optional ByRef return_asset_type_name As String = "") As String

        Dim ret_value As String = ""
        Try
            Dim ds_connections As DataSet
            If (segment_connections_dataset Is Nothing) Then
                ds_connections = pdo_object.getSegmentConnectionInfo(segment_uuid, , , False)
            Else
                ds_connections = segment_connections_dataset
            End If

            If ds_connections.Tables(0).Rows.Count > 0 Then
                With ds_connections.Tables(0).Rows(0)
                    ' Comparing the text form means a numeric 0 and the string "0" both mark a
                    ' channel; a DBNull gives "" and is handled as a segment.
                    If (.Item("is_segment").ToString = "0") Then
                        '''
                        ' It is a CHANNEL NOT A SEGMENT
                        '''
                        ret_value = ""
                    Else
                        '''
                        ' Get Segment Linked Asset Type
                        '''
                        If (Not (.Item("eam_sched_seg_belmemex_as_type_id") Is DBNull.Value)) Then ret_value = .Item("eam_sched_seg_belmemex_as_type_id").ToString
                        ' Precedence is eam_sched_seg, then channel, then segment_drive; a column
                        ' holding an empty string also falls through to the next, because the test
                        ' is on ret_value being "".
                        If (ret_value = "") Then
                            '''
                            ' Check to see if this is a Channel
                            '''
                            If (Not (.Item("channel_belmemex_as_type_id") Is DBNull.Value)) Then ret_value = .Item("channel_belmemex_as_type_id").ToString
                        End If
                        If (ret_value = "") Then
                            '''
                            ' Check to see if it is a SEGMENT linked to a Drive
                            '''
                            If (Not (.Item("segment_drive_belmemex_as_type_id") Is DBNull.Value)) Then ret_value = .Item("segment_drive_belmemex_as_type_id").ToString
                        End If

                        If (ret_value = "") Then
                            '''
                            '   There is nothing to return
                            '''
                        ElseIf (get_asset_type_name) Then
                            ' If this lookup returns no rows, return_asset_type_name keeps
                            ' whatever the caller passed in; it is also left untouched on every
                            ' path that returns "", so it is only meaningful with a non-empty
                            ' result.
                            Dim ds_as_types As DataSet = pdo_object.getBelmeMexAssetTypesInfo(ret_value)
                            If (ds_as_types.Tables(0).Rows.Count > 0) Then
                                ' A DBNull name cannot convert to String, so it throws and the
                                ' Catch resets the result to "".
                                return_asset_type_name = ds_as_types.Tables(0).Rows(0).Item("name")
                            End If
                        End If
                    End If
                End With
            Else
                ret_value = ""
            End If

        Catch ex As Exception
            ret_value = ""
        End Try
        Return ret_value

    End Function

    ''' <summary>
    ''' Produces up to nine decimal digits from a GUID string, returned as text. The Guid
    ''' constructor serves only to validate the format; invalid or null text throws and yields "".
    ''' Digits come from the original input, so braces and hyphens are simply dropped:
    ''' "7c9e6679-7425-40de-944b-e07fc1f90ae7" gives 7966797425..., cut to "796679742". Leading
    ''' zeros are kept, a GUID with few digits gives a shorter string, and one with none gives "".
    ''' Nine digits always fit an Int32.
    ''' </summary>
    Public Shared Function generateIntFromGuid(ByVal incoming_guid As String) As String
        Dim ret_x As String = ""
        Try
            Dim find_guid As New Guid
            find_guid = New Guid(incoming_guid)
            ret_x = System.Text.RegularExpressions.Regex.Replace(incoming_guid, "[^0-9]", "")
            If (ret_x.Length > 9) Then ret_x = ret_x.Substring(0, 9)
        Catch ex As Exception
            ret_x = ""
        End Try
        Return ret_x
    End Function

    ''' <summary>
    ''' Rounds number text to decimal_points places and returns it with exactly that many decimals,
    ''' e.g. "3.14159" with 2 gives "3.14". On any failure it returns "".
    ''' </summary>
    Public Shared Function convertStringToDoubleString(ByVal incoming_text As String, ByVal decimal_points As Integer, Optional ByVal return_double As Boolean = False, Optional ByRef return_double_value As Double = 0) As String
        Dim ret_str As String = ""
        Try
            Dim test_x As Double = MultiLang.ParseNumberToInvariantCulture(incoming_text)
            ' FormatNumber rounds and returns a String; assigning it to the Double converts it
            ' back, which is how the rounding reaches test_x and return_double_value.
            test_x = FormatNumber(test_x, decimal_points)
            If (return_double) Then return_double_value = test_x
            ' The format string gets one "0" per place, so 3 places builds "0.000" and 5 becomes
            ' "5.000", using the current culture's decimal separator. With zero or fewer places
            ' the input text is returned unchanged, though return_double_value still receives the
            ' rounded number.
            If (decimal_points > 0) Then
                Dim frmtstr As String = "0."
                For pntr As Integer = 0 To (decimal_points - 1)
                    frmtstr &= "0"
                Next
                ret_str = test_x.ToString(frmtstr)
            Else
                ret_str = incoming_text
            End If

        Catch ex As Exception
            ' return_double_value is written only after parsing and rounding succeed, so on an
            ' earlier failure it keeps the caller's value.
            ret_str = ""
        End Try
        Return ret_str
    End Function

    Public Shared Function isEmailSyntaxValid(ByVal incoming_email As String) As Boolean

        ' Built on every call; ^ and $ anchor the whole string, though in .NET $ also lets one
        ' trailing newline through.
        Dim rEMail As New System.Text.RegularExpressions.Regex("^[A-Za-z0-9_%+-]+(?:\.[A-Za-z0-9_%+-]+)*@(?:[A-Za-z0-9-]+\.)+[A-Za-z]{2,}$")
        Return rEMail.IsMatch(incoming_email)

    End Function

    ''' <summary>
    ''' Packs six identifiers into XML by loading them as the single row of a one-table DataSet and
    ''' calling GetXml. data_val becomes the root element and event_info the row element, with one
    ''' child per column in the order added, e.g.
    ''' &lt;data_val&gt;&lt;event_info&gt;&lt;asset_uuid&gt;...&lt;/asset_uuid&gt;...&lt;/event_info&gt;&lt;/data_val&gt;.
    ''' Renaming or reordering a column changes the XML that readers receive, and omitted arguments
    ''' arrive as "".
    ''' </summary>
    Public Shared Function generateEventHistoryDataValue(Optional ByVal asset_uuid As String = "", _
                                                         Optional ByVal asset_user_tag_ident As String = "", _
                                                         Optional ByVal segment_uuid As String = "", _
                                                         Optional ByVal segment_user_tag_ident As String = "", _
                                                         Optional ByVal site_uuid As String = "", _
                                                         Optional ByVal site_user_tag_ident As String = "") As String
        Dim ret_x As String
        Dim eventInfoDS As New DataSet("data_val")
        Dim eventInfoDT As New DataTable("event_info")
        eventInfoDT.Columns.Add("asset_uuid")
        eventInfoDT.Columns.Add("asset_user_tag_ident")
        eventInfoDT.Columns.Add("segment_uuid")
        eventInfoDT.Columns.Add("segment_user_tag_ident")
        eventInfoDT.Columns.Add("site_uuid")
        eventInfoDT.Columns.Add("site_user_tag_ident")
        eventInfoDS.Tables.Add(eventInfoDT)
        Dim eventInfoDR As DataRow
        eventInfoDR = eventInfoDS.Tables(0).NewRow()
        eventInfoDR("asset_uuid") = asset_uuid
        eventInfoDR("asset_user_tag_ident") = asset_user_tag_ident
        eventInfoDR("segment_uuid") = segment_uuid
        eventInfoDR("segment_user_tag_ident") = segment_user_tag_ident
        eventInfoDR("site_uuid") = site_uuid
        eventInfoDR("site_user_tag_ident") = site_user_tag_ident
        eventInfoDS.Tables(0).Rows.Add(eventInfoDR)
        ret_x = eventInfoDS.GetXml()

        Return ret_x
    End Function

#End Region

End Class

''' <summary>
''' Pairs display text with an arbitrary Tag object for list and combo controls, which show an
''' item's ToString; the item appears by its text while the tag carries the underlying value.
''' </summary>
Public Class GuiItem
    Private _displayText As String = ""
    Private _tagObject As Object = Nothing

    Public Sub New()
        ' Delegates to the main constructor so both start with "" and Nothing.
        MyClass.New("", Nothing)
    End Sub
    Public Sub New(ByVal displayText As String, Optional ByVal tag As Object = Nothing)
        _displayText = displayText
        _tagObject = tag
    End Sub
    Property Text() As String
        Get
            Return _displayText
        End Get
        Set(ByVal value As String)
            _displayText = value
        End Set
    End Property
    Property Tag() As Object
        Get
            Return _tagObject
        End Get
        Set(ByVal value As Object)
            _tagObject = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return _displayText
    End Function

End Class

''' <summary>
''' Writes exception chains to a text file and reads the file back. LogFile is set only when the
''' constructor can open the file, so after a failed construction it stays "", reads return "" and
''' writes fail.
''' </summary>
Public Class Logger
    Private _logfile As String = ""
    Public Property LogFile() As String
        Get
            Return Me._logfile
        End Get
        Set(ByVal value As String)
            Me._logfile = value
        End Set
    End Property
    Public ReadOnly Property Text() As String
        Get
            Dim txtreader As StreamReader
            Dim ret_x As String = ""
            Try
                ' Reads the whole file on each access; any error, including an empty LogFile or a
                ' missing file, returns "".
                txtreader = New StreamReader(LogFile)
                If (Not (txtreader Is Nothing)) Then
                    ret_x = txtreader.ReadToEnd()
                    txtreader.Close()
                End If
            Catch ex As Exception
                ret_x = ""
            End Try
            Return ret_x
        End Get
    End Property
    Public Sub New(ByVal logfilename As String)
        Try
            ' Append mode creates the file if absent and proves it can be opened for writing; the
            ' stream is closed at once and each later write opens the file again. Failures are
            ' swallowed.
            Dim new_logstream As FileStream = File.Open(logfilename, FileMode.Append)
            new_logstream.Close()
            LogFile = logfilename
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' But the full exception stack running inner exceptions into output file
    ''' </summary>
    ''' <param name="ex">exception object</param>
    ''' <param name="outputwriter">stream writer object otherwise will generate one and close it</param>
    Public Function logException(ByRef ex As Exception, Optional ByRef outputwriter As StreamWriter = Nothing) As Boolean
        Dim ret_x As Boolean = True
        Dim writer As StreamWriter = outputwriter

        ' Ends the recursion: a missing inner exception returns False, telling the caller it is
        ' the innermost one.
        If ex Is Nothing Then
            Return False
        End If

        Try
            If (writer Is Nothing) Then
                ' Created only when no writer is passed, in append mode, and only such a writer is
                ' closed below; the recursive call passes it in, so inner levels never close it.
                writer = New StreamWriter(LogFile, True)
            End If
            If (Not (writer Is Nothing)) Then
                writer.WriteLine(ex.Source & " :: " & ex.Message)
                ' Each level writes "Source :: Message" before recursing, and only the level whose
                ' inner call returns False writes a stack trace. For A wrapping B the file gets
                ' A's line, B's line, then B's trace. A failed inner write also returns False, so
                ' the outer level then writes its own trace.
                If (Not logException(ex.InnerException, writer)) Then
                    writer.WriteLine(ex.StackTrace)
                End If
                If (outputwriter Is Nothing) Then writer.Close()
                ret_x = True
            End If
        Catch ex2 As Exception
            ret_x = False
        End Try
        Return ret_x
    End Function
End Class

''' <summary>
''' Holds parameter and result classes passed between methods; they are public fields only, apart
''' from getReturnObjectID and the BelmemexRefType parsing constructor.
''' </summary>
Public Class methodInterfaceObjects

    Public Class userAAMessageInterfaceObject
        Public belmemex_as_type_id As String
        Public user_g_aa_id As String
    End Class

    Public Class mceEmaxInterfaceObject
        Public asset_dataset As DataSet
        Public alarm_row As DataRow
        Public alarm_dataset As DataSet
        Public global_aa_dataSet As DataSet
    End Class
    Public Class assethealthlevelchange            ''''HealthLevelChangeMsg 
        Public new_HealthLevelID As String
        Public new_HealthLevelName As String
        Public old_HealthLevelID As String
        Public old_HealthLevelName As String
        Public asset_org_site As String
        Public asset_id As String = ""
        Public asset_UUID As String
    End Class
    ''' <summary>
    ''' gets stored in ts_msgs.as_id
    ''' </summary>
    Public Class composeDiagnosticMsg
        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String
        Public AssetName As String
        Public MsgTypeId As String
        Public BelmemexAssetSectionId As String
        Public TestTypeID As String
    End Class
    Public Class insertNewAssetMsgs
        Public as_db_site As String
        Public as_db_id As String
        Public As_Type_Code As String
        Public segment_site As String
        Public AssetUUID As String
    End Class
    Public Class composeWarningLevelChangeMsg
        Public msgText As String
        Public AssetOrgSite As String
        Public asset_UUID As String
        Public belmemex_as_sect_id As String
    End Class
    Public Class FaultZonesByAsset
        Public showreport As Boolean
        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String
        Public BelmeMexAssetTypeID As String
        Public AssetName As String
        Public AssetLocation As String
        Public UserAssetTag As String
        Public as_db_site As String
        Public as_db_id As String
        Public as_Type_Code As String
        Public severityName As String = ""
        Public lc_color_code As String = ""
        Public segment_id As String '''=messenger.currentValues.asSegmentID
        Public segment_uuid As String '''=messenger.currentValues.asSegmentUUID
        Public segment_site As String '''=messenger.currentValues.asSegmentSiteConcat
        Public segment_name As String '''=messenger.currentValues.asSegmentName
    End Class  '''showFaultZonesForAss
    Public Class showTestHistoryByTestTypeAndSectionInterface

        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String
        Public AssetName As String
        Public as_db_site As String
        Public as_db_id As String
        Public as_Type_Code As String
        Public techTypeId As String
        Public test_type_id As String
        Public belmemex_as_sect_id As String
        Public measurement_source As String
    End Class
    Public Class composeScheduleMsg
        Public TestsDS As DataSet
        Public Subject As String
        Public Body As String
        Public AgentID As String
        Public AssetOrgSite As String
        Public AssetID As String = ""
        Public AssetUUID As String
        Public MsgTypeId As String
        Public show As Boolean
        Public attachFile As Boolean = False
        Public ScheduleByAgentSite As String = ""
        Public ScheduleByAgentID As String = ""
    End Class
    Public Class ChartInfoForReport
        Public GraphID As String
        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String
        Public TestTypeID As String
        Public GMTTestDateTime As String
        Public belmemex_as_sect_id As String
        Public ComponentID As String
        Public Chart_export_type As String
        Public DisplayEventType As String
        Public panelHeight As String
        Public min_gmt As String = ""
        Public max_gmt As String = ""
        ''' <summary>
        ''' BelmemexRefType uses the same "-2" default for image_scale_index and
        ''' visible_legend_settings, so unset values match when copied between the two.
        ''' </summary>
        Public image_scale_index As String = "-2"
        Public visible_legend_settings As String = "-2"
    End Class
    Public Class ChartReportReturnObject
        '''
        '''enumerators used to identify the Techology and Type of Objects returning from chart methods
        '''
        Public TechClassID As Integer
        Public ReturnTypeID As Integer
        ''''
        '''Results will either be a chart object, grid (spread) object, or dataset (containing the data)
        '''
        Public ReturnObject As Object
        Public ReturnDataSet As DataSet
        Public HasReturnMessage As Boolean = False
        Public ReturnMessage As String = ""
        ''' <summary>
        ''' Maps the runtime type's full name, lowercased, to 0 for the chart type and 1 for the
        ''' spread grid type named below; a bitmap or any other type gives -1. A null ReturnObject
        ''' throws inside the Try and also gives -1.
        ''' </summary>
        Public Function getReturnObjectID() As Integer
            Dim ret_x As Integer = -1
            Try
                Dim name_x As String = ReturnObject.GetType.ToString.ToLower
                ' Matching uses the full namespace-qualified name, so a derived type falls through
                ' to -1.
                Select Case name_x
                    Case "c1.win.c1chart.c1chart"
                        ret_x = 0
                    Case "farpoint.win.spread.fpspread"
                        ret_x = 1
                    Case "system.drawing.bitmap"
                    Case Else
                End Select
            Catch ex As Exception

            End Try
            Return ret_x
        End Function
    End Class
    ''''
    ' 10/25/2018:   Added two parameters to the end of this class; visible_legend_settings, and image_scale_index
    '               Added object processing to handle them on the array
    Public Class BelmemexRefType

        Public ObjectID As String = ""
        Public AssetID As String = ""
        Public AssetUUID As String = ""
        Public SiteID As String = ""
        Public GMTEvent As String = ""
        Public TestTypeID As String = ""
        Public TestName As String = ""
        Public SectionID As String = ""
        Public SectionName As String = ""
        Public ComponentID As String = ""
        Public export_type As String = "none"
        Public ObjectType As String = ""
        Public DisplayEventType As String = ""
        Public Metadata As String = ""
        Public StateDataSet As DataSet
        Public image_scale_index As String = "-2"
        Public visible_legend_settings As String = "-2"
        Public minGMTEvent As String = ""
        Public maxGMTEvent As String = ""

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Parses a "|"-delimited reference whose fields 0 to 7 are SiteID, AssetUUID, GMTEvent,
        ''' TestTypeID, SectionID, ObjectType, ObjectID and ComponentID. Input with fewer than 8 or
        ''' more than 13 fields leaves every field at its default. For "S|U|G|T|X|O|I|C|E|N" (10
        ''' fields) the first eight are set, DisplayEventType becomes "E", and the tenth field is
        ''' ignored. Nothing as input throws a NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal stringDelimitedwith As String)
            Dim delimiter As Char = "|"c
            Dim array As String()
            array = stringDelimitedwith.Split(delimiter)
            If (array.Length > 7) And (array.Length <= 13) Then

                Me.SiteID = array(0)
                Me.AssetUUID = array(1)
                Me.GMTEvent = array(2)
                Me.TestTypeID = array(3)
                Me.SectionID = array(4)
                Me.ObjectType = array(5)
                Me.ObjectID = array(6)
                Me.ComponentID = array(7)
                ' Taken for every accepted count from 9 to 13, including 10 and 12.
                If array.Length > 8 Then Me.DisplayEventType = array(8)
                ' Names are read when there are exactly 11 or 13 fields, and legend and scale
                ' only when there are exactly 13. So 12 fields set neither group.
                If array.Length = 11 Or array.Length = 13 Then
                    Me.TestName = array(9)
                    Me.SectionName = array(10)
                End If

                If array.Length = 13 Then
                    Me.visible_legend_settings = array(11)
                    Me.image_scale_index = array(12)
                End If

            End If

        End Sub
    End Class
    Public Class SegmentAndAssetInfo
        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String

        Public SegmentSite As String

        Public SegmentUUID As String
        Public updateSelections As Boolean = False
    End Class
    Public Class TestHistoryActiveSelection
        Public AssetOrgSite As String
        Public AssetId As String = ""
        Public AssetUUID As String
        Public as_db_site As String
        Public as_db_id As String
        Public as_Type_Code As String
        Public date_time As String
        Public belmemex_as_sect_id As String
        Public belmemex_as_sect_name As String
        Public belmemex_class_name As String
        Public test_name As String
        Public test_type_id As String
        Public techTypeId As String
        Public dataMethodCall As String
    End Class

End Class
