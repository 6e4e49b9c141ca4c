Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Environment
Imports System.Xml
Imports Microsoft.SqlServer.Management.Smo
Imports belmemex.util.SQLSMO_Interface
Imports System.Math
Imports FarPoint.Win

Partial Public Class clsDBUpdate


	Public Sub referenceUpdateRoutine(ByVal active_db_struct_version As Integer,
								ByVal active_db_update As Integer,
								ByVal current_db_version As Integer,
								ByVal current_update_version As Integer,
								ByRef current_version_holder() As String,
								ByRef log_string As String,
								ByRef changes_made As Boolean,
								ByRef status_label As Label,
								ByRef detail_status_label As Label, Optional ByRef current_update_label As Label = Nothing, Optional ByVal current_insert_version As String = "")

		Dim stream As New IO.MemoryStream
		Dim updateds As New DataSet

		''''Check if there are no Updates.
		If (active_db_update > current_update_version) Then
			If current_update_label IsNot Nothing Then
				current_update_label.ForeColor = _updateColor
				Application.DoEvents()
			End If

			General.getEncodedXMLFile(_updateFilePath, stream)

			Try
				Dim xmlDoc As XmlDocument
				Dim xmlTextReader As XmlTextReader
				Dim xmlNode As XmlNode

				xmlDoc = New XmlDocument()
				xmlTextReader = New XmlTextReader(stream)
				xmlTextReader.XmlResolver = Nothing
				xmlDoc.Load(xmlTextReader)

				xmlNode = xmlDoc.ChildNodes(1)

				''''Set the ds of updates.

				Dim update_index As Integer = 1 'Dealing with Updates (1 update is the minimum denomination; a structure version builds off of updates.)
				Dim update_count As Integer = 0

				Dim update_node As XmlNode

				Dim struct As String()
				Dim update_struct_number As Integer
				Dim update_number As Integer

				If xmlNode.HasChildNodes() Then

					For i As Integer = 0 To xmlNode.ChildNodes.Count - 1 '' update nodes
						update_node = xmlNode.ChildNodes.Item(i)
						' Each update node name is expected to have at least three dot-separated
						' parts, e.g. "x.1005.12" gives structure 1005 and update 12; a
						' non-numeric part fails the implicit Integer conversion and ends the
						' routine through the Catch.
						struct = update_node.Name.Split(".")
						update_struct_number = struct(1)
						update_number = struct(2)


						'''makes sure the current update in the file matches this version of the database structure.
						If update_struct_number <= active_db_struct_version And update_number <= active_db_update And update_number > current_update_version Then
							If update_count = 0 Then
								' Set once from the initial gap and used only for the status text,
								' e.g. active 15 and current 12 give "of 3".
								update_count = active_db_update - current_update_version
							End If

							If Me.IsNetworkMode Or IsUtilityMode Then
								If current_update_label IsNot Nothing Then
									current_update_label.Text = current_update_version.ToString("000")
									Application.DoEvents()
								End If
							End If

							status_label.Text = "Running update routine " & update_index & " of " & update_count
							Application.DoEvents()

							log_string += "Running PRE Update Special Case - " & update_number & NewLine
							' A failed pre special case aborts the run before this update's data
							' is touched; updates already applied stay applied, and changes_made
							' stays True.
							If Not runSpecialUpdateCases(Me._specialCasePreUpdateFilePath, update_number.ToString, detail_status_label, log_string, False, "") Then
								Throw New Exception("Could not complete special update")
							End If
							log_string += "END PRE Update Special Case - " & update_number & NewLine

							'''append the xml to the val file xml to create a full dataset with all this update's updates in the one dataset
							Dim temp_xml_string As String = xmlDoc.FirstChild.OuterXml & update_node.OuterXml
							Dim xmlReader As XmlReader
							Dim xml_stream_reader As StringReader
							''''make the string into a readable xml stream

							xml_stream_reader = New StringReader(temp_xml_string)
							xmlReader = XmlReader.Create(xml_stream_reader)

							''''make new dataset
							updateds = New DataSet

							updateds.ReadXml(xmlReader)

							''Catch any schema changes: Setup for schema transformation testing
							Dim table_count As Integer = updateds.Tables.Count

							' Columns must carry their current names before UpdateDatatable runs,
							' because the update data was written against an older structure.
							tranformDatasetToCurrentStructure(current_db_version, updateds)
							'''RUN THE VAL THROUGH based on table
							log_string += "Running Update - " & update_number & NewLine

							Dim j As Integer
							For j = 0 To table_count - 1
								' Leaving here skips the remaining tables and the post special
								' case, so this update is left partly applied; its number is not
								' recorded in current_version_holder.
								If (Me.IsNetworkMode Or Me.IsUtilityMode) AndAlso checkIfParentWantsToStopProcess() Then
									' -this little piece of code was not working for stopping
									' -an import: when user cancels the validation portion
									' -of the import, the thread is still running. We end
									' -up in a sequence where the local RunningProcess flag
									' does not indicate we want to exit
									_runningProcess = False
									Exit Sub
								End If
								''
								''FOR EACH TABLE
								log_string += " - Update table - " & j + 1 & " of " & table_count & " : " & updateds.Tables(j).TableName & NewLine

								detail_status_label.Text = " - Updating table - " & j + 1 & " of " & table_count
								Application.DoEvents()
								''run the table through
								UpdateDatatable(updateds.Tables(j), detail_status_label, "")

							Next

							''''STEP 4 POST Update Special Cases
							log_string += "Running POST Update Special Case - " & update_number & NewLine

							If Not runSpecialUpdateCases(Me._specialCasePostUpdateFilePath, update_number.ToString, detail_status_label, log_string, False, "") Then
								Throw New Exception("Could not complete special update")
							End If

							log_string += "END POST Update Special Case - " & update_number & NewLine

							changes_made = True
							' The caller's array gets the last applied update as three digits,
							' e.g. 7 becomes "007".
							current_version_holder(1) = update_number.ToString("000")
							current_update_version = update_number.ToString
							update_index += 1
						End If

						' Checked after every node, including skipped ones, so a stop request is
						' seen even when no update matches.
						If (Me.IsNetworkMode Or Me.IsUtilityMode) AndAlso checkIfParentWantsToStopProcess() Then
							' -this little piece of code was not working for stopping
							' -an import: when user cancels the validation portion
							' -of the import, the thread is still running. We end
							' -up in a sequence where the local RunningProcess flag
							' does not indicate we want to exit
							_runningProcess = False
							Exit Sub
						End If

					Next
					''''End update count
					''''Set back the update number label after every update.
					If current_update_label IsNot Nothing Then
						current_update_label.Text = current_update_version.ToString("000")
						Application.DoEvents()
					End If


				End If


			Catch ex As Exception
				log_string += "ERROR UPDATE- " + ex.Message + NewLine
				Throw ex
			Finally
				' Runs on every exit path, including the Exit Sub stops, so the label colour is
				' always restored.
				If current_update_label IsNot Nothing Then
					current_update_label.ForeColor = _regularColor
					Application.DoEvents()
				End If
			End Try
		End If

	End Sub

	''' <summary>
	''' Returns 1 when the stored structure already matches, -1 on a FieldTesterNetwork mismatch or
	''' any error, 0 when the stored structure is newer, otherwise the result of updateDBStructure.
	''' </summary>
	Public Function checkDBStructure(ByRef db_info_dataset As DataSet,
							ByVal application_mode As AppMode,
							ByVal active_db_version As String,
							ByRef changes_made_to_db_info As Boolean,
							ByRef update_to_1004 As Boolean,
							Optional ByRef status_label As Label = Nothing,
							Optional ByRef current_structure_label As Label = Nothing,
							Optional ByRef current_update_label As Label = Nothing,
							Optional ByRef current_insert_label As Label = Nothing) As Integer
		Dim result As Integer = 0
		''''Informix Conversion: If we want to keep backwards compatibility, make a version of the 
		''''CHANGES_MADE_TO_DB_INFO method given it is the only method using informix-style access.
		Dim db_exists As Boolean
		Dim current_version_array As String() 'string version of the version number
		Dim current_db_version As Integer 'Dealing with Structure
		Dim active_db_struct_version As Integer 'Dealing with Structure

		Dim localSRV As New SQLSMO_Interface
		Try
			changes_made_to_db_info = False

			If db_info_dataset Is Nothing Then
				db_exists = False
			Else
				db_exists = True
			End If

			' db_version holds structure, update and insert numbers separated by dots, e.g.
			' "1005.012.003".
			current_version_array = (db_info_dataset.Tables(0).Rows(0)("db_version").ToString()).Split(".")
			''Set the versions' values
			current_db_version = current_version_array(0)
			active_db_struct_version = active_db_version.Split(".")(0)

			If Not current_structure_label Is Nothing Then
				current_structure_label.Text = current_db_version
				Application.DoEvents()
			End If

			If Not current_update_label Is Nothing Then
				current_update_label.Text = (db_info_dataset.Tables(0).Rows(0)("db_version").ToString()).Split(".")(1)
				Application.DoEvents()
			End If

			If Not current_insert_label Is Nothing Then
				current_insert_label.Text = (db_info_dataset.Tables(0).Rows(0)("db_version").ToString()).Split(".")(2)
				Application.DoEvents()
			End If


			If db_exists Then
				'''is there a version conflict?
				If current_db_version = active_db_struct_version Then
					result = 1
					' Exit Try skips the structure update and returns 1.
					Exit Try
				End If

				If Me.IsMCEGoldMode Or Me.IsUtilityMode Then
					If application_mode = AppMode.FieldTesterNetwork Then
						If Not current_db_version = active_db_struct_version Then

							'''Prompt the user: the attached database doesn't match this version of mcegold, mcegold will close....
							MessageBox.Show(MultiLang.TranslateFormat("The attached Field Tester Database does not match this version of MCEGold.{0}MCEGold will now close.", NewLine), MultiLang.Translate("Database Mismatch"), MessageBoxButtons.OK, MessageBoxIcon.Information)
							result = -1

							Exit Try
						End If
					End If
				End If 'ends whether the app is MCEGold
			End If


			''''CASE 1: Need to update structure
			If current_db_version < active_db_struct_version Then
				Dim checkmaine_required_edit As Boolean

				localSRV.initialize(Me._connectToken, False, "-1")

				Dim database_name As String = Me._connectToken.Database

				Dim lc_status As String = ""
				'''if checkmain comes back true, then lc_status = the data type of the column

				checkmaine_required_edit = localSRV.check_db_type(database_name, "asset", "lc_location", lc_status)

				If checkmaine_required_edit Then
					' The varchar(512) change is made only when the column type is reported as
					' "NULL".
					If lc_status = "NULL" Then
						localSRV.modify_db(database_name, 0, "asset", "lc_location", "varchar", 512, True, "-1")
					End If
				End If

				checkmaine_required_edit = localSRV.check_db_type(database_name, "spa_alarm_reg", "lc_alert_db_site", lc_status)

				If checkmaine_required_edit Then
					' The CHAR(16) change is made unless the type is already reported as "char".
					If lc_status <> "char" Then
						localSRV.modify_db(database_name, 1, "spa_alarm_reg", "lc_alert_db_site", "CHAR", 16, True, "-1")
					End If
				End If

				'''set local server here
				If Me.IsMCEGoldMode Or IsUtilityMode Then
					' Only these modes keep the server object after the routine.
					Me._localSRV = localSRV
				End If

				'''For every update missed, there is an update
				result = updateDBStructure(localSRV, application_mode, db_info_dataset,
									changes_made_to_db_info, update_to_1004, active_db_version, status_label, current_structure_label)
				localSRV.closeConnection()
			End If

		Catch checkdb_ex As Exception
			If Me.IsMCEGoldMode Or IsUtilityMode Then
				Debug.DisplayError(checkdb_ex, "")
			End If

			result = -1

			' closeConnection does nothing when the connection was never opened or is closed.
			localSRV.closeConnection()

		End Try

		Return result
	End Function

	'' transform, given a dataset/table with a certain version structure
	'''Check for structure changes based on structure version
	'''returns: false if no structure changes (NOTE: this only checks structure not schema of the table).
	'''         true if structure changes were handled.
	'''
	'''OVERVIEW
	'''table level updates are to be provided in a given order handle a original to a version X table dataset
	'''where X is the structure version after original, and less than the current structure number.
	'''
	''' EX1: current structure number at 1006, the dataset is of structure 1004. Table updates are
	'''required for 1005 and 1006. (we do not handle partial table level updates in the upgrade process-
	'''ie, a table that exists in a version greater than other tables in the structure, are expected to
	'''have all required updates in the 1004 version (1504-1005 update))
	''' 
	''' SYNTAX: <Table_name>_structure#
	'''          <column>
	'''          <new_column_name>
	''' 
	''' Column renaming MUST be done before any other table level updates (provide column order for
	''' insert updates, modify any columns required by incoming data, etc.). Renaming a table.field
	''' must be done before version number -1 to name it for the next version (as updates are provided
	''' by table.field_name, the name must match the updated dataset.)
	''' In cases where a table is being renamed, that change must be the first in the order of 
	''' updates for that version- all table-related updates will be under the newly named table
	''' (and all previous version numbers)
	'''
	Public Sub tranformDatasetToCurrentStructure(ByVal structure_version As Integer, ByRef original_dataset As DataSet)

		' Without a definition file no columns are renamed.
		If IO.File.Exists(Me._transformDefFilePath) Then
			Dim structure_transform_dataset As New DataSet
			Dim transform_dataset As New DataSet
			Dim transform_dataset_xmlstream As New MemoryStream()

			Dim current_transform_tablename As String
			' Definition tables are suffixed with structure versions starting at 1003; a
			' structure_version below 1003 gives no iterations.
			Dim current_version_number As Integer = 1003


			Dim tableFoundAndfixed As Boolean = False
			Try
				''grab all the xml stuff
				transform_dataset = General.getEncodedXMLFileWithUnknownEncoding(Me._transformDefFilePath)

				' Renames go to a copy, so an exception leaves the caller's dataset unchanged.
				structure_transform_dataset = original_dataset.Copy

				'''where to start the search for version tables, version table name structure derived from first structure version
				For version_search As Integer = current_version_number To structure_version
					For Each original_table As DataTable In structure_transform_dataset.Tables
						current_transform_tablename = original_table.TableName + "_" + version_search.ToString

						If transform_dataset.Tables.Contains(current_transform_tablename) Then
							'''compare the version tables with the dataset
							''tables exist with names like the dataset
							For Each defTableRow As DataRow In transform_dataset.Tables(current_transform_tablename).Rows
								' A definition row for a column absent from the table is skipped.
								If original_table.Columns.Contains(defTableRow("column_name")) Then
									original_table.Columns(defTableRow("column_name")).ColumnName = defTableRow("new_column_name")
									original_table.AcceptChanges()
									tableFoundAndfixed = True
								Else
									'''does nothing-> no change to be made with this table
								End If
							Next
						Else
							''table name does not match up with the base dataset
							''no transform update, meaning that the base dataset table does not have table.colum.version control updates
							'''does nothing-> no change to be made with this table
						End If

					Next

				Next
				'''If a table renaming update were to exist-< the existing talbe name would be used for subsequent updates

				If tableFoundAndfixed Then
					''''return the dataset
					'''ONLY if an update was found
					original_dataset = New DataSet
					' The caller's dataset is replaced only when at least one column was renamed.
					original_dataset = structure_transform_dataset.Copy
				End If

			Catch ex As Exception
				' Errors are not rethrown; the update then proceeds with the names unchanged.
				If Me.IsMCEGoldMode Or Me.IsUtilityMode Then
					Debug.DisplayError(ex, "")
				End If

			End Try
		End If

	End Sub

End Class
