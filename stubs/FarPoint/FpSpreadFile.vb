' Stand-in for the FarPoint Spread grid control (commercial, not served by any registry here): saving and
' opening its sheets, and writing them out as an Excel .xls through NPOI.
Namespace FarPoint.Win.Spread

    Partial Public Class FpSpread

        ''' <summary>
        ''' Writes every sheet as XML: sizes, headers, rows, columns and each cell with a value. With
        ''' valuesOnly, cells keep only their values and spans. The stream stays open.
        ''' </summary>
        Public Sub Save(ByVal stream As Stream, ByVal valuesOnly As Boolean)
            ' The XML layout written here is this stub's own, and only the Open below reads it
            ' back. Spread's own Save writes a different and much fuller XML schema, so files from
            ' one do not load in the other.
            Using w As XmlWriter = XmlWriter.Create(stream, New XmlWriterSettings With {.CloseOutput = False})
                w.WriteStartElement("spread")
                w.WriteAttributeString("active", ActiveSheetIndex.ToString(CultureInfo.InvariantCulture))
                For Each view As SheetView In Sheets
                    w.WriteStartElement("sheet")
                    Attr(w, "rows", view.RowCount) : Attr(w, "columns", view.ColumnCount)
                    Attr(w, "colHeader", view.ColumnHeaderVisible) : Attr(w, "colHeaderRows", view.ColumnHeaderRowCount)
                    Attr(w, "rowHeader", view.RowHeaderVisible) : Attr(w, "rowHeaderCols", view.RowHeaderColumnCount)
                    For Each r As Row In view.Rows
                        w.WriteStartElement("row")
                        Attr(w, "height", r.Height) : Attr(w, "visible", r.Visible)
                        w.WriteEndElement()
                    Next
                    For Each c As Column In view.Columns
                        w.WriteStartElement("column")
                        Attr(w, "width", c.Width) : Attr(w, "visible", c.Visible)
                        w.WriteEndElement()
                    Next
                    For r As Integer = 0 To view.RowCount - 1
                        For Each pair In view.Rows(r).CellsByColumn
                            Dim cell As Cell = pair.Value
                            w.WriteStartElement("cell")
                            Attr(w, "r", r) : Attr(w, "c", pair.Key.Index)
                            Attr(w, "rowSpan", cell.RowSpan) : Attr(w, "colSpan", cell.ColumnSpan)
                            If TypeOf cell.Value Is String Then
                                w.WriteAttributeString("text", cell.Value)
                            ElseIf cell.Value IsNot Nothing Then
                                Attr(w, "number", CDbl(cell.Value))
                            End If
                            If Not valuesOnly Then
                                Attr(w, "hAlign", CInt(cell.HorizontalAlignment)) : Attr(w, "vAlign", CInt(cell.VerticalAlignment))
                                If Not cell.ForeColor.IsEmpty Then Attr(w, "fore", cell.ForeColor.ToArgb)
                                If cell.HasOwnFont Then
                                    w.WriteAttributeString("font", cell.Font.FontFamily.Name)
                                    Attr(w, "size", cell.Font.Size) : Attr(w, "style", CInt(cell.Font.Style))
                                End If
                                If TypeOf cell.CellType Is CellType.NumberCellType Then
                                    Attr(w, "decimals", CType(cell.CellType, CellType.NumberCellType).DecimalPlaces)
                                ElseIf TypeOf cell.CellType Is CellType.TextCellType Then
                                    w.WriteAttributeString("type", "text")
                                End If
                            End If
                            w.WriteEndElement()
                        Next
                    Next
                    w.WriteEndElement()
                Next
                w.WriteEndElement()
            End Using
        End Sub

        Private Shared Sub Attr(ByVal w As XmlWriter, ByVal name As String, ByVal value As IConvertible)
            w.WriteAttributeString(name, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>Replaces the sheets with those a Save wrote to the stream.</summary>
        Public Sub Open(ByVal stream As Stream)
            Dim doc As New XmlDocument
            doc.Load(stream)
            Sheets.Clear()
            For Each node As XmlElement In doc.DocumentElement.SelectNodes("sheet")
                Dim view As New SheetView
                view.RowCount = Num(node, "rows") : view.ColumnCount = Num(node, "columns")
                view.ColumnHeaderVisible = Boolean.Parse(node.GetAttribute("colHeader")) : view.ColumnHeaderRowCount = Num(node, "colHeaderRows")
                view.RowHeaderVisible = Boolean.Parse(node.GetAttribute("rowHeader")) : view.RowHeaderColumnCount = Num(node, "rowHeaderCols")
                Dim index As Integer = 0
                For Each r As XmlElement In node.SelectNodes("row")
                    view.Rows(index).Height = Num(r, "height") : view.Rows(index).Visible = Boolean.Parse(r.GetAttribute("visible"))
                    index += 1
                Next
                index = 0
                For Each c As XmlElement In node.SelectNodes("column")
                    view.Columns(index).Width = Num(c, "width") : view.Columns(index).Visible = Boolean.Parse(c.GetAttribute("visible"))
                    index += 1
                Next
                For Each e As XmlElement In node.SelectNodes("cell")
                    Dim cell As Cell = view.Cells(CInt(Num(e, "r")), CInt(Num(e, "c")))
                    cell.RowSpan = Num(e, "rowSpan") : cell.ColumnSpan = Num(e, "colSpan")
                    If e.HasAttribute("text") Then cell.Value = e.GetAttribute("text")
                    If e.HasAttribute("number") Then cell.Value = Num(e, "number")
                    If e.HasAttribute("hAlign") Then cell.HorizontalAlignment = Num(e, "hAlign") : cell.VerticalAlignment = Num(e, "vAlign")
                    If e.HasAttribute("fore") Then cell.ForeColor = Color.FromArgb(Num(e, "fore"))
                    If e.HasAttribute("font") Then cell.Font = New Font(e.GetAttribute("font"), CSng(Num(e, "size")), CType(Num(e, "style"), FontStyle))
                    If e.HasAttribute("decimals") Then cell.CellType = New CellType.NumberCellType With {.DecimalPlaces = Num(e, "decimals")}
                    If e.GetAttribute("type") = "text" Then cell.CellType = New CellType.TextCellType
                Next
                Sheets.Add(view)
            Next
            ActiveSheetIndex = Num(doc.DocumentElement, "active")
        End Sub

        Private Shared Function Num(ByVal e As XmlElement, ByVal name As String) As Double
            Return Double.Parse(e.GetAttribute(name), CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Writes every sheet to an Excel 97-2003 (.xls) workbook through NPOI: numbers as numbers
        ''' with their decimals, other values as text, spans as merged regions, hidden rows and
        ''' columns hidden. Answers False when the file can't be written.
        ''' </summary>
        Public Function SaveExcel(ByVal fileName As String) As Boolean
            Try
                ' Only values, decimal formats, merged spans, row heights, column widths and
                ' hidden rows and columns reach the workbook. Fonts, colours and alignments are
                ' not written here, unlike Spread's own SaveExcel, which exports cell formatting
                ' as well.
                Dim book As New NPOI.HSSF.UserModel.HSSFWorkbook
                Dim styles As New Dictionary(Of Integer, NPOI.SS.UserModel.ICellStyle)
                For Each view As SheetView In Sheets
                    ' Sheets are named by position (Sheet1, Sheet2 and so on). Spread's own export
                    ' takes each sheet's SheetName, which this stub's SheetView does not have.
                    Dim ws As NPOI.SS.UserModel.ISheet = book.CreateSheet("Sheet" & (book.NumberOfSheets + 1))
                    For r As Integer = 0 To view.RowCount - 1
                        Dim xrow As NPOI.SS.UserModel.IRow = ws.CreateRow(r)
                        xrow.HeightInPoints = view.Rows(r).Height * 0.75F
                        xrow.ZeroHeight = Not view.Rows(r).Visible
                        For Each pair In view.Rows(r).CellsByColumn
                            Dim cell As Cell = pair.Value
                            Dim c As Integer = pair.Key.Index
                            If cell.Value Is Nothing Then Continue For
                            Dim xcell As NPOI.SS.UserModel.ICell = xrow.CreateCell(c)
                            If Not TypeOf cell.Value Is String AndAlso IsNumeric(cell.Value) Then
                                xcell.SetCellValue(CDbl(cell.Value))
                                If TypeOf cell.CellType Is CellType.NumberCellType Then
                                    Dim places As Integer = CType(cell.CellType, CellType.NumberCellType).DecimalPlaces
                                    If Not styles.ContainsKey(places) Then
                                        styles(places) = book.CreateCellStyle
                                        styles(places).DataFormat = book.CreateDataFormat.GetFormat(If(places > 0, "0." & New String("0"c, places), "0"))
                                    End If
                                    xcell.CellStyle = styles(places)
                                End If
                            Else
                                xcell.SetCellValue(cell.Text)
                            End If
                            If cell.RowSpan > 1 OrElse cell.ColumnSpan > 1 Then
                                ws.AddMergedRegion(New NPOI.SS.Util.CellRangeAddress(r, r + cell.RowSpan - 1, c, c + cell.ColumnSpan - 1))
                            End If
                        Next
                    Next
                    For c As Integer = 0 To view.ColumnCount - 1
                        ' Excel counts widths in 1/256 of a character, about 7 pixels.
                        ws.SetColumnWidth(c, CInt(Math.Min(255 * 256, view.Columns(c).Width * 256 / 7)))
                        ws.SetColumnHidden(c, Not view.Columns(c).Visible)
                    Next
                Next
                Using file As New FileStream(fileName, FileMode.Create)
                    book.Write(file)
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
