Imports System.Windows.Forms
''' <summary>
''' Shared helpers that show modal message boxes, each with a fixed icon. Every method blocks until
''' the user closes its box.
''' </summary>
Public Class InformUser

    Public Shared Sub Info(ByVal message As String, title As String)
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Public Shared Sub Warning(ByVal message As String, title As String)
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' The default title is translated only while it still equals the English literal "Error"; any
    ''' other title is shown as given. ex may be Nothing when it is omitted, and it is passed to
    ''' Debug.DisplayError before the box appears.
    ''' </summary>
    Public Shared Sub Exception(ByVal message As String, Optional ByVal ex As Exception = Nothing, Optional ByVal title As String = "Error")
        If title = "Error" Then title = MultiLang.Translate("Error")
        Debug.DisplayError(ex, "")
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Unlike Exception, this shows the text untranslated and passes nothing to Debug.DisplayError.
    ''' </summary>
    Public Shared Sub ProgramError(ByVal message As String, title As String)
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Each default is translated only while it still equals its English literal, so a caller who
    ''' passes exactly that English text also gets the translation.
    ''' </summary>
    Public Shared Sub NoAssetSelected(Optional ByVal title As String = "No Asset Selected", Optional ByVal message As String = "You must first select an asset!")
        If title = "No Asset Selected" Then title = MultiLang.Translate("No Asset Selected")
        If message = "You must first select an asset!" Then message = MultiLang.Translate("You must first select an asset!")
        MessageBox.Show(message, title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Builds a translated checklist with one item per line and returns the button the user
    ''' pressed. A caller passing, for example, RetryCancel can branch on the result.
    ''' </summary>
    Public Shared Function CheckTesterConnection(Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK) As DialogResult
        Dim message As String = MultiLang.Translate("Please check the following:")
        message += System.Environment.NewLine & MultiLang.Translate("1.   USB connection from computer to tester.")
        message += System.Environment.NewLine & MultiLang.Translate("2.   Verify that the battery installed and seated properly.")
        message += System.Environment.NewLine & MultiLang.Translate("3.   The battery has sufficient charge.")

        Dim result = MessageBox.Show(message, MultiLang.Translate("The Tester Is Not Responding"), buttons, MessageBoxIcon.Error)
        Return result
    End Function

End Class
