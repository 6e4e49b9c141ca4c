' Turns a sheet's current selections into one flat array of row indices, counting the rows in a
' first pass to size the array and then copying them in a second pass.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model

Namespace spreadsheet
    Public Class SpreadsheetUtil

        Public Shared Function getFpListSelectedItemsCurrentRows(ByRef spreadSheet As SheetView) As Short()
            Dim items As Short()
            Dim rows, row As Short
            Try
                ' No selection gives Nothing, not an empty array.
                If spreadSheet.SelectionCount() = 0 Then Return Nothing
                Dim selections As CellRange() = spreadSheet.GetSelections
                Dim i, j, row1 As Short
                row1 = 0
                'get count
                For i = 0 To selections.GetUpperBound(0)
                    row = selections(i).Row
                    ' Only rows matters in this pass, so selections at Row 2 with RowCount 2 and
                    ' at Row 7 with RowCount 1 leave rows at 3.
                    For j = 0 To (selections(i).RowCount - 1)
                        row = row + 1
                        rows = rows + 1
                    Next
                Next i
                'set array
                ReDim items(rows - 1)
                For i = 0 To selections.GetUpperBound(0)
                    row = selections(i).Row
                    For j = 0 To (selections(i).RowCount - 1)
                        ' Rows are stored in selection order, so that example yields 2, 3, 7, and
                        ' a row covered by two overlapping selections appears twice.
                        items(row1) = row
                        row = row + 1
                        row1 = row1 + 1
                    Next
                Next i
                'ok
                Return items
            Catch e As Exception
                ' Any failure, such as a count too large for Short, also yields Nothing.
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
