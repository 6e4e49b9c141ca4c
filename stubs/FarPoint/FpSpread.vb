' Stand-in for the FarPoint Spread grid control (commercial, not served by any registry here).
' Written from the calls of belmemexutil only: just the members it uses, over a real cell model.
Imports System.Collections.Generic
Imports System.Windows.Forms

Namespace FarPoint.Win.Spread

    Public Class FpSpread
        Inherits Control

        Public ReadOnly Property Sheets As New SheetViewCollection

    End Class

    Public Class SheetViewCollection
        Inherits List(Of SheetView)
    End Class

    Public Class SheetView
        Public Property RowCount As Integer
        Public Property ColumnCount As Integer
        Private ReadOnly _cells As New Dictionary(Of Long, Cell)

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Cell
            Get
                Dim key As Long = CLng(row) << 32 Or CLng(column)
                If Not _cells.ContainsKey(key) Then _cells(key) = New Cell
                Return _cells(key)
            End Get
        End Property
    End Class

    Public Class Cell
        Public Property Text As String = ""
    End Class

End Namespace
