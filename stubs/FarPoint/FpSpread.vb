' Stand-in for the FarPoint Spread grid control (commercial, not served by any registry here).
' Written from the calls of belmemexutil only: just the members it uses, over a real cell model.
Namespace FarPoint.Win.Spread

    Partial Public Class FpSpread
        Inherits Control

        Private ReadOnly _cursors As New Dictionary(Of CursorType, Cursor)
        Private ReadOnly _tip As New ToolTip
        Private _borderStyle As BorderStyle = BorderStyle.Fixed3D
        Private _tipCell As Cell

        Public ReadOnly Property Sheets As SheetViewCollection
        Public Property ActiveSheetIndex As Integer
        Public Property SelectionBlockOptions As SelectionBlockOptions
        ''' <summary>
        ''' Both scroll bar policies are only stored in this stub and no scroll bar is ever shown,
        ''' so the grid always paints from its first row and column and clips whatever does not fit,
        ''' unlike FarPoint Spread, which shows scroll bars as needed and scrolls the view.
        ''' </summary>
        Public Property VerticalScrollBarPolicy As ScrollBarPolicy
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy
        Public Property TextTipPolicy As TextTipPolicy
        Public Property TextTipDelay As Integer = 500

        Public Sub New()
            Sheets = New SheetViewCollection(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property ActiveSheet As SheetView
            Get
                If ActiveSheetIndex < 0 OrElse ActiveSheetIndex >= Sheets.Count Then Return Nothing
                Return Sheets(ActiveSheetIndex)
            End Get
        End Property

        Public Property BorderStyle As BorderStyle
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyle)
                _borderStyle = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The cursor shown over cells (Normal) or over a header.</summary>
        Public Sub SetCursor(ByVal type As CursorType, ByVal value As Cursor)
            _cursors(type) = value
            If type = CursorType.Normal Then Cursor = value
        End Sub

        ''' <summary>Pages the sheet's visible cells would print on in the rectangle, at its PrintInfo zoom.</summary>
        Public Function GetOwnerPrintPageCount(ByVal g As Graphics, ByVal rect As Rectangle, ByVal sheet As Integer) As Integer
            Return PageLayout(Sheets(sheet), rect).Count
        End Function

        ''' <summary>Draws one page (from 1) of the sheet's visible cells into the rectangle, at its PrintInfo zoom.</summary>
        Public Sub OwnerPrintDraw(ByVal g As Graphics, ByVal rect As Rectangle, ByVal sheet As Integer, ByVal page As Integer)
            Dim view As SheetView = Sheets(sheet)
            Dim pages As List(Of PrintPage) = PageLayout(view, rect)
            If page < 1 OrElse page > pages.Count Then Throw New ArgumentOutOfRangeException(NameOf(page))
            Dim info As PrintInfo = view.PrintInfo
            Dim state = g.Save()
            g.SetClip(rect)
            g.TranslateTransform(rect.X, rect.Y)
            g.ScaleTransform(Zoom(view), Zoom(view))
            DrawCells(g, view, pages(page - 1).Rows, pages(page - 1).Columns,
                      info.ShowColumnHeaders AndAlso view.ColumnHeaderVisible, info.ShowRowHeaders AndAlso view.RowHeaderVisible, info.ShowBorder)
            g.Restore(state)
        End Sub

        Private Class PrintPage
            Public Rows As List(Of Integer)
            Public Columns As List(Of Integer)
        End Class

        Private Shared Function Zoom(ByVal view As SheetView) As Single
            Return If(view.PrintInfo.ZoomFactor > 0, view.PrintInfo.ZoomFactor, 1.0F)
        End Function

        ' Visible rows go down a page until the next would pass its foot, then on to the next page;
        ' columns likewise across. Pages run down the rows first, then across the columns.
        Private Shared Function PageLayout(ByVal view As SheetView, ByVal rect As Rectangle) As List(Of PrintPage)
            Dim info As PrintInfo = view.PrintInfo
            Dim room_height As Single = rect.Height / Zoom(view) - If(info.ShowColumnHeaders, view.ColumnHeaderHeight, 0)
            Dim room_width As Single = rect.Width / Zoom(view) - If(info.ShowRowHeaders, view.RowHeaderBandWidth, 0)
            Dim row_runs = Runs((From r As Row In view.Rows Select If(r.Visible, r.Height, -1.0F)).ToList, room_height)
            Dim column_runs = Runs((From c As Column In view.Columns Select If(c.Visible, c.Width, -1.0F)).ToList, room_width)
            Dim pages As New List(Of PrintPage)
            For Each column_run In column_runs
                For Each row_run In row_runs
                    pages.Add(New PrintPage With {.Rows = row_run, .Columns = column_run})
                Next
            Next
            Return pages
        End Function

        ' sizes holds -1 for a hidden line.
        Private Shared Function Runs(ByVal sizes As List(Of Single), ByVal room As Single) As List(Of List(Of Integer))
            Dim result As New List(Of List(Of Integer)) From {New List(Of Integer)}
            Dim used As Single = 0
            For index As Integer = 0 To sizes.Count - 1
                If sizes(index) < 0 Then Continue For
                If result.Last.Count > 0 AndAlso used + sizes(index) > room Then
                    result.Add(New List(Of Integer))
                    used = 0
                End If
                result.Last.Add(index)
                used += sizes(index)
            Next
            Return result
        End Function

        ' Draws the given rows and columns from the origin: headers, cell backs, texts (spans cover
        ' the cells under them), grid lines and the outer border.
        Private Shared Sub DrawCells(ByVal g As Graphics, ByVal view As SheetView, ByVal rows As List(Of Integer), ByVal columns As List(Of Integer),
                                     ByVal column_headers As Boolean, ByVal row_headers As Boolean, ByVal border As Boolean)
            Dim skin As SheetSkin = view.ActiveSkin
            Dim top As Single = If(column_headers, view.ColumnHeaderHeight, 0)
            Dim left As Single = If(row_headers, view.RowHeaderBandWidth, 0)
            Dim x_of As New Dictionary(Of Integer, Single)
            Dim y_of As New Dictionary(Of Integer, Single)
            Dim x As Single = left
            For Each c In columns
                x_of(c) = x
                x += view.Columns(c).Width
            Next
            Dim y As Single = top
            For Each r In rows
                y_of(r) = y
                y += view.Rows(r).Height
            Next
            Dim bounds As New RectangleF(0, 0, x, y)
            FillColor(g, skin.BackColor, bounds)

            If column_headers Then
                For Each c In columns
                    DrawText(g, ColumnLabel(c), view.DefaultFont, skin.HeaderForeColor, skin.HeaderBackColor,
                             New RectangleF(x_of(c), 0, view.Columns(c).Width, top), CellHorizontalAlignment.Center, CellVerticalAlignment.Center)
                Next
            End If
            If row_headers Then
                For Each r In rows
                    DrawText(g, (r + 1).ToString, view.DefaultFont, skin.HeaderForeColor, skin.HeaderBackColor,
                             New RectangleF(0, y_of(r), left, view.Rows(r).Height), CellHorizontalAlignment.Center, CellVerticalAlignment.Center)
                Next
            End If

            Dim covered As New HashSet(Of Long)
            For Each r In rows
                For Each c In columns
                    If covered.Contains(CLng(r) << 32 Or c) Then Continue For
                    Dim cell As Cell = view.Cells(r, c)
                    Dim width As Single = 0, height As Single = 0
                    For Each spanned In columns.Where(Function(i) i >= c AndAlso i < c + cell.ColumnSpan)
                        width += view.Columns(spanned).Width
                    Next
                    For Each spanned In rows.Where(Function(i) i >= r AndAlso i < r + cell.RowSpan)
                        height += view.Rows(spanned).Height
                        For k As Integer = c To c + cell.ColumnSpan - 1
                            covered.Add(CLng(spanned) << 32 Or k)
                        Next
                    Next
                    Dim h_align = cell.HorizontalAlignment
                    If h_align = CellHorizontalAlignment.General Then h_align = view.Rows(r).HorizontalAlignment
                    If h_align = CellHorizontalAlignment.General Then h_align = view.Columns(c).HorizontalAlignment
                    If h_align = CellHorizontalAlignment.General Then h_align = If(TypeOf cell.Value Is String OrElse cell.Value Is Nothing, CellHorizontalAlignment.Left, CellHorizontalAlignment.Right)
                    Dim v_align = cell.VerticalAlignment
                    If v_align = CellVerticalAlignment.General Then v_align = view.Rows(r).VerticalAlignment
                    If v_align = CellVerticalAlignment.General Then v_align = view.Columns(c).VerticalAlignment
                    DrawText(g, cell.Text, cell.Font, If(cell.ForeColor.IsEmpty, skin.CellForeColor, cell.ForeColor), skin.CellBackColor,
                             New RectangleF(x_of(c), y_of(r), width, height), h_align, v_align)
                    If skin.GridLines <> GridLines.None AndAlso skin.GridLineColor.A > 0 Then
                        Using pen As New Pen(skin.GridLineColor)
                            g.DrawRectangle(pen, x_of(c), y_of(r), width, height)
                        End Using
                    End If
                Next
            Next

            If border Then g.DrawRectangle(Pens.Black, 0, 0, bounds.Width - 1, bounds.Height - 1)
        End Sub

        Private Shared Sub FillColor(ByVal g As Graphics, ByVal back As Color, ByVal area As RectangleF)
            If back.A = 0 Then Return
            Using brush As New SolidBrush(back)
                g.FillRectangle(brush, area)
            End Using
        End Sub

        Private Shared Sub DrawText(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal fore As Color, ByVal back As Color,
                                    ByVal area As RectangleF, ByVal h_align As CellHorizontalAlignment, ByVal v_align As CellVerticalAlignment)
            FillColor(g, back, area)
            If text = "" Then Return
            Using format As New StringFormat With {.Trimming = StringTrimming.EllipsisCharacter}
                format.Alignment = If(h_align = CellHorizontalAlignment.Center, StringAlignment.Center, If(h_align = CellHorizontalAlignment.Right, StringAlignment.Far, StringAlignment.Near))
                format.LineAlignment = If(v_align = CellVerticalAlignment.Top, StringAlignment.Near, If(v_align = CellVerticalAlignment.Bottom, StringAlignment.Far, StringAlignment.Center))
                Using brush As New SolidBrush(If(fore.A = 0, Color.Black, fore))
                    g.DrawString(text, font, brush, area, format)
                End Using
            End Using
        End Sub

        ' A, B ... Z, AA, AB ...
        Friend Shared Function ColumnLabel(ByVal index As Integer) As String
            Dim label As String = ""
            index += 1
            While index > 0
                label = ChrW(AscW("A"c) + (index - 1) Mod 26) & label
                index = (index - 1) \ 26
            End While
            Return label
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim view As SheetView = ActiveSheet
            If view IsNot Nothing Then
                DrawCells(e.Graphics, view, VisibleIndexes(view.Rows), VisibleIndexes(view.Columns), view.ColumnHeaderVisible, view.RowHeaderVisible, False)
                Dim active As RectangleF = CellBounds(view, view.ActiveRowIndex, view.ActiveColumnIndex)
                If Not active.IsEmpty Then e.Graphics.DrawRectangle(Pens.Black, active.X, active.Y, active.Width - 1, active.Height - 1)
            End If
            ' Any border style other than None draws the same flat gray line here, whereas in
            ' FarPoint Spread, as in Windows Forms, Fixed3D gives a sunken three-dimensional edge.
            If BorderStyle <> BorderStyle.None Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.Gray, ButtonBorderStyle.Solid)
        End Sub

        Private Shared Function VisibleIndexes(ByVal lines As IEnumerable) As List(Of Integer)
            Dim result As New List(Of Integer)
            Dim index As Integer = 0
            For Each line In lines
                If line.Visible Then result.Add(index)
                index += 1
            Next
            Return result
        End Function

        ' Where a cell lies on screen; empty when it is out of the sheet or hidden.
        Private Shared Function CellBounds(ByVal view As SheetView, ByVal row As Integer, ByVal column As Integer) As RectangleF
            If row < 0 OrElse column < 0 OrElse row >= view.RowCount OrElse column >= view.ColumnCount Then Return RectangleF.Empty
            If Not view.Rows(row).Visible OrElse Not view.Columns(column).Visible Then Return RectangleF.Empty
            Dim x As Single = view.RowHeaderBandWidth, y As Single = view.ColumnHeaderHeight
            For c As Integer = 0 To column - 1
                If view.Columns(c).Visible Then x += view.Columns(c).Width
            Next
            For r As Integer = 0 To row - 1
                If view.Rows(r).Visible Then y += view.Rows(r).Height
            Next
            Return New RectangleF(x, y, view.Columns(column).Width, view.Rows(row).Height)
        End Function

        ' The row and column under a point, -1 where there is none.
        Private Shared Function HitCell(ByVal view As SheetView, ByVal p As Point) As Point
            Dim hit As New Point(-1, -1)
            For r As Integer = 0 To view.RowCount - 1
                For c As Integer = 0 To view.ColumnCount - 1
                    If CellBounds(view, r, c).Contains(p) Then Return New Point(c, r)
                Next
            Next
            Return hit
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Dim view As SheetView = ActiveSheet
            If view Is Nothing Then Return
            Dim area As CursorType = CursorType.Normal
            If e.X < view.RowHeaderBandWidth Then
                area = CursorType.RowHeader
            ElseIf e.Y < view.ColumnHeaderHeight Then
                area = CursorType.ColumnHeader
            End If
            If _cursors.ContainsKey(area) Then Cursor = _cursors(area)

            ' A floating tip shows the whole text of a cell too narrow for it.
            Dim hit As Point = HitCell(view, e.Location)
            Dim under As Cell = If(hit.X < 0, Nothing, view.Cells(hit.Y, hit.X))
            If under Is _tipCell Then Return
            _tipCell = under
            _tip.Hide(Me)
            If TextTipPolicy = TextTipPolicy.Floating AndAlso under IsNot Nothing AndAlso under.Text <> "" AndAlso
               TextRenderer.MeasureText(under.Text, under.Font).Width > view.Columns(hit.X).Width * under.ColumnSpan Then
                _tip.InitialDelay = TextTipDelay
                _tip.SetToolTip(Me, under.Text)
            Else
                _tip.SetToolTip(Me, Nothing)
            End If
        End Sub

        ' With block selection on, a click makes the cell under it the active cell and the selection.
        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            ' A click here only selects the one cell under it. Dragging, shift-clicking and the
            ' keyboard never extend the selection or move the active cell, as they do in FarPoint
            ' Spread with block selection on.
            Dim view As SheetView = ActiveSheet
            If view IsNot Nothing AndAlso SelectionBlockOptions <> SelectionBlockOptions.None Then
                Dim hit As Point = HitCell(view, e.Location)
                If hit.X >= 0 Then
                    view.ClearSelections()
                    view.AddSelection(hit.Y, hit.X, 1, 1)
                    view.SetActiveCell(hit.Y, hit.X)
                    Invalidate()
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

    End Class

    ''' <summary>The sheets of a grid; the first one added becomes the active sheet.</summary>
    Public Class SheetViewCollection
        Implements IEnumerable
        Private ReadOnly _owner As FpSpread
        Private ReadOnly _items As New List(Of SheetView)

        Friend Sub New(ByVal owner As FpSpread)
            _owner = owner
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As SheetView
            Get
                Return _items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Sub Add(ByVal sheet As SheetView)
            sheet.Owner = _owner
            _items.Add(sheet)
            _owner.Invalidate()
        End Sub

        Friend Sub Clear()
            _items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator
        End Function
    End Class

End Namespace
