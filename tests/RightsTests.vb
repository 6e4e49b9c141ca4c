Imports belmemex.util.authorization
Imports belmemex.util.selection

' The rights set for a site, built through the caller's pdo, and the rights check.
Public Class RightsTests

    ' The caller's data-access object: serves its tables as DataSets, the way the library reads them.
    Public Class CallerPdo
        ''' <summary>
        ''' Tables are keyed by table name. A name never stored throws KeyNotFoundException from the
        ''' dictionary indexer.
        ''' </summary>
        Public Tables As New Dictionary(Of String, DataTable)
        ''' <summary>
        ''' The fields and where arguments are ignored, so every read returns the whole table,
        ''' unfiltered.
        ''' </summary>
        Public Function getTableDataList(ByVal table_name As String, Optional ByVal fields As String = "", Optional ByVal where As String = "") As DataSet
            Dim ds As New DataSet
            ' A copy is added because a DataTable can belong to only one DataSet. Adding the
            ' stored table itself would throw ArgumentException on the second read of the same
            ' name.
            ds.Tables.Add(Tables(table_name).Copy())
            Return ds
        End Function
    End Class

    ''' <summary>
    ''' Starts from the library's empty rights DataSet and adds one user_right_def row per array,
    ''' filled column by column (id, name, allowed). It returns the XML text that the user_group
    ''' table stores per group.
    ''' </summary>
    Private Shared Function RightsDefXml(ParamArray rights()() As String) As String
        Dim ds As DataSet = AgentRights.GetGroupRightsDataset()
        For Each r In rights
            ds.Tables("user_right_def").Rows.Add(r)
        Next
        Return ds.GetXml()
    End Function

    ''' <summary>
    ''' Agent A1 at site S1 belongs to group G1, which carries the given rights. OTHER belongs to G2
    ''' at S2, and G2 grants right 5. The selection and the pdo are both wired into the AgentRights
    ''' before initialize runs.
    ''' </summary>
    Private Shared Function NewRights(ByVal mode As AppMode, ParamArray rights()() As String) As AgentRights
        Dim pdo As New CallerPdo
        Dim onGroup As New DataTable("agent_on_group")
        onGroup.Columns.Add("agent_uuid") : onGroup.Columns.Add("agent_org_site") : onGroup.Columns.Add("group_id") : onGroup.Columns.Add("site_code")
        onGroup.Rows.Add("A1", "ORG", "G1", "S1")
        ' This row belongs to another agent, so only A1's membership should feed its rights; the
        ' S2 assertions check that.
        onGroup.Rows.Add("OTHER", "ORG", "G2", "S2")
        pdo.Tables("agent_on_group") = onGroup
        Dim groups As New DataTable("user_group")
        groups.Columns.Add("group_id") : groups.Columns.Add("user_right_def")
        groups.Rows.Add("G1", RightsDefXml(rights))
        ' The group receives right 5 allowed, so a right leaking from another agent's group would
        ' show up as checkRights(5, "S2") being true.
        groups.Rows.Add("G2", RightsDefXml(New String() {"5", "Edit", "true"}))
        pdo.Tables("user_group") = groups

        Dim sel As New ActiveSelection
        sel.appMode = mode
        sel.agent.agent_uuid = "A1"
        sel.agent.agent_org_site = "ORG"
        sel.site.site_code = "S1"
        sel.agentrights.setpdoRef(pdo)
        sel.agentrights.setActiveSelectionRef(sel)
        sel.agentrights.initialize()
        Return sel.agentrights
    End Function

    <Fact>
    Public Sub GroupRightIsGrantedForItsSiteOnly()
        ' Allowed flags appear here as "true"/"false" and in the other tests as "1"/"0"; both
        ' spellings are exercised.
        Dim rights As AgentRights = NewRights(AppMode.NetworkDesktop, {"5", "Edit", "true"}, {"6", "Delete", "false"})
        Assert.True(rights.checkRights(5, "S1"))
        Assert.False(rights.checkRights(6, "S1"))
        ' S2 is another agent's group: this agent gets nothing there.
        Assert.False(rights.checkRights(5, "S2"))
    End Sub

    <Fact>
    Public Sub MissingRightIsRefusedAfterOneRetryAndStandAloneGrants()
        ' Right 7 is defined in no group. In NetworkDesktop mode it is refused. In StandAlone mode
        ' it is granted even when no rights are given at all.
        Assert.False(NewRights(AppMode.NetworkDesktop, {"5", "Edit", "1"}).checkRights(7, "S1"))
        Assert.True(NewRights(AppMode.StandAlone).checkRights(7, "S1"))
    End Sub

    <Fact>
    Public Sub SpecialRightsFollowRightsTwentyOneAndTen()
        ' Without right 21, normal viewing (22) is not given; right 10 brings right 23.
        Dim rights As AgentRights = NewRights(AppMode.NetworkDesktop, {"10", "Add Asset", "1"})
        ' Right 22 is absent and right 21 is not granted, so 22 is expected false.
        Assert.False(rights.checkRights(22, "S1"))
        Assert.True(rights.checkRights(23, "S1"))
        ' With right 21 allowed, 22 is switched on; without right 10, no 23.
        rights = NewRights(AppMode.NetworkDesktop, {"21", "View All", "1"}, {"22", "Normal Viewing", "0"})
        ' Right 22 is stored as "0" here, yet it is expected true because right 21 is present and
        ' allowed.
        Assert.True(rights.checkRights(22, "S1"))
        Assert.False(rights.checkRights(23, "S1"))
    End Sub

End Class
