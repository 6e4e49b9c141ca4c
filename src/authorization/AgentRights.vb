Namespace authorization
Public Partial Class AgentRights
    ''' <summary>
    ''' Shown calls store the reference and never read it.
    ''' </summary>
    Dim _pdo As Object  '730UserSettings.ppdo or pdo's property pdo As ppdo
    Dim _activeSelection As selection.ActiveSelection
    Dim _dsAgentOnGroup, _dsRights As DataSet
    Dim _agentOrgSite As String
    Dim _agentUUID As String
    Dim _enterpriseId As Integer
    ''' <summary>
    ''' ByRef has no effect beyond an ordinary reference copy here, since only the reference is
    ''' stored.
    ''' </summary>
    Public Sub setpdoRef(ByRef pdo_ref As Object)
        _pdo = pdo_ref
    End Sub
    Public Sub setEnterpriseId(ByVal ent_id As Integer)
        _enterpriseId = ent_id
    End Sub

    ''' <summary>
    ''' Typed as Object but stored in an ActiveSelection field, so passing any other type fails at
    ''' run time with a cast error.
    ''' </summary>
    Public Sub setActiveSelectionRef(ByRef active_selection As Object)
        _activeSelection = active_selection
    End Sub

    '   usage:  after pdo set, call this initialize method before using this class and after each selection.load.
    Public Sub initialize()
        _agentOrgSite = _activeSelection.agent.agent_org_site
        _agentUUID = _activeSelection.agent.agent_uuid
        createRightsDS()
    End Sub


    '   this function creates rights dataset
    '   the rights dataset is associated with listUserGroups table.
    '   it includes all group rights that agent is on. If agent is related to all objects under his org site,
    '   then the rights dataset will be available for all objects under the org_site, not need to call
    '   this function every time the object changed. If the agent is related to certain relate to the change 
    '   change object, it is necessary to update the rights dataset to the current change 
    '   call updateRights function to update the rights.
    Public Sub createRightsDS()
        ' An exception here is swallowed, which can leave _dsRights without a "rights" table or
        ' without rows.
        Try
            'create rights dataset based on def data. 
            _dsRights = GetGroupRightsDataset()
            ' The column and the rename must come before updateRights, because every later lookup
            ' goes through Tables("rights") and filters on site_code.
            _dsRights.Tables(0).Columns.Add("site_code")
            _dsRights.Tables(0).TableName = "rights"
            _dsRights.AcceptChanges()

            If _activeSelection.site.site_code IsNot Nothing Then
                Me.updateRights(_activeSelection.site.site_code)
            End If
        Catch ex As Exception


        End Try
    End Sub

    '   this function updates the rights dataset for the site: it reads the agent's group rows through the pdo,
    '   keeps those of this agent for the site, merges each group's rights definition, then sets the special rights.
    '   A group's definition is the user_right_def XML held by its user_group row.
    Public Sub updateRights(ByVal site_code As String)
        Try
            _dsAgentOnGroup = CType(_pdo.getTableDataList("agent_on_group"), DataSet)
            Dim groups_ds As DataSet = CType(_pdo.getTableDataList("user_group"), DataSet)
            For Each group_row As DataRow In _dsAgentOnGroup.Tables(0).Select("site_code='" & site_code & "'")
                If IsCorrectAgent(group_row("agent_org_site").ToString, group_row("agent_uuid").ToString) Then
                    For Each def_row As DataRow In groups_ds.Tables(0).Select("group_id='" & group_row("group_id").ToString & "'")
                        Dim def_ds As New DataSet
                        def_ds.ReadXml(New IO.StringReader(def_row("user_right_def").ToString))
                        SetupAndVerifyRights(def_ds, site_code)
                    Next
                End If
            Next
            setSpecialRights(site_code)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Matching is by uuid alone; an org site code can differ for the same agent.
    ''' </summary>
    Private Function IsCorrectAgent(ByVal agent_org_site As String, ByVal agent_uuid As String) As Boolean
        'IMPORTANT: IN 2.11 we have to make the pairing based on uuid of the org as we can't
        'trust org_site code since we could be dealing with working for different org or moving an org from one place to another
        ' org_site_code is for human reading.
        If agent_uuid = _activeSelection.agent.agent_uuid Then
            Return True

        End If
        '   if this is the right agent, then capture the rights actually agent has at org site
        Return False
    End Function

    '   This function sets up and verify rights
    Private Sub SetupAndVerifyRights(ByVal user_rights_dataset As DataSet, ByVal site_code As String)
        '   Setup new user_rright row with data from disk that is not actually read from user's rights.
        Dim row As DataRow
        Dim rights_table As DataTable = _dsRights.Tables.Item("rights")
        Dim dest_row() As DataRow
        Dim is_allowed As Integer
        Dim col_name As String


        ' With an empty table, every definition is copied as is and the merge below is skipped.
        If _dsRights.Tables(0).Rows.Count = 0 Then    'this is the first recpordm fill in with default rights
            PopulateRightsTable(_dsRights.Tables("rights"), user_rights_dataset.Tables("user_right_def"), site_code)
            Return
        End If

        '   build map of all possible default rights
        '   this checks for new rights that are not currently allocated in the user table.
        For Each def_row As DataRow In user_rights_dataset.Tables("user_right_def").Rows
            ' The definition values "true" and "1" become 1 and anything else becomes 0. Filters
            ' elsewhere test isAllowed='1', so stored values must stay in this 0/1 form.
            If def_row.Item("isAllowed") = "true" Or def_row.Item("isAllowed") = "1" Then is_allowed = 1 Else is_allowed = 0
            dest_row = rights_table.Select("right_id='" & def_row.Item("right_id") & "' AND site_code = '" & site_code & "'")
            'if the row exists in the user rights and isAllowed is false,
            'reset its value to the more permissive value in the new code base user_rights_dataset.
            If dest_row.Length > 0 Then
                'code defined as user_right_dataset
                If dest_row(0)("isAllowed") = "false" Or dest_row(0)("isAllowed") = "0" Then
                    dest_row(0)("isAllowed") = is_allowed   'change the value of rights from def
                    dest_row(0)("site_code") = site_code    'set the site
                End If

            Else
                '   new rights is not in current rights table, then add it, including all settings.
                row = rights_table.NewRow
                ' Only columns shared by both tables are copied. site_code is not in the
                ' definition table, so it is set afterwards.
                For j As Integer = 0 To rights_table.Columns.Count - 1
                    col_name = rights_table.Columns(j).ColumnName
                    If user_rights_dataset.Tables("user_right_def").Columns.Contains(col_name) Then
                        If col_name = "isAllowed" Then
                            row(col_name) = is_allowed
                        Else
                            row(col_name) = def_row.Item(col_name)
                        End If
                    End If

                Next

                row("site_code") = site_code
                rights_table.Rows.Add(row)
            End If


        Next
    End Sub

    ''' <summary>
    ''' Every definition row becomes one rights row for site_code, with isAllowed normalised to 1 or
    ''' 0, as in the merge.
    ''' </summary>
    Private Sub PopulateRightsTable(ByRef rights_table As DataTable, ByVal rights_def_table As DataTable, ByVal site_code As String)
        Dim Row As DataRow
        Dim col_name As String

        For i As Integer = 0 To rights_def_table.Rows.Count - 1
            Row = rights_table.NewRow
            For j As Integer = 0 To rights_table.Columns.Count - 1
                col_name = rights_table.Columns(j).ColumnName
                If rights_def_table.Columns.Contains(col_name) Then
                    If col_name = "isAllowed" Then
                        If rights_def_table.Rows(i)(col_name) = "true" Or rights_def_table.Rows(i)(col_name) = "1" Then
                            Row(col_name) = 1
                        Else
                            Row(col_name) = 0
                        End If
                    Else

                        Row(col_name) = rights_def_table.Rows(i)(col_name)
                    End If
                End If

            Next
            Row("site_code") = site_code
            rights_table.Rows.Add(Row)
        Next
    End Sub
    '   Since all rights will eventually become a physical table, these seemingly "special" rights can be set up 
    '   in the setup table and initialized for the default.
    Public Sub setSpecialRights(ByVal site_code As String) 'special right was implemented merely as a temporary solution. Later, a physical table must be available for right management.
        Try

            '   add Normal Viewing right
            '   if right 21 is on, then give normal view to all
            Dim right_table As DataTable = _dsRights.Tables("rights")
            ' Right 22 is forced on only when an allowed row for right 21 exists. When 21 is
            ' not allowed, 22 stays as it is.
            Dim dest_row() As DataRow = right_table.Select("right_id='21' and isAllowed='1'")
            Dim row As DataRow
            If dest_row.Length > 0 Then
                ' These searches ignore site_code, so a right 22 row for any site counts as
                ' present and is the one switched on.
                dest_row = right_table.Select("right_id='22'")
                If dest_row.Length = 0 Then
                    row = right_table.NewRow
                    row("right_id") = 22    'Normal Viewing right
                    row("name") = "Normal Viewing"
                    row("isAllowed") = 1
                    row("site_code") = site_code
                    right_table.Rows.Add(row)
                    dest_row = right_table.Select("right_id='22'")
                End If
                dest_row(0)("isAllowed") = 1
            End If
            '   if 10 is on then add asset to model is also on
            dest_row = right_table.Select("right_id='10' and isAllowed='1'")
            If dest_row.Length > 0 Then
                dest_row = right_table.Select("right_id='23'")
                If dest_row.Length = 0 Then
                    row = right_table.NewRow
                    row("right_id") = 23    'Add Asset To Model right
                    row("name") = "Add Asset To Model"
                    row("isAllowed") = 1
                    row("site_code") = site_code
                    right_table.Rows.Add(row)
                    dest_row = right_table.Select("right_id='23'")
                End If
                dest_row(0)("isAllowed") = 1

            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    '   this function checks right based on the assumption that users have been in the userGroups.
    '   if user is not in the group, then return false.
    Public Function checkRights(ByVal right_id As Integer, Optional ByVal site_code As String = "") As Boolean
        Dim is_allowed As Boolean = False
        Dim search_string As String
        Dim rows() As DataRow
        Dim node_right_site As String
        Dim multi_count As String = ""

        Try
            ' Stand-alone mode grants every right before any table lookup or site resolution.
            If _activeSelection.appMode = AppMode.StandAlone Then Return True

            node_right_site = site_code     'start out with the passed site code if any

            'Even though this seems wrong, historical decision is to have Site of a Re-Assigned Asset is based on where the asset is on disk.
            'with regard to segment association is follow the same rule. it has soemthing to do with the new Model A and B changes that a customer is not segmented.
            'this was working fine until the modification to make sure the Resegmentato routines makes the segment_site its actual physical site code. 
            'This work just fine until the model B situations came up and the asset is actually assigned to segments with  segment site being the model A segment 
            'In the file based we make all model B ( ureplicated assets point to the phyiscal site code of the asset. 
            If site_code = "" Then   'if passed value is empty, try to find it out
                If _activeSelection Is Nothing Then
                    Return False
                Else
                    If _activeSelection.isMultiSelectMode = True Then
                        multi_count = "-1"

                        If Not _activeSelection.UIMultiSelectionDataSet Is Nothing Then
                            If _activeSelection.UIMultiSelectionDataSet.Tables.Contains("item") Then
                                If _activeSelection.UIMultiSelectionDataSet.Tables("item").Rows.Count > 0 Then
                                    ' For multi-selection, only the first item's segment site is
                                    ' checked, and it stands for the whole selection.
                                    node_right_site = _activeSelection.UIMultiSelectionDataSet.Tables("item").Rows(0)("asset_segmentsite")
                                    multi_count = "1"
                                End If
                            End If

                        End If

                        'if the multilection is to be set to 0 then a message must have alerted the user of the same 
                        'in such cased return after errror alert.
                        If multi_count = "-1" Then
                            Return False
                        End If

                    Else
                        If _activeSelection.NodeType Is Nothing Then
                            node_right_site = _activeSelection.site.site_code
                        Else
                            Select Case _activeSelection.NodeType.ToLower
                                Case "asset"
                                    If _activeSelection.asset.asset_segmentsite IsNot Nothing Then
                                        node_right_site = _activeSelection.asset.asset_segmentsite
                                    Else
                                        node_right_site = _activeSelection.asset.asset_org_site
                                    End If


                                Case "segment"
                                    node_right_site = _activeSelection.segment.segment_site
                                'asset and segment cases have been taken care of

                                Case "site", "inactive_asset"
                                    node_right_site = _activeSelection.site.site_code
                                Case Else
                                    node_right_site = _activeSelection.site.site_code
                            End Select

                        End If


                    End If


                End If
            End If

            'Check to see if the person has acccess to change enterprise.  v2.13.70
            'This right is regarded as a special case since enterprise could have by siteid or by customer object could
            'be set to a different enterprise than the default.

            If node_right_site = "000003F0066FD34F" And right_id = 11 And enterpriseOverride.isIDAEnterpriseOverride(_enterpriseId) Then
                'scenario is standard serial number implementation
                'You only want to give the people that have the right access to be able to change enterprise
                'if enterprise is set for that customer to be the override enterprise.
                Return True
            End If


            search_string = "site_code='" & node_right_site & "' and right_id='" & right_id & "'"
            rows = _dsRights.Tables("rights").Select(search_string)   'if not found, it either means the user doesn't have the right
            ' A miss triggers one refresh for that site, then one retry. A second miss denies.
            If rows.Length = 0 Then   'or the user is auto assigned group but no rows in the agentToGroup table.
                updateRights(node_right_site)
                rows = _dsRights.Tables("rights").Select(search_string)
            End If
            ' Exactly one matching row with isAllowed equal to 1 grants the right. No rows, or
            ' duplicate rows for the same site and right, deny it.
            If rows.Length = 1 Then
                If rows(0).Item("isAllowed") = 1 Then
                    Debug.WriteLine(String.Format("The following right '{0}' has the value of: {1}", rows(0)(0), rows(0)("isAllowed")))
                    is_allowed = True
                End If


            End If


        Catch ex As Exception
            Debug.DisplayError(ex, "")
            is_allowed = False

        End Try
        Return is_allowed
    End Function
    '   This function is also designed to give Rights interface the group rights dataset that will be used by Adminstration.
    Public Shared Function GetGroupRightsDataset() As DataSet
        Dim ds As New DataSet("group_rights")
        Try
            ds.Tables.Add("user_right_def")

            ds.Tables("user_right_def").Columns.Add("right_id", GetType(String))
            ds.Tables("user_right_def").Columns.Add("name", GetType(String))
            ds.Tables("user_right_def").Columns.Add("isAllowed", GetType(String))
            For Each col As DataColumn In ds.Tables("user_right_def").Columns
                col.AllowDBNull = True

            Next

        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
        Return ds
    End Function
End Class
End Namespace
