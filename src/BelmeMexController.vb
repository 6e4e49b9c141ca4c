' Wraps one shared ReferenceObjects instance and exposes its Report, UI, Location, Pdo,
' ActiveSiteCode and ActiveAsset members as properties that read and write straight through to it.
' The controller keeps no other state, so replacing the instance through setReferences or
' References changes what every other property returns. Because ReferenceObjects is a reference
' type, a change made here is seen by every other holder of the same instance.
Option Explicit On
Option Strict On

'.Net implementation of the controller class

Public Class BelmemexController

    ''' <summary>
    ''' The constructor always overwrites this default instance, so the default only lasts until the
    ''' constructor body runs.
    ''' </summary>
    Private _references As New ReferenceObjects

    Public Sub setReferences(ByRef referenceObject As ReferenceObjects)
        _references = referenceObject
    End Sub

    Public Property References() As ReferenceObjects
        Get
            Return _references
        End Get
        Set(ByVal value As ReferenceObjects)
            _references = value
        End Set
    End Property

    Public Property Report() As Object
        Get
            Return _references.Report
        End Get
        Set(ByVal value As Object)
            _references.Report = value
        End Set
    End Property

    Public ReadOnly Property UI() As Object
        Get
            Return _references.UI
        End Get
    End Property

    ''' <summary>
    ''' Writes UI into the shared ReferenceObjects, so it replaces UI for every object holding that
    ''' instance, not just this controller.
    ''' </summary>
    Public Sub setBelmemexControllerUI(ByRef UIObj As Object)
        _references.UI = UIObj
    End Sub

    Public Property AssemblyLocation() As String
        Get
            Return _references.Location
        End Get
        Set(ByVal value As String)
            _references.Location = value
        End Set
    End Property

    Public Property PdO() As Object
        Get
            Return _references.Pdo
        End Get
        Set(ByVal value As Object)
            _references.Pdo = value
        End Set
    End Property

    Public ReadOnly Property SiteCode() As Object
        Get
            Return _references.ActiveSiteCode
        End Get
    End Property

    Public ReadOnly Property ActiveAsset() As selection.Asset
        Get
            Return _references.ActiveAsset
        End Get
    End Property

    ''' <summary>
    ''' Nothing is rejected here with a NullReferenceException, but setReferences and the References
    ''' setter assign without this check.
    ''' </summary>
    Public Sub New(ByRef references As ReferenceObjects)
        If references Is Nothing Then
            Throw New NullReferenceException("References cannot be null")
        End If
        _references = references
    End Sub

End Class
