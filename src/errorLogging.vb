Imports System.Data

''' <summary>
''' Writes SOAP call timings and exception details to log files for the current day, in a log folder
''' beside the UI folder.
''' </summary>
Public Class errorLogging

   ''' <summary>
   ''' Create a log sequence record for Soap calls tracking
   ''' </summary>
   ''' <param name="interfaceName"></param>
   ''' <param name="callStartTime"></param>
   ''' <param name="callEndTime"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function createLogSequence(ByVal interfaceName As String, ByVal callStartTime As String, ByVal callEndTime As String, ByVal decompressTime As String) As Boolean

      ' Stays False if the log file cannot be created; otherwise it takes the result of
      ' logTracking.
      Dim retVal As Boolean = False
      Dim logFileName As String
      Dim logDestinationFolder As String

      ' Create symbols folder if needed (log folder)
      logDestinationFolder = System.IO.Directory.GetParent(Application.StartupPath).ToString
      ' The ToLower makes the bin test case-insensitive. For a startup path C:\App\Client\bin the
      ' folder goes up to C:\App and becomes C:\App\UI\bin\log. For C:\App\Client it becomes
      ' C:\App\UI\log.
      If Application.StartupPath.ToLower.EndsWith("bin") Then
         logDestinationFolder = System.IO.Directory.GetParent(logDestinationFolder).ToString
         logDestinationFolder = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & _
            "UI" & System.IO.Path.DirectorySeparatorChar & "bin"
      Else
         logDestinationFolder = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & "UI"
      End If
      logDestinationFolder = System.IO.Path.Combine(logDestinationFolder, "log")
      ' A failure here is ignored; it surfaces below as a file-creation failure, which shows a
      ' message box and returns False.
      Try
         System.IO.Directory.CreateDirectory(logDestinationFolder)
      Catch
      End Try

      ' False leaves out the _ERROR_ marker, so timing records go to files separate from exception
      ' records.
      logFileName = errorLogging.createLogFileName(logDestinationFolder, False)
      If Not System.IO.File.Exists(logFileName) Then
         'Create the log file if it does not exit
         Try
            Dim fs As System.IO.StreamWriter
            ' The new file is empty, so the ReadXml in logTracking throws on it and a fresh schema
            ' is built.
            fs = System.IO.File.CreateText(logFileName)
            fs.Close()
         Catch ex As Exception
            MessageBox.Show(MultiLang.Translate("Could not create file - ") & logFileName & Environment.NewLine & "EX - " & ex.Message, MultiLang.Translate("createLogSequence"), MessageBoxButtons.OK)
            Return retVal
         End Try
      End If

      ' Create Sequention Log only if file does exists
      If System.IO.File.Exists(logFileName) Then
         retVal = errorLogging.logTracking(interfaceName, callStartTime, callEndTime, logFileName, decompressTime)
      End If

      Return retVal

   End Function

   ''' <summary>
   ''' Reads the whole existing XML log, appends one row and rewrites the file; returns False if a
   ''' time does not parse or the file work throws.
   ''' </summary>
   Private Shared Function logTracking(ByVal interfaceName As String, ByVal callStartTime As String, ByVal callEndTime As String, ByVal logFile As String, ByVal decompressTime As String) As Boolean

      Dim retVal As Boolean = True
      Dim traceInfoDS As DataSet = New DataSet
      Dim soapCallRow As DataRow
      ' Times must match this pattern exactly, e.g. 14:05:09:1234 with a colon before four
      ' fractional digits; any other form throws before the file is touched.
      Dim format As String = "HH:mm:ss:ffff"

      Try

         Dim startDateTime As Date = Date.ParseExact(callStartTime, format, Globalization.CultureInfo.InvariantCulture)
         Dim endDateTime As Date = Date.ParseExact(callEndTime, format, Globalization.CultureInfo.InvariantCulture)


         Try
            ' An empty file, or one that is not valid DataSet XML, is replaced by a new Soap_Calls
            ' schema instead of being appended to.
            traceInfoDS.ReadXml(logFile)
         Catch ex As Exception
            traceInfoDS = Nothing
         End Try

         If traceInfoDS Is Nothing Then
            traceInfoDS = errorLogging.createTrackingLogDS()
         End If

         ' The first table must hold the five named columns; a file with another layout makes the
         ' Item assignments throw, so the method returns False.
         soapCallRow = traceInfoDS.Tables(0).NewRow
         soapCallRow.Item("Interface") = interfaceName

         soapCallRow.Item("start_time") = callStartTime
         soapCallRow.Item("end_time") = callEndTime
         ' Both times are parsed onto the same day, so start 10:00:00:0000 and end 10:00:01:5000
         ' store 00:00:01.5000000, and a call that spans midnight gives a negative span.
         soapCallRow.Item("time_difference") = (endDateTime - startDateTime).ToString
         soapCallRow.Item("decompress_time") = decompressTime

         traceInfoDS.Tables(0).Rows.Add(soapCallRow)

         traceInfoDS.AcceptChanges()
         ' WriteXml overwrites the file with every row read so far plus the new one.
         traceInfoDS.WriteXml(logFile)

      Catch ex As Exception
         retVal = False
      End Try

      Return retVal

   End Function

   ''' <summary>
   ''' All five columns use the default string type, and their names match the ones logTracking
   ''' fills.
   ''' </summary>
   Private Shared Function createTrackingLogDS() As DataSet

      Dim traceInfoDS As DataSet = New DataSet("WEB_Tracking")
      Dim soapCalls As DataTable = New DataTable("Soap_Calls")
      Dim col0 As DataColumn = New DataColumn("Interface")
      Dim col1 As DataColumn = New DataColumn("start_time")
      Dim col2 As DataColumn = New DataColumn("end_time")
      Dim col3 As DataColumn = New DataColumn("time_difference")
      Dim col4 As DataColumn = New DataColumn("decompress_time")
      soapCalls.Columns.Add(col0)
      soapCalls.Columns.Add(col1)
      soapCalls.Columns.Add(col2)
      soapCalls.Columns.Add(col3)
      soapCalls.Columns.Add(col4)

      traceInfoDS.Tables.Add(soapCalls)
      traceInfoDS.AcceptChanges()
      Return traceInfoDS

   End Function


   ''' <summary>
   ''' Create the Error Log Sequence if needed for errors
   ''' </summary>
   ''' <param name="errorSource"></param>
   ''' <param name="ex"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function createLogSequence(ByVal errorSource As String, ByRef ex As System.Exception) As Boolean

      ' Stays False if the error log file cannot be created; otherwise it takes the result of
      ' logException.
      Dim retVal As Boolean = False
      Dim logFileName As String
      Dim logDestinationFolder As String

      ' Create symbols folder if needed (log folder)
      logDestinationFolder = System.IO.Directory.GetParent(Application.StartupPath).ToString
      If Application.StartupPath.ToLower.EndsWith("bin") Then
         logDestinationFolder = System.IO.Directory.GetParent(logDestinationFolder).ToString
         logDestinationFolder = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & _
            "UI" & System.IO.Path.DirectorySeparatorChar & "bin"
      Else
         logDestinationFolder = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & "UI"
      End If
      logDestinationFolder = System.IO.Path.Combine(logDestinationFolder, "log")
      Try
         System.IO.Directory.CreateDirectory(logDestinationFolder)
      Catch
      End Try

      ' True adds _ERROR_ to the name, keeping exception records apart from SOAP timing files.
      logFileName = errorLogging.createLogFileName(logDestinationFolder, True)
      If Not System.IO.File.Exists(logFileName) Then
         'Create the log file if it does not exit
         Try
            ' File.Create returns an open stream; closing it at once frees the file for the
            ' appending StreamWriter.
            System.IO.File.Create(logFileName).Close()
         Catch ex2 As Exception
            MessageBox.Show(MultiLang.Translate("Could not create file - ") & logFileName & Environment.NewLine & "EX - " & ex2.Message, MultiLang.Translate("createLogSequence"), MessageBoxButtons.OK)
            Return retVal
         End Try
      End If

      ' Create Sequention Log only if file does exists
      If System.IO.File.Exists(logFileName) Then
         retVal = errorLogging.logException(errorSource, ex, logFileName)
      End If

      Return retVal
   End Function

   ''' <summary>
   ''' Counts a suffix up from zero until it finds a file for today that is missing or under 200000
   ''' bytes. If yyyy_MM_dd_ERROR_.log is already 250000 bytes, the next name tried is
   ''' yyyy_MM_dd_(1)_ERROR_.log. The loop ends as soon as one name does not exist.
   ''' </summary>
   Private Shared Function createLogFileName(ByVal logDestinationFolder As String, Optional ByVal isError As Boolean = True) As String

      Dim retVal As String
      Dim fi As IO.FileInfo
      Dim isLogFileSelected As Boolean = False
      Dim log_maxSize As Integer = 200000
      Dim i As Integer = 0

      Do
         If i > 0 Then
            retVal = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & Today.Year & "_" & Today.Month.ToString("00") & _
               "_" & Today.Day.ToString("00") & "_" & "(" & i & ")"
         Else
            retVal = logDestinationFolder & System.IO.Path.DirectorySeparatorChar & Today.Year & "_" & Today.Month.ToString("00") & _
               "_" & Today.Day.ToString("00")
         End If

         If isError Then
            retVal &= "_ERROR_"
         End If

         retVal &= ".log"

         fi = New System.IO.FileInfo(retVal)
         If fi.Exists Then
            If fi.Length < log_maxSize Then
               isLogFileSelected = True
            End If
         Else
            isLogFileSelected = True
         End If

         i += 1
      Loop Until isLogFileSelected

      Return retVal

   End Function

   Private Shared Function createErrorLogDS(ByVal source As String, ByRef ex As Exception) As DataSet

      ' Spaces in the source become underscores in the root name, e.g. Order Save gives
      ' Order_Save_Error as the root element in GetXml.
      Dim errorDS As DataSet = New DataSet(source.Replace(" ", "_") & "_Error")
      Dim errorTable As DataTable = New DataTable("Error")
      Dim errorRow As DataRow
      Dim col As DataColumn

      col = New DataColumn("Date")
      errorTable.Columns.Add(col)

      col = New DataColumn("Message")
      errorTable.Columns.Add(col)

      col = New DataColumn("InnerException")
      errorTable.Columns.Add(col)

      col = New DataColumn("Trace")
      errorTable.Columns.Add(col)

      errorRow = errorTable.NewRow
      ' The time is stored in UTC, whatever the machine's time zone.
      errorRow.Item("Date") = Now.ToUniversalTime
      errorRow.Item("Message") = ex.Message
      If ex.InnerException IsNot Nothing Then
         errorRow.Item("InnerException") = ex.InnerException
      Else
         ' An empty string rather than DBNull keeps the InnerException element in the XML output;
         ' DBNull values are left out.
         errorRow.Item("InnerException") = ""
      End If
      If ex.StackTrace IsNot Nothing Then
         errorRow.Item("Trace") = ex.StackTrace
      Else
         ' Same as above for Trace: an empty string keeps the element in the XML output.
         errorRow.Item("Trace") = ""
      End If


      errorTable.Rows.Add(errorRow)
      errorDS.Tables.Add(errorTable)
      errorDS.AcceptChanges()

      Return errorDS

   End Function

   ''' <summary>
   ''' Each call appends (True = append mode) one separate XML fragment, so the error file is a
   ''' series of root elements and not one document; any exception returns False.
   ''' </summary>
   Private Shared Function logException(ByVal source As String, ByRef ex As Exception, ByVal logFile As String) As Boolean

      Dim retVal As Boolean = True

      Try
         Dim SW As System.IO.StreamWriter = New System.IO.StreamWriter(logFile, True)
         Dim ds As DataSet
         ds = createErrorLogDS(source, ex)
         If SW IsNot Nothing Then
            SW.WriteLine(ds.GetXml)
            SW.Close()
            retVal = True
         End If
      Catch ex2 As Exception
         retVal = False
      End Try

      Return retVal

   End Function

End Class
