' Opens a console window for diagnostic output only when _ui.GetFileLocation finds "mcegold.rdm",
' then sends System.Diagnostics.Debug output to that console and points Console's own streams at
' null writers. The colored helpers set Console.ForegroundColor and then write through
' Diagnostics.Debug, so color and text take separate paths. Initialize must run first, since it
' stores _ui and sets _inDevMode, which gates DisplayError and SavePdoResultsToXML.
Option Explicit On

Imports System.IO

Public Class Debug
	Private Shared _ui As Object
	<System.Runtime.InteropServices.DllImport("kernel32.dll")>
	Public Shared Function AllocConsole() As Boolean
	End Function

	<System.Runtime.InteropServices.DllImport("kernel32.dll")>
	Public Shared Function FreeConsole() As Boolean
	End Function

	<System.Runtime.InteropServices.DllImport("kernel32.dll")>
	Public Shared Function SetStdHandle(ByVal device As Integer, ByVal handle As IntPtr) As Integer
	End Function

	Private Shared _inDevMode As Boolean = False

	Private Shared _defaultConsoleColor As ConsoleColor = ConsoleColor.Gray


	''' <summary>
	''' Passing Nothing keeps the _ui stored by an earlier call, so the first call needs a
	''' non-Nothing ui. Returns True only when the lookup gives a non-empty path; otherwise no
	''' console is allocated.
	''' </summary>
	Public Shared Function Initialize(ByRef ui As Object) As Boolean
		If Not ui Is Nothing Then
			_ui = ui
		End If
		Dim RDM_Path As String = _ui.GetFileLocation("mcegold.rdm")
		If RDM_Path <> "" Then
			AllocConsole()
			If _ui.DevelopmentMode Then
				_inDevMode = True
			End If


			' The listener keeps the writer Console.Out returns at this moment, so the later
			' Console.SetOut calls in DisableConsoleOutput do not replace it.
			Diagnostics.Debug.Listeners.Add(New TextWriterTraceListener(Console.Out))
			Diagnostics.Debug.AutoFlush = True
			WriteLine("Color codes:---------")
			Info("  Info Text")
			Warning("  Warning Text")
			Success("  Success Text")
			Danger("  Danger Text")
			WriteLine("  Basic Text")
			WriteLine("---------------------")

			' Runs after the color legend, so the legend is printed before the standard streams
			' are redirected.
			DisableConsoleOutput()

			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Only in dev mode. For example, pdoCallName "GetOrders" writes C:\Pdo_XML_Data\GetOrders.xsd
	''' and GetOrders.xml, replacing any earlier pair.
	''' </summary>
	Public Shared Sub SavePdoResultsToXML(ds As DataSet, pdoCallName As String, Optional ByVal path As String = "C:\Pdo_XML_Data")
		If _inDevMode Then
			If Not Directory.Exists(path) Then
				Directory.CreateDirectory(path)
			End If
			Dim xmlPath = System.IO.Path.Combine(path, pdoCallName)
			ds.WriteXmlSchema(xmlPath & ".xsd")
			ds.WriteXml(xmlPath & ".xml")
		End If
	End Sub

	Private Shared Sub DisableConsoleOutput()
		Info("Disabling Console output...")

		'https://stackoverflow.com/questions/24844885/how-do-you-disable-console-writeline-temporarily-for-testing
		Dim returnVal = 0
		Try
			' -11 and -12 are the Win32 standard output and standard error handle ids; each is set
			' to a zero handle, and the return codes are ignored.
			returnVal = SetStdHandle(-11, New IntPtr())
			returnVal = SetStdHandle(-12, New IntPtr())
			returnVal = SetStdHandle(-11, Nothing)
			returnVal = SetStdHandle(-12, Nothing)
		Catch ex As Exception
			DisplayError(ex, "Error in disabling console output")
		End Try

		'http://www.dreamincode.net/forums/topic/36785-redirect-console-output/
		'Redirect output & error streams to the Null writers
		Console.SetOut(System.IO.TextWriter.Null)
		Console.SetError(System.IO.TextWriter.Null)
		Console.SetIn(System.IO.TextReader.Null)
		Console.ForegroundColor = ConsoleColor.Red
		' Goes to the null writer set just above, so it stays hidden unless the redirection did
		' not take effect.
		Console.WriteLine("If you see this, console output has not been disabled")

		Info("Finished attempting to disable Console output")
	End Sub

#Region "Display Outputs in the Console"

	''' <summary>
	''' Does nothing outside dev mode; in dev mode it logs in red and then blocks on a message box.
	''' </summary>
	Public Shared Sub DisplayError(ex As Exception, Optional message As String = "")
		'Only display these errors if we are in dev mode
		If _inDevMode Then
			If message <> "" Then Debug.Danger(message)
			If ex IsNot Nothing Then
				Debug.Danger("Message: " + ex.Message)
				Debug.Danger("TargetSite: " + ex.TargetSite.Name)
				Debug.Danger("StackTrace: " + ex.StackTrace + Environment.NewLine)
				System.Windows.Forms.MessageBox.Show("Error!" + ex.ToString, "Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
			Else
				System.Windows.Forms.MessageBox.Show("Error with empty exception!", "Check Debug Window", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
			End If
		End If
	End Sub

	Public Shared Sub DisplayTimer(message As String, watchTimer As Stopwatch)
		Debug.Warning($"{message}: {GetFormattedStopWatchTime(watchTimer)}")
	End Sub

	Private Shared Function GetFormattedStopWatchTime(watch As Stopwatch) As String
		' Minutes are dropped, and the second field is Milliseconds divided by 10 as a Double,
		' which "00" rounds. For example, 1m 3.456s gives "03s 46ms".
		Return String.Format("{0:00}s {1:00}ms", watch.Elapsed.Seconds, (watch.Elapsed.Milliseconds / 10))
	End Function

#End Region
#Region "Line Writing Functions"

	''' <summary>
	''' Diagnostics.Debug.WriteLine is conditional on the DEBUG compile constant, so without it
	''' these helpers only change the color.
	''' </summary>
	Public Shared Sub Info(infoText As String)
		Console.ForegroundColor = ConsoleColor.DarkCyan
		Diagnostics.Debug.WriteLine(infoText)
	End Sub

	Public Shared Sub Warning(infoText As String)
		Console.ForegroundColor = ConsoleColor.Yellow
		Diagnostics.Debug.WriteLine(infoText)
	End Sub

	Public Shared Sub Success(infoText As String)
		Console.ForegroundColor = ConsoleColor.DarkGreen
		Diagnostics.Debug.WriteLine(infoText)
	End Sub

	Public Shared Sub Danger(infoText As String)
		Console.ForegroundColor = ConsoleColor.Red
		Diagnostics.Debug.WriteLine(infoText)
	End Sub

	'Basic writing functions
	Private Shared Sub Basic(message As String)
		Console.ForegroundColor = _defaultConsoleColor
		Diagnostics.Debug.WriteLine(message)
	End Sub

#End Region

	''' <summary>
	''' Joins the items' ToString values with ", ". For example, {1, "a", 2.5} gives "1, a, 2.5",
	''' and an empty array writes an empty line.
	''' </summary>
	Public Shared Sub DisplayArray(items As Object())
		Dim message As String = ""
		For x As Integer = 0 To items.Length - 1
			If x = items.Length - 1 Then
				message += items(x).ToString()
			Else
				message += items(x).ToString() + ", "
			End If
		Next
		WriteLine(message)
	End Sub

	Public Shared Sub Write(message As String)
		Console.ForegroundColor = _defaultConsoleColor
		Diagnostics.Debug.Write(message)
	End Sub

	Public Shared Sub WriteLine(message As String)
		Basic(message)
	End Sub

	''' <summary>
	''' Uses composite formatting; for example, ("{0} rows in {1}", 5, "Orders") gives "5 rows in
	''' Orders". The one-argument overload does not format, so braces pass through it unchanged.
	''' </summary>
	Public Shared Sub WriteLine(message As String, arg1 As Object)
		Basic(String.Format(message, arg1))
	End Sub

	Public Shared Sub WriteLine(message As String, arg1 As Object, arg2 As Object)
		Basic(String.Format(message, arg1, arg2))
	End Sub

	Public Shared Sub WriteLine(message As String, arg1 As Object, arg2 As Object, arg3 As Object)
		Basic(String.Format(message, arg1, arg2, arg3))
	End Sub
End Class
