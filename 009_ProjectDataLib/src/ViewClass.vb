''' <summary>
''' Base of the result views: the row list, the floor and component class filters, and the
''' walk over the sorted rows by division and by bill line.
''' </summary>
Public Class ViewClass
    Public list As ArrayList
    ''' <summary>
    ''' Component classes whose entries may be merged into one line; each view fills its own.
    ''' </summary>
    Public GridCptClass As New Collection

    ''' <summary>
    ''' True when no floors are chosen in DataOutput.floorCol (keyed by floor number) or the row's
    ''' first floor is one of them.
    ''' </summary>
    Public Function IsInFloor(ByVal data As DataResluts) As Boolean
        If DataOutput.floorCol.Count = 0 Then Return True
        Return DataOutput.floorCol.Contains(CStr(data.floorfrom))
    End Function

    ''' <summary>
    ''' True when no component classes are chosen in DataOutput.gjNameCol or the row's class is one
    ''' of them.
    ''' </summary>
    Public Function IsInCptClass(ByVal data As DataResluts) As Boolean
        If DataOutput.gjNameCol.Count = 0 Then Return True
        Return data.cptclass IsNot Nothing AndAlso DataOutput.gjNameCol.Contains(data.cptclass)
    End Function

    ''' <summary>
    ''' The component item's name (pub_cpt_item), shown in brackets in merged formulas.
    ''' </summary>
    Public Function GetGirdMS(ByVal Gj_id As Integer) As String
        Dim ds As DataSet = Nothing
        g_db.SqlParameters.Clear()
        g_db.SqlParameters.Add(Gj_id)
        If g_db.QueryInterfacePara("select name from pub_cpt_item where id=?", ds, "查询构件不成功！") = False Then Return ""
        If ds.Tables(0).Rows.Count = 0 OrElse IsDBNull(ds.Tables(0).Rows(0)(0)) Then Return ""
        Return CStr(ds.Tables(0).Rows(0)(0))
    End Function

    ''' <summary>
    ''' From index on, puts the run of rows of one division (same fb_orderid and fbid) in group and
    ''' moves index past it. False once index is past the end.
    ''' </summary>
    Public Function GetFBFZ(ByVal list As ArrayList, ByRef index As Integer, ByRef group As ArrayList) As Boolean
        If list Is Nothing OrElse index >= list.Count Then Return False
        Dim first As DataResluts = list(index)
        group = New ArrayList
        Do While index < list.Count
            Dim data As DataResluts = list(index)
            If data.fb_orderid <> first.fb_orderid OrElse data.fbid <> first.fbid Then Exit Do
            group.Add(data)
            index += 1
        Loop
        Return True
    End Function

    ''' <summary>
    ''' From index on, puts the run of rows of one bill line (same qd_orderid and value_orderid: the
    ''' bill's rows, then its norms' rows) in qdGroup and moves index past it. False once index is
    ''' past the end.
    ''' </summary>
    Public Function GetqdFZ(ByVal group As ArrayList, ByRef index As Integer, ByRef qdGroup As ArrayList) As Boolean
        If group Is Nothing OrElse index >= group.Count Then Return False
        Dim first As DataResluts = group(index)
        qdGroup = New ArrayList
        Do While index < group.Count
            Dim data As DataResluts = group(index)
            If data.qd_orderid <> first.qd_orderid OrElse Trim(data.value_orderid) <> Trim(first.value_orderid) Then Exit Do
            qdGroup.Add(data)
            index += 1
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Orders one bill line in place: bill rows first, then each norm in library order. Rows that
    ''' tie keep their order.
    ''' </summary>
    Public Sub QDOrderArraylist(ByVal qdGroup As ArrayList)
        For i As Integer = 1 To qdGroup.Count - 1
            Dim data As DataResluts = qdGroup(i)
            Dim j As Integer = i - 1
            Do While j >= 0
                Dim prev As DataResluts = qdGroup(j)
                If prev.qdde_orderid < data.qdde_orderid OrElse (prev.qdde_orderid = data.qdde_orderid AndAlso prev.de_orderid <= data.de_orderid) Then Exit Do
                qdGroup(j + 1) = prev
                j -= 1
            Loop
            qdGroup(j + 1) = data
        Next
    End Sub
End Class

''' <summary>
''' View of the custom (自定义) quantities with the manual entries, for the physical quantity
''' detail sheet. Each result collection goes in with its manual collection as FbQdView takes
''' them.
''' </summary>
Public Class zdyView
    Inherits ViewClass
    Private resultCols(3) As Collection
    Private sgCols(3) As Collection
    Public Sub init(ByRef list As ArrayList, ByVal qdResultCol As Collection, ByVal deResultCol As Collection, ByVal csqdResultCol As Collection, ByVal csdeResultCol As Collection, ByVal sgQdkResultcol As Collection, ByVal sgDekResultCol As Collection, ByVal sgCsqdResultcol As Collection, ByVal sgCsdeResultCol As Collection)
        Me.list = list
        resultCols = {qdResultCol, deResultCol, csqdResultCol, csdeResultCol}
        sgCols = {sgQdkResultcol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultCol}
    End Sub
    Public Sub DataInsert(ByVal nebn As Boolean, ByVal ZeroBn As Boolean, ByVal floorbn As Boolean, ByVal iscombine As Boolean)
        list.Clear()
        For i As Integer = 0 To 3
            Dim part As New ArrayList
            Dim view As New FbQdView
            view.init(part, If(resultCols(i), New Collection), If(sgCols(i), New Collection))
            view.DataInsert(nebn, ZeroBn, floorbn, iscombine)
            list.AddRange(part)
        Next
    End Sub
    Public Sub AddZDYTree(ByVal Grouplist As ArrayList, ByVal tzbn As Boolean, Isbmcp As Boolean, ByRef orderList As ArrayList)
        Dim view As New FbQdView
        view.AddZDYGCLTree(Grouplist, tzbn, Isbmcp, orderList)
    End Sub
End Class

''' <summary>
''' Puts beam entries that may merge next to each other: by qd_no, value, floorfrom, Gj_name,
''' remark, TQD and pfid, then position and fid.
''' </summary>
Public Class GridReverserClass
    Implements IComparer
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim data1 As DataResluts = x
        Dim data2 As DataResluts = y
        Dim c As Integer = String.CompareOrdinal(data1.qd_no, data2.qd_no)
        If c = 0 Then c = String.CompareOrdinal(data1.value, data2.value)
        If c = 0 Then c = data1.floorfrom.CompareTo(data2.floorfrom)
        If c = 0 Then c = String.CompareOrdinal(data1.Gj_name, data2.Gj_name)
        If c = 0 Then c = String.CompareOrdinal(data1.remark, data2.remark)
        If c = 0 Then c = String.CompareOrdinal(data1.TQD, data2.TQD)
        If c = 0 Then c = data1.pfid.CompareTo(data2.pfid)
        If c = 0 Then c = String.CompareOrdinal(data1.position, data2.position)
        If c = 0 Then c = data1.fid.CompareTo(data2.fid)
        Return c
    End Function
End Class
