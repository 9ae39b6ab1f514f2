' Exports quantity-calculation results into one NPOI .xls workbook, with one sheet per report.
' ExportSLMX logs DbClass connections into the database at proTJGJPath and hands off to
' ExpExcelBAM1. ExpExcelBAM1 fills the result collections through GetDataClass, turns them into
' trees with the FbQdDeView, zdyView and FbQdView helpers, and passes each tree or query DataSet
' to a matching head writer and row writer. The instance keeps per-list "first" flags so each
' view's DataInsert runs once per instance, and the db field is switched to proAZPath when that
' path is set. ExpExcelBAM builds a similar workbook from SQL queries alone.
Imports SqlDB
Imports NPOI.HSSF.UserModel
Imports System.IO
Imports System.Math
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports System.Data.SqlClient



Partial Public Class DataOutput
    Public Shared isShow As Boolean = True
    Public Shared floorCol As New Collection
    Public Shared gjNameCol As New Collection
    Public proTJGJPath As String
    Public proAZPath As String
    Dim db As DbClass
    Dim IsNode As String = "有子节点"
    Private mode As Integer
    Private FbQdIsLoad As Boolean = False
    Private _divisionQdDeLoaded As Boolean = False
    Private fbDeJJIsload As Boolean = False
    Private CsQdIsload As Boolean = False
    Private CsQdDeIsload As Boolean = False
    Private CsDeJJIsload As Boolean = False
    Private GCL_FBQDIsLoad As Boolean = False
    Private GCL_FBQdDeIsLoad As Boolean = False
    Private GCL_CSQDIsload As Boolean = False
    Private GCL_CSQdDeIsload As Boolean = False
    Private GCL_FBDeIsload As Boolean = False
    Private GCL_CSDeIsload As Boolean = False
    Private _quantitySummaryQdLoaded As Boolean = False
    ''' <summary>
    ''' Each flag read below (isFbQdDEFirst, isCSQdDEFirst, isswlGJFirst, IsswlGCLFirst) starts True
    ''' and is cleared right after the matching view's DataInsert, so a later export on the same
    ''' instance, or a later block in the same export, skips that insertion.
    ''' </summary>
    Private isGjFirst As Boolean = True
    Private _isDivisionQdFirst As Boolean = True
    Private isFbQdDEFirst As Boolean = True
    Private isFbDeFirst As Boolean = True
    Private isCSQdFirst As Boolean = True
    Private isCSQdDEFirst As Boolean = True
    Private isCSDeFirst As Boolean = True
    Private isZsFirst As Boolean = True
    Private isMCDFirst As Boolean = True
    Private zbFirst As Boolean = True
    Private isswlGJFirst As Boolean = True
    Private IsswlGCLFirst As Boolean = True
    Private zs_load As Boolean = False
    Private Mcd_load As Boolean = False
    ''' <summary>
    ''' A VB upper bound of 5 gives six elements, indexes 0 through 5.
    ''' </summary>
    Private itemIdx(5) As Integer
    ''' <summary>
    ''' These lists are passed to the views' init calls together with the result collections below.
    ''' </summary>
    Public gjQdDeList As New ArrayList
    Public _steelQdDeCol As New Collection
    Public gjswlCol As New Collection
    Public gjDeList As New ArrayList
    Public gjdeCol As New Collection
    Public fbQdList As New ArrayList
    Public fbQdDeList As New ArrayList
    Public fbDeList As New ArrayList
    Public csQdList As New ArrayList
    Public csQdDelist As New ArrayList
    Public csDeList As New ArrayList
    Public zslist As New ArrayList
    Public _decorationCol As New Collection
    Public _decorationQuantityCol As New Collection
    Public _decorationFloorIdCol As New Collection
    Public mcdList As New ArrayList
    ''' <summary>
    ''' qdkResultCol through sgCsdeResultCol are handed to GetDataClass.GetDataResluts in the order
    ''' used there, and swlResultCol to GetZDYDataResluts, before any view reads them.
    ''' </summary>
    Public qdkResultCol As New Collection
    Public DekResultCol As New Collection
    Public CsqdResultcol As New Collection
    Public CsdeResultCol As New Collection
    Public _steelDivisionQdResultCol As New Collection
    Public sgDekResultCol As New Collection
    Public sgCsqdResultcol As New Collection
    Public sgCsdeResultCol As New Collection
    Public swlResultCol As New Collection
    Private _floorArea As Double = 1

    ''' <summary>
    ''' Stores the two database paths only; no connection is opened until ExportSLMX runs.
    ''' </summary>
    Public Sub New(ByVal TJGJPath As String, ByVal AZPath As String)
        proTJGJPath = TJGJPath
        proAZPath = AZPath
    End Sub

    ''' <summary>
    ''' Returns False only when both paths are empty. With an empty proTJGJPath and a non-empty
    ''' proAZPath, it still goes on and logs in with proTJGJPath. Otherwise the result is whatever
    ''' ExpExcelBAM1 returns.
    ''' </summary>
    Public Function ExportSLMX(ByVal savePath As String) As Boolean
        If proTJGJPath = String.Empty AndAlso proAZPath = String.Empty Then
            Return False
        End If
        ' The shared g_db and the instance db are separate DbClass objects, each logged into the
        ' same path; the queries in this class go through db.
        g_db = New DbClass
        g_db.DbLogin(proTJGJPath, "<db-password>")
        db = New DbClass
        db.DbLogin(proTJGJPath, "<db-password>")
        Dim result As Boolean = ExpExcelBAM1(savePath)
        Return result
    End Function

    ''' <summary>
    ''' Returns False for an empty path, or after calling ClearData when any Try-guarded block
    ''' fails. It returns True after the final write and ClearData. Sheets are added in a fixed
    ''' order, and each one pairs a head writer with a row writer for the same layout.
    ''' </summary>
    Private Function ExpExcelBAM1(ByVal savePath As String) As Boolean
        If savePath = String.Empty Then
            Return False
        End If

        Dim tztj As String = "土建"
        Dim filename As String = savePath
        Dim workbook As New HSSFWorkbook()
        Dim sheet As HSSFSheet
        ' Starting row index handed to every row writer below.
        Dim rowNo As Integer = 2
        ' Collects the division tree and the measure tree so that the combined "土建结果1" sheet can
        ' show both.
        Dim mergeList As New ArrayList
        Dim dc As New GetDataClass
        ' Called on every export, before any view init, so the collections passed to the views
        ' hold the data GetDataClass supplies for this mode.
        dc.GetDataResluts(mode, qdkResultCol, DekResultCol, CsqdResultcol, CsdeResultCol, _steelDivisionQdResultCol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultCol)
        dc.GetZDYDataResluts(mode, swlResultCol)
        '1. 添加分部分项表
        Dim view As FbQdDeView
        view = New FbQdDeView
        Dim isNew As Boolean = True

        '1.1构建分部清单含定额
        If isNew Then
            Try
                view.init(fbQdDeList, qdkResultCol, DekResultCol, _steelDivisionQdResultCol, sgDekResultCol)
                ' DataInsert runs only on the first export for this list; after that, the view is
                ' built from init data alone.
                If isFbQdDEFirst Then
                    view.DataInsert(False, False, False, False)
                    isFbQdDEFirst = False
                End If
                ' Starts as Nothing and is filled by AddFbQdDeTree; the Nothing check keeps
                ' AddRange from receiving a null list.
                Dim fbQdDeMergeList As ArrayList = Nothing
                view.AddFbQdDeTree(view.list, True, False, fbQdDeMergeList)
                If fbQdDeMergeList IsNot Nothing Then   '插在分部分项表中，用于单元格合并
                    mergeList.AddRange(fbQdDeMergeList)
                End If

                ' tztj is the category text the row writer receives, and it is reset before each
                ' sheet.
                tztj = "分部清单含定额"
                sheet = workbook.CreateSheet("分部清单含定额1")
                ExcelHead(workbook, sheet, "分部清单含定额")
                CreateTJAZRowsByCol(fbQdDeMergeList, tztj, True, workbook, sheet, rowNo)

            Catch ex As Exception
                ' Every guarded failure runs ClearData before returning False, so the caller sees
                ' False and no workbook is written for that run.
                ClearData()
                Return False
            End Try

            Try
                ' A fresh view is built for the measure list, so tree state from the division view
                ' does not carry over.
                view = New FbQdDeView
                view.init(csQdDelist, CsqdResultcol, CsdeResultCol, sgCsqdResultcol, sgCsdeResultCol)
                If isCSQdDEFirst Then
                    view.DataInsert(False, False, False, False)
                    isCSQdDEFirst = False
                End If
                Dim csQdDeMergeList As ArrayList = Nothing
                view.AddFbQdDeTree(view.list, True, False, csQdDeMergeList)
                If csQdDeMergeList IsNot Nothing Then   '插在分部分项表中，用于单元格合并
                    mergeList.AddRange(csQdDeMergeList)
                End If

                tztj = "措施清单含定额"
                sheet = workbook.CreateSheet("措施清单含定额1")
                ExcelHead(workbook, sheet, "措施清单含定额")
                CreateTJAZRowsByCol(csQdDeMergeList, tztj, True, workbook, sheet, rowNo)
            Catch ex As Exception
                ClearData()
                Return False
            End Try

            Try
                ' This sheet reuses mergeList, which now holds the division rows followed by the
                ' measure rows.
                tztj = "土建"
                sheet = workbook.CreateSheet("土建结果1")
                ExcelHead(workbook, sheet, "晨曦计算结果")
                CreateTJAZRowsByCol(mergeList, tztj, True, workbook, sheet, rowNo)
            Catch ex As Exception
                ClearData()
                Return False
            End Try
            Try
                ' FileMode.Create creates or truncates the file, and the final write at the end
                ' replaces this content with the full workbook.
                Using file As New FileStream(filename, FileMode.Create)
                    workbook.Write(file)
                End Using
            Catch ex As IOException
                ClearData()
                Return False
            End Try

            ' -----------------------------------------------------------不用合并的
            Dim qdListBbfjFbQdDeList As ArrayList
            Try
                view = New FbQdDeView
                ' Passes Nothing where the first block passed the quota collections. These trees
                ' are not added to mergeList, so they appear only on their own sheets.
                view.init(fbQdDeList, qdkResultCol, Nothing, _steelDivisionQdResultCol, Nothing)
                ' isFbQdDEFirst was already cleared in the first block of this run, so DataInsert
                ' is skipped here.
                If isFbQdDEFirst Then
                    view.DataInsert(False, False, False, False)
                    isFbQdDEFirst = False
                End If
                qdListBbfjFbQdDeList = Nothing
                view.AddFbQdDeTree(view.list, True, False, qdListBbfjFbQdDeList)

                tztj = "分部清单"
                sheet = workbook.CreateSheet("分部清单1")
                ExcelHead(workbook, sheet, "分部清单")
                CreateTJAZRowsByCol(qdListBbfjFbQdDeList, tztj, True, workbook, sheet, rowNo)
            Catch ex As Exception
                ClearData()
                Return False
            End Try

            Try
                view = New FbQdDeView
                view.init(csQdDelist, CsqdResultcol, Nothing, sgCsqdResultcol, Nothing)
                ' Already cleared by the measure block above in the same run, so this DataInsert
                ' is skipped.
                If isCSQdDEFirst Then
                    view.DataInsert(False, False, False, False)
                    isCSQdDEFirst = False
                End If
                Dim csQdListBbfjFbQdDeList As ArrayList = Nothing
                view.AddFbQdDeTree(view.list, True, False, csQdListBbfjFbQdDeList)

                tztj = "措施清单"
                sheet = workbook.CreateSheet("措施清单1")
                ExcelHead(workbook, sheet, "措施清单")
                CreateTJAZRowsByCol(csQdListBbfjFbQdDeList, tztj, True, workbook, sheet, rowNo)
            Catch ex As Exception
                ClearData()
                Return False
            End Try
        End If

        '2.添加实物量明细表
        Dim Gjview As zdyView
        Gjview = New zdyView
        Try
            ' The three Nothing arguments fill the zdyView slots that have no data for this sheet;
            ' swlResultCol supplies the quantities.
            Gjview.init(gjQdDeList, swlResultCol, Nothing, Nothing, Nothing, _steelDivisionQdResultCol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultCol)
            If isswlGJFirst Then
                Gjview.DataInsert(False, False, False, False)
                isswlGJFirst = False
            End If
            Dim GjFbQdDeTree As ArrayList = Nothing
            ' AddZDYTree assigns GjFbQdDeTree through its last argument, and the tree is then
            ' written with the quantity-sheet header and row writer.
            Gjview.AddZDYTree(Gjview.list, True, False, GjFbQdDeTree)
            tztj = "实物量明细表"
            sheet = workbook.CreateSheet("实物量明细表1")
            ExcelSWLHead(workbook, sheet, "实物量明细表")
            CreateSWLRowsByCol(GjFbQdDeTree, tztj, True, workbook, sheet, rowNo)
        Catch ex As Exception
            ClearData()
            Return False
        End Try

        Dim Moreinfo As Boolean = True
        Dim ds As DataSet = Nothing
        Dim sql As String = String.Empty
        If Moreinfo Then
            '3.添加实物量汇总表
            Try
                Dim FbFbQdView As New FbQdView
                ' Builds the summary tree from fbQdList with the same quantity results that feed
                ' the detail sheet.
                FbFbQdView.init(fbQdList, swlResultCol, _steelDivisionQdResultCol)
                If IsswlGCLFirst Then
                    FbFbQdView.DataInsert(False, False, False, False)
                    IsswlGCLFirst = False
                End If
                Dim FbFbQdTree As ArrayList = Nothing
                FbFbQdView.AddZDYGCLTree(FbFbQdView.list, True, False, FbFbQdTree)
                tztj = "实物量汇总表"
                sheet = workbook.CreateSheet("实物量汇总表1")
                ExcelSWLHead(workbook, sheet, "实物量汇总表")
                CreateSWLRowsByCol(FbFbQdTree, tztj, True, workbook, sheet, rowNo)
            Catch ex As Exception
                ClearData()
                Return False
            End Try

            '4.添加装饰总表
            tztj = "装饰总表"
            sheet = workbook.CreateSheet("装饰总表1")
            ExcelZSHead(workbook, sheet, "装饰总表")
            ' Joins item details, results, items and classes, and keeps only rows with a non-zero
            ' pfid in the five listed finishing classes. Ordering by pfid, then by class id,
            ' groups each parent's rows in class-table order.
            sql = "select b.pfid,b.fno,a.pid,a.id ,a.parent_id,a.qd_no,a.qd_name,a.qd_dw,a.property,b.floorfrom,
              b.floorto,b.name, b.position,b.result,b.formula, b.orderid, b.cptclass
              from pub_cpt_item_detail a,ins_compute_result b,pub_cpt_item c ,pub_cpt_class d 
             where b.pid=a.id and pfid<>0 and  
             (b.cptclass='楼地面' or b.cptclass='踢脚线'or b.cptclass='内墙面' or b.cptclass='天棚' or b.cptclass='墙裙')and a.pid=c.id  and b.cptclass=d.typename 
            order by b.pfid,d.id"

            ' The queries here take no parameters, and because db is shared by every query, old
            ' parameters are cleared first.
            db.SqlParameters.Clear()
            ds = Nothing
            db.QueryInterfacePara(sql, ds, "")
            ' Sections 4 to 6 run outside any Try, so a query or writer failure here goes back to
            ' the caller instead of returning False.
            CreateZSRows(ds, tztj, workbook, sheet, rowNo)

            '5.添加门窗总表
            tztj = "门窗总表"
            sheet = workbook.CreateSheet("门窗总表1")
            ExcelMCDHead(workbook, sheet, "门窗总表")
            ' Selects only the six door, window and opening classes, ordered by class, so rows of
            ' one class sit together.
            sql = "select b.qd_no,b.countitem,a.TQD,a.remark,b.qd_dw,a.result,a.formula
                        from ins_compute_result a,pub_cpt_item_detail b
                        where ( a.cptclass='门' or  a.cptclass='窗' or a.cptclass='洞' or a.cptclass='飘窗' or a.cptclass='转角飘窗' or a.cptclass='门联窗' ) and a.pid=b.id 
                        order by a.cptclass"
            db.SqlParameters.Clear()
            ds = Nothing
            db.QueryInterfacePara(sql, ds, "")
            CreateMCDRows(ds, tztj, workbook, sheet, rowNo)

            '6.添加继承的门窗总表
            tztj = "门窗明细表"
            sheet = workbook.CreateSheet("门窗明细表1")
            ExcelMCDHead(workbook, sheet, "门窗明细表")
            ' Same columns as the previous query but read from ins_compute_result_naviswork, so
            ' both sheets can share ExcelMCDHead and CreateMCDRows.
            sql = "select b.qd_no,b.countitem,a.TQD,a.remark,b.qd_dw,a.result,a.formula
                        from ins_compute_result_naviswork a,pub_cpt_item_detail b
                        where ( a.cptclass='门' or  a.cptclass='窗' or a.cptclass='洞' or a.cptclass='飘窗' or a.cptclass='转角飘窗' or a.cptclass='门联窗' ) and a.pid=b.id 
                        order by a.cptclass"
            db.SqlParameters.Clear()
            ds = Nothing
            db.QueryInterfacePara(sql, ds, "")
            CreateMCDRows(ds, tztj, workbook, sheet, rowNo)
        End If

        '.添加钢筋
        Try
            tztj = "钢筋"
            sheet = workbook.CreateSheet("钢筋结果1")
            ExcelGJHead(workbook, sheet, "晨曦计算结果")
            ' CreateGJRows takes no category text; the rebar sheet layout comes from ExcelGJHead
            ' alone.
            sql = "select * from gj_compute_result"
            db.SqlParameters.Clear()
            ds = Nothing
            db.QueryInterfacePara(sql, ds, "")
            CreateGJRows(ds, workbook, sheet, rowNo)
        Catch ex As Exception
            ClearData()
            Return False
        End Try

        '7.添加安装分部分项

        Try
            ' The Nothing test comes first and short-circuits, so Length is never read on a null
            ' path.
            If Not proAZPath Is Nothing AndAlso proAZPath.Length > 0 Then
                ' Replaces the db field, so after this export the instance's db stays logged into
                ' proAZPath.
                db = New DbClass
                db.DbLogin(proAZPath, "<db-password>")
                tztj = "安装"
                sheet = workbook.CreateSheet("安装结果1")
                ExcelAZHead(workbook, sheet, "晨曦计算结果")

                ' The left join keeps results that have no matching detail, with NULL detail
                ' columns. Rows whose result text is '0' are dropped before the join to
                ' sys_qd_xmtz2.
                sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from ins_compute_zdy_result as a
left join pub_cpt_item_detail as b on a.pid =b.id where a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no"

                db.SqlParameters.Clear()
                ds = Nothing
                db.QueryInterfacePara(sql, ds, "")
                CreateTJAZRows(ds, tztj, workbook, sheet, rowNo)
            End If
        Catch ex As Exception

        End Try

        ' The install block's Catch is empty, so a failure there still reaches this write, and the
        ' workbook is saved without a complete install sheet.
        Try
            Using file As New FileStream(filename, FileMode.Create)
                workbook.Write(file)
            End Using
        Catch ex As IOException
            Return False
        End Try
        workbook = Nothing
        sheet = Nothing


        ' ClearData also runs on success, so every exit through this method after a guarded block
        ' calls it, except for an IOException in the final write.
        ClearData()
        Return True
    End Function

    ''' <summary>
    ''' Builds each sheet straight from a SQL query, with no view trees or result collections. It
    ''' uses the db field as it stands, so db must already be logged in. It returns False for an
    ''' empty path or a failed write, and other failures go back to the caller.
    ''' </summary>
    Private Function ExpExcelBAM(ByVal savePath As String) As Boolean
        If savePath = String.Empty Then
            Return False
        End If

        Dim tztj As String = "土建"
        Dim filename As String = savePath
        Dim workbook As New HSSFWorkbook()
        ' The first sheet is created here, before the loop of sections, and holds every non-zero
        ' result.
        Dim sheet As HSSFSheet = workbook.CreateSheet("土建结果1")
        Dim rowNo As Integer = 2
        ExcelHead(workbook, sheet, "计算结果")
        ' Putting tz_nr<>'' in the ON clause, not in a WHERE, keeps rows that have no non-empty
        ' description and leaves their tz_nr as NULL.
        Dim sql As String = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from ins_compute_result as a
left join pub_cpt_item_detail as b on a.pid =b.id where  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''
"

        db.SqlParameters.Clear()
        Dim tjs As DataSet = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)


        '1.添加分部分项
        tztj = "分部清单含定额"
        sheet = workbook.CreateSheet("分部清单含定额1")
        ExcelHead(workbook, sheet, "分部清单含定额")
        ' The inner join with pub_qdk drops results whose qd_no is not in pub_qdk. is_cs=0 picks
        ' division items here, and is_cs=1 picks measure items in the sheets below.
        sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from  ins_compute_result as a,pub_cpt_item_detail as b,pub_qdk as f where a.pid=b.id and f.is_cs=0 and b.qd_no=f.qd_no and  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)

        tztj = "分部清单"
        sheet = workbook.CreateSheet("分部清单1")
        ExcelHead(workbook, sheet, "分部清单")
        ' property='清单' keeps bill rows only, which separates this sheet from the previous one
        ' that also includes the rows under them.
        sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from  ins_compute_result as a,pub_cpt_item_detail as b,pub_qdk as f where a.pid=b.id and f.is_cs=0 and b.property='清单' and b.qd_no=f.qd_no and  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)

        tztj = "措施清单含定额"
        sheet = workbook.CreateSheet("措施清单含定额1")
        ExcelHead(workbook, sheet, "措施清单含定额")
        sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from  ins_compute_result as a,pub_cpt_item_detail as b,pub_qdk as f where a.pid=b.id and f.is_cs=1 and b.qd_no=f.qd_no and  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)

        tztj = "措施清单"
        sheet = workbook.CreateSheet("措施清单1")
        ExcelHead(workbook, sheet, "措施清单")
        sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from  ins_compute_result as a,pub_cpt_item_detail as b,pub_qdk as f where a.pid=b.id and f.is_cs=1 and b.property='清单' and b.qd_no=f.qd_no and  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)

        '--2.2添加实物量明细表
        tztj = "实物量明细表"
        sheet = workbook.CreateSheet("实物量明细表1")
        ExcelSWLHead(workbook, sheet, "实物量明细表")
        ' Custom results are joined with sys_cpt_zdy_detail, not pub_cpt_item_detail, which
        ' supplies countitem for the quantity layout.
        sql = "select b.qd_no,b.countitem,a.id,a.pid,a.cptclass,a.floorfrom,a.floorto,a.position,a.name,a.fid,a.TQD,a.remark,b.qd_dw,a.result,a.formula from ins_compute_zdy_result as a ,sys_cpt_zdy_detail as b where a.pid=b.id"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateSWLRows(tjs, tztj, workbook, sheet, rowNo)

        '--2.3添加实物量汇总表
        tztj = "实物量汇总表"
        sheet = workbook.CreateSheet("实物量汇总表1")
        ExcelSWLHead(workbook, sheet, "实物量汇总表")
        ' Same query text as the detail sheet, so both quantity sheets get the same rows through
        ' CreateSWLRows.
        sql = "select b.qd_no,b.countitem,a.id,a.pid,a.cptclass,a.floorfrom,a.floorto,a.position,a.name,a.fid,a.TQD,a.remark,b.qd_dw,a.result,a.formula from ins_compute_zdy_result as a ,sys_cpt_zdy_detail as b where a.pid=b.id"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateSWLRows(tjs, tztj, workbook, sheet, rowNo)

        '4.添加装饰总表
        tztj = "装饰总表"
        sheet = workbook.CreateSheet("装饰总表1")
        ExcelZSHead(workbook, sheet, "装饰总表")
        sql = "select b.pfid,b.fno,a.pid,a.id ,a.parent_id,a.qd_no,a.qd_name,a.qd_dw,a.property,b.floorfrom,
              b.floorto,b.name, b.position,b.result,b.formula, b.orderid, b.cptclass
              from pub_cpt_item_detail a,ins_compute_result b,pub_cpt_item c ,pub_cpt_class d 
             where b.pid=a.id and pfid<>0 and  
             (b.cptclass='楼地面' or b.cptclass='踢脚线'or b.cptclass='内墙面' or b.cptclass='天棚' or b.cptclass='墙裙')and a.pid=c.id  and b.cptclass=d.typename 
            order by b.pfid,d.id"

        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateZSRows(tjs, tztj, workbook, sheet, rowNo)

        '5.添加门窗总表
        tztj = "门窗总表"
        sheet = workbook.CreateSheet("门窗总表1")
        ExcelMCDHead(workbook, sheet, "门窗总表")
        sql = "select b.qd_no,b.countitem,a.TQD,a.remark,b.qd_dw,a.result,a.formula
                        from ins_compute_result a,pub_cpt_item_detail b
                        where ( a.cptclass='门' or  a.cptclass='窗' or a.cptclass='洞' or a.cptclass='飘窗' or a.cptclass='转角飘窗' or a.cptclass='门联窗' ) and a.pid=b.id 
                        order by a.cptclass"
        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateMCDRows(tjs, tztj, workbook, sheet, rowNo)

        '6.添加继承的门窗总表
        tztj = "门窗明细表"
        sheet = workbook.CreateSheet("门窗明细表1")
        ExcelMCDHead(workbook, sheet, "门窗明细表")
        sql = "select b.qd_no,b.countitem,a.TQD,a.remark,b.qd_dw,a.result,a.formula
                        from ins_compute_result_naviswork a,pub_cpt_item_detail b
                        where ( a.cptclass='门' or  a.cptclass='窗' or a.cptclass='洞' or a.cptclass='飘窗' or a.cptclass='转角飘窗' or a.cptclass='门联窗' ) and a.pid=b.id 
                        order by a.cptclass"
        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateMCDRows(tjs, tztj, workbook, sheet, rowNo)

        '.添加钢筋
        tztj = "钢筋"
        sheet = workbook.CreateSheet("钢筋结果1")
        ' Unlike ExpExcelBAM1, this version writes the install sheet with ExcelHead rather than
        ' ExcelAZHead.
        ExcelGJHead(workbook, sheet, "计算结果")
        sql = "select * from gj_compute_result"
        db.SqlParameters.Clear()
        tjs = Nothing
        db.QueryInterfacePara(sql, tjs, "")
        CreateGJRows(tjs, workbook, sheet, rowNo)

        '7.添加安装分部分项
        If Not proAZPath Is Nothing AndAlso proAZPath.Length > 0 Then
            ' Switches db to proAZPath for the install query and leaves it there.
            db = New DbClass
            db.DbLogin(proAZPath, "<db-password>")
            tztj = "安装"
            sheet = workbook.CreateSheet("安装结果1")
            ExcelHead(workbook, sheet, "计算结果")

            sql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from ins_compute_zdy_result as a
left join pub_cpt_item_detail as b on a.pid =b.id where  a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"

            db.SqlParameters.Clear()
            tjs = Nothing
            db.QueryInterfacePara(sql, tjs, "")
            CreateTJAZRows(tjs, tztj, workbook, sheet, rowNo)
        End If


        Try
            Using file As New FileStream(filename, FileMode.Create)
                workbook.Write(file)
            End Using
        Catch ex As IOException
            ' Only an IOException is caught here; the earlier query and writer calls have no
            ' handler.
            Return False
        End Try
        workbook = Nothing
        sheet = Nothing
        Return True
    End Function
End Class
