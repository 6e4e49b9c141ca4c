' Keeps three timestamp strings (last up-sync, down-sync and clear) in the first row of the first
' table of an XML file. getSyncHistory copies them into ByRef strings. setSyncHistory loads or
' builds the DataSet, makes sure a row exists, overwrites only the arguments that are not "-", and
' writes the file back. "-" therefore means "unknown" when reading and "leave unchanged" when
' writing.
Option Explicit On
Imports System.IO

Public Class synchHistory
  ''' <summary>
  ''' Any read error is swallowed, so outputs not yet assigned stay "-". A stored blank is also
  ''' reported as "-".
  ''' </summary>
  Public Shared Sub getSyncHistory(xml_full_path As String, Optional ByRef return_last_upsync_time As String = "", Optional ByRef return_last_downsync_time As String = "", Optional ByRef return_last_clear_time As String = "")

    'sets the return variables to the default value "-"
    return_last_upsync_time = "-" : return_last_downsync_time = "-" : return_last_clear_time = "-"
    'checks if the history file exists
    If System.IO.File.Exists(xml_full_path) Then
      Dim syncHistory As New DataSet
      Try
        'placing the data into the dataset
        syncHistory.ReadXml(xml_full_path)
        'checking if the datset has rows
        If (syncHistory.Tables(0).Rows.Count > 0) Then
          With syncHistory.Tables(0).Rows(0)
            'if the valus is not a blank then it stores the value into the return variable 
            If .Item("last_upsync_time") <> "" Then return_last_upsync_time = CStr(.Item("last_upsync_time"))
            If .Item("last_downsync_time") <> "" Then return_last_downsync_time = CStr(.Item("last_downsync_time"))
            If .Item("last_clear_time") <> "" Then return_last_clear_time = CStr(.Item("last_clear_time"))
          End With
        End If
      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Returns False on any exception. The ByRef parameters are never modified.
  ''' </summary>
  Public Shared Function setSyncHistory(xml_full_path As String, Optional ByRef last_upsync_time As String = "-", Optional ByRef last_downsync_time As String = "-", Optional ByRef last_clear_time As String = "-") As Boolean

    Dim syncHistory As New DataSet
    Try
      'check if the file exists
      If System.IO.File.Exists(xml_full_path) Then
        syncHistory.ReadXml(xml_full_path)
      Else
        ' The new DataSet has the columns but no rows, so the next block adds the single row.
        syncHistory = createSyncDataSet()
      End If
      ' A new row starts with empty strings. For example, with no file, setSyncHistory(path, ,
      ' "12:00") stores "", "12:00", "", and a later getSyncHistory returns "-", "12:00", "-".
      If (syncHistory.Tables(0).Rows.Count = 0) Then
        Dim drNew As DataRow = syncHistory.Tables(0).NewRow
        drNew("last_upsync_time") = ""
        drNew("last_downsync_time") = ""
        drNew("last_clear_time") = ""
        syncHistory.Tables(0).Rows.Add(drNew)
        syncHistory.AcceptChanges()
      End If
      With syncHistory.Tables(0).Rows(0)
        If (last_upsync_time <> "-") Then .Item("last_upsync_time") = last_upsync_time
        If (last_downsync_time <> "-") Then .Item("last_downsync_time") = last_downsync_time
        If (last_clear_time <> "-") Then .Item("last_clear_time") = last_clear_time
      End With
      ' Writes data without a schema, so later reads infer the columns from the XML elements.
      syncHistory.WriteXml(xml_full_path)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Private Shared Function createSyncDataSet() As DataSet
    ' The DataSet and table names become the XML root and row element names.
    Dim dsTimes As New DataSet("synch_times")

    Dim dtTimes As New DataTable("datasync_times")
    dtTimes.Columns.Add("last_upsync_time")
    dtTimes.Columns.Add("last_downsync_time")
    dtTimes.Columns.Add("last_clear_time")

    dsTimes.Tables.Add(dtTimes)
    dsTimes.AcceptChanges()

    Return dsTimes
  End Function
End Class
