''' <summary>
''' Holds what the calling program shares with every form and control: its UI object, pdo, report
''' and Azure bus objects, and the assembly location. The active selection, asset, site code and
''' components are read from the UI object each time, so they follow the caller's current selection.
''' Calls on UI are late-bound.
''' </summary>
Public Class ReferenceObjects

    Public Property Report() As Object
    Public Property UI() As Object
    Public Property Pdo() As Object
    Public Property AzureBus() As Object
    Public Property Location() As String

    Public ReadOnly Property ActiveSelection() As selection.ActiveSelection
        Get
            Return UI.activeSelection
        End Get
    End Property

    Public ReadOnly Property ActiveAsset() As selection.Asset
        Get
            Return ActiveSelection.asset
        End Get
    End Property

    Public ReadOnly Property ActiveSiteCode() As String
        Get
            Return ActiveSelection.site.site_code
        End Get
    End Property

    ''' <summary>
    ''' The caller's component of that name (see ComponentNames), as its UI object hands it out.
    ''' </summary>
    Public Function GetComponentRef(ByVal component_name As String) As Object
        Return UI.getComponentRef(component_name)
    End Function

End Class
