' Builds quantity result collections for an estimate through g_db. It joins the bill and norm
' libraries, calculation item details, per-component calculation rows and manually entered
' formulas. GetDataResluts and GetZDYDataResluts are the entry points. Each first loads
' supplementary results and the characteristic lookup, then fills class-level collections: library
' records first, then item records keyed by detail id. The result builders read those collections
' and copy fields into DataResluts records placed in caller-supplied collections, and ClearCol
' empties the shared collections at the end. The loaders must run in a fixed order, because each
' stage looks up what the stage before it stored.
Imports System.Data.OleDb
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Public Class GetDataClass
    ''' <summary>
    ''' CptType records keyed by the class text immediately followed by the countitem text, with no
    ''' separator. The result builders test a row's cptclass &amp; countitem against it to decide
    ''' whether the row goes through QdTQD or DETQD.
    ''' </summary>
    Dim countitemcol As New Collection
    ''' <summary>
    ''' Filled by SetShCol with one inner Collection of FloorValue records per type, stored under
    ''' the type as key.
    ''' </summary>
    Dim floorValueCol As New Collection
    ''' <summary>
    ''' 公殊清单
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetShCol()
        ' Both lookups are rebuilt from scratch on every call; clearing first matters because the
        ' keyed Add calls below throw on a key already present.
        countitemcol.Clear()
        floorValueCol.Clear()
        Dim dataset As DataSet = Nothing
        ' Rows are distinct over type, class and countitem, but the key below uses only class and
        ' countitem. Two types for the same pair would therefore make Add throw on the second one.
        Dim sql As String = "select  distinct type,class,countitem from Prj_TQD_CPTType "
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算结果表的清单号不成功！") = False Then
            ' If the first query fails, the method stops before the second query, so both lookups
            ' stay empty after the clear above.
            Return
        End If
        If dataset Is Nothing Then Exit Sub
        For i = 0 To dataset.Tables(0).Rows.Count - 1
            Dim result As New CptType()
            result.countitem = dataset.Tables(0).Rows(i).Item("countitem")
            result.cptclass = dataset.Tables(0).Rows(i).Item("class")
            result.type = dataset.Tables(0).Rows(i).Item("type")
            ' Example: class "Beam" with countitem "A1" is stored under "BeamA1"; GetResult builds
            ' the same concatenation from a result's cptclass and countitem.
            countitemcol.Add(result, CStr(dataset.Tables(0).Rows(i).Item("class")) & CStr(dataset.Tables(0).Rows(i).Item("countitem")))
        Next

        ' Ordered by type and then layerfrom, so rows of one type arrive together and each inner
        ' collection holds that type's floor bands in ascending layerfrom order.
        sql = "select * from prj_cpt_TQD order by type,layerfrom"
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算结果表的清单号不成功！") = False Then
            Return
        End If
        If dataset Is Nothing Then Exit Sub
        For i = 0 To dataset.Tables(0).Rows.Count - 1
            Dim result As New FloorValue
            result.type = dataset.Tables(0).Rows(i).Item("type")
            result.layerfrom = dataset.Tables(0).Rows(i).Item("layerfrom")
            result.layerto = dataset.Tables(0).Rows(i).Item("layerto")
            result.value = dataset.Tables(0).Rows(i).Item("value")
            ' Groups by type: the first row of a type creates its inner collection under the type
            ' key, and later rows append to it. Example: rows (T1, 1..3), (T1, 4..9), (T2, 1..9)
            ' give T1 with two bands and T2 with one.
            If floorValueCol.Contains(dataset.Tables(0).Rows(i).Item("type")) Then
                CType(floorValueCol.Item(CStr(dataset.Tables(0).Rows(i).Item("type"))), Collection).Add(result)
            Else
                Dim resultcol As New Collection
                resultcol.Add(result)
                floorValueCol.Add(resultcol, dataset.Tables(0).Rows(i).Item("type"))
            End If
        Next
        If Not dataset Is Nothing Then
            dataset.Dispose()
            dataset = Nothing
        End If
    End Sub
    '获取结果表
    Public Sub GetDataResluts(ByVal mode As Integer, ByRef qdkResultcol As Collection, ByRef DekResultCol As Collection, ByRef csqdResultcol As Collection, ByRef csdeResultcol As Collection, ByRef sgQdkResultcol As Collection, ByRef sgDekResultCol As Collection, ByRef sgCsqdResultcol As Collection, ByRef sgCsdeResultcol As Collection)
        ' mode 0 builds bill, norm, measure bill and measure norm results plus manual entries; any
        ' other mode builds only norm and measure results, linking detail rows straight to the
        ' norm library. The caller's ByRef collections must already exist, because the builders
        ' call Contains and Add on them rather than replacing them.
        Dim resultcol2 As New Collection
        ' Supplementary rows from ins_compute_result2, keyed "fid-detailid"; the result builders
        ' add their formula and result onto matching calculation rows.
        GetResult2(True, resultcol2)
        ' countitemcol is read by both modes, while addfloorcol from the next call is read only by
        ' GetResult in mode 0.
        SetShCol()
        GetAddFloor(addfloorcol)
        If mode = 0 Then
            ' The libraries must be loaded before any item loader, because item rows are kept only
            ' when their bill or norm number is found here.
            GetPub_qdk()
            Getpub_dek()
            ' GetQdItem must precede GetDEItem, since a norm item is kept only when its parent
            ' detail id is already in qdkItemcol; the same holds for GetCSQdItem and GetCSDEItem.
            GetQdItem()
            GetDEItem()
            GetCSQdItem()
            GetCSDEItem()
            GetResult(resultcol2, qdkResultcol, DekResultCol, csqdResultcol, csdeResultcol)
            ' Manual entries are appended after the computed rows and without keys.
            GetSgResult(sgQdkResultcol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultcol)
        Else
            GetPub_qdk()
            Getpub_dek()
            DeGetDeItem()
            DeGetCsItem()
            ' In this mode measure norms come from DeGetCsItem through CsItemcol, not from the
            ' measure bill path.
            DeGetResult(resultcol2, DekResultCol, csdeResultcol)
            DeGetSgResult(sgDekResultCol, sgCsdeResultcol)
        End If
        ' ClearCol empties the libraries and the item collections; countitemcol and floorValueCol
        ' keep their contents until the next SetShCol clears them.
        ClearCol()
    End Sub
    ''' <summary>
    ''' Add-floor notes keyed "parent_id,fid", replaced on each GetAddFloor call; GetResult appends
    ''' a note to remarks that do not already carry the label.
    ''' </summary>
    Dim addfloorcol As New Collection
    Private Sub GetAddFloor(ByRef addCol As Collection)
        ' The ByRef argument receives a new Collection, so the field is replaced rather than
        ' cleared; if the query fails it stays empty.
        addCol = New Collection
        Dim addFloorName As String = "增加层数："
        Dim sql As String = "select remark,fid from ins_compute_result_naviswork where remark like  '%增加层数%'"
        ' The join takes parent_id from the detail row the calculation row belongs to, so the key
        ' names that detail's parent rather than the detail itself.
        sql = "select b.parent_id ,a.fid,a.remark from ins_compute_result_naviswork a,pub_cpt_item_detail b where a.remark like  '%增加层数%' and a.pid=b.id"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For i = 0 To dataset.Tables(0).Rows.Count - 1
            Dim remark As String = dataset.Tables(0).Rows(i).Item("remark")
            Dim fid As Integer = dataset.Tables(0).Rows(i).Item("fid")
            Dim parent_id As String = dataset.Tables(0).Rows(i).Item("parent_id")
            ' Detail rows without a parent (empty or "0") are skipped, so notes are kept only for
            ' rows that sit under a parent item.
            If parent_id = "" OrElse parent_id = "0" Then
                Continue For
            End If
            Dim strkey As String = parent_id.ToString & "," & fid.ToString
            ' The first note read for a parent_id and fid pair wins; later rows with the same pair
            ' are ignored. Example: parent 15 and fid 7 give key "15,7".
            If addCol.Contains(strkey) Then
                Continue For
            End If
            If remark Is Nothing OrElse remark.Length = 0 Then
                Continue For
            End If
            ' Half-width colons become full-width so the label, which ends in a full-width colon,
            ' matches either way of writing it.
            remark = remark.Replace(":", "：")
            ' Takes the label plus up to two characters after it. The label is 5 characters, so at most 7 in
            ' all. Example: "墙增加层数:12层" becomes "墙增加层数：12层" and yields "增加层数：12". The query only
            ' requires the bare words. A remark without the label and colon is skipped, and when
            ' fewer than two characters follow, only those are taken.
            Dim labelIndex As Integer = remark.IndexOf(addFloorName)
            If labelIndex < 0 Then
                Continue For
            End If
            Dim value As String = remark.Substring(labelIndex, Math.Min(addFloorName.Length + 2, remark.Length - labelIndex))
            addCol.Add(value, strkey)
        Next
    End Sub
    ''' <summary>
    ''' Loads every library bill joined to its division (pub_fb) into qdkcol keyed by bill number.
    ''' GetQdItem, GetCSQdItem and the manual-entry builders look bills up here, so this must run
    ''' first.
    ''' </summary>
    Private Sub GetPub_qdk()
        qdkcol.Clear()
        Dim sql As String = "select b.id,b.name,b.orderid,a.is_cs,a.qd_no,a.qd_na,a.dw,a.orderid from pub_qdk a,pub_fb b where a.pid=b.id "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            Dim result As New DataResluts
            ' Columns are read by position: 0 to 2 are the division id, name and order, 3 is
            ' is_cs, and 4 to 7 are the bill number, name, unit and order. The select list order
            ' must match these reads.
            result.fbid = row(0)
            result.fb_name = row(1)
            result.fb_orderid = row(2)
            result.is_cs = row(3)
            result.qd_no = row(4)
            result.qd_na = row(5)
            result.dw = row(6)
            result.qd_orderid = row(7)
            ' qdde_orderid 1 marks bill records; Getpub_dek sets 2 for norms and GetzdyQddeItem
            ' sets 0.
            result.qdde_orderid = 1
            ' A bill is its own parent: parent_no and Parent_name repeat its own number and name,
            ' the fields in which norm records carry their owning bill.
            result.parent_no = result.qd_no
            result.Parent_name = result.qd_na
            result.countitem = ""
            ' A bill number listed twice keeps the first row read, because the empty Then branch
            ' skips the Add.
            If qdkcol.Contains(result.qd_no) Then
            Else
                qdkcol.Add(result, result.qd_no)
            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub

    ''' <summary>
    ''' Loads each norm joined to its owning bill and division into dekcol. Must run before any norm
    ''' item loader or manual-entry builder, all of which look norms up by bill number and norm
    ''' number.
    ''' </summary>
    Private Sub Getpub_dek()
        dekcol.Clear()
        Dim sql As String = " select c.id,c.name,c.orderid,b.qd_no ,b.orderid, a.de_no,a.de_na,a.de_dw,a.orderid ,b.is_cs ,b.qd_na from pub_dek a ,pub_qdk b ,pub_fb c where a.fx_no=b.qd_no and b.pid=c.id "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            Dim result As New DataResluts
            result.fbid = row(0)
            result.fb_name = row(1)
            result.fb_orderid = row(2)
            ' The positional reads put the owning bill's number in parent_no and the norm's own
            ' number in qd_no, so in these records qd_no holds the norm number.
            result.parent_no = row(3)
            result.qd_orderid = row(4)
            result.qd_no = row(5)
            result.qd_na = row(6)
            result.dw = row(7)
            result.de_orderid = row(8)
            result.is_cs = row(9)
            ' Parent_name takes the owning bill's name (b.qd_na), while the norm's own name sits
            ' in qd_na.
            result.Parent_name = row(10)
            result.qdde_orderid = 2
            result.countitem = ""
            ' The key is the owning bill number, a comma, then the norm number, so one norm under
            ' two bills gives two entries. For a repeated pair the first one read is kept.
            Dim key As String = result.parent_no & "," & result.qd_no
            If Not dekcol.Contains(key) Then
                dekcol.Add(result, key)
            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub

    ''' <summary>
    ''' Bill library keyed by bill number, filled by GetPub_qdk.
    ''' </summary>
    Dim qdkcol As New Collection  '清单库
    ''' <summary>
    ''' Norm library keyed "bill number,norm number", filled by Getpub_dek.
    ''' </summary>
    Dim dekcol As New Collection '定额清单
    ''' <summary>
    ''' Non-measure bill items keyed by detail id, filled by GetQdItem and read by GetDEItem and
    ''' GetResult.
    ''' </summary>
    Dim qdkItemcol As New Collection
    ''' <summary>
    ''' Norm items keyed by detail id, filled by GetDEItem in mode 0 and by DeGetDeItem in the other
    ''' mode.
    ''' </summary>
    Dim dekItemcol As New Collection
    ''' <summary>
    ''' Measure bill items (is_cs = 1) keyed by detail id, filled by GetCSQdItem.
    ''' </summary>
    Dim CsqdkItemcol As New Collection
    ''' <summary>
    ''' Norm items under measure bills, keyed by detail id, filled by GetCSDEItem.
    ''' </summary>
    Dim CSdekItemcol As New Collection
    ''' <summary>
    ''' Measure items for the non-zero mode, keyed by detail id, filled by DeGetCsItem.
    ''' </summary>
    Dim CsItemcol As New Collection
    '获取项目[清单]
    Public Sub GetQdItem()
        ' Pairs each non-measure bill detail row with its library record from qdkcol and drops
        ' rows whose bill number is absent there. The first row per detail id is kept.
        qdkItemcol.Clear()
        Dim sql As String = "select id,a.pid,parent_id,a.qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail a, pub_qdk b  where b.is_cs<>1 and a.property='清单' and a.qd_no=b.qd_no  "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If

        For Each row As DataRow In dataset.Tables(0).Rows
            If qdkcol.Contains(row("qd_no")) Then
                ' The Collection indexer takes qd_no as a key here because the column holds text.
                Dim reasult As DataResluts = qdkcol(row("qd_no"))
                reasult.itemid = row(0)
                reasult.Gj_id = row(1)
                ' itemid and parent_id are both the detail id, making the bill its own parent.
                ' GetDEItem matches norm details whose parent_id equals this value, and GetResult
                ' builds bill result keys from it.
                reasult.parent_id = reasult.itemid
                reasult.parent_no = reasult.qd_no
                reasult.pro = "清单"
                ' countitem comes from the detail row, not the library, and together with cptclass
                ' selects the countitemcol entry in GetResult.
                reasult.countitem = row("countitem")
                If Not qdkItemcol.Contains(reasult.itemid) Then
                    qdkItemcol.Add(reasult, reasult.itemid)
                End If
            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub

    '获取项目[定额]
    Public Sub GetDEItem()
        ' Keeps a norm detail only when its parent_id is a bill item already in qdkItemcol and the
        ' pair (that bill's number, the detail's qd_no) exists in dekcol.
        dekItemcol.Clear()
        Dim sql As String = "select id,a.pid,parent_id,a.qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail a,pub_qdk b,pub_dek c where b.is_cs<>1 and  a.property='定额' and a.qd_no=c.de_no and c.fx_no=b.qd_no"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If qdkItemcol.Contains(row("parent_id")) Then
                ' CStr matters because the Collection indexer treats a numeric argument as a
                ' position, not a key.
                Dim qdResult As DataResluts = qdkItemcol(CStr(row("parent_id")))
                ' Example: bill detail 15 with number "010101001" and a norm detail with parent_id
                ' 15 and qd_no "1-1" give the dekcol key "010101001,1-1".
                If dekcol.Contains(qdResult.qd_no + "," + row("qd_no")) Then
                    Dim reasult As DataResluts = dekcol(qdResult.qd_no + "," + row("qd_no"))
                    reasult.itemid = row("id")
                    ' itemid becomes the norm's detail id while parent_id keeps the bill's detail
                    ' id, which GetResult uses to find the owning bill's result.
                    reasult.parent_id = row("parent_id")
                    reasult.countitem = row("countitem")
                    reasult.pro = "定额"
                    If Not dekItemcol.Contains(reasult.itemid) Then
                        dekItemcol.Add(reasult, reasult.itemid)
                    End If
                End If

            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    '获取措施项目[清单]
    Public Sub GetCSQdItem()
        ' Same pairing as GetQdItem, restricted to measure bills (is_cs = 1), tagged "措施清单" and
        ' stored in CsqdkItemcol.
        CsqdkItemcol.Clear()
        Dim sql As String = "select id,a.pid,parent_id,a.qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail a, pub_qdk b  where b.is_cs=1 and a.property='清单' and a.qd_no=b.qd_no  "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If

        For Each row As DataRow In dataset.Tables(0).Rows
            If qdkcol.Contains(row("qd_no")) Then
                Dim reasult As DataResluts = qdkcol(row("qd_no"))
                reasult.itemid = row(0)
                reasult.Gj_id = row(1)
                reasult.parent_id = reasult.itemid
                reasult.parent_no = reasult.qd_no
                reasult.pro = "措施清单"
                reasult.countitem = row("countitem")
                If Not CsqdkItemcol.Contains(reasult.itemid) Then
                    CsqdkItemcol.Add(reasult, reasult.itemid)
                End If
            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    '获取措施定额
    Public Sub GetCSDEItem()
        ' Same as GetDEItem, but the parent must be a measure bill in CsqdkItemcol, so GetCSQdItem
        ' must run first.
        CSdekItemcol.Clear()
        Dim sql As String = "select id,a.pid,parent_id,a.qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail a,pub_qdk b,pub_dek c where b.is_cs=1 and  a.property='定额' and a.qd_no=c.de_no and c.fx_no=b.qd_no"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If CsqdkItemcol.Contains(row("parent_id")) Then
                Dim qdResult As DataResluts = CsqdkItemcol(CStr(row("parent_id")))
                If dekcol.Contains(qdResult.qd_no + "," + row("qd_no")) Then
                    Dim reasult As DataResluts = dekcol(qdResult.qd_no + "," + row("qd_no"))
                    reasult.itemid = row("id")
                    reasult.parent_id = row("parent_id")
                    reasult.countitem = row("countitem")
                    reasult.pro = "措施定额"
                    If Not CSdekItemcol.Contains(reasult.itemid) Then
                        CSdekItemcol.Add(reasult, reasult.itemid)
                    End If
                End If

            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub

    Public Sub GetCsItem()

    End Sub
    Private Sub GetResult2(ByVal IsQDDE As Boolean, ByRef resultCol As Collection)
        ' IsQDDE picks the standard supplementary table or the custom one. resultCol is replaced
        ' with a new collection, and each row goes in under "fid-detailid"; a repeated pair makes
        ' Collection.Add throw.
        Dim result2 As ins_compute_result2
        Dim tableName As String = String.Empty
        If IsQDDE Then
            tableName = "ins_compute_result2"
        Else
            tableName = "ins_compute_zdy_result2"
        End If
        Dim dataset As DataSet = Nothing
        Dim strsql As String = "select fid,detailid,formula,result from " & tableName
        g_db.SqlParameters.Clear()
        g_db.QueryInterfacePara(strsql, dataset, "")

        resultCol = New Collection
        If dataset.Tables(0).Rows.Count > 0 Then
            For i = 0 To dataset.Tables(0).Rows.Count - 1
                result2 = New ins_compute_result2
                result2.fid = dataset.Tables(0).Rows(i).Item("fid")
                result2.detailid = dataset.Tables(0).Rows(i).Item("detailid")
                result2.formula = dataset.Tables(0).Rows(i).Item("formula")
                ' The value is turned into text and then into Double, so a text column holding
                ' "12.5" converts as well as a numeric one.
                result2.result = CDbl(CStr(dataset.Tables(0).Rows(i).Item("result")))
                resultCol.Add(result2, result2.fid & "-" & result2.detailid)
            Next
        End If


    End Sub

    '获取工程量计算清单
    Public Sub GetResult(ByVal resultCol2 As Collection, ByRef qdkResultcol As Collection, ByRef DekResultCol As Collection, ByRef csqdkResultcol As Collection, ByRef csdekResultcol As Collection)
        ' Routes each calculation row by its pid to the first item collection that holds it, in
        ' the order bill, norm, measure bill, measure norm. The matched record is filled with the
        ' row's drawing, floor and formula data, merged with any supplementary row, and added to
        ' the matching result collection. Rows whose pid is in none of the four are skipped.
        Dim type As String
        Dim strvalue_orderid As String = ""

        ' Ordered by pid, so all rows of one detail item arrive together; within a result key the
        ' first row read is the one kept.
        Dim strsql As String = "select id,pid,floorfrom,floorto,papername,cptclass,fno,fid,name,position,formula,result,pfid,orderid,remark,TQD from ins_compute_result_naviswork order by pid"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If qdkItemcol.Contains(row("pid")) Then
                Dim result As DataResluts = qdkItemcol(CStr(row("pid")))
                ' resultNo takes the calculation row's own id, whereas itemid stays the detail id.
                result.resultNo = row("id")

                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")
                ' The supplementary lookup joins fid and the item's detail id, matching the
                ' "fid-detailid" keys GetResult2 stored.
                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    ' A supplementary formula that already starts with "-" is appended as is,
                    ' otherwise joined with "+". Example: row "2*3" with result 6 plus extra "-1"
                    ' with result -1 gives "2*3-1" and 5; an extra "4" with result 4 gives "2*3+4"
                    ' and 10.
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If
                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                ' The add-floor note is appended only when the remark lacks the label, so it never
                ' appears twice. For a bill, parent_id is its own detail id, which matches notes
                ' GetAddFloor stored under that bill as parent.
                Dim remark As String = row("remark")
                If Not remark.Contains("增加层数") Then
                    Dim key As String = result.parent_id.ToString & "," & result.fid.ToString
                    If addfloorcol.Contains(key) Then
                        remark += " " + addfloorcol(key)
                    End If
                End If

                result.remark = remark
                result.TQD = row("TQD")
                ' Bill results are keyed parent_id&floorfrom&fno&fid, and a later row with the
                ' same key is skipped. Example: parent 15, floor 3, fno "F2", fid 7 give
                ' "15&3&F2&7".
                If qdkResultcol.Contains(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then

                    Continue For

                ElseIf countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                    ' The lookup gives the CptType whose type is passed on; QdTQD fills value and
                    ' value_orderid from the row's TQD text.
                    type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                    QdTQD(result, type, qdkResultcol)
                Else   '不用特征值
                    ' Without a characteristic, value and value_orderid stay the empty strings set
                    ' above.
                    qdkResultcol.Add(result, result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)

                End If

            ElseIf dekItemcol.Contains(row("pid")) Then
                ' Here parent_id is the owning bill's detail id set by GetDEItem, so the remark
                ' key and the bill lookup below both point at that bill.
                Dim result As DataResluts = dekItemcol(CStr(row("pid")))
                result.resultNo = row("id")
                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")

                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If
                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                Dim remark As String = row("remark")
                If Not remark.Contains("增加层数") Then
                    Dim key As String = result.parent_id.ToString & "," & result.fid.ToString
                    If addfloorcol.Contains(key) Then
                        remark += " " + addfloorcol(key)
                    End If
                End If

                result.remark = remark


                result.TQD = row("TQD")
                ' Norm results are keyed by their own detail id instead of parent_id, so several
                ' norms under one bill on the same floor do not collide.
                If DekResultCol.Contains(result.itemid & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then
                    Continue For
                Else
                    ' A norm inherits value_orderid from its bill's result with the same floor,
                    ' fno and fid. If that bill row has not been added earlier in this loop, the
                    ' norm gets an empty string.
                    If qdkResultcol.Contains(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then
                        strvalue_orderid = CType(qdkResultcol.Item(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid), DataResluts).value_orderid
                    Else
                        strvalue_orderid = ""
                    End If


                    If countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                        type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                        DETQD(result, type, strvalue_orderid, DekResultCol)
                    Else    '清单无特征值
                        result.value_orderid = strvalue_orderid
                        ' A norm without a characteristic still carries its bill's value_orderid,
                        ' with value left empty.
                        DekResultCol.Add(result, result.itemid & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)
                    End If


                End If

            ElseIf CsqdkItemcol.Contains(row("pid")) Then
                ' Mirrors the bill branch for measure bills, using csqdkResultcol for both the
                ' duplicate check and the Add.
                Dim result As DataResluts = CsqdkItemcol(CStr(row("pid")))
                result.resultNo = row("id")

                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")
                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If
                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                Dim remark As String = row("remark")
                If Not remark.Contains("增加层数") Then
                    Dim key As String = result.parent_id.ToString & "," & result.fid.ToString
                    If addfloorcol.Contains(key) Then
                        remark += " " + addfloorcol(key)
                    End If
                End If
                result.remark = remark
                result.TQD = row("TQD")
                If csqdkResultcol.Contains(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then

                    Continue For

                ElseIf countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                    type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                    QdTQD(result, type, csqdkResultcol)

                Else   '不用特征值
                    csqdkResultcol.Add(result, result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)

                End If
            ElseIf CSdekItemcol.Contains(row("pid")) Then
                ' Mirrors the norm branch for measure norms, taking value_orderid from
                ' csqdkResultcol.
                Dim result As DataResluts = CSdekItemcol(CStr(row("pid")))
                result.resultNo = row("id")
                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")

                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If
                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                Dim remark As String = row("remark")
                If Not remark.Contains("增加层数") Then
                    Dim key As String = result.parent_id.ToString & "," & result.fid.ToString
                    If addfloorcol.Contains(key) Then
                        remark += " " + addfloorcol(key)
                    End If
                End If
                result.remark = remark
                result.TQD = row("TQD")
                If csdekResultcol.Contains(result.itemid & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then
                    Continue For
                Else
                    If csqdkResultcol.Contains(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then
                        strvalue_orderid = CType(csqdkResultcol.Item(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid), DataResluts).value_orderid
                    Else
                        strvalue_orderid = ""
                    End If


                    If countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                        type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                        DETQD(result, type, strvalue_orderid, csdekResultcol)

                    Else    '清单无特征值
                        result.value_orderid = strvalue_orderid
                        csdekResultcol.Add(result, result.itemid & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)
                    End If

                End If
            End If

        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    '更新分割的清单和特征值 
    Private Sub QdTQD(ByVal result As DataResluts, ByVal type As String, ByRef ComResultCol As Collection)
        ' Removes every occurrence of "砼强度" from TQD and uses what remains as both value and
        ' value_orderid; the floors pass through unchanged. Example: TQD "砼强度C30" gives "C30".
        Dim value As String = result.TQD.Replace("砼强度", "")

        Dim value_orderid As String = value


        AddQDGj(result, result.floorfrom, result.floorto, value, value_orderid, ComResultCol)

    End Sub
    Private Sub AddQDGj(ByVal result As DataResluts, ByVal floorfrom As Integer, ByVal floorto As Integer, ByVal value As String, ByVal value_orderid As String, ByRef comResultsCol As Collection)

        ' Collection.Add throws on an existing key. Callers test the same
        ' parent_id&floorfrom&fno&fid key with Contains first, and QdTQD passes the floors
        ' unchanged, so the key here matches the one tested.
        result.floorfrom = floorfrom
        result.floorto = floorto
        result.value = value
        result.value_orderid = value_orderid
        comResultsCol.Add(result, result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)
    End Sub

    Private Sub DETQD(ByVal result As DataResluts, ByVal type As String, ByVal value_orderid As String, ByRef comResultsCol As Collection)
        ' Same text stripping as QdTQD, but value_orderid comes from the caller (the owning
        ' bill's, or empty) instead of from the norm's own TQD.
        Dim value As String = result.TQD.Replace("砼强度", "")

        AdddeGj(result, result.floorfrom, result.floorto, value, value_orderid, comResultsCol)
    End Sub
    Private Sub AdddeGj(ByVal result As DataResluts, ByVal floorfrom As Integer, ByVal floorto As Integer, ByVal value As String, ByVal value_orderid As String, ByRef comResultsCol As Collection)

        ' Keys by itemid&floorfrom&fno&fid. Collection.Add throws if that key already exists, so
        ' the caller must make sure it is new; GetResult tests it before calling.
        result.floorfrom = floorfrom
        result.floorto = floorto
        result.value = value
        result.value_orderid = value_orderid
        comResultsCol.Add(result, result.itemid & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)
    End Sub

    Private Sub GetSgResult(ByRef sgQdkResultcol As Collection, ByRef sgDekResultCol As Collection, ByRef sgCsqdResultcol As Collection, ByRef sgCsdeResultcol As Collection)
        ' Builds manual-entry results from component formulas (pub_cpt_formula joined to
        ' pub_cpt_gj), routed by property. Each entry takes its library record, floors fixed at 1
        ' to 2 and the entry's own id as itemid. Entries are added without keys, so repeated ones
        ' all appear; properties other than the three handled are ignored.
        Dim strsql As String = "select a.name,b.id,b.qd_no,b.result,b.formula,b.property,b.parent_id, b.parent_qd_no  from pub_cpt_gj a ,pub_cpt_formula b where b.pid=a.id"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            ' "清单" is handled as a bill, "定额" as a norm and "措施" as a measure norm.
            If row("property") = "清单" Then
                ' Bill entries look up qdkcol by the entry's qd_no and are skipped when it is
                ' absent.
                If Not qdkcol.Contains(row(2)) Then
                    Continue For
                End If
                Dim result As DataResluts = qdkcol(row(2))
                result.qdde_orderid = 1
                result.Gj_name = row(0)
                result.itemid = row(1)
                result.floorfrom = 1
                result.floorto = 2
                ' An empty result text becomes 0; any other value is converted on assignment.
                If row(3) Is Nothing OrElse row(3) = "" Then
                    result.result = 0
                Else
                    result.result = row(3)
                End If
                result.formula = row(4)
                result.parent_id = result.itemid
                result.parent_no = result.qd_no
                result.value = ""
                result.value_orderid = ""
                result.pro = "清单"
                result.cptclass = ""
                result.remark = ""
                sgQdkResultcol.Add(result)
            ElseIf row("property") = "定额" Then
                ' Norm entries look up dekcol by "parent_qd_no,qd_no", the same shape as the keys
                ' Getpub_dek stores.
                If Not dekcol.Contains(CStr(row(7)) & "," & CStr(row(2))) Then
                    Continue For
                End If
                Dim result As DataResluts = dekcol(CStr(row(7)) & "," & CStr(row(2)))
                result.Gj_name = row(0)
                result.itemid = row(1)
                result.floorfrom = 1
                result.floorto = 2
                If row(3) Is Nothing OrElse row(3) = "" Then
                    result.result = 0
                Else
                    result.result = row(3)
                End If

                result.formula = row(4)
                ' parent_id and parent_no come from the entry itself, not from the library record.
                result.parent_id = row(6)
                result.parent_no = row(7)
                result.value = ""
                result.value_orderid = ""
                result.pro = "定额"
                result.cptclass = ""
                result.remark = ""
                sgDekResultCol.Add(result)
            ElseIf row("property") = "措施" Then
                If Not dekcol.Contains(CStr(row(7)) & "," & CStr(row(2))) Then
                    Continue For
                End If
                Dim result As DataResluts = dekcol(CStr(row(7)) & "," & CStr(row(2)))
                result.Gj_name = row(0)
                result.itemid = row(1)
                result.floorfrom = 1
                result.floorto = 2
                If row(3) Is Nothing OrElse row(3) = "" Then
                    result.result = 0
                Else
                    result.result = row(3)
                End If
                result.formula = row(4)
                result.parent_id = row(6)
                result.parent_no = row(7)
                result.value = ""
                result.value_orderid = ""
                result.pro = "措施定额"
                result.remark = ""
                result.cptclass = ""
                sgCsdeResultcol.Add(result)
                ' The owning bill is added to sgCsqdResultcol once per measure entry, so a bill
                ' with two such entries appears twice. The lookup finds the bill because each
                ' dekcol key's bill number came from the same pub_qdk and pub_fb join that
                ' GetPub_qdk reads.
                Dim qdResult As DataResluts = qdkcol(result.parent_no)
                qdResult.pro = "措施清单"
                qdResult.cptclass = ""
                qdResult.remark = ""
                sgCsqdResultcol.Add(qdResult)
            End If
        Next
    End Sub

    Private Sub GetSgResult(ByVal zdyqddeCol As Collection, ByRef sgQdkResultcol As Collection)
        ' Only the fields of the matching custom item are used; each result is added unkeyed to
        ' sgQdkResultcol after the rows GetzdyResult placed there.
        Dim strsql As String = "select a.name,b.id,b.qd_no,b.result,b.formula,b.property,b.parent_id, b.parent_qd_no  from pub_cpt_gj a ,pub_cpt_formula b where b.pid=a.id"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            ' Custom-mode manual entries. Every match is treated as a bill row with fixed floors 1
            ' to 2. zdyqddeCol is keyed by item id, so the entry's code is matched against qd_no.
            Dim result As DataResluts = Nothing
            For Each item As DataResluts In zdyqddeCol
                ' The first custom item whose number equals the entry's qd_no is used; later items
                ' with the same number are never reached.
                If item.qd_no = CStr(row(2)) Then result = item : Exit For
            Next
            If result.qd_no Is Nothing Then
                Continue For
            End If
            result.qdde_orderid = 1
            result.Gj_name = row(0)
            result.itemid = row(1)
            result.floorfrom = 1
            result.floorto = 2
            If row(3) Is Nothing OrElse row(3) = "" Then
                result.result = 0
            Else
                result.result = row(3)
            End If
            result.formula = row(4)
            ' The entry is its own parent, with parent_id equal to the entry id and parent_no
            ' equal to its number, as for library bills.
            result.parent_id = result.itemid
            result.parent_no = result.qd_no
            result.value = ""
            result.value_orderid = ""
            result.pro = "清单"
            result.cptclass = ""
            result.remark = ""
            sgQdkResultcol.Add(result)
        Next
    End Sub
    '获取定额项目列表
    Private Sub DeGetDeItem()
        ' For the non-zero mode: links norm detail rows straight to dekcol by the detail's
        ' parent_id and qd_no, so a match needs parent_id to hold the owning bill's number. Each
        ' kept record becomes its own parent (parent_id = itemid) and is stored by detail id.
        dekItemcol.Clear()
        Dim sql As String = "select id,pid,parent_id,qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail where property='定额' "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            ' The + on the two field values joins them as text when both hold strings, giving the
            ' "bill number,norm number" key shape.
            If dekcol.Contains(row("parent_id") + "," + row("qd_no")) Then
                Dim reasult As DataResluts = dekcol(row("parent_id") + "," + row("qd_no"))
                reasult.itemid = row("id")
                reasult.parent_id = reasult.itemid
                reasult.countitem = row("countitem")
                reasult.pro = "定额"
                If Not dekItemcol.Contains(row("id")) Then
                    dekItemcol.Add(reasult, row("id"))
                End If

            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    '获取定额项目列表
    Private Sub DeGetCsItem()
        ' Same as DeGetDeItem for detail rows with property '措施', stored in CsItemcol and tagged
        ' "措施定额".
        CsItemcol.Clear()
        Dim sql As String = "select id,pid,parent_id,qd_no,qd_name,qd_dw,countitem,property from pub_cpt_item_detail where property='措施' "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If dekcol.Contains(row("parent_id") + "," + row("qd_no")) Then
                Dim reasult As DataResluts = dekcol(row("parent_id") + "," + row("qd_no"))
                reasult.itemid = row("id")
                reasult.parent_id = reasult.itemid
                reasult.countitem = row("countitem")
                reasult.pro = "措施定额"
                If Not CsItemcol.Contains(reasult.itemid) Then
                    CsItemcol.Add(reasult, reasult.itemid)

                End If

            End If
        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    Private Sub DeGetResult(ByVal resultCol2 As Collection, ByRef DekResultCol As Collection, ByRef csdeResultcol As Collection)
        ' Routes each calculation row to a norm item (dekItemcol) or a measure item (CsItemcol)
        ' and merges supplementary data as GetResult does. Unlike GetResult, it appends no
        ' add-floor note and sets no resultNo, and rows without a characteristic are added
        ' unkeyed, so every such row is kept.
        Dim strsql As String = "select pid,floorfrom,floorto,papername,cptclass,fno,fid,name,position,formula,result,pfid,orderid ,remark,TQD from ins_compute_result_naviswork order by pid"
        Dim dataset As DataSet = Nothing
        Dim type As String
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If dekItemcol.Contains(row("pid")) Then
                Dim result As DataResluts = dekItemcol(CStr(row("pid")))

                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")
                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If

                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                ' The remark is copied as read, without the note lookup GetResult performs.
                result.remark = row("remark")
                result.TQD = row("TQD")
                If countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                    type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                    ' With a characteristic, the row goes through DETQD with an empty
                    ' value_orderid and is added under the itemid&floorfrom&fno&fid key, where a
                    ' repeat makes Collection.Add throw.
                    DETQD(result, type, "", DekResultCol)
                Else    '清单无特征值
                    DekResultCol.Add(result)

                End If

            ElseIf CsItemcol.Contains(row("pid")) Then
                Dim result As DataResluts = CsItemcol(CStr(row("pid")))
                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")
                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If

                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                result.remark = row("remark")
                result.TQD = row("TQD")
                If countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                    type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                    DETQD(result, type, "", csdeResultcol)
                Else    '清单无特征值

                    csdeResultcol.Add(result)

                End If
            End If

        Next
        dataset.Dispose()
        dataset = Nothing

    End Sub

    '获取手工项目清单

    Private Sub DeGetSgResult(ByRef sgDekResultCol As Collection, ByRef sgCsdeResultcol As Collection)
        ' Norm-mode manual entries are handled like the norm and measure branches of GetSgResult,
        ' but bill entries are ignored and measure entries add no owning bill.
        Dim strsql As String = "select a.name,b.id,b.qd_no,b.result,b.formula,b.property,b.parent_id, b.parent_qd_no  from pub_cpt_gj a ,pub_cpt_formula b where b.pid=a.id"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If row("property") = "定额" Then
                If Not dekcol.Contains(CStr(row(7)) & "," & CStr(row(2))) Then
                    Continue For
                End If
                Dim result As DataResluts = dekcol(CStr(row(7)) & "," & CStr(row(2)))
                result.Gj_name = row(0)
                result.itemid = row(1)
                result.floorfrom = 1
                result.floorto = 2
                If row(3) Is Nothing OrElse row(3) = "" Then
                    result.result = 0
                Else
                    result.result = row(3)
                End If

                result.formula = row(4)
                result.parent_id = row(6)
                result.parent_no = row(7)
                result.value = ""
                result.value_orderid = ""
                result.pro = "定额"
                result.cptclass = ""
                result.remark = ""
                sgDekResultCol.Add(result)
            ElseIf row("property") = "措施" Then
                If Not dekcol.Contains(CStr(row(7)) & "," & CStr(row(2))) Then
                    Continue For
                End If
                Dim result As DataResluts = dekcol(CStr(row(7)) & "," & CStr(row(2)))
                result.Gj_name = row(0)
                result.itemid = row(1)
                result.floorfrom = 1
                result.floorto = 2
                If row(3) Is Nothing OrElse row(3) = "" Then
                    result.result = 0
                Else
                    result.result = row(3)
                End If
                result.formula = row(4)
                result.parent_id = row(6)
                result.parent_no = row(7)
                result.value = ""
                result.value_orderid = ""
                result.pro = "措施定额"
                result.remark = ""
                result.cptclass = ""
                sgCsdeResultcol.Add(result)
            End If
        Next
    End Sub
    Private Sub ClearCol()
        ' Empties the libraries and the item collections the loaders share. CsqdkItemcol and
        ' CSdekItemcol are cleared instead at the start of their own loaders on the next run.
        qdkcol.Clear()
        dekcol.Clear()
        qdkItemcol.Clear()
        dekItemcol.Clear()
        CsItemcol.Clear()

    End Sub


    Public Sub GetZDYDataResluts(mode As Integer, ByRef swlResultcol As Collection)
        ' Supplementary rows here come from the custom table ins_compute_zdy_result2.
        Dim resultcol2 As New Collection
        GetResult2(False, resultcol2)
        SetShCol()
        ' In mode 0, custom item results and then manual entries go into a new swlResultcol. Any
        ' other mode still runs the loads and ClearCol but leaves swlResultcol untouched.
        If mode = 0 Then
            Dim zdyqddeCol As New Collection
            GetzdyQddeItem(zdyqddeCol)
            swlResultcol = New Collection
            GetzdyResult(resultcol2, zdyqddeCol, swlResultcol)
            GetSgResult(zdyqddeCol, swlResultcol)
        Else


        End If

        ClearCol()

    End Sub

    ''' <summary>
    ''' 获取自定义清单和定额
    ''' </summary>
    Public Sub GetzdyQddeItem(ByRef zdyqdItem As Collection)
        ' zdyqdItem must already be a Collection, since Clear is called on it before filling.
        zdyqdItem.Clear()
        Dim sql As String = "select id,pid,parent_id,qd_no,qd_name,qd_dw,countitem,property from sys_cpt_zdy_detail "
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(sql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            Dim reasult As DataResluts
            ' Every custom item becomes a bill under one fixed summary division (fbid 0, "实物量汇总"),
            ' with qd_orderid taken from the detail id.
            reasult.fbid = 0
            reasult.fb_name = "实物量汇总"
            reasult.fb_orderid = 1
            reasult.is_cs = 0
            reasult.qd_no = row("qd_no")
            reasult.qd_na = row("qd_name")
            reasult.dw = row("qd_dw")
            reasult.qd_orderid = row("id")
            reasult.qdde_orderid = 0
            reasult.parent_no = ""
            reasult.Parent_name = ""
            reasult.countitem = ""
            reasult.itemid = row("id")
            reasult.Gj_id = row("pid")
            ' parent_id equals itemid and parent_no equals the item's own number, the same
            ' self-parent shape as library bills, which GetzdyResult's result key relies on.
            reasult.parent_id = reasult.itemid
            reasult.parent_no = reasult.qd_no
            reasult.pro = "清单"
            reasult.countitem = row("countitem")
            ' The first row per detail id is kept.
            If Not zdyqdItem.Contains(reasult.itemid) Then
                zdyqdItem.Add(reasult, reasult.itemid)
            End If

        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    Public Sub GetzdyResult(ByVal resultCol2 As Collection, ByVal zdyqddeCol As Collection, ByRef swlResultcol As Collection)
        ' The custom counterpart of GetResult's bill branch. Rows from ins_compute_zdy_result are
        ' matched by pid to custom items and merged with supplementary rows, keyed
        ' parent_id&floorfrom&fno&fid with the first row kept. No add-floor note is appended.
        Dim type As String = ""
        Dim strsql As String = "Select pid,floorfrom,floorto,papername,cptclass,fno,fid,name,position,formula,result,pfid,orderid,remark,TQD from  ins_compute_zdy_result  order by pid"
        Dim dataset As DataSet = Nothing
        g_db.SqlParameters.Clear()
        If g_db.QueryInterfacePara(strsql, dataset, "查询计算项目表不成功！") = False Then
            Return
        End If
        For Each row As DataRow In dataset.Tables(0).Rows
            If zdyqddeCol.Contains(row("pid")) Then
                ' CStr makes the Collection indexer treat pid as a key rather than a position.
                Dim result As DataResluts = zdyqddeCol(CStr(row("pid")))
                result.floorfrom = row("floorfrom")
                result.floorto = row("floorto")
                result.papername = row("papername")
                result.cptclass = row("cptclass")
                result.fno = row("fno")
                result.fid = row("fid")
                result.Gj_name = row("name")
                result.position = row("position")
                If resultCol2.Contains(result.fid & "-" & result.itemid) Then
                    Dim result2 As ins_compute_result2 = resultCol2(result.fid & "-" & result.itemid)
                    If IsStartWithMinus(result2.formula) Then
                        result.formula = row("formula") + result2.formula
                    Else
                        result.formula = row("formula") + "+" + result2.formula
                    End If

                    result.result = CDbl(row("result")) + result2.result
                Else
                    result.formula = row("formula")
                    result.result = row("result")
                End If

                result.pfid = row("pfid")
                result.ps_orderid = row("orderid")
                result.value = ""
                result.value_orderid = ""
                result.remark = row("remark")
                result.TQD = row("TQD")

                ' A later row with the same key is skipped, as in GetResult. Example: item 20,
                ' floor 1, fno "F1", fid 3 give "20&1&F1&3".
                If swlResultcol.Contains(result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid) Then

                    Continue For

                ElseIf countitemcol.Contains(result.cptclass & result.countitem) Then    '清单有特征值
                    type = CType(countitemcol.Item(result.cptclass & result.countitem), CptType).type
                    QdTQD(result, type, swlResultcol)
                Else   '不用特征值
                    swlResultcol.Add(result, result.parent_id & "&" & result.floorfrom & "&" & result.fno & "&" & result.fid)

                End If


            End If

        Next
        dataset.Dispose()
        dataset = Nothing
    End Sub
    Public Function IsStartWithMinus(ByVal content As String) As Boolean
        ' Returns True only when the first character is "-"; Nothing or an empty string gives
        ' False. Example: "-1.5" gives True and "1-2" gives False.
        If content Is Nothing OrElse content.Length = 0 Then
            Return False
        End If
        Dim sign As String = content.Substring(0, 1)
        If sign.CompareTo("-") = 0 Then
            Return True
        End If
        Return False

    End Function

End Class
