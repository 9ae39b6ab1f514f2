''' <summary>
''' One result row of a bill, norm or custom item with its takeoff values. A Structure: the
''' loaders copy a library template, fill it and add the copy.
''' </summary>
Public Structure DataResluts
    Public fbid As Integer
    Public fb_name As String
    Public fb_orderid As Integer
    Public is_cs As Integer
    Public qd_no As String
    Public qd_na As String
    Public dw As String
    Public qd_orderid As Integer
    Public qdde_orderid As Integer
    Public de_orderid As Integer
    Public parent_no As String
    Public Parent_name As String
    Public countitem As String
    Public itemid As Integer
    Public Gj_id As Integer
    Public parent_id As Integer
    Public pro As String
    Public resultNo As Integer
    Public floorfrom As Integer
    Public floorto As Integer
    Public papername As String
    Public cptclass As String
    Public fno As String
    Public fid As Integer
    Public pfid As Integer
    Public Gj_name As String
    Public position As String
    Public formula As String
    Public result As Double
    Public ps_orderid As Integer
    Public value As String
    Public value_orderid As String
    Public remark As String
    Public TQD As String
End Structure

''' <summary>
''' One bill or norm line read straight from the result tables.
''' </summary>
Public Class DataResult
    Public id As Object
    Public tz_nr As String
    Public qd_no As String
    Public qd_name As String
    Public qd_dw As String
    Public prop As String
    Public formula As String
    Public result As String
    Public cptClass As String
    Public remark As String
    Public TQD As String
    Public de_no As String
    Public parentId As String
    Public fx_no As String
    Public is_cs As Integer
End Class

''' <summary>
''' One feature text of a bill code (sys_qd_xmtz2).
''' </summary>
Public Class Feature
    Public fx_no As String
    Public tz_nr As String
End Class

''' <summary>
''' A characteristic type of a component class and count item (Prj_TQD_CPTType).
''' </summary>
Public Class CptType
    Public type As String
    Public cptclass As String
    Public countitem As String
End Class

''' <summary>
''' A characteristic value for a floor range (prj_cpt_TQD).
''' </summary>
Public Class FloorValue
    Public type As String
    Public layerfrom As Integer
    Public layerto As Integer
    Public value As String
End Class
