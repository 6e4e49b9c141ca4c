' Stand-in for Microsoft.Web.Services3 (WSE 3.0, not served by any registry here).
' Written from the calls of belmemexutil only: a SOAP envelope is an XmlDocument.

Namespace Microsoft.Web.Services3

    Public Class SoapEnvelope
        Inherits XmlDocument
    End Class

End Namespace
