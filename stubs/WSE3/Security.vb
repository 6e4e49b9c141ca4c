' Stand-in for Microsoft.Web.Services3.Security (WSE 3.0, not served by any registry here).
' Written from the calls of belmemexutil only: the WS-Security header holds the tokens and the
' signature/encryption elements it is given.

Namespace Microsoft.Web.Services3.Security

    Public Class Security
        Public ReadOnly Property Tokens As New List(Of Tokens.SecurityToken)
        Public ReadOnly Property Elements As New List(Of SecurityElement)
    End Class

    ''' <summary>An element of the security header: it holds the token it was made for.</summary>
    Public MustInherit Class SecurityElement

        Protected Sub New(token As Tokens.SecurityToken)
            If token Is Nothing Then Throw New ArgumentNullException("token")
            SecurityToken = token
        End Sub

        Public ReadOnly Property SecurityToken As Tokens.SecurityToken
    End Class

    ''' <summary>Signs the message with the token's certificate.</summary>
    Public Class MessageSignature
        Inherits SecurityElement

        Public Sub New(token As Tokens.SecurityToken)
            MyBase.New(token)
        End Sub
    End Class

    ''' <summary>Encrypts the message for the token's certificate.</summary>
    Public Class EncryptedData
        Inherits SecurityElement

        Public Sub New(token As Tokens.SecurityToken)
            MyBase.New(token)
        End Sub
    End Class

    Public Class SecurityFault
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace
