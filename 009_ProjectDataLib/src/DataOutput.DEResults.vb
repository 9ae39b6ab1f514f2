' Builds the record sets and sheet layout that DataOutput uses for its quota and measure output.
' Each Get function runs one fixed SQLite query through the shared db object and turns every row
' into a DataResult, copying only non-null columns. GetDEAppointQD supplies the parent lists that
' ClassifyDEFB and IsContain use to filter quota records. MergeQDDEFBCSandFeature joins feature
' text onto list records by qd_no. ExcelGJHead formats an NPOI sheet and writes its 23-column
' header row. Option Strict Off lets the Object values from DataRow be assigned straight to
' DataResult fields, with the conversion done at run time.
Option Strict Off
Option Explicit On

Imports SqlDB
Imports System.Data.SQLite
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Partial Public Class DataOutput
    
    '获取定额附表（含其下工料机）
    Private Function GetDEFB() As Collection
        Dim strSQL As String
        ' The innermost query pairs each pub_dek row with the pub_qdk list whose qd_no equals its
        ' fx_no, keeping only lists with is_cs=0. The middle query attaches the
        ' pub_cpt_item_detail rows marked '定额' whose qd_no is that de_no. The outer query adds the
        ' matching ins_compute_result_naviswork row by pid and drops results equal to '0'.
        strSQL = "select f.*,g.formula,g.result,g.cptclass,g.remark,g.TQD " & _
                 "from(" & _
                         "select c.de_no,c.fx_no,d.id,d.qd_no,d.qd_name,d.qd_dw,d.property,d.parent_id " & _
                         "from (" & _
                                 "select a.fx_no,a.de_no,b.qd_no,b.is_cs from pub_dek as a,pub_qdk as b " & _
                                 "where a.fx_no=b.qd_no and b.is_cs=0)as c ," & _
                                 "pub_cpt_item_detail as d " & _
                         "where d.property='定额' and c.de_no=d.qd_no" & _
                     ") as f ," & _
                     "ins_compute_result_naviswork as g " & _
                     "where f.id=g.pid and g.result<>'0'"
        ' db is shared by every query in the class, so parameters left over from an earlier call
        ' are cleared before this parameterless query runs.
        db.SqlParameters.Clear()
        Dim ds As DataSet = Nothing
        db.QueryInterfacePara(strSQL, ds, "")
        Dim colDefb As New Collection
        
        ' If the query leaves ds as Nothing, the caller gets an empty collection rather than
        ' Nothing, so it can always loop over the result.
        If ds Is Nothing Then
            Return colDefb
        End If
        ' Each column is copied only when it is present and not DBNull, so a null column leaves
        ' that DataResult field at its default value instead of throwing a DBNull conversion
        ' error.
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim dtrDeFB As DataResult
            dtrDeFB = New DataResult
            If Not dr("de_no") Is Nothing AndAlso Not IsDBNull(dr("de_no")) Then dtrDeFB.de_no = dr("de_no")
            If Not dr("id") Is Nothing AndAlso Not IsDBNull(dr("id")) Then dtrDeFB.id = dr("id")
            If Not dr("qd_no") Is Nothing AndAlso Not IsDBNull(dr("qd_no")) Then dtrDeFB.qd_no = dr("qd_no")
            If Not dr("fx_no") Is Nothing AndAlso Not IsDBNull(dr("fx_no")) Then dtrDeFB.fx_no = dr("fx_no")
            If Not dr("qd_name") Is Nothing AndAlso Not IsDBNull(dr("qd_name")) Then dtrDeFB.qd_name = dr("qd_name")
            If Not dr("qd_dw") Is Nothing AndAlso Not IsDBNull(dr("qd_dw")) Then dtrDeFB.qd_dw = dr("qd_dw")
            If Not dr("property") Is Nothing AndAlso Not IsDBNull(dr("property")) Then dtrDeFB.prop = dr("property")
            If Not dr("parent_id") Is Nothing AndAlso Not IsDBNull(dr("parent_id")) Then dtrDeFB.parentId = dr("parent_id")
            If Not dr("formula") Is Nothing AndAlso Not IsDBNull(dr("formula")) Then dtrDeFB.formula = dr("formula")
            If Not dr("result") Is Nothing AndAlso Not IsDBNull(dr("result")) Then dtrDeFB.result = dr("result")
            If Not dr("cptclass") Is Nothing AndAlso Not IsDBNull(dr("cptclass")) Then dtrDeFB.cptClass = dr("cptclass")
            If Not dr("remark") Is Nothing AndAlso Not IsDBNull(dr("remark")) Then dtrDeFB.remark = dr("remark")
            If Not dr("TQD") Is Nothing AndAlso Not IsDBNull(dr("TQD")) Then dtrDeFB.TQD = dr("TQD")
            colDefb.Add(dtrDeFB)
        Next
        Return colDefb
    End Function
    '获取其他清单及按定额措施项目所措施费的定额附表(含工料机)
    Private Function GetQDCS() As Collection
        Dim strSQL As String
        ' Selects pub_cpt_item_detail rows marked '清单' whose qd_no is a pub_qdk list with is_cs=1,
        ' joined to their computed results by pid, with results equal to '0' dropped. No pub_dek
        ' join is made, so these records describe lists rather than quotas.
        strSQL = "select a.formula,a.result, a.cptclass,a.remark,a.TQD,b.qd_no,b.qd_name,b.qd_dw,b.property,b.id,c.is_cs " & _
                 "from ins_compute_result_naviswork as a ,pub_cpt_item_detail as b,pub_qdk as c " & _
                 "where b.id=a.pid and b.property='清单' and a.result<>'0' " & _
                 "and c.is_cs=1 and b.qd_no=c.qd_no"

        db.SqlParameters.Clear()
        Dim ds As DataSet = Nothing
        db.QueryInterfacePara(strSQL, ds, "")
        Dim colQdCs As New Collection

        If ds Is Nothing Then
            Return colQdCs
        End If
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim dtrQDFB As DataResult
            dtrQDFB = New DataResult
            ' Only is_cs and the list-level columns are read. de_no, fx_no and parent_id are not
            ' in this query's select list, so those fields keep their defaults on these records.
            If Not dr("is_cs") Is Nothing AndAlso Not IsDBNull(dr("is_cs")) Then dtrQDFB.is_cs = dr("is_cs")
            If Not dr("qd_no") Is Nothing AndAlso Not IsDBNull(dr("qd_no")) Then dtrQDFB.qd_no = dr("qd_no")
            If Not dr("id") Is Nothing AndAlso Not IsDBNull(dr("id")) Then dtrQDFB.id = dr("id")
            If Not dr("qd_name") Is Nothing AndAlso Not IsDBNull(dr("qd_name")) Then dtrQDFB.qd_name = dr("qd_name")
            If Not dr("qd_dw") Is Nothing AndAlso Not IsDBNull(dr("qd_dw")) Then dtrQDFB.qd_dw = dr("qd_dw")
            If Not dr("property") Is Nothing AndAlso Not IsDBNull(dr("property")) Then dtrQDFB.prop = dr("property")
            If Not dr("formula") Is Nothing AndAlso Not IsDBNull(dr("formula")) Then dtrQDFB.formula = dr("formula")
            If Not dr("result") Is Nothing AndAlso Not IsDBNull(dr("result")) Then dtrQDFB.result = dr("result")
            If Not dr("cptclass") Is Nothing AndAlso Not IsDBNull(dr("cptclass")) Then dtrQDFB.cptClass = dr("cptclass")
            If Not dr("remark") Is Nothing AndAlso Not IsDBNull(dr("remark")) Then dtrQDFB.remark = dr("remark")
            If Not dr("TQD") Is Nothing AndAlso Not IsDBNull(dr("TQD")) Then dtrQDFB.TQD = dr("TQD")
            colQdCs.Add(dtrQDFB)
        Next
        Return colQdCs
    End Function

    '获取措施费的定额附表(含工料机)
    Private Function GetDECS() As Collection
        Dim strSQL As String
        ' This is the same query as GetDEFB except that the pub_qdk filter is is_cs=1, so it
        ' returns quota rows under measure lists instead of ordinary lists.
        strSQL = "select f.*,g.formula,g.result,g.cptclass,g.remark,g.TQD " & _
                 "from(" & _
                         "select c.de_no,c.fx_no,d.id,d.qd_no,d.qd_name,d.qd_dw,d.property,d.parent_id " & _
                         "from (" & _
                                 "select a.fx_no,a.de_no,b.qd_no,b.is_cs from pub_dek as a,pub_qdk as b " & _
                                 "where a.fx_no=b.qd_no and b.is_cs=1)as c ," & _
                                 "pub_cpt_item_detail as d " & _
                         "where d.property='定额' and c.de_no=d.qd_no" & _
                     ") as f ," & _
                     "ins_compute_result_naviswork as g " & _
                     "where f.id=g.pid and g.result<>'0'"
        db.SqlParameters.Clear()
        Dim ds As DataSet = Nothing
        db.QueryInterfacePara(strSQL, ds, "")
        Dim colDefb As New Collection

        If ds Is Nothing Then
            Return colDefb
        End If
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim dtrDeFB As DataResult
            dtrDeFB = New DataResult
            ' The mapping matches GetDEFB except for fx_no, which is not copied here even though
            ' the query selects it.
            If Not dr("de_no") Is Nothing AndAlso Not IsDBNull(dr("de_no")) Then dtrDeFB.de_no = dr("de_no")
            If Not dr("id") Is Nothing AndAlso Not IsDBNull(dr("id")) Then dtrDeFB.id = dr("id")
            If Not dr("qd_no") Is Nothing AndAlso Not IsDBNull(dr("qd_no")) Then dtrDeFB.qd_no = dr("qd_no")
            If Not dr("qd_name") Is Nothing AndAlso Not IsDBNull(dr("qd_name")) Then dtrDeFB.qd_name = dr("qd_name")
            If Not dr("qd_dw") Is Nothing AndAlso Not IsDBNull(dr("qd_dw")) Then dtrDeFB.qd_dw = dr("qd_dw")
            If Not dr("property") Is Nothing AndAlso Not IsDBNull(dr("property")) Then dtrDeFB.prop = dr("property")
            If Not dr("parent_id") Is Nothing AndAlso Not IsDBNull(dr("parent_id")) Then dtrDeFB.parentId = dr("parent_id")
            If Not dr("formula") Is Nothing AndAlso Not IsDBNull(dr("formula")) Then dtrDeFB.formula = dr("formula")
            If Not dr("result") Is Nothing AndAlso Not IsDBNull(dr("result")) Then dtrDeFB.result = dr("result")
            If Not dr("cptclass") Is Nothing AndAlso Not IsDBNull(dr("cptclass")) Then dtrDeFB.cptClass = dr("cptclass")
            If Not dr("remark") Is Nothing AndAlso Not IsDBNull(dr("remark")) Then dtrDeFB.remark = dr("remark")
            If Not dr("TQD") Is Nothing AndAlso Not IsDBNull(dr("TQD")) Then dtrDeFB.TQD = dr("TQD")
            colDefb.Add(dtrDeFB)
        Next
        Return colDefb
    End Function

    '获取附表清单指定的定额
    Private Function GetDEAppointQD() As Collection
        Dim strSQL As String
        ' Self-joins pub_cpt_item_detail. c holds every '定额' row with its parent_id and qd_no, and
        ' b is the row whose id equals that parent_id. Each result row therefore describes a
        ' parent item, with the child quota's code returned as de_no. There is no result filter,
        ' so a parent with several quota children appears once per child.
        strSQL = "Select b.id,b.qd_no,b.qd_name,b.qd_dw,b.Property,c.parent_id,c.qd_no As de_no  " & _
                  "from (Select a.parent_id,a.qd_no " & _
                        "from pub_cpt_item_detail As a where a.Property='定额')as c ," & _
                        "pub_cpt_item_detail as b " & _
                        "where b.id=c.parent_id"

        Dim ds As DataSet = Nothing
        db.SqlParameters.Clear()
        db.QueryInterfacePara(strSQL, ds, "")
        Dim colDeAppQD As New Collection
        If ds Is Nothing Then
            Return colDeAppQD
        End If
        ' Here qd_no, qd_name, qd_dw, property and id belong to the parent item, while parent_id
        ' and de_no come from the child quota row.
        For Each dr As DataRow In ds.Tables(0).Rows
            Dim dtrQD As DataResult
            dtrQD = New DataResult
            If Not dr("qd_no") Is Nothing AndAlso Not IsDBNull(dr("qd_no")) Then dtrQD.qd_no = dr("qd_no")
            If Not dr("qd_name") Is Nothing AndAlso Not IsDBNull(dr("qd_name")) Then dtrQD.qd_name = dr("qd_name")
            If Not dr("qd_dw") Is Nothing AndAlso Not IsDBNull(dr("qd_dw")) Then dtrQD.qd_dw = dr("qd_dw")
            If Not dr("property") Is Nothing AndAlso Not IsDBNull(dr("property")) Then dtrQD.prop = dr("property")
            If Not dr("id") Is Nothing AndAlso Not IsDBNull(dr("id")) Then dtrQD.id = dr("id")
            If Not dr("parent_id") Is Nothing AndAlso Not IsDBNull(dr("parent_id")) Then dtrQD.parentId = dr("parent_id")
            If Not dr("de_no") Is Nothing AndAlso Not IsDBNull(dr("de_no")) Then dtrQD.de_no = dr("de_no")
            colDeAppQD.Add(dtrQD)
        Next
        Return colDeAppQD
    End Function

    '将一个附表清单下的定额是否在附表本身指定的定额中，如是向集合中添加一条记录，如否，则不添加
    Private Function ClassifyDEFB(ByVal colDEFB As Collection) As Collection
        ' Loads the parent lists fresh on each call. colDEFB is only read, and the records kept
        ' are the same items it enumerates.
        Dim colDeAppQD As Collection = GetDEAppointQD()
        ' When no parent lists exist, no filtering is done and the input collection itself is
        ' returned, not a copy.
        If colDeAppQD Is Nothing OrElse colDeAppQD.Count = 0 Then
            Return colDEFB
        Else
            Dim colResult As New Collection
            For Each td As DataResult In colDEFB
                ' A record is kept when its fx_no equals the qd_no of any parent item. For
                ' example, if the parent lists have qd_no A and B, a record with fx_no B is kept
                ' and one with fx_no C is dropped.
                If IsContain(colDeAppQD, td.fx_no) Then
                    colResult.Add(td)
                End If
            Next
            Return colResult
        End If
    End Function
    '判断一个附表清单下的定额是否在附表本身指定的定额中
    Private Function IsContain(ByVal colDeAppQD As Collection, ByVal fx_no As String) As Boolean
        ' An empty or missing list of parent items means nothing can match, so the answer is
        ' False.
        If colDeAppQD Is Nothing OrElse colDeAppQD.Count = 0 Then
            Return False
        End If
        ' An empty fx_no never matches, even if some parent item has an empty qd_no.
        If fx_no.Length = 0 Then Return False
        ' This is a linear scan that stops at the first match. ClassifyDEFB calls it once per
        ' record, so the cost grows with the record count times the number of parent rows.
        For Each td As DataResult In colDeAppQD
            If td.qd_no = fx_no Then
                Return True
            End If
        Next
        Return False
    End Function
    '合并其他清单,措施费的定额附表记录集(含全文备注)
    Private Function MergeQDDEFBCSandFeature(ByVal colQDDEFBCS As Collection, ByVal colFeature As Collection) As Collection
        ' A missing source collection yields a new empty collection. A missing feature collection
        ' returns the source unchanged, including any records with an empty qd_no that the loop
        ' below would skip.
        Dim colResult As New Collection
        If colQDDEFBCS Is Nothing Then
            Return colResult
        End If
        If colFeature Is Nothing Then
            Return colQDDEFBCS
        End If
        For Each dtr As DataResult In colQDDEFBCS
            With dtr
                Dim strQD_NO As String = dtr.qd_no
                ' Records with a Nothing or empty qd_no are left out of the result entirely,
                ' because they cannot be looked up in colFeature.
                If strQD_NO Is Nothing OrElse strQD_NO.Length = 0 Then
                    Continue For
                End If

                Dim dtrFb As DataResult = dtr

                ' colFeature is a keyed Collection, so Contains and the indexer look up the qd_no
                ' as a key. Each value found is expected to be a Collection of Feature objects.
                If colFeature.Contains(strQD_NO) Then '附表有定额和特征及内容
                    Dim colTZ As Collection = colFeature(strQD_NO)
                    ' A key with no features adds the record without setting tz_nr.
                    If colTZ Is Nothing OrElse colTZ.Count = 0 Then
                        colResult.Add(dtr)
                        Continue For
                    End If
                    Dim strTZNR As String = String.Empty
                    ' Joins every feature's tz_nr with a trailing ';' and then cuts the last
                    ' character. For example, features "X" and "Y" give "X;Y;", which becomes
                    ' "X;Y".
                    For Each dfe As Feature In colTZ
                        strTZNR = strTZNR & dfe.tz_nr & ";"
                    Next
                    ' The length test guards the Substring, which would fail on an empty string.
                    ' With at least one feature the string always ends in ';', so it is never
                    ' empty here.
                    If strTZNR.Length > 0 Then
                        strTZNR = strTZNR.Substring(0, strTZNR.Length - 1)
                        dtrFb.tz_nr = strTZNR
                    End If

                    colResult.Add(dtrFb)
                Else
                    colResult.Add(dtr)
                End If
            End With
        Next
        Return colResult
    End Function

    ''' <summary>
    ''' Prepares a sheet for the steel-bar (GJ) export. It hides gridlines, sets fixed widths for
    ''' columns 0 through 23, writes the bordered header row into row 0, and sets portrait paper.
    ''' headStr is not read in this body.
    ''' </summary>
    Protected Sub ExcelGJHead(ByVal workbook As HSSFWorkbook _
                             , ByVal curSheet As HSSFSheet _
                             , ByVal headStr As String _
                             )
        curSheet.DisplayGridlines = False 'excel隐藏表格线
        ' Builds a 16-point bold title style that is centred across the selection and wraps text.
        ' In this method it is replaced by the header style before any cell uses it.
        Dim font As HSSFFont = workbook.CreateFont()
        font.FontHeightInPoints = 16
        font.Boldweight = FontBoldWeight.Bold
        Dim style As HSSFCellStyle = workbook.CreateCellStyle()
        style.SetFont(font)

        style.Alignment = HorizontalAlignment.CenterSelection
        style.VerticalAlignment = VerticalAlignment.Center
        style.WrapText = True '自动换行


        ' NPOI column widths are in 1/256 of a character width. So 2560 is 10 characters, 3840 is
        ' 15, 7680 is 30 and 12800 is 50. Column 2 (gh) and column 15 (dcjtcd) are the wide ones.
        curSheet.SetColumnWidth(0, 2560)
        curSheet.SetColumnWidth(1, 3840)
        curSheet.SetColumnWidth(2, 7680)
        curSheet.SetColumnWidth(3, 3840)
        curSheet.SetColumnWidth(4, 3840)
        curSheet.SetColumnWidth(5, 3840)
        curSheet.SetColumnWidth(6, 3840)
        curSheet.SetColumnWidth(7, 3840)
        curSheet.SetColumnWidth(8, 3840)
        curSheet.SetColumnWidth(9, 3840)
        curSheet.SetColumnWidth(10, 3840)
        curSheet.SetColumnWidth(11, 3840)
        curSheet.SetColumnWidth(12, 3840)
        curSheet.SetColumnWidth(13, 3840)
        curSheet.SetColumnWidth(14, 3840)
        curSheet.SetColumnWidth(15, 12800)
        curSheet.SetColumnWidth(16, 3840)
        curSheet.SetColumnWidth(17, 3840)
        curSheet.SetColumnWidth(18, 3840)
        curSheet.SetColumnWidth(19, 3840)
        curSheet.SetColumnWidth(20, 3840)
        curSheet.SetColumnWidth(21, 3840)
        curSheet.SetColumnWidth(22, 3840)
        curSheet.SetColumnWidth(23, 3840)


        ' The header style is an 11-point bold font, centred, with thin borders on all four sides
        ' and wrapped text. The same style object is shared by every header cell.
        font = workbook.CreateFont()
        font.FontHeightInPoints = 11
        font.Boldweight = FontBoldWeight.Bold
        style = workbook.CreateCellStyle()
        style.SetFont(font)

        style.Alignment = HorizontalAlignment.Center
        style.BorderBottom = BorderStyle.Thin
        style.BorderRight = BorderStyle.Thin
        style.BorderTop = BorderStyle.Thin
        style.BorderLeft = BorderStyle.Thin
        style.WrapText = True '自动换行

        Dim curRow As HSSFRow
        Dim hcell As HSSFCell

        ' Row 0 receives 23 header names in columns 0 to 22. Data rows written by other code must
        ' use the same column order and start below row 0.
        curRow = curSheet.CreateRow(0)
        hcell = curRow.CreateCell(0)
        hcell.SetCellValue("id")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(1)
        hcell.SetCellValue("th")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(2)
        hcell.SetCellValue("gh")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(3)
        hcell.SetCellValue("zj")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(4)
        hcell.SetCellValue("gs")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(5)
        hcell.SetCellValue("dgcd")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(6)
        hcell.SetCellValue("dgzl")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(7)
        hcell.SetCellValue("gjzl")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(8)
        hcell.SetCellValue("zgs")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(9)
        hcell.SetCellValue("hjzl")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(10)
        hcell.SetCellValue("jsj")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(11)
        hcell.SetCellValue("gszj")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(12)
        hcell.SetCellValue("jtgs")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(13)
        hcell.SetCellValue("jtzs")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(14)
        hcell.SetCellValue("dcjts")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(15)
        hcell.SetCellValue("dcjtcd")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(16)
        hcell.SetCellValue("zhujie")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(17)
        hcell.SetCellValue("djfs")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(18)
        hcell.SetCellValue("pid")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(19)
        hcell.SetCellValue("fid")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(20)
        hcell.SetCellValue("type")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(21)
        hcell.SetCellValue("name")
        hcell.CellStyle = style
        hcell = curRow.CreateCell(22)
        hcell.SetCellValue("lb")
        hcell.CellStyle = style
        curSheet.PrintSetup.Landscape = False '纵向打印
        ' PaperSize takes NPOI's numeric paper code, so changing the paper means changing this
        ' number.
        curSheet.PrintSetup.PaperSize = 8 'A3
    End Sub

End Class
