' Stand-in for the FarPoint Spread grid (commercial, not served by any registry here): the sheet and its
' cell model. Written from the calls of belmemexutil only, with just the members it uses.
Namespace FarPoint.Win.Spread

    Public Class SheetView
        Friend Const DefaultRowHeight As Single = 20
        Friend Const DefaultColumnWidth As Single = 60
        Friend Const RowHeaderWidth As Single = 40

        Friend Owner As FpSpread
        Private ReadOnly _rows As RowCollection
        Private ReadOnly _columns As ColumnCollection
        Private ReadOnly _selections As New List(Of Model.CellRange)

        Public Property Tag As Object
        Public ReadOnly Property Cells As CellCollection
        Public ReadOnly Property RowHeader As RowHeaderArea
        Public ReadOnly Property ColumnHeader As ColumnHeaderArea
        Public ReadOnly Property PrintInfo As New PrintInfo
        Public Property ColumnHeaderVisible As Boolean = True
        Public Property ColumnHeaderRowCount As Integer = 1
        Public Property RowHeaderVisible As Boolean = True
        Public Property RowHeaderColumnCount As Integer = 1
        Public Property ActiveSkin As SheetSkin = SheetSkin.Plain
        Public Property OperationMode As OperationMode
        Public Property RestrictColumns As Boolean
        Public Property RestrictRows As Boolean
        Public Property ActiveRowIndex As Integer = -1
        Public Property ActiveColumnIndex As Integer = -1

        Public Sub New()
            _rows = New RowCollection(Me)
            _columns = New ColumnCollection(Me)
            Cells = New CellCollection(Me)
            RowHeader = New RowHeaderArea(_rows)
            ColumnHeader = New ColumnHeaderArea(_columns)
        End Sub

        Public ReadOnly Property Rows As RowCollection
            Get
                Return _rows
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnCollection
            Get
                Return _columns
            End Get
        End Property

        Public Property RowCount As Integer
            Get
                Return _rows.Count
            End Get
            Set(value As Integer)
                _rows.Count = value
            End Set
        End Property

        Public Property ColumnCount As Integer
            Get
                Return _columns.Count
            End Get
            Set(value As Integer)
                _columns.Count = value
            End Set
        End Property

        ' The font a cell shows when none is set on it: the owning grid's, else the default.
        Friend ReadOnly Property DefaultFont As Font
            Get
                If Owner IsNot Nothing Then Return Owner.Font
                Return Control.DefaultFont
            End Get
        End Property

        ' Height of the column header band: its rows when shown.
        Friend ReadOnly Property ColumnHeaderHeight As Single
            Get
                If ColumnHeaderVisible Then Return ColumnHeaderRowCount * DefaultRowHeight
                Return 0
            End Get
        End Property

        ' Width of the row header band: its columns when shown.
        Friend ReadOnly Property RowHeaderBandWidth As Single
            Get
                If RowHeaderVisible Then Return RowHeaderColumnCount * RowHeaderWidth
                Return 0
            End Get
        End Property

        ' -1, -1 leaves no active cell.
        Public Sub SetActiveCell(ByVal row As Integer, ByVal column As Integer)
            ActiveRowIndex = row
            ActiveColumnIndex = column
        End Sub

        Public Sub SetRowVisible(ByVal row As Integer, ByVal visible As Boolean)
            _rows(row).Visible = visible
        End Sub

        Public Sub SetColumnVisible(ByVal column As Integer, ByVal visible As Boolean)
            _columns(column).Visible = visible
        End Sub

        Public Sub AddSelection(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            _selections.Add(New Model.CellRange(row, column, rowCount, columnCount))
        End Sub

        Friend Sub ClearSelections()
            _selections.Clear()
        End Sub

        Public Function SelectionCount() As Integer
            Return _selections.Count
        End Function

        Public Function GetSelections() As Model.CellRange()
            Return _selections.ToArray
        End Function
    End Class

    ''' <summary>The row header: its rows are the sheet's rows.</summary>
    Public Class RowHeaderArea
        Public ReadOnly Property Rows As RowCollection
        Friend Sub New(ByVal rows As RowCollection)
            Me.Rows = rows
        End Sub
    End Class

    ''' <summary>The column header: its columns are the sheet's columns.</summary>
    Public Class ColumnHeaderArea
        Public ReadOnly Property Columns As ColumnCollection
        Friend Sub New(ByVal columns As ColumnCollection)
            Me.Columns = columns
        End Sub
    End Class

    Public Class PrintInfo
        Public Property ShowColumnHeaders As Boolean = True
        Public Property ShowRowHeaders As Boolean = True
        Public Property ShowBorder As Boolean = True
        Public Property ZoomFactor As Single = 1.0F
    End Class

    ''' <summary>
    ''' Colours of a sheet. The grid draws with the back, cell, grid line and header colours and the
    ''' grid lines; the other colours and flags are kept as given.
    ''' </summary>
    Public Class SheetSkin
        Friend Shared ReadOnly Plain As New SheetSkin("plain", Color.White, Color.White, Color.Black, Color.LightGray, GridLines.Both,
                                                     Color.LightGray, Color.Black, Color.LightGray, Color.Black, Color.LightGray, Color.Black,
                                                     True, True, True, True, False)
        Public ReadOnly Property Name As String
        Public ReadOnly Property BackColor As Color
        Public ReadOnly Property CellBackColor As Color
        Public ReadOnly Property CellForeColor As Color
        Public ReadOnly Property GridLineColor As Color
        Public ReadOnly Property GridLines As GridLines
        Public ReadOnly Property HeaderBackColor As Color
        Public ReadOnly Property HeaderForeColor As Color
        Public ReadOnly Property OtherColors As Color()
        Public ReadOnly Property Flags As Boolean()

        Public Sub New(ByVal name As String, ByVal backColor As Color, ByVal cellBackColor As Color, ByVal cellForeColor As Color,
                       ByVal gridLineColor As Color, ByVal gridLines As GridLines, ByVal headerBackColor As Color, ByVal headerForeColor As Color,
                       ByVal color9 As Color, ByVal color10 As Color, ByVal color11 As Color, ByVal color12 As Color,
                       ByVal flag13 As Boolean, ByVal flag14 As Boolean, ByVal flag15 As Boolean, ByVal flag16 As Boolean, ByVal flag17 As Boolean)
            Me.Name = name
            Me.BackColor = backColor
            Me.CellBackColor = cellBackColor
            Me.CellForeColor = cellForeColor
            Me.GridLineColor = gridLineColor
            Me.GridLines = gridLines
            Me.HeaderBackColor = headerBackColor
            Me.HeaderForeColor = headerForeColor
            OtherColors = {color9, color10, color11, color12}
            Flags = {flag13, flag14, flag15, flag16, flag17}
        End Sub
    End Class

    Public Class Row
        Friend ReadOnly Sheet As SheetView
        Friend ReadOnly CellsByColumn As New Dictionary(Of Column, Cell)
        Public Property Height As Single = SheetView.DefaultRowHeight
        Public Property Visible As Boolean = True
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment

        Friend Sub New(ByVal sheet As SheetView)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return Sheet.Rows.IndexOf(Me)
            End Get
        End Property

        ''' <summary>The height the tallest text of the row needs (cells that span one row).</summary>
        Public Function GetPreferredHeight() As Single
            Dim tallest As Integer = TextRenderer.MeasureText("0", Sheet.DefaultFont).Height
            For Each pair In CellsByColumn
                If pair.Value.Text <> "" AndAlso pair.Value.RowSpan = 1 Then
                    tallest = Math.Max(tallest, TextRenderer.MeasureText(pair.Value.Text, pair.Value.Font).Height)
                End If
            Next
            Return tallest + 4
        End Function
    End Class

    Public Class Column
        Friend ReadOnly Sheet As SheetView
        Public Property Width As Single = SheetView.DefaultColumnWidth
        Public Property Visible As Boolean = True
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment

        Friend Sub New(ByVal sheet As SheetView)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Index As Integer
            Get
                Return Sheet.Columns.IndexOf(Me)
            End Get
        End Property

        ''' <summary>The width the widest text of the column needs (cells that span one column), with its header label when shown.</summary>
        Public Function GetPreferredWidth() As Single
            Dim widest As Integer = 0
            If Sheet.ColumnHeaderVisible AndAlso Sheet.ColumnHeaderRowCount > 0 Then
                widest = TextRenderer.MeasureText(FpSpread.ColumnLabel(Index), Sheet.DefaultFont).Width
            End If
            For Each r As Row In Sheet.Rows
                Dim c As Cell = Nothing
                If r.CellsByColumn.TryGetValue(Me, c) AndAlso c.Text <> "" AndAlso c.ColumnSpan = 1 Then
                    widest = Math.Max(widest, TextRenderer.MeasureText(c.Text, c.Font).Width)
                End If
            Next
            Return widest + 4
        End Function
    End Class

    ''' <summary>
    ''' The rows or the columns of a sheet. Inserting moves the cells after the insertion point along;
    ''' shrinking the count drops the last lines.
    ''' </summary>
    Public MustInherit Class LineCollection(Of T)
        Implements IEnumerable
        Protected ReadOnly _sheet As SheetView
        Private ReadOnly _items As New List(Of T)

        Friend Sub New(ByVal sheet As SheetView)
            _sheet = sheet
        End Sub

        Protected MustOverride Function NewLine() As T

        ''' <summary>Called before a line is dropped by lowering the count.</summary>
        Protected Overridable Sub Dropping(ByVal line As T)
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return _items(index)
            End Get
        End Property

        Public Property Count As Integer
            Get
                Return _items.Count
            End Get
            Set(value As Integer)
                While _items.Count > value
                    Dropping(_items(_items.Count - 1))
                    _items.RemoveAt(_items.Count - 1)
                End While
                While _items.Count < value
                    _items.Add(NewLine())
                End While
            End Set
        End Property

        Public Sub Add(ByVal index As Integer, ByVal count As Integer)
            If index < 0 OrElse index > _items.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            For i As Integer = 1 To count
                _items.Insert(index, NewLine())
            Next
        End Sub

        Friend Function IndexOf(ByVal line As T) As Integer
            Return _items.IndexOf(line)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToArray.GetEnumerator
        End Function
    End Class

    ''' <summary>Rows of a sheet; inserting rows moves the cells below them down.</summary>
    Public Class RowCollection
        Inherits LineCollection(Of Row)

        Friend Sub New(ByVal sheet As SheetView)
            MyBase.New(sheet)
        End Sub

        Protected Overrides Function NewLine() As Row
            Return New Row(_sheet)
        End Function
    End Class

    ''' <summary>Columns of a sheet; inserting columns moves the cells right of them along.</summary>
    Public Class ColumnCollection
        Inherits LineCollection(Of Column)

        Friend Sub New(ByVal sheet As SheetView)
            MyBase.New(sheet)
        End Sub

        Protected Overrides Function NewLine() As Column
            Return New Column(_sheet)
        End Function

        ''' <summary>A dropped column takes its cells with it.</summary>
        Protected Overrides Sub Dropping(ByVal gone As Column)
            For Each r As Row In _sheet.Rows
                r.CellsByColumn.Remove(gone)
            Next
        End Sub
    End Class

    ''' <summary>The cells of a sheet by row and column; a cell outside the sheet's rows and columns throws.</summary>
    Public Class CellCollection
        Private ReadOnly _sheet As SheetView

        Friend Sub New(ByVal sheet As SheetView)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal column As Integer) As Cell
            Get
                Dim r As Row = _sheet.Rows(row)
                Dim c As Column = _sheet.Columns(column)
                Dim found As Cell = Nothing
                If Not r.CellsByColumn.TryGetValue(c, found) Then
                    found = New Cell(_sheet)
                    r.CellsByColumn(c) = found
                End If
                Return found
            End Get
        End Property
    End Class

    ''' <summary>One cell: its value, and the text its cell type shows for it.</summary>
    Public Class Cell
        Private ReadOnly _sheet As SheetView
        Private _font As Font
        Public Property Value As Object
        Public Property RowSpan As Integer = 1
        Public Property ColumnSpan As Integer = 1
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment
        Public Property ForeColor As Color = Color.Empty
        Public Property Tag As Object
        Public Property CellType As CellType.BaseCellType

        Friend Sub New(ByVal sheet As SheetView)
            _sheet = sheet
        End Sub

        Public Property Text As String
            Get
                If Value Is Nothing Then Return ""
                If CellType IsNot Nothing Then Return CellType.Format(Value)
                Return Convert.ToString(Value, CultureInfo.CurrentCulture)
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then
                    Me.Value = Nothing
                ElseIf CellType IsNot Nothing Then
                    Me.Value = CellType.Parse(value)
                Else
                    Me.Value = value
                End If
            End Set
        End Property

        Public Property Font As Font
            Get
                If _font Is Nothing Then Return _sheet.DefaultFont
                Return _font
            End Get
            Set(value As Font)
                _font = value
            End Set
        End Property

        Friend ReadOnly Property HasOwnFont As Boolean
            Get
                Return _font IsNot Nothing
            End Get
        End Property
    End Class

End Namespace

Namespace FarPoint.Win.Spread.Model

    ''' <summary>A block of cells: first row and column and how many of each.</summary>
    Public Class CellRange
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property RowCount As Integer
        Public ReadOnly Property ColumnCount As Integer

        Public Sub New(ByVal row As Integer, ByVal column As Integer, ByVal rowCount As Integer, ByVal columnCount As Integer)
            Me.Row = row
            Me.Column = column
            Me.RowCount = rowCount
            Me.ColumnCount = columnCount
        End Sub
    End Class

End Namespace

Namespace FarPoint.Win.Spread.CellType

    ''' <summary>How a cell turns typed text into its value and its value into shown text.</summary>
    Public MustInherit Class BaseCellType
        Friend MustOverride Function Parse(ByVal text As String) As Object
        Friend MustOverride Function Format(ByVal value As Object) As String
    End Class

    ''' <summary>Holds numbers and shows them with DecimalPlaces decimals; text that is no number stays text.</summary>
    Public Class NumberCellType
        Inherits BaseCellType
        Public Property DecimalPlaces As Integer = 2

        Friend Overrides Function Parse(ByVal text As String) As Object
            Dim number As Double
            If Double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, number) Then Return number
            Return text
        End Function

        Friend Overrides Function Format(ByVal value As Object) As String
            Dim number As Object = If(TypeOf value Is String, Parse(value), value)
            If TypeOf number Is String OrElse Not IsNumeric(number) Then Return Convert.ToString(value, CultureInfo.CurrentCulture)
            Return CDbl(number).ToString("F" & DecimalPlaces, CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>Holds and shows text as typed.</summary>
    Public Class TextCellType
        Inherits BaseCellType

        Friend Overrides Function Parse(ByVal text As String) As Object
            Return text
        End Function

        Friend Overrides Function Format(ByVal value As Object) As String
            Return Convert.ToString(value, CultureInfo.CurrentCulture)
        End Function
    End Class

End Namespace
