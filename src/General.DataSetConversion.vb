Imports System.Reflection
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient

Partial Public Class General


    Public Shared Function getModifiedDataSet(ByVal incomingDataSet As System.Data.DataSet, ByVal tablesToRemove As String(), Optional ByVal newDataSetName As String = "") As System.Data.DataSet
        '
        'Purpose of this routine is to return a dataset that contains all modifications only
        'After stripping tables supplied by "tablestoRemove"
        'NOTE the incoming dataset is the same dataset that is being used by the datagrids.  It has an accept/reject done already
        'If tablesToRemove is empty, then return all dataset changes
        Dim myDataSet As System.Data.DataSet
        Dim myTable As System.Data.DataTable
        Dim relationname As String
        '
        If Not incomingDataSet.HasChanges Then
            ' Callers must handle Nothing when there are no pending changes.
            Return Nothing
        End If

        ' Works on a copy so the constraints and relations used by the grids stay on the incoming
        ' dataset.
        myDataSet = incomingDataSet.Copy()
        For Each myTable In myDataSet.Tables
            ' Constraints and relations are cleared before tables are removed, because removing a
            ' table that takes part in a relation or foreign key constraint throws.
            myTable.Constraints.Clear()
        Next myTable

        myDataSet.Relations.Clear()
        '
        For Each relationname In tablesToRemove
            ' Every name in tablesToRemove must exist in the dataset, or Remove throws. An empty
            ' array removes nothing.
            myDataSet.Tables.Remove(relationname)
        Next
        '
        myDataSet = myDataSet.GetChanges()

        If myDataSet IsNot Nothing AndAlso newDataSetName <> "" Then
            myDataSet.DataSetName = newDataSetName
        End If

        Return myDataSet


    End Function
    ''' <summary>
    ''' Using dataDefinition dataset, transform source datadefend to destination
    ''' </summary>
    ''' <param name="ds">Dataset to transform</param>
    ''' <param name="datadef">Dataset containing data definitions</param>
    ''' <returns></returns>
    ''' <remarks>This routine uses custom "TabledefEND.xml" dataset from Flatfile2dataset process</remarks>
    Public Shared Function transformUsingDataDefinition(ByRef ds As System.Data.DataSet, ByRef datadef As System.Data.DataSet) As System.Data.DataSet
        'PURPOSE: To reset output back to the original format - only applying column names
        Dim retDs As New System.Data.DataSet
        Dim sTargetTableName As String
        Dim sSourceTableName As String
        Dim row As DataRow()
        Dim arySourceColumns As New ArrayList
        Dim aryTargetColumns As New ArrayList
        Dim aryNewRow As New ArrayList
        Dim newRow As DataRow
        Dim tmp As String
        Dim arySourceTables As New ArrayList
        Dim aryDestTables As New ArrayList
        Dim tabledef As String = "tabledef"
        Dim bIncludeExtraColumns As Boolean = True
        Dim i As Integer

        If Not (isValidDataset(ds) And isValidDataset(datadef)) Then
            Return ds
        End If


        Try
            Dim tdef As System.Data.DataTable
            If datadef.Tables.Contains(tabledef) Then
                tdef = datadef.Tables(tabledef)
                If tdef.Columns.Contains("datasetname") Then
                    ' Rows(0) is read before any row count check. A tabledef table with no rows
                    ' throws here, and the original dataset is returned.
                    retDs.DataSetName = tdef.Rows(0)("datasetname")
                End If
                If tdef.Columns.Contains("source_tables") And tdef.Rows.Count > 0 Then
                    arySourceTables.AddRange(tdef.Rows(0)("source_tables").split(","))
                    aryDestTables.AddRange(tdef.Rows(0)("dest_tables").split(","))
                End If
                If tdef.Columns.Contains("keep_extra_columns") Then
                    bIncludeExtraColumns = tdef.Rows(0)("keep_extra_columns")
                End If
                tdef = Nothing
            End If
            ' Without a source_tables list, every definition table name maps to itself.
            If arySourceTables.Count = 0 Then
                For i = 0 To datadef.Tables.Count - 1
                    arySourceTables.Add(datadef.Tables(i).TableName)
                    aryDestTables.Add(datadef.Tables(i).TableName)
                Next
            End If
            For i = 0 To ds.Tables.Count - 1
                Dim dt As System.Data.DataTable = ds.Tables(i)
                sSourceTableName = dt.TableName
                Dim iPos As Integer = arySourceTables.IndexOf(sSourceTableName)
                aryTargetColumns.Clear()
                arySourceColumns.Clear()
                ' Tables not listed in the source list are left out of the result.
                If iPos >= 0 Then
                    tmp = arySourceTables.Item(iPos)
                    ' dest_tables is paired with source_tables by position. If it has fewer
                    ' entries, this throws and the catch returns the original dataset.
                    sTargetTableName = aryDestTables.Item(iPos)
                    If datadef.Tables.Contains(sTargetTableName) Then
                        'ok, we have found something in the datadefinition tables, so let's add in what we have done
                        If Not retDs.Tables.Contains(sTargetTableName) Then
                            ' Several source tables may map to one target. Their columns are
                            ' merged and their rows appended to the same table.
                            retDs.Tables.Add(sTargetTableName)
                        End If

                        ' Extract the correct columns for the possibly new table
                        For Each dc As DataColumn In dt.Columns
                            ' Apostrophes in the column name are doubled so the filter expression
                            ' still parses. Only exactly one matching definition row counts as a
                            ' mapping; zero or several matches fall through to the extra-column
                            ' branch.
                            row = datadef.Tables(sTargetTableName).Select("name = '" & dc.ColumnName.Replace("'", "''") & "'")
                            If row.Length = 1 Then
                                'then we have found something good, add it to our list of columns to add
                                If Not retDs.Tables(sTargetTableName).Columns.Contains(row(0)("column")) Then
                                    retDs.Tables(sTargetTableName).Columns.Add(row(0)("column"), dc.DataType)
                                End If
                                aryTargetColumns.Add(dc.ColumnName)
                                arySourceColumns.Add(row(0)("column"))
                            Else
                                ' Columns with no mapping keep their own name unless
                                ' keep_extra_columns is false, in which case they are dropped.
                                If bIncludeExtraColumns Then
                                    If Not retDs.Tables(sTargetTableName).Columns.Contains(dc.ColumnName) Then
                                        retDs.Tables(sTargetTableName).Columns.Add(dc.ColumnName, dc.DataType)
                                    End If
                                    aryTargetColumns.Add(dc.ColumnName)
                                    arySourceColumns.Add(dc.ColumnName)
                                Else

                                End If
                            End If
                        Next

                        For Each dr As DataRow In dt.Rows
                            newRow = retDs.Tables(sTargetTableName).NewRow()
                            For j As Integer = 0 To aryTargetColumns.Count - 1
                                ' aryTargetColumns holds the incoming column names and
                                ' arySourceColumns the destination names. The two lists are paired
                                ' by index, so they must always be added to together.
                                newRow.Item(arySourceColumns.Item(j)) = dr.Item(aryTargetColumns.Item(j))
                            Next
                            retDs.Tables(sTargetTableName).Rows.Add(newRow)
                        Next
                    Else
                        ' With no definition table for the target, the whole table is copied under
                        ' the target name with no column renaming.
                        Dim dt2 As System.Data.DataTable = dt.Copy()
                        dt2.TableName = sTargetTableName
                        retDs.Tables.Add(dt2)
                    End If
                End If

            Next
        Catch ex As Exception
            ' On any failure the partly built retDs is discarded and the input is returned
            ' unchanged.
            Return ds
        End Try
        Return retDs
    End Function
    ''' <summary>
    ''' Using the name of the interface and the xmldocument that contains the definitions
    ''' of the interfaces including mapping the interfacename which is contained in main dataset to
    ''' interface name in transform_definition_file.  An interface named CR20011 would typically be
    ''' defined in transform_definition_file.  Here we use that to lookup the column mappings to be
    ''' used to parse the raw text file.
    ''' </summary>
    ''' <param name="interfacename"></param>
    ''' <param name="transform_definition_file"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getTransformDefinitionDataset(ByVal interfacename As String, ByVal transform_definition_file As String) As System.Data.DataSet
        Dim xd As New System.Xml.XmlDocument
        Dim retdataset As New System.Data.DataSet
        Try
            xd.Load(transform_definition_file)
            ' This is a substring test on the whole XML, with the name lowercased. The element
            ' lookup that follows is an exact, case-sensitive name match.
            If xd.Item("TransformDef").OuterXml.Contains(interfacename.ToLower()) Then
                Dim xtr As New System.Xml.XmlTextReader(xd.Item("TransformDef").Item(interfacename.ToLower()).OuterXml, XmlNodeType.Document, Nothing)
                retdataset.ReadXml(xtr)
                Return retdataset
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' Load or parse failures return Nothing, the same as an interface that is not found.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Take the incoming dataset and for the tables in the dataset, if the requiredField column (paramter#2)
    ''' has nothing in it then delete that row, we can't continue to process those rows, that will later
    ''' be used to update a datasource.  99% of the time the column name will be gmt_event because it will
    ''' always be populated in the file.
    ''' </summary>
    ''' <param name="ds">Incoming dataset used to remove template rows, contained in columnname requiredfields</param>
    ''' <param name="requiredfield">If there is no data in this field, remove this row</param>
    ''' <remarks></remarks>
    Public Shared Sub stripTemplateRows(ByRef ds As System.Data.DataSet, Optional ByRef requiredField As String = "gmt_event")
        If Not isValidDataset(ds) Then
            'can't strip an invalid dataset
            Return
        End If
        For Each dt As System.Data.DataTable In ds.Tables
            If dt.Columns.Contains(requiredField) Then
                ' The loop runs backwards so RemoveAt does not shift rows that have not been
                ' checked yet.
                For j As Integer = dt.Rows.Count - 1 To 0 Step -1
                    ' Only DBNull counts as empty; an empty string keeps the row.
                    If dt.Rows.Item(j)(requiredField).GetType.ToString.ToLower = "system.dbnull" Then
                        ' RemoveAt drops the row outright instead of marking it deleted, so
                        ' GetChanges will not report it.
                        dt.Rows.RemoveAt(j)
                    End If
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Inside a dataset, search for any columns with datatype boolean and convert to integer value 1 or 0.  When
    ''' datasets are serialized to XML, a Boolean is maintained as true or false.  In cases where we are using 
    ''' datasets to query a datasource directly, we want the values to be strictly numeric
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <remarks></remarks>
    Public Shared Sub convertBooleanToInt(ByRef ds As DataSet)
        Dim dc As DataColumn
        Try
            For Each dt As DataTable In ds.Tables
                ' The loop runs backwards because each conversion appends a column and removes the
                ' current one, leaving lower indexes unchanged.
                For j As Integer = dt.Columns.Count - 1 To 0 Step -1
                    dc = dt.Columns.Item(j)
                    If dc.DataType.ToString.ToLower = "system.boolean" Then
                        convertBooleanToInt(dc)
                    End If
                Next
            Next
        Catch ex As Exception
            'do nothing now
        End Try
    End Sub
    ''' <summary>
    ''' Overloaded proc to accept only one column for processing.  Convert a column with a data type of
    ''' System.Boolean to a data type of system.integer and when serialized to XML, store values as 1 and 0
    ''' instead of True and False
    ''' </summary>
    ''' <param name="col">DataColumn containing the field to be converted from Boolean to Integer Type</param>
    ''' <remarks> </remarks>
    Public Shared Sub convertBooleanToInt(ByRef col As DataColumn)
        Dim sTmpColName As String
        Dim t As New Integer
        Dim incomingColumn As DataColumn
        Dim row As DataRow
        Try
            sTmpColName = col.ColumnName
            ' The converted column is appended, so it moves to the end of the column order.
            incomingColumn = col.Table.Columns.Add(sTmpColName & "_tmpconvert", t.GetType())
            For Each row In col.Table.Rows
                row.Item(incomingColumn) = row.Item(col)
            Next
            ' The original is removed before the rename so the name is free. DBNull cells stay
            ' DBNull in the new column.
            col.Table.Columns.Remove(col)
            incomingColumn.ColumnName = sTmpColName
        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub fromBase64String(ByRef incoming_dataset As System.Data.DataSet)
        Dim newString As String
        Dim search_string As String = "System.String"
        For Each table As System.Data.DataTable In incoming_dataset.Tables
            retypeStringColumns(table)
            For Each row As System.Data.DataRow In table.Rows
                For i As Integer = 0 To table.Columns.Count - 1
                    ' Only cells holding a String are decoded; DBNull and other types are skipped.
                    ' A string that is not valid Base64 throws FormatException to the caller.
                    If row.Item(i).GetType.ToString = search_string Then
                        newString = row.Item(i)
                        row.Item(i) = System.Convert.FromBase64String(newString)
                    End If
                Next
            Next
        Next
    End Sub
    Private Shared Sub retypeStringColumns(ByVal table As System.Data.DataTable)
        For c As Integer = table.Columns.Count - 1 To 0 Step -1
            Dim strCol As System.Data.DataColumn = table.Columns(c)
            If strCol.DataType Is GetType(String) Then
                Dim objCol As System.Data.DataColumn = table.Columns.Add(strCol.ColumnName & "_tmpconvert", GetType(Object))
                For Each r As System.Data.DataRow In table.Rows
                    r.Item(objCol) = r.Item(strCol)
                Next
                table.Columns.Remove(strCol)
                objCol.ColumnName = strCol.ColumnName
                objCol.SetOrdinal(c)
            End If
        Next
    End Sub
    Public Shared Function createDataSetFromArray(ByVal incomingArray(,) As Object, ByVal tableName As String) As DataSet
        Dim ds As New DataSet          'this returns a dataset included "value" table as default
        Dim dt As New DataTable(tableName)
        Dim dr As DataRow
        Dim i As Integer = 0
        dt.Columns.Add("value")
        ds.Tables.Add(dt)

        If incomingArray Is Nothing Then
            Return ds
        End If
        For i = 0 To incomingArray.Length - 1
            dr = ds.Tables(0).NewRow()
            ' Walks the two-dimensional array in row-major order, assuming the second dimension
            ' has exactly two entries. For a 3 x 2 array, Length is 6, so i = 0..5 reads (0,0),
            ' (0,1), (1,0), (1,1), (2,0), (2,1), one row per element.
            dr.Item("value") = incomingArray(i \ 2, i Mod 2)                'this supports rank: 2
            ds.Tables(0).Rows.Add(dr)
        Next
        Return ds
    End Function
    ''' <summary>
    ''' Using rowcollection as an input, make a dataset and return it
    ''' </summary>
    ''' <param name="rows">selected rows returned from dataset into an array</param>
    ''' <returns>Dataset based on rowcollection</returns>
    ''' <remarks></remarks>
    Public Shared Function datasetFromRowset(ByRef rows() As DataRow, ByVal tablename As String, Optional ByVal datasetname As String = "New Dataset") As DataSet
        Dim retdataset As New DataSet(datasetname)
        retdataset.Tables.Add(tablename)
        Try
            If rows.Length > 0 Then
                For Each dc As DataColumn In rows(0).Table.Columns
                    retdataset.Tables.Item(tablename).Columns.Add(dc.ColumnName, dc.DataType)
                Next
            End If
            For Each row As DataRow In rows
                retdataset.Tables.Item(tablename).ImportRow(row)
            Next
        Catch ex As Exception
            ' Any import failure returns Nothing instead of a partial dataset.
            Return Nothing
        End Try
        Return retdataset
    End Function
    ''' <summary>
    ''' Reads an XML file and returns a DataSet object.
    ''' </summary>
    ''' <param name="filePath">The path to the XML file.</param>
    ''' <returns>A DataSet containing the data from the XML file.</returns>
    ''' <exception cref="System.IO.FileNotFoundException">Thrown when the specified file does not exist.</exception>
    ''' <exception cref="System.Exception">Thrown when there is an error reading the XML file.</exception>
    Public Shared Function ReadFileToDS(filePath As String) As DataSet
        Try
            If File.Exists(filePath) Then
                Dim ds As New DataSet
                ds.ReadXml(filePath)
                Return ds
            Else
                ' A missing file raises FileNotFoundException, which is reported and then rethrown
                ' like any read error.
                Throw New FileNotFoundException(MultiLang.Translate("The specified file does not exist: " & filePath))
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Build the desired node into the target xmldocument
    ''' Here we are passing in both the element name, the arraylist containing one or more fields
    ''' with the item names
    ''' </summary>
    ''' <param name="referenceXMLDoc"></param>
    ''' <param name="sDestinationNode">A string containing the destination node in the incoming xmldoc</param>
    ''' <param name="sIncomingName">The item to be created</param>
    ''' <param name="aIncomingAttributes">A string representing the attribute to be added</param>
    ''' <param name="aIncomingValues">A string containing the value to be associated with the above value</param>
    ''' <remarks></remarks>
    Public Shared Sub buildNode(ByRef referenceXMLDoc As System.Xml.XmlDocument, ByVal sDestinationNode As String, ByVal sIncomingName As String, ByVal aIncomingAttributes As System.Array, ByVal aIncomingValues As System.Array)
        Dim XNew As System.Xml.XmlNode = referenceXMLDoc.CreateNode(System.Xml.XmlNodeType.Element, sIncomingName, "") ' Create a node'
        ' aIncomingValues must have at least as many entries as aIncomingAttributes; names and
        ' values are paired by index.
        For i As Integer = 0 To aIncomingAttributes.Length - 1 Step 1
            Dim name As String = aIncomingAttributes.GetValue(i)
            Dim value As String = aIncomingValues.GetValue(i)
            Dim att As System.Xml.XmlNode = referenceXMLDoc.CreateNode(XmlNodeType.Attribute, name, "")
            att.Value = value
            XNew.Attributes.Append(att)
        Next


        Dim n As System.Xml.XmlNode
        Dim x As Integer = 0
        For Each n In referenceXMLDoc.GetElementsByTagName(sDestinationNode)
            ' The same XNew instance is appended for every match. Appending a node already in the
            ' tree moves it, so it ends up under the last matching element only.
            Dim x2 As System.Xml.XmlElement = referenceXMLDoc.GetElementsByTagName(sDestinationNode).Item(x)
            x2.AppendChild(XNew)
            x = x + 1
        Next
    End Sub
    Public Shared Sub buildNode(ByRef referenceXMLDoc As System.Xml.XmlDocument, ByVal sDestinationNode As String, ByVal sIncomingName As String, ByVal sIncomingXMLString As String)
        'Take the passed in xmlDocument
        'locate the destination node.
        'create a new XmlNode called sIncomingName (tag name)
        '   then set the InnerXml as sIncomingXMLString
        '   Append to dest
        Dim n As System.Xml.XmlNode
        Dim XNew As System.Xml.XmlNode = referenceXMLDoc.CreateNode(System.Xml.XmlNodeType.Element, sIncomingName, "") ' Create a node'
        ' sIncomingXMLString must be a well-formed fragment, or setting InnerXml throws
        ' XmlException.
        XNew.InnerXml = sIncomingXMLString
        Dim x As Integer = 0
        For Each n In referenceXMLDoc.GetElementsByTagName(sDestinationNode)
            Dim x2 As System.Xml.XmlElement = referenceXMLDoc.GetElementsByTagName(sDestinationNode).Item(x)
            x2.AppendChild(XNew)
            x = x + 1
        Next
    End Sub
    Public Shared Function getQueryInfoFromXML(ByVal query As String, ByVal qryDomDoc As System.Xml.XmlDocument, ByRef aryColumns As Object(,)) As Boolean
        'Purpose: Return the desired information from xmldoc and store in aryColumns
        Dim columnCount As Integer
        Try
            Dim rootNode As XmlNode
            Dim childNodes As XmlNodeList
            Dim childnode As XmlNode
            Dim i As Integer
            Dim j As Integer
            ' "//" selects the first element with this name anywhere in the document.
            rootNode = qryDomDoc.SelectSingleNode("//" & query)
            If rootNode Is Nothing Then
                Return False
            End If
            'Step 1: Query root node to determine the number of rows needed in array
            For i = 0 To rootNode.ChildNodes.Count - 1 Step 1
                ' Sums the grandchildren, one per field across all tables. Two tables with 3 and 4
                ' fields give 7 array rows.
                columnCount = columnCount + rootNode.ChildNodes.Item(i).ChildNodes.Count
            Next
            'Step 2: Redimension array aryColumns
            ReDim aryColumns(columnCount - 1, 1)

            'step#3  inside of rootNode list, search for tablename
            '        with each tablename, get all children nodes of fieldname and add
            columnCount = 0
            childNodes = rootNode.ChildNodes
            For i = 0 To rootNode.ChildNodes.Count - 1 Step 1
                childnode = childNodes.Item(i)
                For j = 0 To childnode.ChildNodes.Count - 1 Step 1
                    ' Attributes are read by position. The table node's first attribute and the
                    ' field node's first attribute form "table.field", and the field node's second
                    ' attribute is the value.
                    aryColumns(columnCount, 0) = childNodes.Item(i).Attributes(0).Value & "." & childnode.ChildNodes.Item(j).Attributes(0).Value
                    aryColumns(columnCount, 1) = childnode.ChildNodes.Item(j).Attributes(1).Value       'here we are getting the value from code:  query 
                    columnCount = columnCount + 1
                Next
            Next
            getQueryInfoFromXML = True          'we had no errors
            rootNode = Nothing
            childNodes = Nothing
            childnode = Nothing
        Catch ex As Exception
            ex.Source = "getQueryInfoFromXML"
            ' On error aryColumns may be resized and partly filled.
            getQueryInfoFromXML = False
        End Try

    End Function

    ''' <summary>
    ''' Given a target object and a method_name, build a MethodInfo object and return the object
    ''' </summary>
    ''' <param name="target_object">object to search for method_name</param>
    ''' <param name="method_name">Method to find</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function findMethod(ByVal target_object As Object, ByVal method_name As String) As MethodInfo
        ' target_object must not be Nothing.
        Dim my_object_type As System.Type = target_object.[GetType]()
        ' The search is case-insensitive and covers public, non-public, instance and static
        ' members. FlattenHierarchy adds inherited static members.
        Dim my_search_flags As BindingFlags = BindingFlags.IgnoreCase _
            Or BindingFlags.Instance _
            Or BindingFlags.Static _
            Or BindingFlags.Public _
            Or BindingFlags.NonPublic _
            Or BindingFlags.FlattenHierarchy
        ' Returns Nothing when no method matches, and throws AmbiguousMatchException when the name
        ' is overloaded.
        Dim my_method_info As MethodInfo = my_object_type.GetMethod(method_name, my_search_flags)
        Return my_method_info
    End Function
    ''' <summary>
    ''' Convert an array of single precision numbers into 32 bit binary format and store it as a Base64 string
    ''' </summary>
    ''' <param name="incoming_dataset"></param>
    ''' <remarks></remarks>
    Public Shared Sub convertSinglestoBase64(ByRef incoming_dataset As System.Data.DataSet, Optional ByVal data_column_name As String = "raw_data")
        Dim floatingpoint() As Single
        Dim arybinarystring() As Byte
        Dim newstring As String = ""
        Dim brand_new_column_name As String = data_column_name & "_tmp"
        Dim encoded_string As String = Nothing
        Dim retAry As New ArrayList
        ReDim floatingpoint(0)
        ReDim arybinarystring(0)
        Try
            For Each table As System.Data.DataTable In incoming_dataset.Tables
                If table.Columns.Contains(data_column_name) Then
                    table.Columns.Add(brand_new_column_name)
                    table.Columns(brand_new_column_name).DataType = newstring.GetType()
                    For Each row As System.Data.DataRow In table.Rows
                        ' Each cell must hold a Single array. An InvalidCastException ends the
                        ' whole conversion silently, while other errors are rethrown.
                        floatingpoint = row.Item(data_column_name)          'move the 32 bit numbers into readable variable
                        IEEEtoBinary(floatingpoint, arybinarystring)        'convert to 32 bit format
                        newstring = System.Convert.ToBase64String(arybinarystring)  'convert 32 bit format into Base64 string
                        row.Item(brand_new_column_name) = newstring         'place the newstring into datarow.
                    Next
                    ' The original column is removed and the string column renamed, so the name is
                    ' kept but the column moves to the end.
                    table.Columns.Remove(data_column_name)
                    table.Columns(brand_new_column_name).ColumnName = data_column_name
                End If
            Next
        Catch ex2cast As InvalidCastException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Shared Sub convertBinarytoBase64(ByRef incoming_dataset As System.Data.DataSet, Optional ByVal data_column_name As String = "raw_data")
        Dim floatingpoint() As Single
        Dim arybinarystring() As Byte
        Dim newstring As String = ""
        Dim brand_new_column_name As String = data_column_name & "_tmp"
        Dim encoded_string As String = Nothing
        Dim retAry As New ArrayList
        ReDim floatingpoint(0)
        ReDim arybinarystring(0)
        Try
            For Each table As System.Data.DataTable In incoming_dataset.Tables
                If table.Columns.Contains(data_column_name) Then
                    table.Columns.Add(brand_new_column_name)
                    table.Columns(brand_new_column_name).DataType = newstring.GetType()
                    For Each row As System.Data.DataRow In table.Rows
                        ' DBNull rows are left null in the new string column.
                        If row.Item(data_column_name) IsNot DBNull.Value Then
                            arybinarystring = row.Item(data_column_name)        'move the binary data into readable variable
                            newstring = System.Convert.ToBase64String(arybinarystring)  'convert binary data into Base64 string
                            row.Item(brand_new_column_name) = newstring         'place the newstring into datarow.
                        End If
                    Next
                    table.Columns.Remove(data_column_name)
                    table.Columns(brand_new_column_name).ColumnName = data_column_name
                End If
            Next
        Catch ex2cast As InvalidCastException

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Shared Sub Base64ToRaw(ByRef incoming_dataset As System.Data.DataSet, Optional ByVal data_field_name As String = "raw_data", Optional ByVal table_name As String = "belmemex_sp_raw_data")
        Dim base64string As String
        Dim binarystring() As Byte
        Dim row As System.Data.DataRow
        Dim newColumn As System.Data.DataColumn

        If Not isValidDataset(incoming_dataset) Then
            Return
        End If

        If Not incoming_dataset.Tables.Contains(table_name) Then
            Return
        End If
        If Not incoming_dataset.Tables(table_name).Columns.Contains(data_field_name) Then
            Return
        End If
        Try

            ' An empty table keeps its original column unchanged.
            If incoming_dataset.Tables(table_name).Rows.Count > 0 Then
                ' The column is typed Object so the byte arrays are stored as they are.
                newColumn = New System.Data.DataColumn(data_field_name & "_binary", System.Type.GetType("System.Object"))
                incoming_dataset.Tables(table_name).Columns.Add(newColumn)
                For Each row In incoming_dataset.Tables(table_name).Rows
                    If row.Item(data_field_name) IsNot System.DBNull.Value Then
                        base64string = row.Item(data_field_name)
                        binarystring = System.Convert.FromBase64String(base64string)
                        row.Item(data_field_name & "_binary") = binarystring
                    End If
                Next
                incoming_dataset.Tables(table_name).Columns.Remove(data_field_name)
                incoming_dataset.Tables(table_name).Columns(data_field_name & "_binary").ColumnName = data_field_name
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Public Shared Function connect(ByVal sql_params() As String) As System.Data.SqlClient.SqlConnection
        Dim retconnection As SqlClient.SqlConnection
        Try
            'incoming system information
            Dim username As String = sql_params(0)
            Dim password As String = sql_params(1)
            Dim datasource As String = sql_params(2)
            Dim catalog As String = sql_params(3)
            'build the connection string
            If username = "********" And password = "********" Then
                ' When both username and password equal the same fixed marker value, integrated
                ' security is used instead of a SQL login.
                retconnection = New SqlClient.SqlConnection("data source=" & datasource & ";initial catalog=" & catalog & ";Integrated Security=TRUE")
            Else
                retconnection = New SqlClient.SqlConnection("data source=" & datasource & ";initial catalog=" & catalog & ";uid=" & username & ";password=" & ConnectionToken.QuoteConnectionValue(password) & ";")
            End If

            ' The connection is returned open; the caller owns it and must close it.
            retconnection.Open()
        Catch ex As Exception
            Throw ex
        End Try
        Return retconnection
    End Function
    Public Shared Function initializeConnection(connection_string As String) As SqlConnection
        Dim retconnection As SqlClient.SqlConnection
        Try
            retconnection = New SqlClient.SqlConnection(connection_string)
            ' The connection is returned open; the caller owns it and must close it.
            retconnection.Open()
        Catch ex As Exception
            ex.Source = "initializeConnection"
            Throw ex
        End Try
        Return retconnection
    End Function

    ''' <summary>
    ''' This is an instance method, unlike the rest, so it needs an instance of General.
    ''' </summary>
    Public Sub replaceEmptyStringWithNull(ByVal target_dataset As System.Data.DataSet, ByVal data_definition As System.Data.DataSet)
        Dim data_definition_xmldoc As New System.Xml.XmlDocument

        Try
            data_definition_xmldoc.LoadXml(data_definition.GetXml)

            For Each current_datatable As System.Data.DataTable In target_dataset.Tables
                'check each datatable
                For Each column As System.Data.DataColumn In current_datatable.Columns
                    'check each column in the data table and do a lookup in xml doc
                    Dim datatype As String = ""
                    ' Matches alias_name elements anywhere in the definition, and the first match
                    ' wins.
                    For Each xe As System.Xml.XmlElement In data_definition_xmldoc.GetElementsByTagName("alias_name")
                        If xe.InnerText = column.ColumnName Then
                            ' The matched alias_name must have a sibling datatype element, or this
                            ' throws and the exception is rethrown.
                            datatype = xe.ParentNode.Item("datatype").InnerText
                            Exit For
                        End If
                    Next
                    ' Only the exact text "numeric" triggers the replacement.
                    If datatype = "numeric" Then
                        'replace empty strings with null in every row of this column
                        For Each row As System.Data.DataRow In current_datatable.Rows
                            If row.Item(column.ColumnName) IsNot DBNull.Value AndAlso row.Item(column.ColumnName) = "" Then
                                row.Item(column.ColumnName) = DBNull.Value
                            End If
                        Next

                    End If
                Next
            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
