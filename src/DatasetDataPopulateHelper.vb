' Fills gaps in a user DataSet from a defaults DataSet, and copies optional DataRow columns into
' typed variables. IterateAndFill matches tables by name. An empty user table gets a copy of every
' default row. A filled table has each DBNull cell replaced by the default table's cell at the
' same row index and column. Every SetValueIfExisting overload first checks
' ColumnExistsAndValueIsNotNull, so a missing column or DBNull leaves the caller's variable
' unchanged.
Imports System.TimeSpan

Public Class DatasetDataPopulateHelper


    ''' <summary>
    ''' Precondition: defaultDS holds a table for each user table name. When the user table has
    ''' rows, the matching default table must have at least as many, since cells are looked up by
    ''' position.
    ''' </summary>
    Public Shared Sub IterateAndFill(ByRef defaultDS As DataSet, ByRef userDS As DataSet)
        For Each table As DataTable In userDS.Tables
            If table.Rows.Count = 0 Then
                If defaultDS.Tables(table.TableName).Rows.Count > 0 Then
                    Dim defaultDataRows() As DataRow = defaultDS.Tables(table.TableName).Select()
                    For Each defaultDR As DataRow In defaultDataRows
                        Dim newrow As DataRow = table.NewRow
                        ' Columns are taken from the default table, so each of them must also
                        ' exist in the user table.
                        For Each column As DataColumn In defaultDR.Table.Columns
                            newrow(column.ColumnName) = defaultDR.Item(column.ColumnName)
                        Next
                        table.Rows.Add(newrow)
                    Next
                End If
            Else
                For indexCount = 0 To table.Rows.Count - 1
                    For Each column As DataColumn In table.Columns
                        If table.Rows(indexCount)(column.ColumnName) Is DBNull.Value Then
                            table.Rows(indexCount)(column.ColumnName) = defaultDS.Tables(table.TableName).Rows(indexCount)(column.ColumnName)
                        End If
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False for an absent column instead of letting the row indexer throw.
    ''' </summary>
    Public Shared Function ColumnExistsAndValueIsNotNull(ByRef row As DataRow, ByVal columnName As String) As Boolean
        If row.Table.Columns.Contains(columnName) Then
            If row(columnName) IsNot DBNull.Value Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' The assignment converts the cell to the type of the ByRef target implicitly.
    ''' </summary>
    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As Boolean)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As String)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As Integer)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

    ''' <summary>
    ''' The stored value is read as ticks, so 10,000,000 becomes one second.
    ''' </summary>
    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As TimeSpan)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = New TimeSpan(CLng(row(columnName)))
        End If
    End Sub

    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As Double)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As Single)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

    Public Shared Sub SetValueIfExisting(ByRef row As DataRow, ByVal columnName As String, ByRef propertyToSet As Int16)
        If ColumnExistsAndValueIsNotNull(row, columnName) Then
            propertyToSet = row(columnName)
        End If
    End Sub

End Class
