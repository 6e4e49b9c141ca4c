''' <summary>
''' Data in the tag property for each treenode in the ztMasterXmlViewForm class.
''' </summary>
Public Class NodeTagData
    ''' <summary>
    ''' Wildcard value "*". It is a Const, so it is read through the class name and is not stored
    ''' per node.
    ''' </summary>
    Public Const ANY = "*"

    ''' <summary>
    ''' Read-only view of the value that siteCode sets. There is no separate storage, so changing
    ''' siteCode changes this too.
    ''' </summary>
    Public ReadOnly Property asset_org_site() As String
        Get
            Return siteCodeVal
        End Get
    End Property

    ''' <summary>
    ''' asset_id, segment_id and Id all read the single IdVal field. A node carries one identifier
    ''' whichever name the caller uses, and only Id can set it.
    ''' </summary>
    Public ReadOnly Property asset_id() As String
        Get
            Return IdVal
        End Get
    End Property
    Public ReadOnly Property segment_id() As String
        Get
            Return IdVal
        End Get
    End Property

    Public lc_model_id As String
    ''' <summary>
    ''' Compares this node's Id with either a string or a number. A String argument is compared as
    ''' text, so with Id "42", Equals("42") is True and Equals("042") is False. Any other argument
    ''' goes through CInt and a mixed Integer-to-String comparison, so Equals(42) is also True. A
    ''' NodeTagData argument is not compared by its Id.
    ''' </summary>
    Public Overloads Overrides Function Equals(ByVal o As Object) As Boolean
        If TypeOf o Is String Then
            Return (CType(Me.IdVal, String) = CType(o, String))
        Else
            Try
                Dim id As String
                id = CType(Me.IdVal, String)
                ' If CInt or the mixed comparison throws, the empty Catch swallows the exception
                ' and control falls through to Return False.
                Return (CInt(o) = id)
            Catch ex As Exception
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Builds a new instance by assigning each member from this one. Any member added to the class
    ''' must also be added here, or clones will silently come back with its default.
    ''' </summary>
    Public Function Clone() As NodeTagData
        Dim NewTagData As New NodeTagData
        NewTagData.loaded = loaded
        NewTagData.siteCode = siteCode
        NewTagData.name = name
        NewTagData.Id = Id
        NewTagData.lc_color_code = lc_color_code
        NewTagData.belmemex_health_name = belmemex_health_name
        ' Writes the new instance's private backing field directly, which has the same effect as
        ' setting lc_health_level_ID.
        NewTagData.lc_health_levelIDVal = lc_health_level_ID
        NewTagData.as_db_id = as_db_id
        NewTagData.as_db_site = as_db_site
        NewTagData.as_type_code = as_type_code
        NewTagData.lc_aa_tmp_id = lc_aa_tmp_id
        NewTagData.lc_aa_local_as = lc_aa_local_as
        NewTagData.Populated = Populated
        NewTagData.nodeType = nodeType
        NewTagData.Placeholder = Placeholder
        NewTagData.deletePending = deletePending
        NewTagData.currentSite = currentSite
        NewTagData.XMLNodeID = XMLNodeID
        NewTagData.lc_model_id = lc_model_id
        NewTagData.isDeleted = isDeleted
        NewTagData.errorAsset = errorAsset
        Return NewTagData
    End Function
    Property Placeholder As Boolean
        Get
            Return placeholderval
        End Get
        Set(value As Boolean)
            placeholderval = value
        End Set
    End Property

    ''' <summary>
    ''' Declared As String but initialised with the Boolean False, so it starts as the text "False".
    ''' Code testing it must expect text, not a Boolean.
    ''' </summary>
    Public loaded As String = False
    Dim nodeTypeVal As String
    Public isDeleted As Boolean = False
    Public errorAsset As Boolean = False
    Public currentSite As String

    Private siteCodeVal As String
    Private nameVal As String
    Private IdVal As String

    Private lc_color_codeVal As String
    Private belmemex_health_nameVal As String
    Private lc_health_levelIDVal As String
    Private as_db_siteVal As String
    Private as_db_idVal As String

    Private as_type_codeVal As String
    Private lc_aa_tmp_idVal As String
    Private lc_aa_local_asVal As String

    ''' <summary>
    ''' Each As Object property below stores into a String field. An assigned value is converted to
    ''' its string form on Set, and Get returns that String or Nothing.
    ''' </summary>
    Public Property lc_aa_local_as() As Object
        Get
            Return lc_aa_local_asVal
        End Get
        Set(ByVal Value As Object)
            lc_aa_local_asVal = Value
        End Set
    End Property
    Public Property lc_aa_tmp_id() As Object
        Get
            Return lc_aa_tmp_idVal
        End Get
        Set(ByVal Value As Object)
            lc_aa_tmp_idVal = Value
        End Set
    End Property
    Public Property as_type_code() As Object
        Get
            Return as_type_codeVal
        End Get
        Set(ByVal Value As Object)
            as_type_codeVal = Value
        End Set
    End Property

    Public Property as_db_id() As Object
        Get
            Return as_db_idVal
        End Get
        Set(ByVal Value As Object)
            as_db_idVal = Value
        End Set
    End Property

    Public Property as_db_site() As Object
        Get
            Return as_db_siteVal
        End Get
        Set(ByVal Value As Object)
            as_db_siteVal = Value
        End Set
    End Property
    Public Property lc_health_level_ID() As Object
        Get
            Return lc_health_levelIDVal
        End Get
        Set(ByVal Value As Object)
            lc_health_levelIDVal = Value
        End Set
    End Property
    Public Property belmemex_health_name() As Object
        Get
            Return belmemex_health_nameVal
        End Get
        Set(ByVal Value As Object)
            belmemex_health_nameVal = Value
        End Set
    End Property
    Public Property lc_color_code() As Object
        Get
            Return lc_color_codeVal
        End Get
        Set(ByVal Value As Object)
            lc_color_codeVal = Value
        End Set
    End Property
    Public Property nodeType() As String
        Get
            Return nodeTypeVal
        End Get
        Set(ByVal Value As String)
            nodeTypeVal = Value
        End Set
    End Property
    Public Property siteCode() As String
        Get
            Return siteCodeVal
        End Get
        Set(ByVal Value As String)
            siteCodeVal = Value
        End Set
    End Property
    Public Property name() As String
        Get
            Return nameVal
        End Get
        Set(ByVal Value As String)
            nameVal = Value
        End Set
    End Property
    Public Property Id() As String
        Get
            Return IdVal
        End Get
        Set(ByVal Value As String)
            IdVal = Value
        End Set
    End Property
    Dim XmlNodeIDVal As String
    Public Property XMLNodeID() As String
        Get
            Return XmlNodeIDVal
        End Get
        Set(value As String)
            XmlNodeIDVal = value
        End Set
    End Property
    ''' <summary>
    ''' Backing flags for Populated and Placeholder. Both start False because they are Booleans.
    ''' </summary>
    Dim PopulatedVal As Boolean
    Dim placeholderval As Boolean
    Public Property Populated() As Boolean
        Get
            Return PopulatedVal
        End Get
        Set(ByVal Value As Boolean)
            PopulatedVal = Value
        End Set
    End Property
    ''' <summary>
    ''' Another name for the public deletePending field; both read and write the same storage. Clone
    ''' therefore carries it over through deletePending.
    ''' </summary>
    Property delete() As Boolean
        Get
            Return deletePending
        End Get
        Set(ByVal Value As Boolean)
            deletePending = Value
        End Set
    End Property
    Public deletePending As Boolean
End Class
