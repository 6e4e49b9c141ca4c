' General and its kin, called as a calling program calls them.
Public Class DataConversionTests

    <Fact>
    Public Sub NumberToieeeWritesLittleEndianSingleLayout()
        ' 0.1 = 0x3DCCCCCD (halving loop), -2.5 = 0xC0200000 (sign, doubling loop), 0 the zero path.
        Dim b(3) As Byte
        General.NumberToieee(0.1F, b)
        Assert.Equal(New Byte() {&HCD, &HCC, &HCC, &H3D}, b)
        General.NumberToieee(-2.5F, b)
        Assert.Equal(New Byte() {0, 0, &H20, &HC0}, b)
        General.NumberToieee(0F, b)
        Assert.Equal(New Byte() {0, 0, 0, 0}, b)
        General.NumberToieee(Single.PositiveInfinity, b)
        Assert.Equal(New Byte() {0, 0, &H80, &H7F}, b)
        Dim ints() As Integer = Nothing
        ' Each group of four little-endian bytes is read as a single and stored as an integer: the
        ' -2.5 pattern from above gives -2 and the next four bytes give 3.
        General.BinarytoIEEEInt32(New Byte() {0, 0, &H20, &HC0, 0, 0, &H40, &H40}, ints)
        Assert.Equal(New Integer() {-2, 3}, ints)
    End Sub

    <Fact>
    Public Sub FileBytesParentFolderAndNames()
        ' KitFolder gives a fresh, uniquely named temp folder on every call.
        Dim folder As String = KitFolder()
        Dim file As String = Path.Combine(folder, "cal.bin")
        IO.File.WriteAllBytes(file, New Byte() {1, 2, 3, 250})
        ' Both readers return the file's bytes unchanged, including 250, a value above the signed
        ' byte range.
        Assert.Equal(New Byte() {1, 2, 3, 250}, General.filetoBinary(file))
        Assert.Equal(New Byte() {1, 2, 3, 250}, General.binaryFromFile(file))
        ' The parent folder comes back as the same string passed to Path.Combine, with no trailing
        ' separator.
        Assert.Equal(folder, General.getParentFolderName(file))
        Assert.True(General.isValidFileName("motor_01.xml"))
        ' The slash is removed rather than replaced, so a/b.txt becomes ab.txt.
        Assert.Equal("ab.txt", General.RemoveIllegalFilePaths("a/b.txt"))
    End Sub

    <Fact>
    Public Sub EmptyAndMissingFilesAndBadNames()
        Dim folder As String = KitFolder()
        Dim empty As String = Path.Combine(folder, "empty.bin")
        IO.File.WriteAllBytes(empty, New Byte() {})
        ' A zero-length file gives an empty array from both readers; a missing file makes
        ' filetoBinary throw FileNotFoundException.
        Assert.Empty(General.filetoBinary(empty))
        Assert.Empty(General.binaryFromFile(empty))
        Assert.Throws(Of FileNotFoundException)(Function() General.filetoBinary(Path.Combine(folder, "none")))
        ' The apostrophe, 58-62, control characters and codes above 126 are refused; Nothing is False.
        For Each bad As String In {"it's", "a:b", "a>b", "a" & ChrW(9), "caf" & ChrW(233), Nothing}
            Assert.False(General.isValidFileName(bad), bad)
        Next
    End Sub

    ''' <summary>
    ''' Three motors keyed on the integer id; fan's site is null. AcceptChanges marks every row
    ''' Unchanged, so the only changes a test sees are its own edits.
    ''' </summary>
    Private Shared Function Motors() As DataTable
        Dim t As New DataTable("motor")
        t.Columns.Add("id", GetType(Integer))
        t.Columns.Add("name")
        t.Columns.Add("site")
        t.PrimaryKey = {t.Columns("id")}
        t.Rows.Add(1, "pump", "north")
        t.Rows.Add(2, "fan", DBNull.Value)
        t.Rows.Add(3, "mill", "north")
        t.AcceptChanges()
        Return t
    End Function

    <Fact>
    Public Sub CopySelectReverseStripAndDistinct()
        Dim t As DataTable = Motors()
        ' The copy keeps the table name motor and all three rows.
        Assert.Equal(3, General.copyTableToNewDataset(t, "copy").Tables("motor").Rows.Count)
        ' Editing mill's site makes that row Modified. The selection for id > 1 still returns fan
        ' and mill in table order, with mill's copy Unchanged.
        t.Rows(2)("site") = "south"
        Dim sel As DataSet = General.copySelectionToNewDataset(t, "id > 1", "sel")
        Assert.Equal(New String() {"2", "3"}, KitColumn(sel.Tables(0), "id"))
        Assert.Equal(DataRowState.Unchanged, sel.Tables(0).Rows(1).RowState)
        ' The primary key is cleared before the reverse; reverseTable then turns pump, fan, mill
        ' into mill, fan, pump.
        t.PrimaryKey = Nothing
        General.reverseTable(t)
        Assert.Equal(New String() {"mill", "fan", "pump"}, KitColumn(t, "name"))
        ' stripDBNulls replaces fan's null site with an empty string; after the reverse, fan sits
        ' at index 1.
        General.stripDBNulls(KitDataSet(t))
        Assert.Equal("", t.Rows(1)("site"))
        t.Rows.Add(4, "kiln", "north")
        ' In row order the sites are south, empty, north and north again for kiln. The distinct
        ' list has three values and comes back sorted as empty, north, south, not in row order.
        Assert.Equal(New String() {"", "north", "south"}, KitColumn(General.SelectDistinct_fromDatatable(t, "site"), "site"))
    End Sub

    <Fact>
    Public Sub ChangesSelectionsAndMatchedCopiesFollowTheirRules()
        Dim t As DataTable = Motors()
        ' No changes: an empty dataset that keeps its name; a bad filter: the default name.
        Dim none As DataSet = General.copyTableChangesToNewDataset(t, "chg")
        Assert.Equal(New Object() {"chg", 0}, New Object() {none.DataSetName, none.Tables.Count})
        t.Rows(0)("name") = "pump2"
        ' One edited name makes one Modified row, and a copy of the changes with no name given
        ' holds only that row.
        Assert.Equal(1, General.copyTableChangesToNewDataset(t).Tables(0).Rows.Count)
        Assert.Equal("NewDataSet", General.copySelectionToNewDataset(t, "id >>> 1", "sel").DataSetName)
        ' A valid filter that matches no row gives a dataset with no tables at all.
        Assert.Equal(0, General.copySelectionToNewDataset(t, "id > 9").Tables.Count)
        ' copySelectionToTable updates the row whose key exists and adds the others.
        Dim target As DataTable = Motors()
        Dim src As DataTable = Motors()
        src.Rows(0)("name") = "pump-new"
        src.Rows.Add(4, "kiln", "south")
        ' Row 1 already exists in target and takes pump-new; row 4 does not, so it is appended
        ' after mill.
        General.copySelectionToTable("id = 1 or id = 4", src, target)
        Assert.Equal(New String() {"pump-new", "fan", "mill", "kiln"}, KitColumn(target, "name"))
        ' copyToTableWhereColumnsMatch copies the shared columns (any case) to rows matching on the key.
        Dim names As DataTable = KitTable("n", "ID,name", {"3", "mill-renamed"})
        ' names has only ID and name, so row 3's name becomes mill-renamed while its site stays
        ' north; the upper-case ID still matches the key id.
        General.copyToTableWhereColumnsMatch(New String() {"id"}, names, target)
        Assert.Equal(New String() {"mill-renamed", "north"}, New String() {CStr(target.Rows.Find(3)("name")), CStr(target.Rows.Find(3)("site"))})
        ' With two key columns only the row matching both is updated.
        Dim lines As DataTable = KitTable("l", "site,line,name", {"north", "1", "fan-A"}, {"north", "2", "fan-old"}, {"south", "2", "kiln"})
        ' The source row north/2 matches only the second row. north/1 shares only the site and
        ' south/2 shares only the line, so both stay as they were.
        General.copyToTableWhereColumnsMatch(New String() {"site", "line"}, KitTable("n", "site,line,name", {"north", "2", "fan-B"}), lines)
        Assert.Equal(New String() {"fan-A", "fan-B", "kiln"}, KitColumn(lines, "name"))
    End Sub

    <Fact>
    Public Sub FillHelperFillsNullsByPositionAndKeepsWhatIsAbsent()
        ' u differs from a fresh Motors() table only by a null name on row 1 and the site east on
        ' row 0.
        Dim u As DataTable = Motors()
        u.Rows(1)("name") = DBNull.Value
        u.Rows(0)("site") = "east"
        ' The first dataset fills the nulls of the second by position, so fan's name returns,
        ' while east, already set, is kept.
        DatasetDataPopulateHelper.IterateAndFill(KitDataSet(Motors()), KitDataSet(u))
        Assert.Equal(New String() {"pump", "fan", "mill"}, KitColumn(u, "name"))
        Assert.Equal("east", u.Rows(0)("site"))
        Dim kept As String = "keep"
        ' With no such column in the row, the variable passed in keeps its value.
        DatasetDataPopulateHelper.SetValueIfExisting(u.Rows(1), "no_such_column", kept)
        Assert.Equal("keep", kept)
    End Sub

    <Fact>
    Public Sub XmlViewsTransformReadFileAndInnerDataSet()
        Dim ds As New BelmemexDataset("plant")
        Dim t As DataTable = KitTable("motor", "id,kw", {"7", "55"})
        ds.Tables.Add(t)
        ' GetXml writes CRLF line breaks and indents two spaces per level; the bars are replaced
        ' by vbCrLf to build that expected text.
        Assert.Equal("<plant>|  <motor>|    <id>7</id>|    <kw>55</kw>|  </motor>|</plant>|".Replace("|", vbCrLf), ds.GetXml())
        ' With a table and a column name, only that column is written, at table indentation and
        ' with no dataset root.
        Assert.Equal("  <motor>|    <kw>55</kw>|  </motor>|".Replace("|", vbCrLf), ds.GetXml("motor", "kw"))
        ' With a row index the result equals getRowXML for that row; an index past the last row
        ' gives Nothing.
        Assert.Equal(General.getRowXML(t.Rows(0)), ds.GetXml("motor", 0))
        Assert.Null(ds.GetXml("motor", 5))
        ' The definition renames kw, listed under name, to power_kw, listed under column; id is
        ' not mapped, stays, and keeps its first position.
        Dim outDs As DataSet = General.transformUsingDataDefinition(ds, KitDataSet(KitTable("motor", "name,column", {"kw", "power_kw"})))
        Assert.Equal(New String() {"id", "power_kw"}, outDs.Tables("motor").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("55", outDs.Tables("motor").Rows(0)("power_kw"))
        Dim file As String = Path.Combine(KitFolder(), "plant.xml")
        ds.WriteXml(file)
        ' ReadFileToDS reads back the WriteXml output with its values as strings.
        Assert.Equal("55", General.ReadFileToDS(file).Tables("motor").Rows(0)("kw"))
        Dim parent As New DataTable
        parent.Columns.Add("data_value", GetType(Byte()))
        parent.Rows.Add(New Object() {Text.Encoding.ASCII.GetBytes("<r><cfg><v>3</v></cfg></r>")})
        ' The first row's data_value bytes hold ASCII XML. Both overloads parse it, from the
        ' dataset or from the row, into a cfg table whose v is 3.
        Assert.Equal("3", General.GetInnerDataSet(KitDataSet(parent)).Tables("cfg").Rows(0)("v"))
        Assert.Equal("3", General.GetInnerDataSet(parent.Rows(0)).Tables("cfg").Rows(0)("v"))
    End Sub

    <Fact>
    Public Sub XmlRulesAndErrorPaths()
        ' An empty table also gets a self-closing element after its structure.
        Assert.Equal("  <empty>|    <a />|  </empty>| <empty />|".Replace("|", vbCrLf), General.getTableXML(KitTable("empty", "a"), True))
        ' The tabledef names the result and, with keep_extra_columns false, drops unmapped columns.
        Dim ds As DataSet = KitDataSet(KitTable("motor", "kw,extra", {"55", "x"}))
        Dim tdef As DataTable = KitTable("tabledef", "datasetname,keep_extra_columns", {"renamed", "false"})
        Dim def As DataSet = KitDataSet(KitTable("motor", "name,column", {"kw", "power_kw"}), tdef)
        Dim outDs As DataSet = General.transformUsingDataDefinition(ds, def)
        Assert.Equal("renamed", outDs.DataSetName)
        ' With keep_extra_columns false, only the renamed column is left in the motor table.
        Assert.Equal(1, outDs.Tables("motor").Columns.Count)
        ' A tabledef with no rows fails and the input comes back.
        tdef.Rows.Clear()
        ' Assert.Same checks that the very same DataSet instance is returned, not an equal copy.
        Assert.Same(ds, General.transformUsingDataDefinition(ds, def))
        ' A missing file makes ReadFileToDS throw FileNotFoundException.
        Assert.Throws(Of FileNotFoundException)(Function() General.ReadFileToDS(Path.Combine(KitFolder(), "none.xml")))
    End Sub

    <Fact>
    Public Sub EncodedXmlRoundTrips()
        ' The GetXml text of a one-row table is the payload; each write and read pair below must
        ' return exactly this text.
        Dim xml As String = KitDataSet(KitTable("opt", "k", {"v1"})).GetXml()
        Dim folder As String = KitFolder()
        Dim asciiFile As String = Path.Combine(folder, "a.enc")
        Assert.True(General.WriteEncodedXMLFile(xml, asciiFile))
        Dim ms As New MemoryStream
        ' Read back into a stream, the encoded file yields the original XML as ASCII bytes.
        Assert.True(General.getEncodedXMLFile(asciiFile, ms))
        Assert.Equal(xml, Text.Encoding.ASCII.GetString(ms.ToArray()))
        Dim bytes() As Byte = Nothing
        ' The byte-array overload fills bytes by reference; reading those bytes gives the same
        ' text whether the target is a string or a stream.
        Assert.True(General.WriteEncodedXMLFile(xml, bytes))
        Dim back As String = Nothing
        Assert.True(General.getEncodedXMLFile(bytes, back))
        Assert.Equal(xml, back)
        ms = New MemoryStream
        Assert.True(General.getEncodedXMLFile(bytes, ms))
        Assert.Equal(xml, Text.Encoding.ASCII.GetString(ms.ToArray()))
        ' The unknown-encoding reader takes either encoding.
        Dim uniFile As String = Path.Combine(folder, "u.enc")
        Assert.True(General.WriteUnicodeEncodedXmlFile(xml, uniFile))
        ' This reader returns a parsed DataSet rather than text, so the value is taken from table
        ' opt.
        Assert.Equal("v1", General.getEncodedXMLFileWithUnknownEncoding(uniFile).Tables("opt").Rows(0)("k"))
        Assert.Equal("v1", General.getEncodedXMLFileWithUnknownEncoding(asciiFile).Tables("opt").Rows(0)("k"))
    End Sub

    <Fact>
    Public Sub InputNotMadeByTheEncoderIsRefused()
        Dim s As String = Nothing
        ' Three arbitrary bytes are refused with False by both the string and the stream overload,
        ' without an exception.
        Assert.False(General.getEncodedXMLFile(New Byte() {10, 20, 30}, s))
        Assert.False(General.getEncodedXMLFile(New Byte() {10, 20, 30}, New MemoryStream))
        Dim plain As String = Path.Combine(KitFolder(), "plain.xml")
        IO.File.WriteAllText(plain, "<a><b>1</b></a>")
        ' A plain, unencoded XML file and a missing file both give Nothing.
        Assert.Null(General.getEncodedXMLFileWithUnknownEncoding(plain))
        Assert.Null(General.getEncodedXMLFileWithUnknownEncoding(plain & ".none"))
    End Sub

    <Fact>
    Public Sub SinglesToBase64AndBackToRaw()
        Dim t As New DataTable("belmemex_sp_raw_data")
        t.Columns.Add("id", GetType(Integer))
        t.Columns.Add("raw_data", GetType(Single()))
        t.Rows.Add(1, New Single() {1.5F, -0.25F})
        Dim ds As DataSet = KitDataSet(t)
        ' The Single() cell becomes the Base64 of the bytes IEEEtoBinary makes for the same two
        ' values.
        General.convertSinglestoBase64(ds)
        Dim expected() As Byte = Nothing
        General.IEEEtoBinary(New Single() {1.5F, -0.25F}, expected)
        Assert.Equal(Convert.ToBase64String(expected), t.Rows(0)("raw_data"))
        ' Base64ToRaw turns the text back into bytes, which BinarytoIEEE decodes to 1.5 and -0.25.
        General.Base64ToRaw(ds)
        Dim back() As Single = Nothing
        General.BinarytoIEEE(CType(t.Rows(0)("raw_data"), Byte()), back)
        Assert.Equal(New Single() {1.5F, -0.25F}, back)
        General.convertBinarytoBase64(ds)
        ' convertBinarytoBase64 then makes the same Base64 text from those bytes, closing the
        ' round trip.
        Assert.Equal(Convert.ToBase64String(expected), t.Rows(0)("raw_data"))
        Dim blobs As New DataTable("b")
        blobs.Columns.Add("blob", GetType(Object))
        blobs.Rows.Add(t.Rows(0)("raw_data"))
        ' In an Object column the Base64 text is decoded to the original bytes.
        General.fromBase64String(KitDataSet(blobs))
        Assert.Equal(expected, CType(blobs.Rows(0)("blob"), Byte()))
        ' A text column is given the bytes too, not their type name.
        Dim texts As DataTable = KitTable("t", "blob", {Convert.ToBase64String(expected)})
        General.fromBase64String(KitDataSet(texts))
        Assert.Equal(expected, CType(texts.Rows(0)("blob"), Byte()))
    End Sub

    <Fact>
    Public Sub NullsEmptyTablesAndBadText()
        Dim t As New DataTable("belmemex_sp_raw_data")
        t.Columns.Add("raw_data", GetType(Byte()))
        t.Rows.Add(DBNull.Value)
        Dim ds As DataSet = KitDataSet(t)
        General.convertBinarytoBase64(ds)
        ' The column type becomes String even when its only cell is null, and that cell stays
        ' DBNull.
        Assert.Equal(GetType(String), t.Columns("raw_data").DataType)
        Assert.Equal(DBNull.Value, t.Rows(0)("raw_data"))
        ' An empty table keeps its column as it is.
        t.Rows.Clear()
        General.Base64ToRaw(ds)
        Assert.Equal(GetType(String), t.Columns("raw_data").DataType)
        t.Rows.Add("***")
        ' Text that is not Base64 makes fromBase64String throw FormatException.
        Assert.Throws(Of FormatException)(Sub() General.fromBase64String(ds))
    End Sub

    ' No SQL Server here, so only the connection text and the failures are checked.
    <Fact>
    Public Sub ConnectionTextFromTokenAndConnectionToken()
        ' The colon-separated token is read as user, password, server and catalog, in that order.
        Assert.Equal("data source=srv;initial catalog=plant;uid=ann;password=pw;", General.PDOtoSQLToken("ann:pw:srv:plant"))
        Dim sqlTok As New ConnectionToken(ConnectionToken.connectionType.sqlAuthentication, "ann", "pw", "srv", "plant", False, "1433")
        ' With a port, the data source becomes server, comma, port; Trusted_Connection=False and a
        ' 15-second timeout are appended.
        Assert.Equal("data source=srv,1433;initial catalog=plant;uid=ann;password=pw;Trusted_Connection=False;Connection Timeout=15", sqlTok.GetSqlAuthenticationConnectionString())
        ' A password holding a semicolon stays one value.
        sqlTok = New ConnectionToken(ConnectionToken.connectionType.sqlAuthentication, "ann", "p;w=1", "srv", "plant", False, "1433")
        ' Parsing the text back with SqlConnectionStringBuilder shows that the semicolon did not
        ' split the password.
        Assert.Equal("p;w=1", New SqlClient.SqlConnectionStringBuilder(sqlTok.GetSqlAuthenticationConnectionString()).Password)
        Dim winTok As New ConnectionToken(ConnectionToken.connectionType.windowsAuthentication, "ann", "pw", "srv", "plant")
        ' Windows authentication writes no uid or password, and ToString returns the connection
        ' text.
        Assert.Equal("data source=srv;initial catalog=plant;Trusted_Connection=TRUE;Connection Timeout=15", winTok.ToString())
        Dim webTok As New ConnectionToken(ConnectionToken.connectionType.webServices, "s1", "t1", "http://127.0.0.1:1/")
        Assert.Equal("s1;t1", webTok.GetSqlAuthenticationConnectionString())
        Dim pdo As New FakeConnectPdo
        ' CanConnectToServer hands the SQL connection text to the object's connect method; the
        ' fake records it and answers True.
        Assert.True(sqlTok.CanConnectToServer(pdo))
        Assert.Equal(sqlTok.GetSqlAuthenticationConnectionString(), pdo.LastConnect)
    End Sub

    <Fact>
    Public Sub ShortTokensAndUnreachableServersFail()
        ' A token with only two parts gives an empty string here, while createConnection indexes
        ' the missing parts and throws IndexOutOfRangeException.
        Assert.Equal("", General.PDOtoSQLToken("ann:pw"))
        Assert.Throws(Of IndexOutOfRangeException)(Function() General.createConnection("ann:pw"))
        ' A closed local port (a short timeout rides in the catalog field): the failure reaches the caller.
        Assert.Throws(Of SqlClient.SqlException)(Function() General.createConnection("ann:pw:127.0.0.1,1:plant;Connect Timeout=1"))
    End Sub

    <Fact>
    Public Sub MembersByPathSetAndFind()
        Dim caller As Object = New FakeReflectionCaller
        ' The path is followed one member at a time, regardless of case: Plant first, then
        ' SITENAME on the FakePlant it returns.
        Assert.Equal("north", General.getMember(caller, {"Plant", "SITENAME"}))
        ' invokeString calls Answer by the lower-case name and returns its 42.
        Assert.Equal(42, General.invokeString(caller, {"answer"}))
        Assert.True(General.setMember(caller, {"plant"}, New FakePlant With {.SiteName = "south"}))
        Assert.Equal("south", General.getMember(caller, {"Plant", "SiteName"}))
        ' setMember reaches the private field counter, and getMember reads it back under the name
        ' Counter.
        Assert.True(General.setMember(caller, {"counter"}, 5))
        Assert.Equal(5, General.getMember(caller, {"Counter"}))
        ' findMethod finds the private Scale by its upper-case name, and getParamNames lists its
        ' parameters in order; Answer has none.
        Assert.Equal(New String() {"factor", "offset"}, General.getParamNames(General.findMethod(caller, "SCALE")))
        Assert.Empty(General.getParamNames(General.findMethod(caller, "answer")))
    End Sub

    <Fact>
    Public Sub MissingMembersWrongTypesAndOverloads()
        Dim caller As Object = New FakeReflectionCaller
        ' An unknown name and a Nothing root both give Nothing. setMember answers False for an
        ' unknown name and for text that does not fit the Integer field.
        Assert.Null(General.getMember(caller, {"nothing_here"}))
        Assert.Null(General.getMember(Nothing, {"Plant"}))
        Assert.False(General.setMember(caller, {"nothing_here"}, 1))
        Assert.False(General.setMember(caller, {"counter"}, "not a number"))
        Assert.Null(General.findMethod(caller, "nothing_here"))
        ' Over has two overloads, so a lookup by name alone throws AmbiguousMatchException.
        Assert.Throws(Of Reflection.AmbiguousMatchException)(Function() General.findMethod(caller, "Over"))
        ' With the last argument True, the FieldInfo of counter is returned; the path entry after
        ' counter does not change that.
        Assert.IsAssignableFrom(Of Reflection.FieldInfo)(General.getMember(caller, {"counter", "ignored"}, True))
    End Sub

    <Fact>
    Public Sub PngControlImageTextWidthAndRtf()
        UiThread.Run(Sub()
            Dim bmp As New System.Drawing.Bitmap(7, 5)
            Dim png() As Byte = General.imagetoPNGBinary(bmp)
            Assert.Equal(New Byte() {&H89, &H50, &H4E, &H47}, png.Take(4).ToArray())
            Using lbl As New System.Windows.Forms.Label With {.Text = "MMMM", .Width = 60, .Height = 20}
                ' With no size given, the label is rendered at its own 60 by 20 size.
                Dim img As System.Drawing.Bitmap = General.getImage(lbl)
                Assert.Equal(lbl.Size, img.Size)
                ' The label's OnPaint drew its text onto the bitmap.
                Assert.True(Enumerable.Range(0, 60).Any(Function(x) Enumerable.Range(0, 20).Any(Function(y) img.GetPixel(x, y).A > 0)))
                ' A request below the control's size falls back to that size; a larger one is kept.
                Assert.Equal(lbl.Size, General.getImage(lbl, 10, 100).Size)
                Assert.Equal(New System.Drawing.Size(80, 30), General.getImage(lbl, 80, 30).Size)
            End Using
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp), f As New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 10)
                ' The longer, wider string measures wider; Nothing gives an empty Size rather than
                ' an exception.
                Assert.True(General.MeasureDisplayStringWidth(g, "WWWWWWWW", f).Width > General.MeasureDisplayStringWidth(g, "i", f).Width)
                Assert.Equal(New System.Drawing.Size(), General.MeasureDisplayStringWidth(g, Nothing, f))
            End Using
            Using rtf As New System.Windows.Forms.RichTextBox
                ' The first call sets the font and size and adds no return; the second uses the
                ' defaults and adds one. The text is Result: OK, 10 characters, plus one line
                ' break, 11 in all.
                General.FormatWindowsRTF_AppendString(rtf, "Arial", 9, True, "Result: ", False)
                General.FormatWindowsRTF_AppendString(rtf, StringToAdd:="OK", AddReturnToEnd:=True)
                Assert.StartsWith("Result: OK", rtf.Text)
                Assert.Equal(11, rtf.Text.Length)
            End Using
                     End Sub)
    End Sub

    Private Shared Function Channels(ParamArray rows()() As Object) As DataTable
        ' Every channel cell is a string: the physical channel, an application type code and a
        ' section id.
        Return KitTable("q_belmemex_channel_items", "physical_channel,application_type,belmemex_as_sect_id", rows)
    End Function

    Private Shared Function TestSetup(inrush As String) As DataSet
        Dim t As DataTable = KitTable("q_belmemex_ts_channel_num_data_by_channel", "data_type,data_value")
        ' The inrush row is added only when a value is given, so Nothing leaves the setup table
        ' empty.
        If inrush IsNot Nothing Then t.Rows.Add("[007] SCM Inrush Input", inrush)
        Return KitDataSet(t)
    End Function

    <Fact>
    Public Sub CaptureListForSectionAndType()
        ' Section 3, type 19: voltage capped at 3 first, then current fills up to 6 in total.
        Dim items As DataTable = Channels({"V1", "1", "3"}, {"V2", "1", "3"}, {"V3", "1", "3"}, {"V4", "1", "3"}, {"C1", "2", "3"},
                                          {"C2", "2", "3"}, {"C3", "2", "3"}, {"C4", "2", "3"}, {"X1", "1", "5"})
        ' Section 3 has four voltage rows (type 1) and four current rows (type 2), and X1 belongs
        ' to section 5. The list takes V1 to V3, then C1 to C3 to reach six, and X1 is left out.
        Dim capture As DataTable = General.hasValidApplicationType(19, 3, items, TestSetup(Nothing))
        Assert.Equal("capture", capture.TableName)
        Assert.Equal(New String() {"V1", "V2", "V3", "C1", "C2", "C3"}, KitColumn(capture, "channels"))
        ' The application_type column holds ElectricType names, so they are parsed back to enum
        ' values before comparing.
        Assert.Equal(New Object() {ElectricType.Voltage, ElectricType.Voltage, ElectricType.Voltage, ElectricType.Current, ElectricType.Current, ElectricType.Current},
                     KitColumn(capture, "application_type").Select(Function(s) [Enum].Parse(GetType(ElectricType), s)).ToArray())
    End Sub

    <Fact>
    Public Sub InrushTransformerCurrentOnlyAndUnknownBranches()
        Dim items As DataTable = Channels({"V1", "1", "22"}, {"V2", "1", "22"}, {"V3", "1", "22"},
                                          {"I1", "3", "22"}, {"I2", "3", "22"}, {"I3", "3", "22"}, {"C1", "2", "22"})
        ' Inrush transformer: one row, inrush first. Otherwise 3 voltage, inrush up to 6, no room for current.
        Assert.Equal(New String() {"I1"}, KitColumn(General.hasValidApplicationType(12, 22, items, TestSetup("1")), "channels"))
        ' With inrush 0, V1 to V3 and I1 to I3 already make six rows, so C1 is left out.
        Assert.Equal(New String() {"V1", "V2", "V3", "I1", "I2", "I3"}, KitColumn(General.hasValidApplicationType(12, 22, items, TestSetup("0")), "channels"))
        ' Section 3, type 19 with current only: 3 current rows.
        Dim currentOnly As DataTable = Channels({"C1", "2", "3"}, {"C2", "2", "3"}, {"C3", "2", "3"}, {"C4", "2", "3"})
        Assert.Equal(New String() {"C1", "C2", "C3"}, KitColumn(General.hasValidApplicationType(19, 3, currentOnly, TestSetup(Nothing)), "channels"))
        ' Pump burning needs voltage and current; an unknown section gives the empty three-column list.
        Assert.Equal(0, General.hasValidApplicationType(21, 29, currentOnly, TestSetup(Nothing)).Rows.Count)
        Dim unknown As DataTable = General.hasValidApplicationType(19, 99, items, TestSetup(Nothing))
        ' Section 99 still gives the three columns, only with no rows.
        Assert.Equal(New Integer() {0, 3}, {unknown.Rows.Count, unknown.Columns.Count})
    End Sub

    <Fact>
    Public Sub MigrateSingleChannelAndTrimFromTheEnd()
        Dim items As DataTable = Channels({"C1", "2", "8"}, {"C2", "2", "8"}, {"V1", "1", "8"})
        Dim target As DataTable = KitTable("t", "channels,application_type,test_section")
        ' With the last argument True only one row is added: C1.
        General.migrateData(target, items, 8, ElectricType.Current, True)
        Assert.Equal(1, target.Rows.Count)
        ' Without it, each current row of section 8 (C1, C2) is appended after the existing C1; V1
        ' is voltage and stays out.
        General.migrateData(target, items, 8, ElectricType.Current)
        Assert.Equal(New String() {"C1", "C1", "C2"}, KitColumn(target, "channels"))
        ' Keeps the given number of leading rows and removes the rest from the end.
        General.removeExtraChannels(target, 1)
        Assert.Equal(New String() {"C1"}, KitColumn(target, "channels"))
    End Sub

    <Fact>
    Public Sub OsInformationAndCopyWithRightsHere()
        ' No kernel32 here: the OS description answers its failure value.
        Assert.Equal("-1", General.getOSInformation())
        Dim folder As String = KitFolder()
        Dim src As String = Path.Combine(folder, "a.cfg")
        Dim dst As String = Path.Combine(folder, "b.cfg")
        IO.File.WriteAllText(src, "x")
        ' Mono has no file access rules: the copy is made, then reading the rules is refused.
        Assert.Throws(Of PlatformNotSupportedException)(Sub() General.CopyFileAndRights(src, dst))
        ' The destination file exists with the copied text even though the call threw.
        Assert.Equal("x", IO.File.ReadAllText(dst))
        ' A missing source gives an IOException or one of its subclasses.
        Assert.ThrowsAny(Of IOException)(Sub() General.CopyFileAndRights(src & ".none", dst))
    End Sub

End Class

''' <summary>
''' Records the text given to connect and always answers True, so CanConnectToServer succeeds
''' without any server.
''' </summary>
Public Class FakeConnectPdo
    Public LastConnect As String
    Public Function connect(connection_text As String) As Boolean
        LastConnect = connection_text
        Return True
    End Function
End Class

''' <summary>
''' SiteName defaults to north, the value the member-path tests read first.
''' </summary>
Public Class FakePlant
    Public Property SiteName As String = "north"
End Class

''' <summary>
''' Combines a private field, a public property, public and private methods and two Over overloads,
''' so the reflection helpers are tested on non-public members and on ambiguity.
''' </summary>
Public Class FakeReflectionCaller
    Private counter As Integer
    Public Property Plant As New FakePlant
    Public Function Answer() As Integer
        Return 42
    End Function
    ''' <summary>
    ''' Being private, this method is found only by a lookup that includes non-public methods.
    ''' </summary>
    Private Function Scale(factor As Double, offset As Double) As Double
        Return factor + offset
    End Function
    Public Sub Over(a As Integer)
    End Sub
    Public Sub Over(a As String)
    End Sub
End Class

' Shared by the tests: a temp folder, a caller's table (comma-separated string columns, then rows), a column's values.
Friend Module TestKit

    ''' <summary>
    ''' Each call creates a new uniquely named folder under the temp path and returns its path.
    ''' </summary>
    Function KitFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dct_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' Every column is a String column. Each row array is added as it is, so it must not hold more
    ''' values than there are columns.
    ''' </summary>
    Function KitTable(name As String, cols As String, ParamArray rows()() As Object) As DataTable
        Dim t As New DataTable(name)
        For Each c In cols.Split(","c)
            t.Columns.Add(c)
        Next
        For Each r In rows
            t.Rows.Add(r)
        Next
        Return t
    End Function

    Function KitColumn(t As DataTable, name As String) As String()
        ' CStr turns each cell into text, so integer ids come back as strings; a DBNull cell would
        ' make CStr throw.
        Return t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(name))).ToArray()
    End Function

    Function KitDataSet(ParamArray tables() As DataTable) As DataSet
        Dim ds As New DataSet
        ' AddRange adds the tables themselves, so edits made through the dataset change the
        ' caller's tables. A table that already belongs to another dataset cannot be added.
        ds.Tables.AddRange(tables)
        Return ds
    End Function

End Module
