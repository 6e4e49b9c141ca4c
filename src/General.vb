' Shared helpers that convert byte buffers to and from IEEE 754 single-precision values, copy,
' filter and reshape ADO.NET DataTables and DataSets, write simple XML fragments from tables, and
' open SQL Server connections. The byte decoders split a buffer into 4-byte groups, least
' significant byte first, and pass each group to IEEEtoNumber. The encoders do the reverse through
' NumberToieee. Both directions rely on Option Strict Off to convert implicitly between String,
' Single, Double, Integer and Long. The table-copy helpers share getSharedColumnList, which
' matches columns by name without regard to case, and the validity checks guard the soft-delete
' filters. No state is kept between calls, but several methods change the DataSet or DataTable
' they are given in place.
Option Strict Off
Option Explicit On

Partial Public Class General

    ''' <summary>
    ''' Line break placed after each element by the XML builders below.
    ''' </summary>
    Public Const CRLF As String = ControlChars.CrLf
    Public Const LAST_UPDATED_COLUMN As String = "gmt_last_updated"
    Public Const PENDING_COLUMN As String = "lc_ispending"
    Public Const PENDING_ADD As Integer = 1
    Public Const PENDING_UPDATE As Integer = 2
    Public Const PENDING_DELETE As Integer = 3
    Public Const NEW_MOTOR_SEGMENT_TYPE As Integer = 3
    Public Const DEL_MOTOR_SEGMENT_TYPE As Integer = 4
    Public Const VALIDDATA_LENGTH As Integer = 4
    Public Const CELLADDRESS_LENGTH As Integer = 2


    Private Declare Function GetVersionAdv Lib "kernel32" _
        Alias "GetVersion" (ByRef lpVersionInformation As OSVERSIONINFO) As Integer

    Private Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionEx" (ByRef lpVersionInformation As OSVERSIONINFOEX) As Integer

    Private Declare Function GetLastError Lib "kernel32" () As Integer

    Private Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer

    Private Declare Function GetSystemInfo Lib "kernel32" Alias "GetSystemInfo" (ByRef lpSystemInfo As SYSTEM_INFO) As Integer

    ''' <summary>
    ''' Index values passed to GetSystemMetrics to query Windows edition flags.
    ''' </summary>
    Private Const SM_SERVERR2 As Integer = 89
    Private Const SM_MEDIACENTER As Integer = 87
    Private Const SM_TABLETPC As Integer = 86

    ''' <summary>
    ''' Builds a pseudo-random Long from the clock. The yyyyMMdd date and the hhmmss time are read
    ''' as integers, and their difference is subtracted from LONG_MAX. Rnd scales that range, and
    ''' the date number is added back, so the result runs from the date number up to just under
    ''' LONG_MAX plus the time number. Randomize reseeds from the timer on every call. Any exception
    ''' yields 0.
    ''' </summary>
    Public Shared Function Random_number(Optional ByVal LONG_MAX As Long = 2000000000) As Long
        Dim dtNow As DateTime = Now
        Try
            'get the current date and time

            dtNow = Now
            Dim constant_date As String = dtNow.ToString("yyyyMMdd")
            Dim current_time As String = dtNow.ToString("hhmmss")
            Dim date_long As Long = CLng(constant_date)
            Dim time_long As Long = CLng(current_time)
            Dim date_time_difference As Long = date_long - time_long
            Dim difference As Long = LONG_MAX - date_time_difference
            'avoid duplication
            'each time the code wants a random number it will re-randomize it's self
            Randomize()
            ' CLng rounds the Double sum to the nearest whole number.
            Dim num As Long = CLng(difference * Rnd() + CDbl(constant_date))
            'this is to atempt to avoid duplication of primary keys.  num is the sum of
            'the current date plus a random number.  And random number is the
            'largest acceptable number less the difference between the current date and time.
            Random_number = num
        Catch ex As Exception
            Random_number = 0
        End Try
    End Function

    ''' <summary>
    ''' Joins ent_id and site_id into one string, each first passed through convertDecimalToHex with
    ''' a width argument of 8, with ent_id first.
    ''' </summary>
    Public Shared Function generateSiteCode(ByVal ent_id As Integer, ByVal site_id As Integer) As String
        Dim decimal_string As String = convertDecimalToHex(ent_id, 8) & convertDecimalToHex(site_id, 8)
        generateSiteCode = decimal_string
    End Function
    '  Code  used to read the Digatron/Maccor GDF files


    Public Shared Sub BinarytoIEEEDouble(ByVal raw_array() As Byte, _
     ByRef number_array_double() As Double)
        Dim i As Long
        Dim j As Long
        Dim number_array_size As Long
        Dim temp_array(3) As Byte
        ' Each group of four bytes, least significant first, is decoded by IEEEtoNumber, and the
        ' returned string is converted to Double under Option Strict Off. The element count is the
        ' byte length divided by four, so callers should pass a multiple of four bytes. An empty
        ' buffer gives an empty result, because ReDim to -1 makes a zero-length array.
        number_array_size = raw_array.Length / 4
        ReDim number_array_double(number_array_size - 1)
        'break up long array into 4 byte  IEEE floating points
        'then convert each to a float number and add to the number array
        For j = 0 To number_array_size - 1
            temp_array(0) = raw_array(j * 4)
            temp_array(1) = raw_array(j * 4 + 1)
            temp_array(2) = raw_array(j * 4 + 2)
            temp_array(3) = raw_array(j * 4 + 3)
            number_array_double(j) = IEEEtoNumber(temp_array)
        Next
    End Sub

    ''' <summary>
    ''' Same decoding as BinarytoIEEEDouble, but each decoded value is converted to Integer and
    ''' rounded to a whole number. The four bytes are read as float bits, not as a two's-complement
    ''' integer.
    ''' </summary>
    Public Shared Sub BinarytoIEEEInt32(ByVal raw_array() As Byte, _
     ByRef number_array_int32() As Integer)
        Dim i As Long
        Dim j As Long
        Dim number_array_size As Long
        Dim temp_array(3) As Byte
        number_array_size = raw_array.Length / 4
        ReDim number_array_int32(number_array_size - 1)
        'break up long array into 4 byte  IEEE floating points
        'then convert each to a float number and add to the number array
        For j = 0 To number_array_size - 1
            temp_array(0) = raw_array(j * 4)
            temp_array(1) = raw_array(j * 4 + 1)
            temp_array(2) = raw_array(j * 4 + 2)
            temp_array(3) = raw_array(j * 4 + 3)
            number_array_int32(j) = IEEEtoNumber(temp_array)
        Next
    End Sub

    ''' <summary>
    ''' Single-precision form of the same decoding; each element receives the decoded value
    ''' converted back from its string form.
    ''' </summary>
    Public Shared Sub BinarytoIEEE(ByVal raw_array() As Byte, _
    ByRef number_array() As Single)
        Dim i As Long
        Dim j As Long
        Dim number_array_size As Long
        Dim temp_array(3) As Byte
        number_array_size = raw_array.Length / 4
        ReDim number_array(number_array_size - 1)
        'break up long array into 4 byte  IEEE floating points
        'then convert each to a float number and add to the number array
        For j = 0 To number_array_size - 1
            temp_array(0) = raw_array(j * 4)
            temp_array(1) = raw_array(j * 4 + 1)
            temp_array(2) = raw_array(j * 4 + 2)
            temp_array(3) = raw_array(j * 4 + 3)
            number_array(j) = IEEEtoNumber(temp_array)
        Next
    End Sub

    ''' <summary>
    ''' Decodes one IEEE 754 single from four bytes, least significant first. Bit 7 of byte 3 is the
    ''' sign, the mask 32640 over bytes 3 and 2 takes the eight exponent bits, and the low 23 bits
    ''' of bytes 2, 1 and 0 divided by 8388608 give the fraction. For bytes 00 00 80 3F the sign is
    ''' +1, (0x3F80 And 32640) \ 128 gives 127 and the fraction is 0, so the value is 1 * 2^0 = 1.
    ''' The result is returned as text.
    ''' </summary>
    Public Shared Function IEEEtoNumber(ByVal ieee_byte_array() As Byte) As String
        Dim temp As Long
        Dim i As Integer
        Dim sign As Integer
        Dim exp As Double
        Dim frac As Double
        Dim Ieee_string As String

        Dim numerical_value As Double

        temp = ieee_byte_array(3)
        ' Integer division by 128 leaves 1 when the sign bit is set, which becomes -1; any other
        ' value becomes +1.
        sign = (temp And 128) \ 128
        If sign Then sign = -1 Else sign = 1
        temp = ieee_byte_array(3)
        temp = (temp * 256 + ieee_byte_array(2))
        exp = (temp And 32640) \ 128
        temp = ieee_byte_array(2)
        temp = (temp * 256 + ieee_byte_array(1))
        temp = (temp * 256 + ieee_byte_array(0))
        frac = (temp And 8388607) / 8388608

        '// Ok, have sign, exponent and fraction components.  Now we assemble.
        '// Note that *either* a zero valued float or a special valued float will
        '// have a zero exponent.  (0xFF for a float, but we don't need to check
        '// that here.)
        If exp = 0 And frac = 0 Then
            numerical_value = 0
        ElseIf exp > 0 And exp < 255 Then
            ' Normal numbers carry an implicit leading 1 and an exponent bias of 127.
            numerical_value = CSng(sign * (1 + frac) * (2 ^ (exp - 127)))
        ElseIf exp = 0 And Not frac = 0 Then
            ' A zero exponent with a nonzero fraction is subnormal: there is no implicit 1, and
            ' the scale is fixed at 2^-126.
            numerical_value = CSng(sign * frac * (2 ^ (-126)))
        ElseIf exp = 255 And frac = 0 Then
            ' An all-ones exponent means signed infinity when the fraction is zero, and NaN
            ' otherwise.
            numerical_value = sign * Double.PositiveInfinity
        ElseIf exp = 255 And Not frac = 0 Then
            numerical_value = Double.NaN
        End If
        IEEEtoNumber = CStr(numerical_value)

    End Function

    ''' <summary>
    ''' Inverse of BinarytoIEEE. Each Single becomes four bytes from NumberToieee, least significant
    ''' first, so the output is four times as long as the input, and an empty input gives an empty
    ''' array.
    ''' </summary>
    Public Shared Sub IEEEtoBinary(ByVal NumberArray() As Single, _
     ByRef BinaryArray() As Byte)
        Dim i As Long
        Dim j As Long
        Dim NumberArraySize As Long
        Dim TempArray(3) As Byte
        NumberArraySize = NumberArray.Length
        ReDim BinaryArray((NumberArraySize * 4) - 1)

        'convert each float number into a 4 byte IEEE floating point
        'then add each to the full array of bytes
        For j = 0 To NumberArraySize - 1

            NumberToieee(NumberArray(j), TempArray)
            BinaryArray(j * 4) = TempArray(0)
            BinaryArray(j * 4 + 1) = TempArray(1)
            BinaryArray(j * 4 + 2) = TempArray(2)
            BinaryArray(j * 4 + 3) = TempArray(3)
        Next
    End Sub

    ''' <summary>
    ''' Same layout as IEEEtoBinary. Each Double is narrowed to Single when passed to NumberToieee,
    ''' so the output holds 4-byte single-precision values rather than 8-byte doubles.
    ''' </summary>
    Public Shared Sub IEEEDoubletoBinary(ByVal NumberArray() As Double, _
   ByRef BinaryArray() As Byte)
        Dim i As Long
        Dim j As Long
        Dim NumberArraySize As Long
        Dim TempArray(3) As Byte
        NumberArraySize = NumberArray.Length
        ReDim BinaryArray((NumberArraySize * 4) - 1)

        'convert each float number into a 4 byte IEEE floating point
        'then add each to the full array of bytes
        For j = 0 To NumberArraySize - 1

            NumberToieee(NumberArray(j), TempArray)
            BinaryArray(j * 4) = TempArray(0)
            BinaryArray(j * 4 + 1) = TempArray(1)
            BinaryArray(j * 4 + 2) = TempArray(2)
            BinaryArray(j * 4 + 3) = TempArray(3)
        Next
    End Sub

    ''' <summary>
    ''' Integers are likewise converted to Single and written as float bits, so 6 becomes the bytes
    ''' 00 00 C0 40 rather than its two's-complement form.
    ''' </summary>
    Public Shared Sub IEEE32toBinary(ByVal NumberArray() As Integer, _
     ByRef BinaryArray() As Byte)
        Dim i As Long
        Dim j As Long
        Dim NumberArraySize As Long
        Dim TempArray(3) As Byte
        NumberArraySize = NumberArray.Length
        ReDim BinaryArray((NumberArraySize * 4) - 1)

        'convert each float number into a 4 byte IEEE floating point
        'then add each to the full array of bytes
        For j = 0 To NumberArraySize - 1
            NumberToieee(NumberArray(j), TempArray)
            BinaryArray(j * 4) = TempArray(0)
            BinaryArray(j * 4 + 1) = TempArray(1)
            BinaryArray(j * 4 + 2) = TempArray(2)
            BinaryArray(j * 4 + 3) = TempArray(3)
        Next
    End Sub

    ''' <summary>
    ''' Encodes one Single as four bytes, least significant first, into IEEE, which the caller must
    ''' already have sized to at least four elements. Zero, NaN and the infinities use fixed bit
    ''' patterns. Any other value is halved or doubled until it lies in [1, 2), while j tracks the
    ''' biased exponent starting from 127.
    ''' </summary>
    Public Shared Sub NumberToieee(ByVal Raw As Single, _
     ByRef IEEE() As Byte)
        Dim i As Long
        Dim j As Long
        Dim k As Long
        Dim exp As Double
        Dim Temp As String
        Dim sign As Long

        'basic conversions into a 4 byte number to start
        If Raw = 0 Then
            Temp = "00000000"
        ElseIf Single.IsNaN(Raw) Then
            Temp = "7FC00000"
        ElseIf Single.IsInfinity(Raw) Then
            If Raw < 0 Then Temp = "FF800000" Else Temp = "7F800000"
        Else
            exp = Raw
            If exp < 0 Then
                sign = 1
                exp = exp * (-1)
            Else
                sign = 0
            End If

            j = 127
            If exp < 1 Then
                Do Until exp >= 1
                    exp = exp * 2
                    j = j - 1
                Loop
            Else
                Do Until exp < 2
                    exp = exp / 2
                    j = j + 1
                Loop
            End If
            ' Removing the leading 1 leaves the fraction in [0, 1). For 6.0, halving gives 3 and
            ' then 1.5 with j at 129, so exp becomes 0.5, and 129*8388608 + 0.5*8388608 gives
            ' 0x40C00000.
            exp = exp - 1
            'the next two lines is the combination of both the exponent and fraction into a 4 byte number
            k = (j * 8388608) + (exp * 8388608)
            'the next line applies the sign to the 4 byte number
            If Not sign = 0 Then k = -2147483648 + k
            ' Adding -2^31 sets the sign bit by making k negative. Hex of a negative Long gives
            ' sixteen two's-complement digits, and Right keeps the low eight, which are the 32-bit
            ' pattern.
            Temp = Right(Hex(k), 8)
        End If
        'next four lines are changing the order of the 4 sets of 2 in the 4 byte number
        IEEE(0) = CByte(Val("&h" & Mid(Temp, 7, 2)))
        IEEE(1) = CByte(Val("&h" & Mid(Temp, 5, 2)))
        IEEE(2) = CByte(Val("&h" & Mid(Temp, 3, 2)))
        IEEE(3) = CByte(Val("&h" & Mid(Temp, 1, 2)))
    End Sub

    ''' <summary>
    ''' Reverses row order in place by moving values, not row objects: the first pass fills a copy
    ''' with the rows in reverse, and the second writes them back. Two passes are needed because
    ''' writing reversed values straight into data_table would overwrite rows not yet read. An empty
    ''' table skips both loops.
    ''' </summary>
    Public Shared Sub reverseTable(ByRef data_table As DataTable)
        Dim temp_table As DataTable = data_table.Copy()
        Dim end_point As Integer = data_table.Rows.Count - 1
        Dim i As Integer
        For i = 0 To end_point
            temp_table.Rows(i).ItemArray = data_table.Rows(end_point - i).ItemArray
        Next

        For i = 0 To end_point
            data_table.Rows(i).ItemArray = temp_table.Rows(i).ItemArray
        Next
    End Sub

    ''' <summary>
    ''' Opens the file read-only, reads all of it through streamtoBinary, and closes the stream in
    ''' Finally even if reading throws. Exceptions, including a missing file, reach the caller.
    ''' </summary>
    Public Shared Function filetoBinary(ByVal file_name As String) As Byte()
        Dim ex As Exception
        Try
            Dim in_file As New System.IO.FileStream(file_name, IO.FileMode.Open, IO.FileAccess.Read)
            Try
                filetoBinary = streamtoBinary(in_file)
            Finally
                in_file.Close()
            End Try
        Catch ex
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the stream can't be read. Otherwise it allocates one array of the
    ''' stream's full length and fills it with a single Read from the current position.
    ''' </summary>
    Public Shared Function streamtoBinary(ByRef file_stream As System.IO.FileStream) As Byte()
        Dim e As Exception
        Try
            If file_stream.CanRead Then
                ' Length - 1 is the upper bound, so a zero-length stream gives an empty array.
                Dim raw_array(CLng(file_stream.Length - 1)) As Byte
                Dim in_bytes As Integer = file_stream.Read(raw_array, 0, raw_array.Length)
                streamtoBinary = raw_array
            Else
                streamtoBinary = Nothing
            End If

        Catch e
            Throw e
        End Try
    End Function

    ''' <summary>
    ''' Returns a new DataSet holding a full copy of the table, schema and rows. A null table gives
    ''' an empty DataSet with the given name.
    ''' </summary>
    Public Shared Function copyTableToNewDataset(ByRef table_to_copy As DataTable, _
     Optional ByVal dataset_name As String = "NewDataSet") As DataSet
        If table_to_copy Is Nothing Then
            Return New DataSet(dataset_name)
        End If
        Dim new_dataset As New DataSet(dataset_name)
        new_dataset.Tables.Add(table_to_copy.Copy())
        Return new_dataset
    End Function

    ''' <summary>
    ''' Like copyTableToNewDataset, but only the added, modified and deleted rows are copied.
    ''' </summary>
    Public Shared Function copyTableChangesToNewDataset(ByRef table_to_copy As DataTable, _
     Optional ByVal dataset_name As String = "NewDataSet") As DataSet
        If table_to_copy Is Nothing Then
            Return New DataSet(dataset_name)
        End If
        Dim new_data_set As New DataSet(dataset_name)
        Try
            ' GetChanges returns Nothing when the table has no changes, and adding Nothing throws
            ' ArgumentNullException. The empty Catch turns that case into an empty DataSet, while
            ' any other failure returns Nothing.
            new_data_set.Tables.Add(table_to_copy.GetChanges())

        Catch ex As ArgumentNullException

        Catch ex As Exception
            new_data_set = Nothing
        End Try
        copyTableChangesToNewDataset = new_data_set
    End Function

    ''' <summary>
    ''' Copies the rows matching table_query into a new table with the source schema. When no row
    ''' matches, the DataSet has no table at all, so callers must check Tables.Count before using
    ''' Tables(0).
    ''' </summary>
    Public Shared Function copySelectionToNewDataset(ByRef table As DataTable, ByVal table_query As String, _
    Optional ByVal dataset_name As String = "NewDataSet") As DataSet
        Dim data_row As DataRow
        If table Is Nothing Then
            Return New DataSet(dataset_name)
        End If
        Dim new_data_set As New DataSet(dataset_name)
        Try
            Dim data_rows() As DataRow = table.Select(table_query)
            If Not data_rows.Length = 0 Then
                new_data_set.Tables.Add(table.Clone)
            End If
            For Each data_row In data_rows
                new_data_set.Tables(0).ImportRow(data_row)
            Next
            ' ImportRow keeps each row's state, so this marks every copied row Unchanged and the
            ' copy carries no pending changes.
            new_data_set.AcceptChanges()

        Catch ex As Exception
            ' A bad filter or any other failure yields an empty DataSet with the default name, not
            ' dataset_name.
            new_data_set = New DataSet
        End Try
        copySelectionToNewDataset = new_data_set
    End Function

    ''' <summary>
    ''' Makes a detached row with the source table's schema and copies each value by index. The new
    ''' row is not added to any table, and a failure such as a null row returns Nothing.
    ''' </summary>
    Public Shared Function copyDataRow(ByVal row As DataRow) As DataRow
        Try
            Dim new_row As DataRow = row.Table.NewRow
            Dim i As Integer
            For i = 0 To row.Table.Columns.Count - 1
                new_row(i) = row.Item(i)
            Next
            copyDataRow = new_row
        Catch ex As Exception
            copyDataRow = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Copies the rows matching filter_expression into target_table, or into a clone of
    ''' source_table when none is passed; in that case the ByRef parameter also hands the clone back
    ''' to the caller. Only columns present in both tables, matched without regard to case, are
    ''' copied, and other columns keep their defaults.
    ''' </summary>
    Public shared Function copySelectionToTable(ByVal filter_expression As String, ByRef source_table As DataTable, Optional ByRef target_table As DataTable = Nothing) As DataTable
        Try
            ' If the target table is not provided as an argument then
            ' construct a table based on the source table.
            If (target_table Is Nothing) Then
                target_table = source_table.Clone()
            End If
            Dim sharedColumnList As ArrayList = getSharedColumnList(source_table, target_table)
            Dim rowsToCopy() As DataRow = source_table.Select(filter_expression)
            Dim dr As DataRow
            Dim tdr As DataRow
            For Each dr In rowsToCopy
                tdr = target_table.NewRow
                For Each s As String In sharedColumnList
                    tdr.Item(s) = dr.Item(s)
                Next
                ' With False, LoadDataRow adds the row as Added when no primary-key match exists
                ' and otherwise updates the matching row, without accepting changes.
                target_table.LoadDataRow(tdr.ItemArray, False)
            Next
        Catch ex As Exception

        End Try

        ' Any exception ends the copy early; rows already loaded stay, and target_table is still
        ' returned.
        Return target_table

    End Function

    ''' <summary>
    ''' Updates targetTable in place. For each source row, every target row whose colList key
    ''' columns equal the source values as text receives the values of all shared columns. Key
    ''' columns must exist in both tables, and exceptions pass to the caller.
    ''' </summary>
    Public Shared Function copyToTableWhereColumnsMatch(ByRef colList As ICollection, ByRef sourceTable As DataTable, ByRef targetTable As DataTable) As DataTable
        Try
            Dim sharedColumnList As ArrayList = getSharedColumnList(sourceTable, targetTable)
            Dim row As DataRow
            Dim col As String
            Dim rowsToCopy() As DataRow
            Dim newRow As DataRow
            ' This is the meat of the operation. Loop through each of the
            ' rows in the table and...
            For Each row In sourceTable.Rows
                ' The key columns are combined, so one source row updates only target rows
                ' that agree on all of them.
                Dim keyFilter As String = ""
                For Each col In colList
                    If keyFilter <> "" Then keyFilter &= " AND "
                    ' Values are compared as quoted strings with single quotes doubled, and a null
                    ' cell becomes an empty string. For example, keys a and b with values 1 and
                    ' x'y give a='1' AND b='x''y'.
                    keyFilter &= col & "='" & Replace(row.Item(col) & "", "'", "''") & "'"
                Next
                ' An empty colList leaves keyFilter empty, so no target row is touched.
                If keyFilter <> "" Then
                    ' Select the rows that match
                    rowsToCopy = targetTable.Select(keyFilter)
                    For Each newRow In rowsToCopy
                        ' Copy the values of the columns shared by both tables
                        For Each s As String In sharedColumnList
                            newRow.Item(s) = row.Item(s)
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
        Return targetTable
    End Function

    ''' <summary>
    ''' Returns the column names of a, in a's order, that also appear in z when compared in lower
    ''' case. Exit For adds each name only once, and any failure returns an empty list.
    ''' </summary>
    Public shared Function getSharedColumnList(ByRef a As DataTable, ByRef z As DataTable) As ArrayList
        Dim l As New ArrayList
        Try
            Dim column As DataColumn
            For Each column In a.Columns
                For Each col2 As DataColumn In z.Columns
                    If column.ColumnName.ToLower = col2.ColumnName.ToLower Then
                        l.Add(column.ColumnName)
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            l = New ArrayList
        End Try
        Return l
    End Function

    ''' <summary>
    ''' Writes an XML fragment with no root element. In structure mode it writes one empty element
    ''' per column inside a table-named element; otherwise it writes one getRowXML block per row. A
    ''' table with no rows also gets a self-closing table-named element in either mode. Any failure
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function getTableXML(ByRef table As DataTable, Optional ByVal structure_only As Boolean = False) As String
        Try
            Dim out As New System.Text.StringBuilder
            If structure_only Then
                out.Append("  <" & table.TableName & ">" & CRLF)
                Dim column As DataColumn
                For Each column In table.Columns
                    out.Append("    <" & column.ColumnName & " />" & CRLF)
                Next
                out.Append("  </" & table.TableName & ">" & CRLF)
            Else
                For Each row As DataRow In table.Rows
                    out.Append(getRowXML(row))
                Next
            End If
            If table.Rows.Count = 0 Then
                out.Append(" <" & table.TableName & " />" & CRLF)
            End If
            getTableXML = out.ToString
        Catch ex As Exception
            getTableXML = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one table-named element with a child element per column, named after the column.
    ''' Values are escaped with SecurityElement.Escape, and the &amp; "" concatenation turns a null
    ''' cell into empty text.
    ''' </summary>
    Public Shared Function getRowXML(ByRef row As DataRow) As String
        Try
            Dim out As New System.Text.StringBuilder
            out.Append("  <" & row.Table.TableName & ">" & CRLF)
            For Each column As DataColumn In row.Table.Columns
                out.Append("    <" & column.ColumnName & ">" & System.Security.SecurityElement.Escape(row(column) & "") & "</" & column.ColumnName & ">" & CRLF)
            Next
            out.Append("  </" & row.Table.TableName & ">" & CRLF)
            getRowXML = out.ToString
        Catch ex As Exception
            getRowXML = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same per-row layout as getRowXML, but with only the one column inside each
    ''' table-named element.
    ''' </summary>
    Public Shared Function getColumnXML(ByRef col As DataColumn) As String
        Try
            Dim out As New System.Text.StringBuilder
            For Each row As DataRow In col.Table.Rows
                out.Append("  <" & col.Table.TableName & ">" & CRLF)
                out.Append("    <" & col.ColumnName & ">" & row(col) & "</" & col.ColumnName & ">" & CRLF)
                out.Append("  </" & col.Table.TableName & ">" & CRLF)
            Next
            getColumnXML = out.ToString
        Catch ex As Exception
            getColumnXML = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the parameter names in declaration order. A method with no parameters gives an empty
    ''' array, because the upper bound is -1.
    ''' </summary>
    Public Shared Function getParamNames(ByRef mi As System.Reflection.MethodInfo) As String()
        Dim plist() As System.Reflection.ParameterInfo = mi.GetParameters
        Dim out(plist.Length - 1) As String
        For i As Integer = 0 To plist.Length - 1
            out(i) = plist(i).Name
        Next
        getParamNames = out
    End Function

    ''' <summary>
    ''' True only for a non-null DataSet with at least one table; the rows of its tables are not
    ''' examined.
    ''' </summary>
    Public Shared Function isValidDataset(ByRef ds As DataSet) As Boolean
        Dim isValid As Boolean = False
        If Not ds Is Nothing Then
            If Not ds.Tables Is Nothing Then
                If ds.Tables.Count <> 0 Then
                    isValid = True
                End If
            End If
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Same check for the BelmemexDataset type.
    ''' </summary>
    Public Shared Function isValidDataset(ByRef ds As BelmemexDataset) As Boolean
        Dim isValid As Boolean = False
        If Not ds Is Nothing Then
            If Not ds.Tables Is Nothing Then
                If ds.Tables.Count <> 0 Then
                    isValid = True
                End If
            End If
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' True only when the table exists and has at least one row and at least one column.
    ''' </summary>
    Public Shared Function isValidDatatable(ByRef dt As DataTable) As Boolean
        Dim isValid As Boolean = False
        If Not dt Is Nothing Then
            If Not (dt.Rows Is Nothing Or dt.Columns Is Nothing) Then
                If Not (dt.Rows.Count = 0 Or dt.Columns.Count = 0) Then
                    isValid = True
                End If
            End If
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Combines the DataSet check with a lookup by name, so a missing table, or one with no rows or
    ''' no columns, gives False.
    ''' </summary>
    Public Shared Function isValidDatatable(ByRef ds As DataSet, ByRef tablename As String) As Boolean
        Dim isValid As Boolean = False
        If isValidDataset(ds) Then
            If ds.Tables.Contains(tablename) Then
                isValid = isValidDatatable(ds.Tables(tablename))
            End If
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Builds a DataSet holding copies of every row marked Deleted, with one cloned table per
    ''' source table, and adds the copies as new rows. Returns Nothing when no table had a deleted
    ''' row. The deletion is also undone in dataToDelete itself, so afterwards those rows hold their
    ''' original values and are no longer pending deletion.
    ''' </summary>
    Public Shared Function isolateDeletedRecords(dataToDelete As DataSet) As DataSet
        Dim returnData As DataSet
        Dim tbl As DataTable
        Dim row As DataRow
        Try
            returnData = New DataSet
            Dim countRows As Integer = 0
            For Each tbl In dataToDelete.Tables
                returnData.Tables.Add(tbl.Clone)
                returnData.Tables(tbl.TableName).Rows.Clear()
                For Each row In tbl.Rows
                    If row.RowState = DataRowState.Deleted Then
                        ' A Deleted row's values can't be read through ItemArray, so the deletion
                        ' is undone first to reach its original values.
                        row.RejectChanges()
                        returnData.Tables(tbl.TableName).Rows.Add(row.ItemArray)
                        countRows += 1
                    End If
                Next
            Next
            If countRows = 0 Then
                returnData = Nothing
            End If

            Return returnData
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Works on a copy and keeps only the rows whose rstat_type_code matches "0" by dbEquals.
    ''' Tables that lack that column, or that are left with no rows, are dropped. Returns Nothing
    ''' for invalid input or when nothing remains.
    ''' </summary>
    Public Shared Function getSoftDeletedRows(ByVal ids As DataSet) As DataSet
        Dim ret As DataSet = Nothing
        If Not isValidDataset(ids) Then
            Return Nothing
        End If
        Try
            ret = ids.Copy
            ' Tables and rows are walked from the end, so removing one doesn't shift the indices
            ' still to be visited.
            For i As Integer = ret.Tables.Count - 1 To 0 Step -1
                Dim delTable As Boolean = False
                With ret.Tables(i)
                    If .Columns.Contains("rstat_type_code") Then
                        For j As Integer = .Rows.Count - 1 To 0 Step -1
                            If Not dbEquals(.Rows(j).Item("rstat_type_code"), "0") Then
                                .Rows.Remove(.Rows(j))
                            End If
                        Next
                    Else
                        delTable = True
                    End If
                End With
                If ret.Tables(i).Rows.Count = 0 Or delTable Then
                    ret.Tables.RemoveAt(i)
                End If
            Next
            ' Marks the kept rows Unchanged so the result carries no pending changes.
            ret.AcceptChanges()
            If ret.Tables.Count = 0 Then
                ret = Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Complement of getSoftDeletedRows, done in place on the caller's DataSet. Rows whose
    ''' rstat_type_code matches "0" are removed, tables without that column are kept, and any table
    ''' left with no rows is dropped. When no table remains, both the return value and the ByRef
    ''' argument become Nothing; invalid input comes back unchanged.
    ''' </summary>
    Public Shared Function removeSoftDeletedRows(ByRef ids As DataSet) As DataSet
        If Not isValidDataset(ids) Then
            Return ids
        End If
        For i As Integer = ids.Tables.Count - 1 To 0 Step -1
            With ids.Tables(i)
                If .Columns.Contains("rstat_type_code") Then
                    For j As Integer = .Rows.Count - 1 To 0 Step -1
                        If dbEquals(.Rows(j).Item("rstat_type_code"), "0") Then
                            .Rows.Remove(.Rows(j))
                        End If
                    Next
                End If
            End With
            If ids.Tables(i).Rows.Count = 0 Then
                ids.Tables.RemoveAt(i)
            End If
        Next
        If Not ids Is Nothing Then
            If ids.Tables.Count = 0 Then
                ids = Nothing
            End If
        End If
        Return ids
    End Function

    ''' <summary>
    ''' Replaces every DBNull cell in every table with an empty string, in place, and returns the
    ''' same DataSet.
    ''' </summary>
    Public Shared Function stripDBNulls(ByRef ds As DataSet) As DataSet
        For Each table As DataTable In ds.Tables
            For Each row As DataRow In table.Rows
                For Each column As DataColumn In table.Columns
                    If row.Item(column.ColumnName) Is DBNull.Value Then
                        row.Item(column.ColumnName) = ""
                    End If
                Next
            Next
        Next
        Return ds
    End Function

    ''' <summary>
    ''' Parses a token of four colon-separated fields: user, password, server and database. None of
    ''' them may contain a colon, and fewer than four fields raise an index error. The connection is
    ''' opened before it is returned, and the caller owns it and must close it.
    ''' </summary>
    Public Shared Function createConnection(belmemexConnectToken As String) As SqlClient.SqlConnection
        Dim strArray(3) As String
        strArray = Split(belmemexConnectToken, ":")
        Dim UID As String = strArray(0)
        Dim PASS As String = strArray(1)
        Dim ServerName As String = strArray(2)
        Dim DBName As String = strArray(3)
        Dim sqlConn As SqlClient.SqlConnection
        ' When user and password both equal this fixed literal, Windows integrated security is
        ' used and those two fields are ignored. Otherwise SqlConnectionStringBuilder sets SQL
        ' login credentials.
        If UID = "********" And PASS = "********" Then
            sqlConn = New SqlClient.SqlConnection("data source=" & ServerName & ";initial catalog=" & DBName & _
       ";Integrated Security=TRUE;")
        Else
            Dim csb As New SqlClient.SqlConnectionStringBuilder()
            csb.DataSource = ServerName
            csb.InitialCatalog = DBName
            csb.UserID = UID
            csb.Password = PASS
            sqlConn = New SqlClient.SqlConnection(csb.ConnectionString)
        End If
        sqlConn.Open()
        Return sqlConn
    End Function

    ''' <summary>
    ''' Returns only the changed rows, through GetChanges. When there are no changes the function
    ''' ends without a Return and yields Nothing.
    ''' </summary>
    Public Shared Function getModifiedDataSet(myDataSet As DataSet) As DataSet
        If myDataSet.HasChanges() Then
            Dim retDS As DataSet = myDataSet.GetChanges()
            Return retDS
        End If

    End Function

End Class
