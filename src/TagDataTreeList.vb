''' <summary>
''' Carries the data for one tree item as public fields, with no behaviour of its own; callers set
''' and read the fields directly. itemtype records whether the item is a site (0), segment (1) or
''' asset (2), and starts as none (-1) until a caller assigns it. rowStatus starts at 1 and every
''' other field starts empty. Both a colour code string and an integer form are stored, plus item
''' and condition images for display.
''' </summary>
Public Class TagDataTreeList

    Enum itemTypes
        none = -1
        site
        segment
        asset
    End Enum

    Public segment_uuid As String
    Public segment_id As String
    Public segment_site As String
    Public segment_name As String
    Public sg_db_site As String
    Public sg_db_id As String
    Public sg_type_code As String
    Public asset_segmentsite As String
    Public asset_segment_uuid As String
    Public asset_org_site As String
    Public asset_UUID As String ' - Globally Unique identifier for All Database Records
    Public name As String
    Public belmemex_as_type_name As String
    Public belmemex_as_type_id As String
    Public lc_color_code As String
    Public Int_lc_color_code As Integer
    Public ItemImage As System.Drawing.Image
    Public belmemex_health_name As String
    Public lc_health_level_id As String
    Public as_db_site As String
    Public as_db_id As String
    Public as_type_code As String
    Public lc_aa_tmp_id As String
    Public lc_aa_local_as As String
    Public circuit As String
    Public lc_user_as_tag As String
    Public itemtype As itemTypes = itemTypes.none
    Public site_id As String
    Public site_code As String
    Public site_name As String
    Public conditionImage As System.Drawing.Image
    Public ordering_seq As String
    Public rowStatus As Integer = 1
    Public criticality As String
    Public asset_available As Boolean
End Class
