' Stand-in for Microsoft.Web.Services3.Security.Tokens (WSE 3.0, not served by any registry here).
' Written from the calls of belmemexutil only: a token wraps an X.509 certificate, with or without
' its private key.

Namespace Microsoft.Web.Services3.Security.Tokens

    Public MustInherit Class SecurityToken
    End Class

    Public Class X509SecurityToken
        Inherits SecurityToken

        Public Sub New(certificate As X509Certificate2)
            If certificate Is Nothing Then Throw New ArgumentNullException("certificate")
            _certificate = certificate
        End Sub

        Private ReadOnly _certificate As X509Certificate2
        Public ReadOnly Property Certificate As X509Certificate2
            Get
                Return _certificate
            End Get
        End Property
    End Class

End Namespace
