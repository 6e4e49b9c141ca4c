' Exposes read-only properties and checks over a DataSet of key information that is passed into
' the constructor. Most properties read one named column from the first row of one named table, so
' they need that table to exist and hold at least one row. The service pack and special release
' versions return an empty string instead when their table is missing or empty. The lockout and
' app mode checks filter a table with DataTable.Select and report whether any row matched. The
' DataSet is kept by reference, so changes made to it after construction show up in later reads.
Imports System.Data

Public Class Licensing
    ''' <summary>
    ''' This is the only state; every member reads from it and none writes to it.
    ''' </summary>
    Private _keyInfoDS As DataSet

    Public Sub New(ByVal keyInfoDS As DataSet)
        _keyInfoDS = keyInfoDS
    End Sub
    Public ReadOnly Property EnterpriseID() As String
        Get
            Return _keyInfoDS.Tables("enterprise_info").Rows(0).Item("id")
        End Get
    End Property

    Public ReadOnly Property isValidation() As Boolean
        Get
            Return _keyInfoDS.Tables("app_use").Rows(0).Item("validation")
        End Get
    End Property

    Public ReadOnly Property AppMode() As belmemex.util.AppMode
        Get
            ' The stored value is converted to the AppMode enum on return. Only row 0 is read
            ' here, while AppModeIsAllowed searches every row of the same table.
            Return _keyInfoDS.Tables("appmode").Rows(0).Item("mode")
        End Get
    End Property

    Public ReadOnly Property AppModeName() As String
        Get
            Return _keyInfoDS.Tables("appmodename").Rows(0).Item("name")
        End Get
    End Property

    Public ReadOnly Property SerialNumber() As Integer
        Get
            Return _keyInfoDS.Tables("serial").Rows(0).Item("number")
        End Get
    End Property

    Public ReadOnly Property LicensedToName() As String
        Get
            Return _keyInfoDS.Tables("license_to").Rows(0).Item("name")
        End Get
    End Property

    Public ReadOnly Property ModelName() As String
        Get
            Return _keyInfoDS.Tables("model").Rows(0).Item("name")
        End Get
    End Property

    Public ReadOnly Property IsInternal() As Boolean
        Get
            ' Any value other than 0 counts as internal, so a stored 2 gives True.
            If _keyInfoDS.Tables("app_use").Rows(0).Item("internal") = 0 Then
                Return False
            Else : Return True
            End If
        End Get
    End Property

    Public ReadOnly Property Z8Number() As Integer
        Get
            Return _keyInfoDS.Tables("unit_id").Rows(0).Item("z8_number")
        End Get
    End Property

    Public ReadOnly Property ServicePackVersion() As String
        Get
            ' Both the table check and the row count check are needed before reading row 0;
            ' otherwise control falls through to the empty string.
            If _keyInfoDS.Tables.Contains("sp_info") Then
                With _keyInfoDS.Tables("sp_info")
                    If .Rows.Count > 0 Then
                        Return .Rows(0).Item("Version")
                    End If
                End With
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property SpecialReleaseVersion() As String
        Get
            If _keyInfoDS.Tables.Contains("sr_info") Then
                With _keyInfoDS.Tables("sr_info")
                    If .Rows.Count > 0 Then
                        Return .Rows(0).Item("Version")
                    End If
                End With
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property isMSeries() As Boolean
        Get
            ' When an "mce" table with a Modular column exists, its value wins and the emax test
            ' is never reached.
            If _keyInfoDS.Tables.Contains("mce") Then
                If _keyInfoDS.Tables("mce").Columns.Contains("Modular") Then
                    Return _keyInfoDS.Tables("mce").Rows(0).Item("Modular")
                End If
            End If
            If _keyInfoDS.Tables.Contains("emax") Then
                ' The emax rule is modular and not hybrid: Modular True with Hybrid False gives
                ' True, and Modular True with Hybrid True gives False. And does not short-circuit,
                ' so both properties are read.
                If Me.isModular And (Not Me.isHybrid) Then
                    Return True
                Else : Return False
                End If
            Else

            End If
        End Get
    End Property

    Public ReadOnly Property isModular() As Boolean
        Get
            If _keyInfoDS.Tables.Contains("emax") = True Then
                Return _keyInfoDS.Tables("emax").Rows(0).Item("Modular")
            Else

            End If
        End Get
    End Property

    Public ReadOnly Property isHybrid() As Boolean
        Get
            If _keyInfoDS.Tables.Contains("emax") = True Then
                ' Gives False when there is no emax table.
                Return _keyInfoDS.Tables("emax").Rows(0).Item("Hybrid")
            Else : Return False
            End If
        End Get
    End Property

    Public Function checkLockoutComponent(ByRef strComponentName As String) As Boolean
        Dim blnAns As Boolean = False
        Dim row As DataRow()
        If _keyInfoDS.Tables.Contains("lockout_ComponentName") = True Then
            ' Single quotes are doubled so the name stays inside the quoted filter literal, e.g.
            ' O'Neil becomes 'O''Neil'. The result is True on any match and False when the lockout
            ' table is absent.
            row = _keyInfoDS.Tables("lockout_ComponentName").Select("ComponentName = '" & Replace(strComponentName, "'", "''") & "'")
            If row.Length > 0 Then
                blnAns = True
            End If
        End If
        Return blnAns
    End Function

    Public Function checkLockoutAssetType(ByRef strBelmeMexAssetType As String) As Boolean
        Dim blnAns As Boolean = False
        Dim row As DataRow()
        If _keyInfoDS.Tables.Contains("lockout_asset_type") = True Then
            ' The value is inserted without quotes, so "5" gives the filter belmemex_as_type_id =
            ' 5, which is a numeric comparison.
            row = _keyInfoDS.Tables("lockout_asset_type").Select("belmemex_as_type_id = " & strBelmeMexAssetType)
            If row.Length > 0 Then
                blnAns = True
            End If
        End If
        Return blnAns
    End Function

    Public Function AppModeIsAllowed(ByVal appModeId As belmemex.util.AppMode) As Boolean
        ' CStr turns the enum into its numeric text, so a mode of 3 gives the filter mode = '3'.
        ' The appmode table must exist for this call.
        Dim row() As DataRow = _keyInfoDS.Tables("appmode").Select("mode = '" & CStr(appModeId) & "'")
        If row.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class
