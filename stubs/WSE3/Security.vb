' Stand-in for Microsoft.Web.Services3.Security (WSE 3.0, not served by any registry here).
' Written from the calls of belmemexutil only: the WS-Security header holds the tokens and the
' signature/encryption elements it is given.

Namespace Microsoft.Web.Services3.Security

    Public Class Security
        Public ReadOnly Property Tokens As New List(Of Tokens.SecurityToken)
        Public ReadOnly Property Elements As New List(Of ISecurityElement)
    End Class

    Public Interface ISecurityElement
        ReadOnly Property SecurityToken As Tokens.SecurityToken
    End Interface

    ''' <summary>Signs the message with the token's certificate.</summary>
    Public Class MessageSignature
        Implements ISecurityElement

        Public Sub New(token As Tokens.SecurityToken)
            If token Is Nothing Then Throw New ArgumentNullException("token")
            _token = token
        End Sub

        Private ReadOnly _token As Tokens.SecurityToken
        Public ReadOnly Property SecurityToken As Tokens.SecurityToken Implements ISecurityElement.SecurityToken
            Get
                Return _token
            End Get
        End Property
    End Class

    ''' <summary>Encrypts the message for the token's certificate.</summary>
    Public Class EncryptedData
        Implements ISecurityElement

        Public Sub New(token As Tokens.SecurityToken)
            If token Is Nothing Then Throw New ArgumentNullException("token")
            _token = token
        End Sub

        Private ReadOnly _token As Tokens.SecurityToken
        Public ReadOnly Property SecurityToken As Tokens.SecurityToken Implements ISecurityElement.SecurityToken
            Get
                Return _token
            End Get
        End Property
    End Class

    Public Class SecurityFault
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
