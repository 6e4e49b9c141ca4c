Imports System

Namespace events
    ''' <summary>
    ''' Shared publish point: RaiseAssetHealthChanged passes the same args object to every handler
    ''' attached to the shared event; with no handlers attached, the raise does nothing.
    ''' </summary>
    Public Class UpdateAssetHealthEvents

        ' Define event
        Public Shared Event AssetHealthChanged(ByVal args As UpdateAssetHealthArgs)

        ' Raise event
        Public Shared Sub RaiseAssetHealthChanged(ByVal args As UpdateAssetHealthArgs)
            RaiseEvent AssetHealthChanged(args)
        End Sub

        ''' <summary>
        ''' A plain data carrier; nothing checks that the colour, rank or IDs are set or consistent.
        ''' </summary>
        Public Class UpdateAssetHealthArgs

            Property AssetOrgSite As String
            Property HealthName As String
            Property HealthRGBColor As String
            Property HealthLevelRank As Integer
            Property AssetUUID As String
        End Class

    End Class

    ''' <summary>
    ''' Holds two independent shared events: one sends a typed args object with an isPreviewPane
    ''' flag, and the other sends only a string.
    ''' </summary>
    Public Class UpdateLastEmaxTestDate

        Public Class lastEmaxTestDateArgs

            Property AssetUUID As String
            Property AssetOrgSite As String
            Property isPreviewPane As Boolean

        End Class

        ' Define event
        Public Shared Event lastEmaxTestDateChanged(ByVal args As lastEmaxTestDateArgs)

        ' Raise event
        Public Shared Sub RaiseLastEmaxTestDateChanged(ByVal args As lastEmaxTestDateArgs)
            RaiseEvent lastEmaxTestDateChanged(args)
        End Sub

        ' Define event
        Public Shared Event lastEmaxTestDatePreviewPane(ByVal tInfo As String)

        ' Raise event
        <CLSCompliant(False)>
        Public Shared Sub RaiseLastEmaxTestDatePreviewPane(ByVal tInfo As String)
            RaiseEvent lastEmaxTestDatePreviewPane(tInfo)
        End Sub

    End Class

End Namespace
