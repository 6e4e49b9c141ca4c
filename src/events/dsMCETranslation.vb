' Shared event hubs that any code can subscribe to. The Raise methods let code outside each class
' fire an event, because VB allows RaiseEvent only inside the declaring class. One event carries
' an asset's UUID and organisation site, another carries a preview-pane string, and the
' DataAccessEvents pair marks the start and end of data retrieval with a message. Because the
' events are Shared, handlers stay attached until they are removed.
Option Strict On
Namespace events
Public Class UpdateLastMceTestDate
    Public Class lastMceTestDateArgs
        Property AssetUUID As String
        Property AssetOrgSite As String
    End Class

    Public Delegate Sub lastMceTestDateChangedEventHandler(ByVal args As lastMceTestDateArgs)

    Public Shared Event lastMceTestDateChanged As lastMceTestDateChangedEventHandler

    Public Shared Sub RaiseLastMceTestDateChanged(ByVal args As lastMceTestDateArgs)
        ' RaiseEvent with no subscribers does nothing, so an event can be raised before anyone
        ' subscribes.
        RaiseEvent lastMceTestDateChanged(args)
    End Sub

    Public Delegate Sub lastMceTestDatePreviewPaneEventHandler(tInfo As String)

    Public Shared Event lastMceTestDatePreviewPane As lastMceTestDatePreviewPaneEventHandler
    <CLSCompliant(False)>
    Public Shared Sub RaiseLastMCeTestDatePreviewPane(tInfo As String)
        RaiseEvent lastMceTestDatePreviewPane(tInfo)
    End Sub
End Class

Public Class DataAccessEvents
    Public Class DataAccessEventArgs
        Private _message As String

        Public Sub New(ByVal message As String)
            _message = message
        End Sub

        Public ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Despite the parameter name, handlers receive the message object, not the object that raised
    ''' the event.
    ''' </summary>
    Public Delegate Sub DataRetrievalFinishedEventHandler(ByVal sender As DataAccessEventArgs)
    Public Delegate Sub DataRetrievalStartedEventHandler(ByVal sender As DataAccessEventArgs)

    Public Shared Event DataRetrievalStarted As DataRetrievalStartedEventHandler
    Public Shared Event DataRetrievalFinished As DataRetrievalFinishedEventHandler

    Public Shared Sub RaiseDataRetrievalStarted(ByVal sender As DataAccessEventArgs)
        RaiseEvent DataRetrievalStarted(sender)
    End Sub

    Public Shared Sub RaiseDataRetrievalFinished(ByVal sender As DataAccessEventArgs)
        RaiseEvent DataRetrievalFinished(sender)
    End Sub
End Class
End Namespace
