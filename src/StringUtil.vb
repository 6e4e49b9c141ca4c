' Holds regular-expression patterns exposed as shared read-only properties, a helper that tests a
' string against any pattern, a validator for word-only text and builders for line-break and tab
' runs. Private fragments for IP addresses, domain names, mail recipients and HTML tags have no
' anchors, so they can be joined into the larger email pattern; each public property anchors its
' own copy with ^ and $. The validator runs its checks in a fixed order, and the first failure
' fills the localized reason array and stops.
Imports System
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class StringUtil
    ''' <summary>
    ''' A private constructor allows no instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub
#Region "RegEx Expressions"

    ''' <summary>
    ''' Each octet is 0–199 through the optional 1 plus one or two digits, 200–249, or 250–255.
    ''' </summary>
    Private Const _IPAddress As String = "((1??\d{1,2}|2[0-4]\d|25[0-5])\.){3}(1??\d{1,2}|2[0-4]\d|25[0-5])"
    ''' <summary>
    ''' Labels are lowercase letters, digits or hyphens, each ending in a dot, followed by a 2–4
    ''' letter top level. With no IgnoreCase option, uppercase input fails.
    ''' </summary>
    Private Const _DomainName As String = "(([a-z]|#\d+?)([a-z0-9-]|#\d+?)*([a-z0-9]|#\d+?)\.)+([a-z]{2,4})"
    Private Const _EmailRecipient As String = "(([^<>()\[\]\\,;:@""\x00-\x20\x7F]|\\.)+|(""""""([^\x0A\x0D""\\]|\\\\)+""""""))"
    ''' <summary>
    ''' Matches either an opening tag with optional attributes or a closing tag.
    ''' </summary>
    Private Const _HTMLTags As String = "(<[a-z]+[^>]*>)|(</[a-z\d]+>)"

    Public Shared ReadOnly Property RegEx_LogonID As String
        Get
            Const _LogonID As String = ""
            Return _LogonID
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_TelephoneNumber As String
        Get
            ' Example: "+1 (555) 123 4567" matches as country code, bracketed area code, three
            ' digits, then four more. An optional extension of up to five digits may follow.
            Const _TelephoneNumber As String = "^(\+\d{1,3} ?)?(\(\d{1,5}\)|\d{1,5}) ?\d{3,4} ?\d{0,7} ?((x|xtn|ext|extn|extension)? ?\.? ?\d{1,5})?$"
            Return _TelephoneNumber
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_ZipCode As String
        Get
            ' Accepts "12345" or "12345-6789", but not "1234" or "123456".
            Const _ZipCode As String = "^(\d{5}(-\d{4})?)$"
            Return _ZipCode
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_UKPostCode As String
        Get
            ' Lowercase letters only unless the caller passes IgnoreCase, so "SW1A 1AA" fails with
            ' testexpression_noOptions.
            Const _UKPostCode As String = "^([a-z][a-z]\d\d?|[a-z]{2}\d[a-z]) ?\d[a-z][a-z]$"
            Return _UKPostCode
        End Get
    End Property

    Public Shared ReadOnly Property RegEx_EmailAddress As String
        Get
            ' A recipient, then "@", then either a dotted IP address or a domain name, with the
            ' whole string anchored.
            Const _EmailAddress As String = "^" & _EmailRecipient & "@(" & _
                                        _IPAddress & "|" & _
                                        _DomainName & ")$"
            Return _EmailAddress
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_IPAddress As String
        Get
            ' The same fragment, anchored so that the whole string must match rather than a
            ' substring.
            Const _IPAddressSingle As String = "^" & _IPAddress & "$"
            Return _IPAddressSingle
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_DomainName As String
        Get
            Const _DomainNameSingle As String = "^" & _DomainName & "$"
            Return _DomainNameSingle
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_EmailRecipient As String
        Get
            Const _EmailRecipientSingle As String = "^" & _EmailRecipient & "$"
            Return _EmailRecipientSingle
        End Get
    End Property
    Public Shared ReadOnly Property RegEx_HTMLTags As String
        Get
            Const _HTMLTagsSingle As String = "^" & _HTMLTags & "$"
            Return _HTMLTagsSingle
        End Get
    End Property

    ' These are just examples and have not been extensively tested.
    '   Feel free to add comments to improve or correct the expressions.
    Public Shared Function testexpression_noOptions(ByVal testString As String, ByVal RegExpression As String) As Boolean
        ' The default value is RegexOptions.None, so matching is case-sensitive.
        Dim rego As RegexOptions      'no options in this case
        Dim myRegEx As New Regex(RegExpression, rego)
        ' A Nothing testString throws here instead of returning False.
        If myRegEx.IsMatch(testString.ToString) = True Then
            Return True
        End If
        Return False
    End Function

#End Region

    'These are assume Special characters in strings SHOULD be handled differently than current string functions
    Public Shared Function text_NoSpecialChars(ByVal testString As String, _
                                                                        Optional ByVal minLength As Short = 1, _
                                                                        Optional ByVal maxLength As Short = 0, _
                                                                        Optional ByRef failReason As String() = Nothing) As Boolean
        ' The caller's array is always replaced by a new two-slot array; on success both slots
        ' stay Nothing.
        failReason = New String(1) {}
        Dim rego As RegexOptions
        ' An empty string passes before any length check, even when minLength is above zero.
        If testString.Length = 0 Then
            Return True
        End If
        Dim myRegEx As New Regex("\W{1,1}", rego)
        'Test for Spaces
        If Regex.IsMatch(testString.ToString, "\s") Then '   \s is the escaped code for Space
            ' Spaces are checked first, so "a b!" reports a space rather than the "!".
            failReason(0) = MultiLang.Translate("Space Found")
            Return False
        End If
        'Fail if any non alpha numeric characters are found.
        '    \W{1,1} is the escaped code for Non alphanumeric
        If Regex.IsMatch(testString.ToString, "\W{1,1}") Then
            'and returns the characters found to the user
            Dim s As String = ""
            ' Lists each distinct non-word character once. The escaped character is searched for
            ' in the list built so far, so "a#b#c%" gives "# % ".
            For Each Mtch As Match In myRegEx.Matches(testString.ToString)
                If Regex.IsMatch(s, "\" & Mtch.Value) Then
                Else
                    s &= Mtch.Value & " "
                End If
            Next
            failReason(0) = MultiLang.Translate("Illegal Characters Found")
            failReason(1) = MultiLang.Translate("Characters Found") + " : " + s
            Return False
        End If

        ' The Short is read as a Boolean, so a maxLength of 0 turns the upper limit off.
        If maxLength Then
            ' By this point every character is a word character, so a run of maxLength+1 means the
            ' string is too long. With maxLength 5, "abcdef" matches \w{6,} and fails.
            Dim pat As String = "\w{" + (maxLength + 1).ToString + ",}"
            If Regex.IsMatch(testString.ToString, pat) Then
                failReason(0) = MultiLang.Translate("Maximum Length Allowed") + ": " + CType(maxLength, String)
                failReason(1) = MultiLang.Translate("Actual Length") + ": " + testString.Length.ToString
                Return False
            End If
        End If
        ' Only negative values are reset; a minLength of 0 gives \w{0,}, which always matches.
        If minLength < 0 Then
            minLength = 1
        End If
        ' With minLength 3, "ab" fails and reports an actual length of 2.
        Dim expression As String = "\w{" + CType(minLength, String) + ",}"
        If Not Regex.IsMatch(testString.ToString, expression) Then
            failReason(0) = MultiLang.Translate("Minimum Length Required") + ": " + CType(minLength, String)
            failReason(1) = MultiLang.Translate("Actual Length ") + ": " + testString.Length.ToString
            Return False
        End If
        Return True
    End Function

#Region "Methods"

    Public Shared Function NewLine(Optional ByVal LineCount As Short = 1) As String
        ' Keys.Return and Keys.LineFeed are 13 and 10, so this gives CR LF.
        Dim payload As String = Chr(Keys.Return) & Chr(Keys.LineFeed)
        ' A LineCount of 1 or less skips the loop. Each extra line adds a space before its CR LF,
        ' so 3 gives CRLF, " CRLF", " CRLF".
        For i As Short = 2 To LineCount
            payload = payload & " " + Chr(Keys.Return) & Chr(Keys.LineFeed)
        Next
        Return payload
    End Function

    Public Shared Function NewTab(Optional ByVal TabCount As Short = 1) As String
        ' Keys.Tab is 9. Extra tabs are also separated by spaces, so 2 gives a tab, a space and a
        ' tab.
        Dim payload As String = Chr(Keys.Tab)
        For i As Short = 2 To TabCount
            payload = payload & " " + Chr(Keys.Tab)
        Next
        Return payload
    End Function
#End Region

End Class
