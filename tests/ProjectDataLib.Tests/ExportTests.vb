Imports System.IO
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The exports, each on the sample project database, started the way a caller starts them.
''' </summary>
Public Class ExportTests
    ''' <summary>
    ''' Tests run one at a time, as set by the assembly attribute above, because g_db is a shared
    ''' module field that some tests reset to Nothing.
    ''' </summary>
    <Fact>
    Public Sub ExportSLMX_WritesEverySheetFromTheProject()
        Using db As New ProjectDb()
            Dim xls As String = Path.Combine(db.Folder, "out.xls")
            ' The project file also serves as the second database path, so the installation sheets
            ' are filled from it.
            Assert.True(New DataOutput(db.DbPath, db.DbPath).ExportSLMX(xls))
            Dim book = ProjectDb.ReadBook(xls)
            ' The sheet names and their order must match exactly; each name ends in 1 because each
            ' sheet is the first of its kind.
            Assert.Equal({"分部清单含定额1", "措施清单含定额1", "土建结果1", "分部清单1", "措施清单1", "实物量明细表1",
                          "实物量汇总表1", "装饰总表1", "门窗总表1", "门窗明细表1", "钢筋结果1", "安装结果1"}, ProjectDb.SheetNames(book))
            ' The first bill row: feature text, its extra quantity added to formula and result.
            Assert.Equal("(1)混凝土强度等级:C30", ProjectDb.Cell(book, "土建结果1", 1, 0))
            ' Row 0 holds the header, so row 1 is the first data row; the formula's 0.5*0.5*3 =
            ' 0.75, plus the extra 0.1, gives the 0.85 checked next.
            Assert.Equal("0.5*0.5*3+0.1", ProjectDb.Cell(book, "土建结果1", 1, 15))
            Assert.Equal("0.85", ProjectDb.Cell(book, "土建结果1", 1, 16))
            ' The bill's rows on both floors come before its norm; measure items follow the division's.
            Assert.Equal("2", ProjectDb.Cell(book, "土建结果1", 2, 7))
            Assert.Equal("现浇混凝土 矩形柱", ProjectDb.Cell(book, "土建结果1", 3, 2))
            Assert.Equal("矩形柱模板", ProjectDb.Cell(book, "土建结果1", 7, 2))
            ' The summary sheet carries the physical-quantity header its rows are written under.
            Assert.Equal("countitem", ProjectDb.Cell(book, "实物量汇总表1", 0, 1))
            ' The manual entry of custom item Z001 joins it.
            Dim detail = book.GetSheet("实物量明细表1")
            ' Range(1, LastRowNum) yields rows 1 to LastRowNum, which skips the header row.
            Assert.Contains(Enumerable.Range(1, detail.LastRowNum).Select(Function(r) detail.GetRow(r)),
                            Function(r) r.GetCell(8).ToString() = "手工项" AndAlso r.GetCell(0).ToString().StartsWith("Z00") AndAlso r.GetCell(13).ToString() = "1.2")
            Assert.Equal("楼地面", ProjectDb.Cell(book, "装饰总表1", 1, 6))
            Assert.Equal("010801001", ProjectDb.Cell(book, "门窗明细表1", 1, 0))
            Assert.Equal("KZ1", ProjectDb.Cell(book, "钢筋结果1", 1, 21))
            Assert.Equal("PVC", ProjectDb.Cell(book, "安装结果1", 1, 0))
        End Using
    End Sub

    <Fact>
    Public Sub ExportSLMX_ProjectWithABillUnderTwoDivisionsAndAFloorNoteWithoutColon()
        ' The extra statements run on the sample project before the test: a second division that
        ' lists bill 010502001 again, and a result whose note has no colon.
        Using db As New ProjectDb("insert into pub_fb values(2,'模板工程',2)",
                                  "insert into pub_qdk values(2,0,'010502001','矩形柱','m3',4)",
                                  "insert into ins_compute_result_naviswork values(9,11,3,3,'','框架柱','1',103,'KZ1','A/3','0.5*0.5*3',0.75,103,7,'增加层数2层','')")
            Dim xls As String = Path.Combine(db.Folder, "out.xls")
            ' The export must still succeed with the duplicated bill code.
            Assert.True(New DataOutput(db.DbPath, db.DbPath).ExportSLMX(xls))
            ' The norm of the bill listed twice is still found, and the note is kept as written.
            Dim sheet = ProjectDb.ReadBook(xls).GetSheet("土建结果1")
            Assert.Contains(Enumerable.Range(1, sheet.LastRowNum).Select(Function(r) sheet.GetRow(r)),
                            Function(r) r.GetCell(2).ToString() = "现浇混凝土 矩形柱" AndAlso r.GetCell(19).ToString() = "增加层数2层")
        End Using
    End Sub

    <Fact>
    Public Sub ExportSLMX_LeavesZeroInstallationResultsOut()
        ' Adds an installation result whose formula and result are both zero.
        Using db As New ProjectDb("insert into ins_compute_zdy_result values(2,50,1,1,'','框架柱','1',102,'KZ2','A/2','0',0,102,2,'','')")
            Dim xls As String = Path.Combine(db.Folder, "out.xls")
            Assert.True(New DataOutput(db.DbPath, db.DbPath).ExportSLMX(xls))
            ' A LastRowNum of 1 means the header plus a single data row, so the zero row added
            ' nothing.
            Assert.Equal(1, ProjectDb.ReadBook(xls).GetSheet("安装结果1").LastRowNum)
        End Using
    End Sub

    <Fact>
    Public Sub ExportSLMX1_CalledFirstWritesTheCombinedRebarAndInstallationSheets()
        Using db As New ProjectDb()
            ' Clearing g_db makes this the first export of the run, so ExportSLMX1 must log in to
            ' the project by itself.
            g_db = Nothing
            Dim xls As String = Path.Combine(db.Folder, "silent.xls")
            Assert.True(New DataOutput(db.DbPath, db.DbPath).ExportSLMX1(xls))
            Dim book = ProjectDb.ReadBook(xls)
            Assert.Equal({"土建结果1", "钢筋结果1", "安装结果1"}, ProjectDb.SheetNames(book))
            ' Eight data rows under the header row.
            Assert.Equal(8, book.GetSheet("土建结果1").LastRowNum)
            Assert.Equal("010502001", ProjectDb.Cell(book, "土建结果1", 1, 1))
            Assert.Equal("纵筋", ProjectDb.Cell(book, "钢筋结果1", 1, 22))
        End Using
    End Sub

    <Fact>
    Public Sub ExportSLMXToSQLite_CalledFirstReplacesTheDivisionAndMeasureRows()
        Using db As New ProjectDb()
            g_db = Nothing
            ' Row 99 is already in FBFXQDDE before the export runs.
            Dim target As String = OutputDb(db, "insert into FBFXQDDE (id) values (99)")
            Assert.True(New DataOutput(db.DbPath, "").ExportSLMXToSQLite(target))
            Dim division = ProjectDb.Rows(target, "select path, qd_no, result, floorfrom from FBFXQDDE order by id")
            ' Six rows and no row 99, so the export replaced the table's old rows rather than
            ' adding to them.
            Assert.Equal(6, division.Count)
            ' SQLite integer columns come back as Long, hence CObj(1L) for floorfrom.
            Assert.Equal({"(1)混凝土种类:商品混凝土(2)混凝土强度等级:C30", "010502001", "0.85", CObj(1L)}, division(0))
            Assert.Equal("5-11", division(2)(1))
            ' UNION ALL puts FBFXQDDE's six rows first, so indexes 6 and 7 are the first two
            ' CSQDDE rows.
            Dim measure = ProjectDb.Rows(target, "select qd_no, pro from FBFXQDDE union all select qd_no, pro from CSQDDE")
            Assert.Equal({"011702002", "措施清单"}, measure(6))
            Assert.Equal({"17-50", "措施定额"}, measure(7))
        End Using
    End Sub

    <Fact>
    Public Sub ExportSLMXToSQLite_ProjectWithoutMeasureItems()
        ' Removes every measure bill, so the export has no measure rows to write.
        Using db As New ProjectDb("delete from pub_qdk where is_cs=1")
            Dim target As String = OutputDb(db, "insert into CSQDDE (id, qd_no) values (1, 'kept')")
            Assert.True(New DataOutput(db.DbPath, "").ExportSLMXToSQLite(target))
            Assert.Equal(6, ProjectDb.Rows(target, "select * from FBFXQDDE").Count)
            ' CSQDDE keeps its existing row when there are no measure items to replace it.
            Assert.Equal("kept", ProjectDb.Rows(target, "select qd_no from CSQDDE").Single()(0))
        End Using
    End Sub

    ''' <summary>
    ''' The caller's output file: the two tables the export fills.
    ''' </summary>
    Private Shared Function OutputDb(db As ProjectDb, extraSql As String) As String
        Dim target As String = Path.Combine(db.Folder, "out.sqlite")
        Dim columns As String = "(id integer, path text, qd_no text, qd_na text, dw text, pro text, formula text, result text, cptclass text, remark text, TQD text, floorfrom integer, fid integer)"
        ' The extra SQL is appended after the two CREATE statements and runs in the same call.
        ProjectDb.Execute(target, "create table FBFXQDDE " & columns & "; create table CSQDDE " & columns & ";" & extraSql)
        Return target
    End Function
End Class
