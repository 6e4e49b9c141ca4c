' Stand-in for the FarPoint Spread grid (commercial, not served by any registry here): the settings the
' library passes, with only the members it uses beside each default.
Namespace FarPoint.Win.Spread

    Public Enum GridLines
        None
        Both
    End Enum

    Public Enum SelectionBlockOptions
        Cells
        None
    End Enum

    Public Enum ScrollBarPolicy
        AsNeeded
        Never
    End Enum

    Public Enum TextTipPolicy
        Off
        Floating
    End Enum

    Public Enum OperationMode
        Normal
        [ReadOnly]
    End Enum

    Public Enum CursorType
        Normal
        RowHeader
        ColumnHeader
    End Enum

    Public Enum CellHorizontalAlignment
        General
        Left
        Center
        Right
    End Enum

    Public Enum CellVerticalAlignment
        General
        Top
        Center
        Bottom
    End Enum

End Namespace
