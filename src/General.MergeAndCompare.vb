' Shared helpers for the General class: merging DataSets and DataTables, comparing database
' values, picking greater or lesser values, scaling sizes, drawing controls to bitmaps, selecting
' distinct rows, reading files and XML, and checking a hardware key. Merging runs from myMerge on
' the DataSet, through myMerge on each DataTable, into primaryKeyMatch and then myUpdateRow, and
' every one of these compares values through dbEquals. getLastUpdated takes the highest
' LAST_UPDATED_COLUMN value as a watermark, and only source rows above it are merged. The other
' helpers stand alone or call one another only as short delegations.
Imports FarPoint.Win.Spread
Imports System.Data
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Security.Cryptography
Imports System.IO
Imports System.Net.Mail
Imports System.Text
Imports System.Drawing
Imports System.Xml
Imports System.Windows.Forms

Partial Public Class General

    ''' <summary>
    ''' Sets the pending marker on every table in the dataset, in one of three ways depending on
    ''' each table's layout. An invalid dataset is left untouched.
    ''' </summary>
    Public Shared Sub setPending(ByRef incoming_dataset As DataSet, pending_value As Integer, Optional pending_fieldname As String = "lc_ispending")
        If (isValidDataset(incoming_dataset) = False) Then
            Exit Sub
        End If

        Try
            For Each dt As DataTable In incoming_dataset.Tables
                If dt.Columns.Contains(pending_fieldname) Then
                    ' With pending_value 1 the filter reads "lc_ispending <> '1' OR lc_ispending
                    ' IS NULL". A NULL never satisfies <>, so the IS NULL clause is what picks up
                    ' rows that were never set.
                    Dim rows() As DataRow = dt.Select(pending_fieldname & " <> '" & pending_value & "' OR " & pending_fieldname & " IS NULL")

                    For i = 0 To rows.Length - 1
                        rows(i)(pending_fieldname) = pending_value
                    Next

                ElseIf dt.Columns.Contains("name") And dt.Columns.Contains("data_value") And dt.Columns.Contains("required") And dt.Columns.Contains("isupdateable") Then
                    Dim b_setpending As Boolean = False

                    For Each xr As DataRow In dt.Rows
                        ' The name match ignores case. Only the first matching row is updated.
                        If xr("name").tolower = pending_fieldname.ToLower() Then
                            b_setpending = True
                            xr("data_value") = pending_value
                            Exit For
                        End If
                    Next

                    If b_setpending = False Then
                        Dim copy_datarow As DataRow = dt.NewRow
                        ' The appended row is named lc_IsPending whatever field name was passed
                        ' in.
                        copy_datarow("name") = "lc_IsPending"
                        copy_datarow("data_value") = pending_value
                        dt.Rows.Add(copy_datarow)
                    End If

                Else
                    ' Columns.Add with only a name creates a String column, so the integer is
                    ' stored as its text.
                    dt.Columns.Add(pending_fieldname)

                    For Each xr As DataRow In dt.Rows
                        xr(pending_fieldname) = pending_value
                    Next
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Copies both tables into new datasets and renames the extra table to the target's name,
    ''' because DataSet.Merge pairs tables by name. The merged copy is then merged back into the
    ''' dataset that owns target_datatable. Any exception, including a target with no owning
    ''' DataSet, returns False instead of throwing.
    ''' </summary>
    Public Overloads Shared Function mergeTables(ByRef target_datatable As DataTable, ByRef extra_datatable As DataTable) As Boolean
        Dim bOk As Boolean = True

        Try
            Dim dsTarget As DataSet = copyTableToNewDataset(target_datatable, "NewDataSet")
            Dim dsExtra As DataSet = copyTableToNewDataset(extra_datatable, "NewDataSet")

            dsExtra.Tables(0).TableName = target_datatable.TableName

            dsTarget.Merge(dsExtra)
            target_datatable.DataSet.Merge(dsTarget)

        Catch ex As Exception
            bOk = False
        End Try

        Return bOk
    End Function

    ''' <summary>
    ''' Merges every source table into the target dataset and returns that same target object.
    ''' Tables the target lacks, or holds in invalid form, are replaced by a schema clone and filled
    ''' by ImportRow. Valid tables are merged row by row through the DataTable overload.
    ''' </summary>
    Public Overloads Shared Function myMerge(ByRef target_dataset As DataSet, ByRef src_dataset As DataSet, Optional filter_last_updated As Boolean = True) As DataSet
        ' The watermark is the greatest value across all target tables. It is used only for the
        ' tables copied whole. The DataTable overload works out its own per-table watermark.
        Dim last_updated As String = getLastUpdated(target_dataset)
        Dim rows() As DataRow
        Dim where_clause As String = ""

        If filter_last_updated Then
            ' When filter_last_updated is False the clause stays empty, and Select("") returns
            ' every row.
            where_clause = LAST_UPDATED_COLUMN & " > '" & last_updated & "'"
        End If

        Try
            For Each dt As DataTable In src_dataset.Tables
                If target_dataset.Tables.Contains(dt.TableName) Then

                    If isValidDatatable(target_dataset.Tables(dt.TableName)) Then
                        myMerge(target_dataset.Tables(dt.TableName), dt, filter_last_updated)

                    Else
                        ' The old table must be removed before its clone is added, because a
                        ' DataSet cannot hold two tables with the same name.
                        target_dataset.Tables.Remove(dt.TableName)
                        target_dataset.Tables.Add(dt.Clone)

                        rows = dt.Select(where_clause)

                        For Each xr In rows
                            target_dataset.Tables(dt.TableName).ImportRow(xr)
                        Next

                    End If

                Else
                    target_dataset.Tables.Add(dt.Clone)

                    rows = dt.Select(where_clause)

                    For Each xr In rows
                        target_dataset.Tables(dt.TableName).ImportRow(xr)
                    Next
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try

        Return target_dataset
    End Function


    ''' <summary>
    ''' Merges source rows into the target table. Rows are matched on the source primary key, or on
    ''' the first ten columns when there is none. An invalid target gets every source row unfiltered
    ''' and returns Nothing instead of the table.
    ''' </summary>
    Public Overloads Shared Function myMerge(ByRef target_datatable As DataTable, ByRef src_datatable As DataTable, Optional filter_last_updated As Boolean = True) As DataTable
        Dim match_rowlist As IList
        Dim columns() As DataColumn
        Dim last_updated As String = ""
        Dim where_clause As String = ""

        If Not isValidDatatable(target_datatable) Then
            For Each dr As DataRow In src_datatable.Rows
                target_datatable.LoadDataRow(dr.ItemArray, False)
            Next

            Return Nothing
        End If

        Try
            If filter_last_updated Then
                last_updated = getLastUpdated(target_datatable)
                where_clause = LAST_UPDATED_COLUMN & " > '" & last_updated & "'"
            End If

            For Each dr As DataRow In src_datatable.Select(where_clause)
                If src_datatable.PrimaryKey.Length = 0 Then
                    ' The key falls back to at most the first ten columns: with 4 columns it uses
                    ' indexes 0 to 3, and with 15 columns it uses 0 to 9.
                    Dim last_index = lesserOf(src_datatable.Columns.Count - 1, 9)
                    ReDim columns(last_index)

                    For i = 0 To last_index
                        columns(i) = src_datatable.Columns(i)
                    Next
                Else
                    columns = src_datatable.PrimaryKey
                End If

                ' primaryKeyMatch returns Nothing only for an empty key array. Any other miss
                ' gives an empty list, and myUpdateRow then appends the row.
                match_rowlist = primaryKeyMatch(target_datatable, columns, dr)

                If match_rowlist Is Nothing Then
                    target_datatable.LoadDataRow(dr.ItemArray, False)
                Else
                    ' The key columns come from the source table but are looked up by name in the
                    ' target rows, so both tables must share those column names.
                    myUpdateRow(target_datatable, match_rowlist, dr, columns)
                End If
            Next

        Catch ex As Exception
            Throw ex
        End Try

        Return target_datatable
    End Function

    ''' <summary>
    ''' Sorts the table descending on the field and returns the first row's value as a string. An
    ''' empty table, a missing column or a value that cannot become a string gives "" instead.
    ''' </summary>
    Public Overloads Shared Function getLastUpdated(ByRef incoming_datatable As DataTable, Optional last_updated_field As String = "") As String
        Dim last_updated As String

        Try
            If last_updated_field.Length = 0 Then last_updated_field = LAST_UPDATED_COLUMN
            last_updated = incoming_datatable.Select("", last_updated_field & " DESC")(0).Item(last_updated_field)

        Catch ex As IndexOutOfRangeException
            last_updated = ""

        Catch ex As InvalidCastException
            last_updated = ""

        Catch ex As Exception
            last_updated = ""
        End Try

        Return last_updated
    End Function

    ''' <summary>
    ''' Keeps the greatest per-table value using string order, so "9" ranks above "10". It starts
    ''' from "", so tables without values never win. An exception stops the scan and returns the
    ''' best value found so far.
    ''' </summary>
    Public Overloads Shared Function getLastUpdated(ByRef incoming_dataset As DataSet, Optional last_updated_field As String = "") As String
        Dim last_updated As String = ""

        Try
            For Each dt As DataTable In incoming_dataset.Tables
                last_updated = greaterOf(last_updated, getLastUpdated(dt, last_updated_field))
            Next

        Catch ex As Exception
        End Try

        Return last_updated
    End Function

    ''' <summary>
    ''' Looks for the first candidate whose key columns all match the source row, and copies each
    ''' differing column into it. Columns are taken from incoming_datatable and read from source_row
    ''' by name. When no candidate matches, the source row is appended and the method returns False.
    ''' </summary>
    Public Overloads Shared Function myUpdateRow(ByRef incoming_datatable As DataTable, ByRef match_rows_list As IList, ByRef source_row As DataRow, ByRef primary_column_key() As DataColumn) As Boolean
        Dim b_allFieldsMatch As Boolean = True
        Dim key As String = ""

        For Each xr As DataRow In match_rows_list
            b_allFieldsMatch = True

            For Each xcol In primary_column_key
                key = xcol.ColumnName

                If dbEquals(xr(key), source_row(key)) = False Then
                    b_allFieldsMatch = False
                    Exit For
                End If
            Next

            If Not b_allFieldsMatch Then
                ' continue trying to match
            Else
                For Each xcol As DataColumn In incoming_datatable.Columns
                    key = xcol.ColumnName

                    ' Only differing fields are assigned, so a row whose values already agree is
                    ' not written to.
                    If dbEquals(xr(key), source_row(key)) = False Then
                        xr(key) = source_row(key)
                    End If
                Next

                Return True

            End If
        Next

        ' Reached when the list is empty or no candidate matched on every key column.
        incoming_datatable.LoadDataRow(source_row.ItemArray, False)
        Return False
    End Function

    ''' <summary>
    ''' Linear scan that collects every row whose key columns all satisfy dbEquals against
    ''' target_row. It returns an empty list when none match, and Nothing only when no key columns
    ''' are given.
    ''' </summary>
    Public Overloads Shared Function primaryKeyMatch(ByRef incoming_datatable As DataTable, ByRef column_keys() As DataColumn, ByRef target_row As DataRow) As IList

        If column_keys.Length = 0 Then
            Return Nothing
        End If

        Dim match_rows As New ArrayList
        Dim key As String = ""
        Dim bResult As Boolean = False

        For Each xr As DataRow In incoming_datatable.Rows

            bResult = True

            For i = 0 To column_keys.Length - 1
                key = column_keys(i).ColumnName

                If dbEquals(xr(key), target_row(key)) = False Then
                    bResult = False
                    Exit For
                End If
            Next

            If bResult Then
                match_rows.Add(xr)
            End If
        Next

        Return match_rows
    End Function

    ''' <summary>
    ''' Compares two database values by their text. DBNull equals only DBNull, and 1 (Integer)
    ''' equals "1" (String) because both print as "1". Neither argument may be Nothing: GetType
    ''' would throw, and only InvalidCastException is caught.
    ''' </summary>
    Public Shared Function dbEquals(a As Object, z As Object) As Boolean
        Try

            If a.GetType().ToString.ToLower = "system.dbnull" Then
                If z.GetType().ToString.ToLower = "system.dbnull" Then
                    Return True
                Else
                    Return False
                End If
            ElseIf a.GetType.ToString.ToLower = "system.byte[]" And z.GetType.ToString.tolower = "system.byte[]" Then
                Return False
            ElseIf a.ToString = z.ToString Then
                Return True
            Else
                Return False
            End If


        Catch ex As InvalidCastException
            Return True

        End Try
    End Function


    ''' <summary>
    ''' DBNull against DBNull is True, and a value against DBNull is False. Every other pair falls
    ''' through to the late-bound &lt;= comparison, where an InvalidCastException also counts as
    ''' True.
    ''' </summary>
    Public Shared Function dbLessOrEqual(a As Object, z As Object) As Boolean
        Dim dbnull As String = "system.dbnull"

        Try
            If a.GetType().ToString.ToLower = dbnull Then
                If z.GetType().ToString.ToLower = dbnull Then
                    Return True
                End If
            Else
                If z.GetType().ToString.ToLower = dbnull Then
                    Return False
                End If
            End If

            ' Late binding converts mixed operands, so 3 <= "10" compares as numbers and is True.
            Return a <= z

        Catch ex As InvalidCastException
            Return True

        End Try
    End Function

    ''' <summary>
    ''' Copies the nodes into a new ArrayList in reverse order, so [n0, n1, n2] becomes [n2, n1,
    ''' n0]. Nothing in gives Nothing out.
    ''' </summary>
    Public Shared Function reverseList(ByRef L As XmlNodeList) As ArrayList
        If L Is Nothing Then
            Return Nothing
        End If

        Dim index_last As Integer = L.Count - 1
        Dim rvrs As New ArrayList(L.Count)

        For i = index_last To 0 Step -1
            rvrs.Add(L(i))
        Next

        Return rvrs
    End Function


    ''' <summary>
    ''' Passes the call straight to getMember with False as its last argument.
    ''' </summary>
    Public Shared Function invokeString(obj As Object, invocation() As String) As Object
        Return getMember(obj, invocation, False)
    End Function


    ''' <summary>
    ''' Adds a String column named title and fills it from data by row index. With 3 rows and 5
    ''' values, 2 empty rows are added first. With fewer values than rows, the remaining rows stay
    ''' DBNull. A duplicate title makes Columns.Add throw, and that exception is rethrown.
    ''' </summary>
    Public Shared Function addFilledDataColumn(ByRef table As DataTable, title As String, ByRef data As ArrayList) As Boolean
        Dim blank_rows As Integer = 0
        Dim index As Integer = 0
        Dim row_count As Integer = table.Rows.Count

        Try
            table.Columns.Add(title)
            blank_rows = data.Count - row_count

            If blank_rows > 0 Then
                For index = 0 To blank_rows - 1
                    table.Rows.Add(table.NewRow)
                Next
            End If

            For index = 0 To data.Count - 1
                table.Rows(index).Item(title) = data(index)
            Next

        Catch ex As Exception
            Throw (ex)
        Finally

        End Try

        Return True
    End Function


    ''' <summary>
    ''' Saves the image as PNG into a memory stream and returns the stream's bytes.
    ''' </summary>
    Public Overloads Shared Function imagetoPNGBinary(Of ImmageType As Image)(ByRef im As ImmageType) As Byte()
        Dim filestream As New MemoryStream()

        Try
            im.Save(filestream, Imaging.ImageFormat.Png)

        Catch ex As Exception
            Throw ex

        End Try

        Return filestream.ToArray()
    End Function


    ''' <summary>
    ''' Reads the whole file into a byte array sized from the stream length. FileMode.Open makes a
    ''' missing file throw, and that exception is rethrown.
    ''' </summary>
    Public Overloads Shared Function binaryFromFile(filename As String) As Byte()
        Dim data() As Byte = Nothing

        Try
            Dim pic As New FileStream(filename, FileMode.Open)
            Dim buf(pic.Length - 1) As Byte

            pic.Read(buf, 0, pic.Length)
            pic.Close()

            data = buf
        Catch ex As Exception
            Throw ex

        End Try

        Return data
    End Function


    ''' <summary>
    ''' Compares each element's full type name case-insensitively, for example "system.string".
    ''' Every element is checked, and an empty collection returns True.
    ''' </summary>
    Public Shared Function matchTypes(ByRef c As ICollection, type As String) As Boolean
        Dim lc_type As String = type.ToLower
        Dim all_match As Boolean = True

        For Each obj In c
            If obj.GetType().ToString.ToLower <> lc_type Then
                all_match = False
            End If
        Next

        Return all_match
    End Function


    ''' <summary>
    ''' Returns the column's values in row order, DBNull entries included.
    ''' </summary>
    Public Shared Function columnToArray(ByRef dt As DataTable, colname As String) As Object()
        Dim list As New ArrayList(dt.Rows.Count)

        For Each dr As DataRow In dt.Rows
            list.Add(dr(colname))
        Next

        Return list.ToArray()
    End Function


    Public Overloads Shared Function getImage(c As Control) As Bitmap
        Return getImage(c, c.Width, c.Height)
    End Function


    ''' <summary>
    ''' Calls the control's non-public OnPaint through reflection to draw it onto a new bitmap. If
    ''' either requested dimension is smaller than the control, both dimensions take the control's
    ''' size: a 200x100 control asked for 300x50 gives 200x100, while 300x150 gives 300x150. If
    ''' OnPaint is not found, the method returns Nothing.
    ''' </summary>
    Public Overloads Shared Function getImage(c As Control, cwidth As Integer, cheight As Integer) As Bitmap
        Dim bm As Bitmap = Nothing
        Dim gr As Graphics = Nothing
        Dim rc As Rectangle = New Rectangle
        Dim method As System.Reflection.MethodInfo = c.GetType().GetMethod("OnPaint", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)

        If method IsNot Nothing Then
            Dim pargs(0) As PaintEventArgs

            If (cwidth < c.Width) Or (cheight < c.Height) Then
                bm = New Bitmap(c.Width, c.Height)
                rc = New Rectangle(0, 0, c.Width, c.Height)

            Else
                bm = New Bitmap(cwidth, cheight)
                rc = New Rectangle(0, 0, cwidth, cheight)

            End If

            gr = Graphics.FromImage(bm)
            pargs(0) = New PaintEventArgs(gr, rc)
            method.Invoke(c, pargs)
        End If

        Return bm
    End Function


    ''' <summary>
    ''' Both positive gives a / z, for example 300 and 150 give 2. Only a positive gives 100, only z
    ''' positive gives 0.01, and neither gives 1. The result is therefore never zero or negative.
    ''' </summary>
    Public Overloads Shared Function getRatio(a As Integer, z As Integer) As Single

        Try
            If a > 0 Then
                If z > 0 Then
                    Return a / z
                Else
                    Return 100
                End If
            Else
                If z > 0 Then
                    Return 0.01
                Else
                    Return 1
                End If
            End If

        Catch ex As Exception
            Return 1

        End Try
    End Function

    ''' <summary>
    ''' Takes the smaller of the width and height ratios. Sizes 400x300 and 200x100 give ratios 2
    ''' and 3, so the result is 2 and the whole size fits.
    ''' </summary>
    Public Overloads Shared Function getRatio(a As Size, z As Size) As Single

        Try
            Return lesserOf(getRatio(a.Width, z.Width), getRatio(a.Height, z.Height))

        Catch ex As Exception
            Return 1

        End Try
    End Function

    ''' <summary>
    ''' Divides both dimensions by ratio, so 400x300 with ratio 2 gives 200x150. Converting the
    ''' quotients to Integer rounds halves to even. A zero ratio gives an infinite quotient that
    ''' cannot convert to Integer.
    ''' </summary>
    Public Shared Function setRatio(ratio As Single, sz As Size) As Size
        Dim lsz As New Size(sz.Width / ratio, sz.Height / ratio)
        Return lsz
    End Function

    ''' <summary>
    ''' On a tie the numeric overloads of greaterOf and lesserOf return a.
    ''' </summary>
    Public Overloads Shared Function greaterOf(a As Integer, z As Integer) As Integer
        If a < z Then
            Return z
        End If

        Return a
    End Function

    Public Overloads Shared Function greaterOf(a As Single, z As Single) As Single
        If a < z Then
            Return z
        End If

        Return a
    End Function

    Public Overloads Shared Function greaterOf(a As Double, z As Double) As Double
        If a < z Then
            Return z
        End If

        Return a
    End Function

    ''' <summary>
    ''' String.Compare is culture-aware and ranks Nothing below any string. On a tie this overload
    ''' returns z.
    ''' </summary>
    Public Overloads Shared Function greaterOf(a As String, z As String) As String
        If String.Compare(a, z) > 0 Then
            Return a
        End If

        Return z
    End Function


    Public Overloads Shared Function lesserOf(a As Integer, z As Integer) As Integer
        If a > z Then
            Return z
        End If

        Return a
    End Function

    Public Overloads Shared Function lesserOf(a As Single, z As Single) As Single
        If a > z Then
            Return z
        End If

        Return a
    End Function

    Public Overloads Shared Function lesserOf(a As Double, z As Double) As Double
        If a > z Then
            Return z
        End If

        Return a
    End Function

    ''' <summary>
    ''' On a tie this overload returns a.
    ''' </summary>
    Public Overloads Shared Function lesserOf(a As String, z As String) As String
        If String.Compare(a, z) > 0 Then
            Return z
        End If

        Return a
    End Function

    ''' <summary>
    ''' Sorts the rows by the given fields and keeps a row only when its values differ from the last
    ''' kept row. Sorting puts duplicates next to each other, so a single pass leaves one row per
    ''' distinct combination. Every name must be a column of SourceTable, and the new table copies
    ''' that column's type.
    ''' </summary>
    Public Shared Function SelectDistinct_fromDatatable(SourceTable As DataTable, ByVal ParamArray FieldNames() As String) As DataTable
        If FieldNames Is Nothing OrElse FieldNames.Length = 0 Then Throw New ArgumentNullException("FieldNames")

        Dim lastValues(FieldNames.Length - 1) As Object
        Dim newTable As New DataTable()

        For Each fieldName As String In FieldNames
            newTable.Columns.Add(fieldName, SourceTable.Columns(fieldName).DataType)
        Next

        For Each Row As DataRow In SourceTable.Select("", String.Join(", ", FieldNames))
            ' lastValues starts as all Nothing, so the first sorted row is always added.
            If Not fieldValuesAreEqual(lastValues, Row, FieldNames) Then
                newTable.Rows.Add(createRowClone(Row, newTable.NewRow(), FieldNames))
                setLastValues(lastValues, Row, FieldNames)
            End If
        Next

        Return newTable
    End Function

    Private Shared Function fieldValuesAreEqual(lastValues() As Object, currentRow As DataRow, fieldNames() As String) As Boolean
        Dim areEqual As Boolean = True

        For i As Integer = 0 To fieldNames.Length - 1
            ' Object.Equals depends on type, unlike dbEquals: Integer 1 and Long 1 differ. Two
            ' DBNull values are equal.
            If lastValues(i) Is Nothing OrElse Not lastValues(i).Equals(currentRow(fieldNames(i))) Then
                areEqual = False
                Exit For
            End If
        Next

        Return areEqual
    End Function

    Private Shared Function createRowClone(sourceRow As DataRow, newRow As DataRow, fieldNames() As String) As DataRow
        For Each field As String In fieldNames
            newRow(field) = sourceRow(field)
        Next

        Return newRow
    End Function

    Private Shared Sub setLastValues(lastValues() As Object, sourceRow As DataRow, fieldNames() As String)
        For i As Integer = 0 To fieldNames.Length - 1
            lastValues(i) = sourceRow(fieldNames(i))
        Next
    End Sub


    ''' <summary>
    ''' Rejects characters outside codes 32 to 126, the apostrophe (39) and codes 58 to 62
    ''' (":;&lt;=&gt;"). "a:b" fails on ':' (58), while spaces, '?' and '*' pass. An empty name
    ''' returns True. An exception falls through to the default result, False.
    ''' </summary>
    Public Shared Function isValidFileName(file_name As String) As Boolean

        Try
            For Each x As Char In file_name
                Dim y As Integer = Int(Asc(x))

                If y < 32 Or y > 126 Or y = 39 Or (y > 57 And y < 63) Then
                    Return False
                End If
            Next

            Return True

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Searches attached hardware keys for one whose value read back matches a fixed value. The
    ''' developer id is parsed as hex of up to four characters to choose the first unit. Any nonzero
    ''' status from finding a unit, or from reading after one, ends the search with False, as does
    ''' any exception.
    ''' </summary>
    Public Shared Function checkHardwareKey(developer_id As String, ByRef product_code As String) As Boolean
        Dim spi As New Superpro
        Dim status As Short
        Dim Data As String
        Dim intData As Integer
        Dim CurUnit As Integer
        Dim majorid As Integer

        'get specific hard key on the spUNM32 class

        'for checking
        Data = "0A"
        intData = 0
        majorid = 0

        'find all Sentinel Superpro in your application
        ' find sentinel with developer id above
        Try
            With spi
                status = .RNBOsproFormatPacket(1028)
                status = .RNBOsproInitialize()

                status = isValidData(developer_id, 4, CurUnit)
                status = .RNBOsproFindFirstUnit(CurUnit)

                If status Then
                    Return False
                End If

                ' "0A" parses to 10, which is passed as the first argument to every RNBOsproRead
                ' call.
                status = isValidData(Data, 2, intData)
                status = .RNBOsproRead(intData, majorid)

                If (Hex(majorid) = "1D2D") Then
                    Return True
                End If
            End With

        Catch ex As Exception
            Return False
        End Try

        ' Moves through further units until one matches, a call reports a nonzero status, or an
        ' exception is raised.
        While True
            Try
                With spi
                    status = .RNBOsproFindNextUnit()
                    status = .RNBOsproRead(intData, majorid)

                    If status Then
                        Return False
                    End If

                    If (Hex(majorid) = "1D2D") Then
                        Return True
                    End If
                End With

            Catch ex As Exception
                Return False
            End Try
        End While

    End Function
    ''' <summary>
    ''' Returns 1 for an empty string, 2 for one longer than length, 3 when it is not hex, and 0 on
    ''' success. On success OutData holds the parsed value, so "0A" with length 2 returns 0 and sets
    ''' 10.
    ''' </summary>
    Public Shared Function isValidData(ByRef thisString As String, length As Integer, ByRef OutData As Integer) As Short
        Dim rtn As Short

        If thisString.Length <= 0 Then
            isValidData = 1 'lenght of data
        Else
            If thisString.Length > length Then
                isValidData = 2 'lenght of data
            Else
                rtn = ConvHexData(thisString, OutData)

                If rtn <> 0 Then
                    isValidData = 3 'actual data is Error
                Else
                    isValidData = 0 'return success
                End If
            End If
        End If

    End Function
    ''' <summary>
    ''' Parses the string as a VB hex literal, so "1F" becomes 31. Text that is not hex, such as
    ''' "ZZ", returns 1 and leaves OutData unchanged.
    ''' </summary>
    Public Shared Function ConvHexData(ByRef thisString As String, ByRef OutData As Integer) As Short
        Try
            OutData = CInt("&H" & thisString)
        Catch ex As Exception
            ConvHexData = 1
            Exit Function
        End Try

        'return true
        ConvHexData = 0
    End Function


    ''' <summary>
    ''' Wraps each table's getTableXML output in an element named after DataSetName. Any exception
    ''' returns Nothing instead of partial text.
    ''' </summary>
    Public Shared Function getAllXml(ByRef source_dataset As DataSet, Optional structure_only As Boolean = False) As String
        Dim sb As New System.Text.StringBuilder

        Try
            sb.Append("<" & source_dataset.DataSetName & ">" & vbCrLf)

            For Each dt As DataTable In source_dataset.Tables
                sb.Append(getTableXML(dt, structure_only))
            Next

            sb.Append("</" & source_dataset.DataSetName & ">" & vbCrLf)

        Catch ex As Exception
            Return Nothing

        End Try

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Reads XML from the file inside the given folder. On failure it shows the error in a message
    ''' box with a translated title and returns Nothing.
    ''' </summary>
    Public Overloads Shared Function getDatasetFromXMLFile(assembly_location As String, Optional file_name As String = "") As DataSet
        Dim ds As DataSet

        Try
            ds = New DataSet
            ds.ReadXml(Path.Combine(assembly_location, file_name))

            Return ds

        Catch ex As Exception
            MessageBox.Show(ex.Message, MultiLang.Translate("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Loads XML that is stored encoded: GetBytes restores the inner bytes, which are decoded as
    ''' text with the same encoding and parsed into return_dataset. Any failure returns False.
    ''' </summary>
    Private Shared Function DecodeWithSpecifiedEncoding(file_location As String, ByRef return_dataset As DataSet, encoding_type As Encoding) As Boolean
        Try
            Dim bytes() As Byte = GetBytes(file_location, encoding_type)
            Dim fileText As String = encoding_type.GetString(bytes)
            Dim stringReader As New StringReader(fileText)

            return_dataset.ReadXml(stringReader)

            Return True
        Catch ex As Exception

            Return False
        End Try
    End Function

    Private Shared Function GetBytes(file_location As String, encoding_type As Encoding) As Byte()
        Dim fs As New FileStream(file_location, FileMode.Open, FileAccess.Read)
        ' BinaryReader's encoding affects only character reads, so ReadBytes returns the raw file
        ' bytes.
        Dim br As New BinaryReader(fs, encoding_type)
        Dim fileInfo As New FileInfo(file_location)
        Dim numBytes As Integer = fileInfo.Length()
        Dim result() As Byte = br.ReadBytes(numBytes)

        fs.Close()
        br.Close()

        Dim corrected(result.Length - 1) As Byte
        Dim encodedString As String

        For n As Long = 0 To result.Length - 1
            ' Each byte is shifted down by 38 before the bytes are read as Base64 text.
            corrected(n) = result(n) - 38
        Next

        encodedString = encoding_type.GetString(corrected)

        Return Convert.FromBase64String(encodedString)
    End Function

End Class
