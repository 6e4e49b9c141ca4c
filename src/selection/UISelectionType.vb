Namespace selection
    ''' <summary>
    ''' 選択型UI用
    ''' </summary>
    Public Enum UISelectionType


        ''' <summary>
        ''' 単一選択
        ''' </summary>
        SingleSelect

        ''' <summary>
        ''' 複数選択
        ''' </summary>
        MultiSelect
    End Enum
End Namespace
