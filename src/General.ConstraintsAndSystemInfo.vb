' Shared helpers on the partial class General that turn database rows into decisions and objects.
' A constraint row is checked against an asset data row. An asset is built from a series of
' late-bound queries on a data object and then placed into a UI object's active selection. Other
' helpers format rich text, round and convert numbers, and name the Windows version from Win32
' version structures. The rest load XML into DataSets, clean path strings, stamp a UTC time, and
' pick channel rows. The channel helpers all filter a channel table by application_type and
' belmemex_as_sect_id.
Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Http
Imports System.Runtime.InteropServices

Imports belmemex.Enums
Imports belmemex.common

Partial Public Class General
    'OS Version
    'Constant added for Server 2003 R2 detection
    ''' <summary>
    ''' Returns False instead of throwing when ConstraintRow is Nothing, because reading
    ''' constraint_type on Nothing throws and the catch below turns any error into a failed
    ''' constraint.
    ''' </summary>
    Private Shared Function DoesConstraintPass(ConstraintRow As DataRow, AssetRow As DataRow) As Boolean
        Try
            Dim canAdd As Boolean = True
            Dim constraintNull As Boolean
            Dim assetNull As Boolean
            ' A side counts as empty when its row is Nothing, its value is DBNull, or its value
            ' compares equal to an empty string. The two flags set here decide the outcome of
            ' every operator below before any value is compared.
            If ConstraintRow Is Nothing Then
                constraintNull = True
            ElseIf ConstraintRow("constraint_value") Is DBNull.Value Then
                constraintNull = True
            ElseIf ConstraintRow("constraint_value") = "" Then
                constraintNull = True
            Else : constraintNull = False
            End If
            If AssetRow Is Nothing Then
                assetNull = True
            ElseIf AssetRow("data_value") Is DBNull.Value Then
                assetNull = True
            ElseIf AssetRow("data_value") = "" Then
                assetNull = True
            Else : assetNull = False
            End If
            ' The operator is matched as an exact string. Any operator not listed, including one
            ' with stray spaces, falls to Case Else and fails.
            Select Case ConstraintRow("constraint_type").ToString
                Case "="
                    ' For equality, two empty sides pass and exactly one empty side fails. For
                    ' example, a constraint '' against an asset '' passes, while a constraint '5'
                    ' against an asset '' fails.
                    If constraintNull <> assetNull Then
                        canAdd = False
                    Else
                        If constraintNull And assetNull Then Exit Select
                        ' Two non-empty values are compared with the late-bound = operator on the
                        ' two Object values taken straight from the rows.
                        If (Not ConstraintRow("constraint_value") = AssetRow("data_value")) Then canAdd = False
                    End If

                ' Each ordered operator needs both sides non-empty and compares them as Double
                ' through CDbl. For example, asset '12.5' against constraint '10' passes '>'
                ' because 12.5 > 10. A value CDbl cannot convert throws, and the catch then
                ' returns False.
                Case ">"
                    If constraintNull Or assetNull Then
                        canAdd = False
                    Else
                        If (Not CDbl(AssetRow("data_value")) > CDbl(ConstraintRow("constraint_value"))) Then canAdd = False
                    End If
                Case "<"
                    If constraintNull Or assetNull Then
                        canAdd = False
                    Else
                        If (Not CDbl(AssetRow("data_value")) < CDbl(ConstraintRow("constraint_value"))) Then canAdd = False
                    End If
                Case ">="
                    If constraintNull Or assetNull Then
                        canAdd = False
                    Else
                        If (Not CDbl(AssetRow("data_value")) >= CDbl(ConstraintRow("constraint_value"))) Then canAdd = False
                    End If
                Case "<="
                    If constraintNull Or assetNull Then
                        canAdd = False
                    Else
                        If (Not CDbl(AssetRow("data_value")) <= CDbl(ConstraintRow("constraint_value"))) Then canAdd = False
                    End If
                ' Not-equal is the reverse of the "=" case: both empty fails, exactly one empty
                ' passes, and otherwise the two sides are compared as they are, as in "=".
                Case "<>"
                    If constraintNull And assetNull Then
                        canAdd = False
                    Else
                        If constraintNull Or assetNull Then Exit Select
                        If (ConstraintRow("constraint_value") = AssetRow("data_value")) Then canAdd = False
                    End If

                Case Else
                    canAdd = False
            End Select
            Return canAdd

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' ui_ref and pdo_ref are late-bound, so a member missing at run time raises into the catch and
    ''' shows the error box. asset_org_site is accepted but not read; the asset is looked up by
    ''' asset_uuid alone.
    ''' </summary>
    Public Shared Function setAssetActiveSelection(ByRef ui_ref As Object, ByRef pdo_ref As Object, ByVal asset_org_site As String, ByVal asset_uuid As String) As Boolean
        Try
            ui_ref.activeSelection.setSingleSelectMode()
            ui_ref.activeSelection.asset = generateActiveSelectionAssetObject(pdo_ref, asset_uuid)
            ' The test history copies its color code and health level from the asset just built.
            ' An unassigned asset therefore gives it the color string 255,255,255 and a Nothing
            ' health level.
            ui_ref.activeSelection.testHistory.lc_color_code = ui_ref.activeSelection.asset.lc_color_code
            ui_ref.activeSelection.testHistory.lc_health_level_id = ui_ref.activeSelection.asset.lc_health_level_id
            ui_ref.activeSelection.nodeType = "asset"

            Return True
        Catch ex As Exception
            ' On any failure the user sees a translated error box and the caller gets False. The
            ' active selection may be left partly updated.
            MessageBox.Show(MultiLang.Translate("Error with selecting asset."), MultiLang.Translate("Select Asset"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#Region "   Managing Text in General     "

    ''' <summary>
    ''' Fills a util.selection.Asset from the first row of the 'asset' table, either from
    ''' asset_dataset or from a query on pdo_obj. Errors are passed to Debug.DisplayError, and
    ''' whatever was filled before the error is still returned.
    ''' </summary>
    Public Shared Function generateActiveSelectionAssetObject(ByRef pdo_obj As Object, ByVal asset_uuid As String, Optional ByVal asset_dataset As DataSet = Nothing, Optional ByVal asset_full_path As String = "") As Object
        Dim new_asset As New util.selection.Asset
        Try
            Dim d_Set As DataSet
            ' A caller that already holds the asset DataSet can pass it in to skip the
            ' getAssetsList query.
            If asset_dataset Is Nothing Then
                d_Set = pdo_obj.getAssetsList("", asset_uuid)
            Else
                d_Set = asset_dataset
            End If
            ' With no asset row, only the segment fields, asset_UUID and model_id are cleared;
            ' every other field keeps its default.
            If d_Set.Tables("asset").Rows.Count > 0 Then
                ' The drive, model and characteristic lookups are always keyed by asset_uuid, even
                ' when asset_dataset is supplied.
                Dim drive_on_dSet As DataSet = pdo_obj.getDriveOnAsset(asset_uuid)
                Dim asset_model_set As DataSet = pdo_obj.getModelByAsset("", asset_uuid)
                Dim excite_data_type_dSet As DataSet = pdo_obj.getAssetChrData("", asset_uuid, 14)
                With d_Set.Tables("asset").Rows(0)
                    new_asset.name = .Item("user_tag_ident")
                    new_asset.asset_UUID = .Item("asset_UUID").ToString
                    new_asset.asset_org_site = .Item("asset_org_site")
                    new_asset.as_db_site = .Item("as_db_site")
                    new_asset.as_db_id = .Item("as_db_id")
                    new_asset.as_type_code = .Item("as_type_code")
                    new_asset.lc_aa_tmp_id = .Item("lc_aa_tmp_id")
                    new_asset.lc_aa_local_as = .Item("lc_aa_local_as")
                    ' These defaults apply when the optional data is absent. drive_on_asset and
                    ' excite_type are overwritten later, from the drive and characteristic query
                    ' results.
                    new_asset.drive_optional = False
                    new_asset.drive_on_asset = 0
                    new_asset.excite_type = 0

                    If Not .Item("drive") Is DBNull.Value Then
                        ' Only a drive value equal to "1" marks the drive as optional. Any other
                        ' non-null value leaves it False.
                        If .Item("drive") = "1" Then
                            new_asset.drive_optional = True
                        End If
                    End If

                    If Not .Item("circuit") Is DBNull.Value Then
                        new_asset.circuit = .Item("circuit")
                    Else : new_asset.circuit = ""
                    End If

                    If Not .Item("lc_user_as_tag") Is DBNull.Value Then
                        new_asset.lc_user_as_tag = .Item("lc_user_as_tag")
                    Else : new_asset.lc_user_as_tag = ""
                    End If

                    If Not .Item("lc_model_created") Is DBNull.Value Then
                        new_asset.lc_model_created = .Item("lc_model_created")
                    Else : new_asset.lc_model_created = "0"
                    End If
                    ' An empty path and a lone backslash both count as no path, so the display
                    ' location is rebuilt from the asset's parents.
                    If asset_full_path = "" Or asset_full_path = "\" Then

                        new_asset.asset_location = GetAssetParentDisplayPath(pdo_obj, .Item("asset_UUID").ToString, .Item("asset_org_site"), "")
                    Else
                        new_asset.asset_location = asset_full_path
                    End If


                    new_asset.belmemex_as_type_id = .Item("belmemex_as_type_id")
                    new_asset.belmemex_as_type_name = .Item("belmemex_as_type_name")

                    ' A health level of 0 means unassigned. The id becomes Nothing, the name
                    ' becomes a translated label, and the color becomes the fixed string
                    ' 255,255,255.
                    If .Item("lc_health_level_id") = 0 Then
                        new_asset.lc_health_level_id = Nothing
                        new_asset.belmemex_health_name = MultiLang.Translate("Un-Assigned")
                        new_asset.lc_color_code = "255,255,255"
                    Else
                        new_asset.lc_health_level_id = .Item("lc_health_level_id")
                        new_asset.belmemex_health_name = .Item("belmemex_health_name")
                        new_asset.lc_color_code = .Item("lc_color_code")
                    End If

                    ' The segment lookup has its own Try. A failure there only clears the two
                    ' segment fields and does not abandon the rest of the asset.
                    Try
                        Dim SegmentDataset As DataSet = pdo_obj.getBelmeMexAssetParentsList(.Item("asset_org_site"), .Item("asset_UUID").ToString)

                        Dim lastRow As Integer = 0
                        If SegmentDataset.Tables("segment").Rows.Count > 0 Then
                            ' The last segment row is used. Its segment_uuid_path is split on
                            ' backslashes and the final part is taken, so 'a\b\c' gives 'c'. A
                            ' path ending in a backslash gives an empty string.
                            lastRow = SegmentDataset.Tables("segment").Rows.Count() - 1
                            new_asset.asset_segmentsite = SegmentDataset.Tables("segment").Rows(lastRow).Item("segment_site")

                            new_asset.asset_segment_uuid = ""
                            Dim s() As String = SegmentDataset.Tables("segment").Rows(lastRow).Item("segment_uuid_path").ToString.Split("\")
                            If s.Length > 0 Then
                                new_asset.asset_segment_uuid = s(s.Length - 1)
                            End If
                        Else
                            ' When the asset has no segment, the segment site falls back to the
                            ' asset's own org site and the segment uuid is left Nothing.
                            new_asset.asset_segmentsite = .Item("asset_org_site")
                            new_asset.asset_segment_uuid = Nothing
                        End If
                    Catch ex As Exception
                        new_asset.asset_segmentsite = Nothing
                        new_asset.asset_segment_uuid = Nothing
                    End Try
                End With

                ' Model fields are copied only when exactly one model row comes back. Zero rows or
                ' several rows leave every model field Nothing.
                If asset_model_set.Tables("query_md_by_asset").Rows.Count() = 1 Then
                    With asset_model_set.Tables("query_md_by_asset").Rows(0)
                        new_asset.model.model_id = .Item("model_id")
                        new_asset.model.model_db_id = .Item("model_db_id")
                        new_asset.model.model_db_site = .Item("model_db_site")
                        new_asset.model.as_db_site = .Item("as_db_site")
                        new_asset.model.as_db_id = .Item("as_db_id")
                        new_asset.model.as_type_code = .Item("as_type_code")
                        new_asset.model.user_tag_ident = .Item("user_tag_ident")
                    End With
                Else
                    new_asset.model.model_id = Nothing
                    new_asset.model.model_db_id = Nothing
                    new_asset.model.model_db_site = Nothing
                    new_asset.model.as_db_site = Nothing
                    new_asset.model.as_db_id = Nothing
                    new_asset.model.as_type_code = Nothing
                    new_asset.model.user_tag_ident = Nothing
                End If

                ' Any row at all in the drive query marks a drive on the asset; the row contents
                ' are not read.
                If drive_on_dSet.Tables(0).Rows.Count > 0 Then
                    new_asset.drive_on_asset = 1
                End If

                ' Only the first characteristic row is used. A DBNull data_value keeps excite_type
                ' at its default of 0.
                If excite_data_type_dSet.Tables(0).Rows.Count > 0 Then
                    If Not excite_data_type_dSet.Tables(0).Rows(0).Item("data_value") Is DBNull.Value Then
                        new_asset.excite_type = excite_data_type_dSet.Tables(0).Rows(0).Item("data_value")
                    End If
                End If
            Else
                new_asset.asset_segmentsite = Nothing
                new_asset.asset_segment_uuid = Nothing
                new_asset.asset_UUID = Nothing
                new_asset.model.model_id = Nothing
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
        Return new_asset
    End Function

    ''' <summary>
    ''' Use Format in rtf box
    ''' check string to add is not blank
    ''' </summary>
    ''' <param name="rtf"></param>
    ''' <param name="FontFamilyName"></param>
    ''' <param name="fontEmSize"></param>
    ''' <param name="isBold"></param>
    ''' <param name="StringToAdd"></param>
    ''' <param name="AddReturnToEnd"></param>
    ''' <remarks></remarks>
    Public Shared Sub FormatWindowsRTF_AppendString(ByRef rtf As RichTextBox,
                                                    Optional ByVal FontFamilyName As String = "Arial",
                                                    Optional ByVal fontEmSize As Single = 8,
                                                    Optional ByVal isBold As Boolean = False,
                                                    Optional ByVal StringToAdd As String = "",
                                                    Optional ByVal AddReturnToEnd As Boolean = False)

        Try
            ' The text is inserted at the end, and then the same span is selected again so the
            ' font applies only to the new text. For example, with 10 existing characters and
            ' 'abc', characters 10 to 12 get the font.
            If StringToAdd <> "" Then
                ' Integer holds the full text length, so long text is appended as well.
                Dim intCt As Integer = rtf.Text.Length
                rtf.SelectionStart = intCt
                rtf.SelectionLength = 0
                rtf.SelectedText = StringToAdd
                rtf.SelectionStart = intCt
                rtf.SelectionLength = StringToAdd.Length
                If isBold Then
                    rtf.SelectionFont = New Font(FontFamilyName, fontEmSize, FontStyle.Bold)
                Else
                    rtf.SelectionFont = New Font(FontFamilyName, fontEmSize, FontStyle.Regular)
                End If
            End If

            ' The return is appended even when StringToAdd is empty. The selection is empty and
            ' placed at the end, so SelectedText is empty and only vbCr is inserted.
            If AddReturnToEnd Then
                rtf.SelectionStart = rtf.Text.Length
                rtf.SelectionLength = 0
                rtf.SelectedText = rtf.SelectedText & vbCr
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Truncates a total number of decimal places based on 1 or 0.  num_digits determines where to truncate the number.
    ''' </summary>
    ''' <param name="number"></param>
    ''' <param name="num_digits"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TruncateDecimalPlaces(ByVal number As Double, ByVal num_digits As Integer) As Double
        ' Math.Truncate drops digits toward zero. With 2 digits, 2.567 gives 2.56, and -2.567
        ' gives -2.56. Binary doubles can also be off by one in the last kept digit.
        Return Math.Truncate((10 ^ num_digits) * number) / (10 ^ num_digits)
    End Function

    ''' <summary>
    ''' The result is rounded to one decimal place, with midpoints rounded away from zero. For
    ''' example, 37 gives 37 * 9 / 5 + 32 = 98.6.
    ''' </summary>
    Public Shared Function ConvertCelsiusToFahrenheit(ByVal c As Double) As Double
        Dim fh As Double = (c) * 9 / 5 + 32
        Return Math.Round(fh, 1, MidpointRounding.AwayFromZero)
    End Function
    ''' <summary>
    ''' The result is rounded the same way as the Celsius conversion. For example, 100 gives (100 -
    ''' 32) * 5 / 9 = 37.777..., which rounds to 37.8.
    ''' </summary>
    Public Shared Function ConvertFahrenheitToCelsius(ByVal f As Double) As Double
        Dim celsius As Double = (f - 32) * 5 / 9
        Return Math.Round(celsius, 1, MidpointRounding.AwayFromZero)
    End Function
#End Region

    ''' <summary>
    ''' The platform ID decides which Win32 structure is filled. The name is then chosen from the
    ''' major and minor version, the product type and the suite mask. showOSNumOnly returns only the
    ''' numeric version and service pack text. showDetails appends the version block to the name,
    ''' and any exception yields "-1".
    ''' </summary>
    Public Shared Function getOSInformation(Optional ByVal showDetails As Boolean = True, Optional showOSNumOnly As Boolean = False) As String
        Dim osvi As OSVERSIONINFO = New OSVERSIONINFO
        Dim osviex As OSVERSIONINFOEX = New OSVERSIONINFOEX
        Dim intReturn As Integer = 0
        Dim strAbout As String = String.Empty
        ' The size fields must be set before the version calls, because the Win32 API reads them
        ' to learn which structure layout was passed.
        osvi.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OSVERSIONINFO))
        osviex.dwOSVersionInfoSize = Marshal.SizeOf(GetType(OSVERSIONINFOEX))
        Dim output As String = "-1"
        Try
            intReturn = System.Environment.OSVersion.Platform()
            If intReturn = PlatformID.Win32Windows Then
                'Windows 95, 98, or ME()
                intReturn = GetVersionAdv(osvi)
                ' strAbout holds "Version: major.minor.build" followed by the service pack text.
                ' It is used only when showDetails is True.
                strAbout = Environment.NewLine & "Version: " & osvi.dwMajorVersion & "." & osvi.dwMinorVersion & "." & osvi.dwBuildNumber & Environment.NewLine & osvi.szCSDVersion
                'PlatformID.Win32Windows == 1, and the Version is == 4.0.0.0
                Select Case osvi.dwMinorVersion
                    ' A minor version that matches none of these cases leaves output at its
                    ' initial "-1".
                    Case 0
                        output = "Windows 95"
                    Case 10
                        output = "Windows 98"
                    Case 90
                        output = "Windows ME"
                End Select
            Else
                'Windows NT, 2000, or XP
                intReturn = GetVersionEx(osviex)
                ' This early return skips naming the system and ignores showDetails. The service
                ' pack numbers are shown as integers in parentheses, for example "(3.0)".
                If showOSNumOnly = True Then
                    Return osviex.dwMajorVersion & "." & osviex.dwMinorVersion & "." & osviex.dwBuildNumber & " " & osviex.szCSDVersion & " (" & CType(osviex.wServicePackMajor, Integer) & "." & CType(osviex.wServicePackMinor, Integer) & ")"
                End If
                strAbout = Environment.NewLine & "Version: " & osviex.dwMajorVersion & "." & osviex.dwMinorVersion & "." & osviex.dwBuildNumber & Environment.NewLine & osviex.szCSDVersion & " (" & CType(osviex.wServicePackMajor, Integer) & "." & CType(osviex.wServicePackMinor, Integer) & ")"
                If (osviex.dwMajorVersion = 4) Then
                    'Windows NT 4
                    output = "Windows NT 4"
                ElseIf (osviex.dwMajorVersion = 5) Then
                    If (osviex.dwMinorVersion = 0) Then
                        'Windows 2000
                        Select Case (osviex.wProductType)
                            ' Product type 1 is a workstation, 3 is a server and 2 is a domain
                            ' controller. Any other value leaves output at "-1".
                            Case 1 'Workstation
                                output = "Windows 2000 Pro"
                            Case 3 'Server
                                ' The suite bits are tested in order and the first match wins. A
                                ' mask with both the datacenter and enterprise bits set is
                                ' reported as Datacenter.
                                If ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_DATACENTER) = WinSuiteMask.VER_SUITE_DATACENTER) Then
                                    output = "Windows 2000 Datacenter Server"
                                ElseIf ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_ENTERPRISE) = WinSuiteMask.VER_SUITE_ENTERPRISE) Then
                                    output = "Windows 2000 Advanced Server"
                                ElseIf ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_SMALLBUSINESS) = WinSuiteMask.VER_SUITE_SMALLBUSINESS) Then
                                    output = "Windows 2000 Small Business Server"
                                Else
                                    output = "Windows 2000 Server"
                                End If
                            Case 2 'Domain Controller
                                If ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_DATACENTER) = WinSuiteMask.VER_SUITE_DATACENTER) Then
                                    output = "Windows 2000 Datacenter Server Domain Controller"
                                ElseIf ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_ENTERPRISE) = WinSuiteMask.VER_SUITE_ENTERPRISE) Then
                                    output = "Windows 2000 Advanced Server Domain Controller"
                                ElseIf ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_SMALLBUSINESS) = WinSuiteMask.VER_SUITE_SMALLBUSINESS) Then
                                    output = "Windows 2000 Small Business Server Domain Controller"
                                Else
                                    output = "Windows 2000 Server Domain Controller"
                                End If
                        End Select
                    ElseIf (osviex.dwMinorVersion = 1) Then
                        'Windows XP
                        If ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_PERSONAL) = WinSuiteMask.VER_SUITE_PERSONAL) Then
                            'Windows XP home edition
                            output = "Windows XP Home Edition " & strAbout
                        Else
                            'Windows XP / Windows XP Professional
                            output = "Windows XP Professional Edition"
                        End If
                    ElseIf (osviex.dwMinorVersion = 2) Then
                        'Windows XP Pro x64 /Windows Server 2003
                        Select Case (osviex.wProductType)
                            Case 1 'Workstation
                                output = "Windows XP Professional x64 Edition"
                            Case 3 'Server
                                ' A metrics value of 1 for SM_SERVERR2 separates R2 from plain
                                ' Server 2003. Any other return is treated as plain Server 2003.
                                If GetSystemMetrics(SM_SERVERR2) = 1 Then
                                    output = "Windows Server 2003 R2"
                                Else
                                    output = "Windows Server 2003"
                                End If
                            Case 2 'Domain Controller
                                If GetSystemMetrics(SM_SERVERR2) = 1 Then
                                    output = "Windows Server 2003 R2 Domain Controller"
                                Else
                                    output = "Windows Server 2003 Domain Controller"
                                End If
                        End Select

                    End If
                ElseIf (osviex.dwMajorVersion = 6) Then
                    ' Only minor versions 0 and 1 are named here. Any other 6.x is reported as an
                    ' unknown Windows system.
                    If (osviex.dwMinorVersion = 0) Then
                        'Windows Vista / Windows Longhorn
                        If (osviex.wProductType = 1) Then
                            If ((osviex.wSuiteMask And WinSuiteMask.VER_SUITE_PERSONAL) = WinSuiteMask.VER_SUITE_PERSONAL) Then
                                output = "Windows Vista (Home Premium, Home Basic, or Home Ultimate) Edition"
                            Else
                                output = "Windows Vista (Enterprise or Business)"
                            End If
                        Else
                            output = "Windows Server (Longhorn)"
                        End If
                    ElseIf (osviex.dwMinorVersion = 1) Then
                        'Windows 7
                        output = "Windows 7"
                    Else
                        ' Any 6.x release other than 6.0 and 6.1 reaches this branch.
                        output = "Unknown Windows Operating System"
                    End If
                Else
                    ' Major versions below 4 or above 6 are reported as unknown.
                    output = "Unknown Windows Operating System"
                End If
            End If
            ' The details are appended after the name with a space, so the result reads as the
            ' name, a space, and then a new line followed by the version text.
            If showDetails Then
                output = output & " " & strAbout
            End If
        Catch ex As Exception
            ' An exception anywhere resets the result to "-1", including after output has already
            ' been named.
            output = "-1"
        End Try
        Return output
    End Function

    ''' <summary>
    ''' The string is sent through ASCII and back. Characters outside ASCII come back as '?', so the
    ''' round trip differs and True is returned. For example, 'abc' gives False and 'é' gives True.
    ''' A Nothing value makes GetBytes throw, and the catch returns True.
    ''' </summary>
    Public Shared Function isUnicode(ByVal value As String) As Boolean
        Try
            Dim asciiBytes() As Byte
            Dim myNewConvertedStringAscii As String

            ' Set variable to the unicoded string data
            ' Convert the string into an array of bytes (ascii)
            asciiBytes = System.Text.Encoding.ASCII.GetBytes(value)
            myNewConvertedStringAscii = System.Text.Encoding.ASCII.GetString(asciiBytes)
            If value = myNewConvertedStringAscii Then
                Return False
            Else : Return True
            End If

        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' An XML file is sometimes encoded in windows. 
    ''' When we call datasetobject.readxml(file) then it will error on a encodied win xml file.
    ''' </summary>
    ''' <param name="file_path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getEncodedXMLFileWithUnknownEncoding(ByVal file_path As String) As DataSet
        ' The Unicode reader is tried first and fills d_set directly. Only when it returns False
        ' does the code fall back to loading the file through a stream. The result is Nothing when
        ' the fallback reports failure or when anything throws.
        Dim d_set As New DataSet
        Try

            If Not util.General.GetUnicodeEncodedXMLFile(file_path, d_set) Then
                Dim stream As New MemoryStream
                If util.General.getEncodedXMLFile(file_path, stream) Then
                    ' ReadXml reads from the stream's current position, so it depends on the
                    ' position getEncodedXMLFile leaves behind.
                    d_set.ReadXml(stream)
                Else
                    d_set = Nothing
                End If
            End If
        Catch ex As Exception
            d_set = Nothing
        End Try
        Return d_set
    End Function
    ''' <summary>
    ''' This is an instance method, not Shared, so it needs a General instance to call. It returns
    ''' Nothing when the string is not readable XML.
    ''' </summary>
    Public Function stringToDataset(ByVal string_to_dataset As String) As DataSet
        Dim d_set As New DataSet
        Try

            Dim sr As New StringReader(string_to_dataset)
            d_set.ReadXml(sr)
        Catch ex As Exception
            d_set = Nothing
        End Try
        Return d_set
    End Function
    ''' <summary>
    ''' Removes all illegal file path characters that windows has
    ''' 
    ''' Windows invalid characters less than 32: <>:"/\|?*
    ''' </summary>
    ''' <param name="strToCleanse"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveIllegalFilePaths(ByVal strToCleanse As String) As String
        ' Every invalid file-name character is removed first, then every invalid path character.
        ' Backslashes and slashes are removed too, so "a:b/c.txt" becomes "abc.txt" and a full
        ' path collapses into one name.
        For Each c As Char In Path.GetInvalidFileNameChars()
            strToCleanse = strToCleanse.Replace(c, "")
        Next

        For Each c As Char In Path.GetInvalidPathChars()
            strToCleanse = strToCleanse.Replace(c, "")
        Next
        Return strToCleanse
    End Function

    ''' <summary>
    ''' Returns the GMT format of the string.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getCurrentGMTFormat() As String

        ' The local time is converted to UTC. The "s" pattern gives yyyy-MM-ddTHH:mm:ss with no
        ' zone suffix.
        Dim curDate As DateTime = DateTime.Now
        curDate = curDate.ToUniversalTime()
        Dim strDate = curDate.ToString("s")
        ' The nine-zero fraction is fixed text, so the result never carries sub-second precision.
        Return strDate & ".000000000"

    End Function
    Public Shared Function hasVoltageSCM(ByVal channel_items As DataTable, ByVal test_section As Integer) As Boolean
        ' Both columns are compared as quoted strings in a DataTable.Select filter. Any single
        ' match returns True; this check uses application_type '1'.
        Dim r() As DataRow = channel_items.Select("application_type='1' and belmemex_as_sect_id='" & test_section & "'")
        If r.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function hasCurrentSCM(ByVal channel_items As DataTable, ByVal test_section As Integer) As Boolean
        ' This is the same check as the voltage test, but for application_type '2'.
        Dim r() As DataRow = channel_items.Select("application_type='2' and belmemex_as_sect_id='" & test_section & "'")
        If r.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Shared Function hasInrushSCM(ByVal channel_items As DataTable, ByVal test_section As Integer) As Boolean
        ' This is the same check as the voltage test, but for application_type '3'.
        Dim r() As DataRow = channel_items.Select("application_type='3' and belmemex_as_sect_id='" & test_section & "'")
        If r.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Given a channel_items datatable, return a single datarow to migrate into migration_add_channel_to datatable.
    ''' </summary>
    ''' <param name="table_add_channel_to"></param>
    ''' <param name="channel_items"></param>
    ''' <param name="test_section"></param>
    ''' <param name="electric_type"></param>
    ''' <param name="single_channel_capture"></param>
    ''' <remarks></remarks>
    Public Shared Sub migrateData(ByRef table_add_channel_to As DataTable, ByVal channel_items As DataTable, ByVal test_section As Integer, ByVal electric_type As ElectricType, Optional ByVal single_channel_capture As Boolean = False)
        ' The filter uses the integer value of electric_type as application_type, with the same
        ' quoting as the has*SCM checks. Each match adds one row carrying its physical_channel,
        ' the type and the section.
        Dim r() As DataRow = channel_items.Select("application_type = '" & CInt(electric_type).ToString.Trim & "' AND belmemex_as_sect_id = '" & test_section.ToString.Trim & "'")
        For Each r_ As DataRow In r
            Dim channel As String = r_.Item("physical_channel").ToString
            Dim newr As DataRow = table_add_channel_to.NewRow
            newr.Item("channels") = channel
            ' The enum value is stored directly, so the application_type column must accept its
            ' value.
            newr.Item("application_type") = electric_type
            newr.Item("test_section") = test_section
            table_add_channel_to.Rows.Add(newr)
            ' With single_channel_capture set, only the first matching row is added; without it,
            ' every match is added in Select order.
            If single_channel_capture Then Return
        Next
    End Sub
End Class
