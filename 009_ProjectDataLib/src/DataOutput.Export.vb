' Exports the project's computed quantity results, either to an Excel .xls workbook built with
' NPOI or to tables in a SQLite file. ExportSLMX is the interactive entry point and ExportSLMX1
' the silent one. Both log the shared DbClass sessions into the project database and then call
' ExpExcel. ExpExcel and ExportSLMXToSQLite fill the shared result collections through
' GetDataClass, build list-with-quota trees with FbQdDeView, write them out, and finish with
' ClearData so the next export starts from empty collections. ExpExcel1 builds a similar workbook
' directly from SQL queries on ins_compute_result_naviswork.
Imports System.IO

Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel
Imports System.Windows.Forms
Imports SqlDB
Partial Public Class DataOutput


    ''' <summary>
    ''' Sets up a seven-column sheet: hidden gridlines, fixed widths, a bold bordered header row
    ''' (qd_no … formula) in row 0, and portrait A3 printing. The first 16pt centered style is built
    ''' but never given to a cell; only the second style is used, for the header cells.
    ''' </summary>
    Private Sub ExcelMCDHead(workbook As HSSFWorkbook, curSheet As HSSFSheet, headStr As String)
        curSheet.DisplayGridlines = False '不显示网格线

        Dim NewCell As HSSFCell
        Dim NewRow As HSSFRow

        Dim font As HSSFFont
        Dim style As HSSFCellStyle
        font = workbook.CreateFont '定义一个NPOI字体类
        font.FontHeightInPoints = 16
        font.Boldweight = FontBoldWeight.Bold
        style = workbook.CreateCellStyle
        style.SetFont(font)
        style.Alignment = NPOI.SS.UserModel.HorizontalAlignment.CenterSelection
        style.VerticalAlignment = VerticalAlignment.Center
        style.WrapText = True
        ' NPOI widths are in 1/256ths of a character, so 2560 is 10 characters, 3840 is 15 and
        ' 7680 is 30, giving the third column double room.
        curSheet.SetColumnWidth(0, 2560)
        curSheet.SetColumnWidth(1, 3840)
        curSheet.SetColumnWidth(2, 7680)
        curSheet.SetColumnWidth(3, 3840)
        curSheet.SetColumnWidth(4, 3840)
        curSheet.SetColumnWidth(5, 3840)
        curSheet.SetColumnWidth(6, 3840)

        ' Reassigning font and style creates new workbook objects rather than changing the first
        ' ones, so the header cells get 11pt bold, centered, thin borders on all four sides and
        ' wrapped text.
        font = workbook.CreateFont '定义一个NPOI字体类
        font.FontHeightInPoints = 11
        font.Boldweight = FontBoldWeight.Bold
        style = workbook.CreateCellStyle
        style.SetFont(font)
        style.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        style.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        style.WrapText = True

        ' Headers go in row 0, so the data writers for this sheet must start at a later row.
        NewRow = curSheet.CreateRow(0)

        NewCell = NewRow.CreateCell(0)
        NewCell.SetCellValue("qd_no")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(1)
        NewCell.SetCellValue("countitem")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(2)
        NewCell.SetCellValue("TQD")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(3)
        NewCell.SetCellValue("remark")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(4)
        NewCell.SetCellValue("qd_dw")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(5)
        NewCell.SetCellValue("result")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(6)
        NewCell.SetCellValue("formula")
        NewCell.CellStyle = style

        curSheet.PrintSetup.Landscape = False '纵向
        curSheet.PrintSetup.PaperSize = 8 ' 设置纸张为A3
    End Sub

    ''' <summary>
    ''' Same layout as ExcelMCDHead but with seventeen columns, covering ids, parent links, list
    ''' fields, floor range, position, result, formula, orderid and cptclass.
    ''' </summary>
    Private Sub ExcelZSHead(workbook As HSSFWorkbook, curSheet As HSSFSheet, headStr As String)
        curSheet.DisplayGridlines = False '不显示网格线

        Dim NewCell As HSSFCell
        Dim NewRow As HSSFRow

        Dim font As HSSFFont
        Dim style As HSSFCellStyle
        font = workbook.CreateFont '定义一个NPOI字体类
        font.FontHeightInPoints = 16
        font.Boldweight = FontBoldWeight.Bold
        style = workbook.CreateCellStyle
        style.SetFont(font)
        style.Alignment = NPOI.SS.UserModel.HorizontalAlignment.CenterSelection
        style.VerticalAlignment = VerticalAlignment.Center
        style.WrapText = True
        ' In 1/256-character units, 2560 is 10 characters, 3840 is 15, 7680 is 30 and 12800
        ' (column 15) is 50.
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
        font = workbook.CreateFont '定义一个NPOI字体类
        font.FontHeightInPoints = 11
        font.Boldweight = FontBoldWeight.Bold
        style = workbook.CreateCellStyle
        style.SetFont(font)
        style.Alignment = NPOI.SS.UserModel.HorizontalAlignment.Center
        style.BorderBottom = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderRight = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderTop = NPOI.SS.UserModel.BorderStyle.Thin
        style.BorderLeft = NPOI.SS.UserModel.BorderStyle.Thin
        style.WrapText = True

        ' Each CreateCell index below matches the SetColumnWidth index above, so adding a column
        ' means adding both.
        NewRow = curSheet.CreateRow(0)

        NewCell = NewRow.CreateCell(0)
        NewCell.SetCellValue("pfid")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(1)
        NewCell.SetCellValue("fno")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(2)
        NewCell.SetCellValue("pid")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(3)
        NewCell.SetCellValue("id")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(4)
        NewCell.SetCellValue("parent_id")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(5)
        NewCell.SetCellValue("qd_no")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(6)
        NewCell.SetCellValue("qd_name")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(7)
        NewCell.SetCellValue("qd_dw")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(8)
        NewCell.SetCellValue("property")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(9)
        NewCell.SetCellValue("floorfrom")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(10)
        NewCell.SetCellValue("floorto")
        NewCell.CellStyle = style
        NewCell = NewRow.CreateCell(11)
        NewCell.SetCellValue("name")
        NewCell.CellStyle = style
        NewCell = NewRow.CreateCell(12)
        NewCell.SetCellValue("position")
        NewCell.CellStyle = style
        NewCell = NewRow.CreateCell(13)
        NewCell.SetCellValue("result")
        NewCell.CellStyle = style


        NewCell = NewRow.CreateCell(14)
        NewCell.SetCellValue("formula")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(15)
        NewCell.SetCellValue("orderid")
        NewCell.CellStyle = style

        NewCell = NewRow.CreateCell(16)
        NewCell.SetCellValue("cptclass")
        NewCell.CellStyle = style


        curSheet.PrintSetup.Landscape = False '纵向
        curSheet.PrintSetup.PaperSize = 8 ' 设置纸张为A3
    End Sub

    ''' <summary>
    ''' Interactive export. It asks for the project database when proTJGJPath is empty, logs in,
    ''' asks where to save, runs ExpExcel and reports success or failure in a message box.
    ''' </summary>
    Public Sub ExportSLMX()
        If proTJGJPath = String.Empty Then
            Dim openfiledialog1 As New OpenFileDialog
            Dim sPath As String = Application.StartupPath
            ' The default browse folder is resolved relative to the executable's startup folder
            ' and created if it is missing, so the dialog always opens in an existing directory.
            sPath &= "\..\..\publish\SWSL\Data\Default"
            If Directory.Exists(sPath) = False Then
                Directory.CreateDirectory(sPath)
            End If
            openfiledialog1.InitialDirectory = sPath
            openfiledialog1.Filter = "sdf文件(*.*)|*.*"
            openfiledialog1.DefaultExt = "*"
            openfiledialog1.Title = "打开"
            If openfiledialog1.ShowDialog = DialogResult.Cancel Then
                Exit Sub
            End If
            ' The chosen file is kept in proTJGJPath, so later calls skip this dialog and reuse
            ' the same database.
            proTJGJPath = openfiledialog1.FileName
        Else

        End If
        ' Two separate sessions are opened on the same file. ExpExcel reads rebar results through
        ' db, and db may later be replaced by an installation-database session.
        g_db = New DbClass
        g_db.DbLogin(proTJGJPath, "YOUR_DB_PASSWORD")
        db = New DbClass
        db.DbLogin(proTJGJPath, "YOUR_DB_PASSWORD")
        ''导出算量
        Dim m_dialog As New SaveFileDialog
        m_dialog.Filter = "计算式(*.xls)|*.xls"
        m_dialog.DefaultExt = "xls"
        m_dialog.Title = "导出算量明细"
        m_dialog.FileName = "云帆计算结果"
        ' Cancelling here returns after both logins have already run, so g_db and db stay pointed
        ' at the project database.
        If m_dialog.ShowDialog = DialogResult.Cancel Then
            Exit Sub
        End If
        Dim savePath As String = m_dialog.FileName
        Dim result As Boolean = ExpExcel(savePath)
        MsgBox(If(result, "导出算量明细成功", "导出算量明细失败"), MsgBoxStyle.OkOnly, "提示")
    End Sub

    ''' <summary>
    ''' Non-interactive form of ExportSLMX. It returns False at once when no project path is set,
    ''' and otherwise returns ExpExcel's result for the given file.
    ''' </summary>
    Public Function ExportSLMX1(savePath As String) As Boolean
        If proTJGJPath = String.Empty Then
            Return False
        Else

        End If
        g_db = New DbClass
        g_db.DbLogin(proTJGJPath, "YOUR_DB_PASSWORD")
        db = New DbClass
        db.DbLogin(proTJGJPath, "YOUR_DB_PASSWORD")
        Dim result As Boolean = ExpExcel(savePath)
        Return result
    End Function

    ''' <summary>
    ''' Writes the division list-with-quota tree to table FBFXQDDE and the measure list-with-quota
    ''' tree to table CSQDDE in the given SQLite file. It returns False if either stage throws, and
    ''' True otherwise.
    ''' </summary>
    Public Function ExportSLMXToSQLite(sqlitePath As String) As Boolean
        If proTJGJPath = String.Empty Then
            Return False
        Else

        End If
        ' Only g_db is logged in here; db is not touched, because this path does no rebar or
        ' installation queries.
        g_db = New DbClass
        g_db.DbLogin(proTJGJPath, "YOUR_DB_PASSWORD")
        Dim orderList As New ArrayList
        Dim getdata As New GetDataClass
        Dim qdDeView As FbQdDeView
        ''分部清单含定额
        getdata.GetDataResluts(mode, qdkResultCol, DekResultCol, CsqdResultcol, CsdeResultCol, _steelDivisionQdResultCol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultCol)
        ' GetDataResluts, called just above, fills the shared result collections that init
        ' receives next, so it must run first.
        qdDeView = New FbQdDeView
        Try
            qdDeView.init(fbQdDeList, qdkResultCol, DekResultCol, _steelDivisionQdResultCol, sgDekResultCol)
            ' DataInsert runs only while isFbQdDEFirst is True. ClearData does not reset that
            ' flag, so later exports in the same session skip this step.
            If isFbQdDEFirst Then
                qdDeView.DataInsert(False, False, False, False)
                isFbQdDEFirst = False
            End If
            Dim TQDList As ArrayList = Nothing
            ' TQDList starts as Nothing and is tested after the call, so it only holds rows if
            ' AddFbQdDeTree assigns it.
            qdDeView.AddFbQdDeTree(qdDeView.list, True, False, TQDList)
            If TQDList IsNot Nothing AndAlso TQDList.Count > 0 Then
                orderList.AddRange(TQDList)
                ' Writing happens only for a non-empty tree, so an empty result leaves the
                ' existing FBFXQDDE rows in place.
                InsertDataToSQLite(sqlitePath, TQDList, "FBFXQDDE")
            End If
        Catch ex As Exception
            ' A failure clears the shared collections before returning, so a later export does not
            ' reuse half-built data.
            ClearData()
            Return False
        End Try


        ''措施清单含定额
        Try
            ' A fresh view is built over the measure-list collections, repeating the division
            ' steps with the isCSQdDEFirst flag.
            qdDeView = New FbQdDeView
            qdDeView.init(csQdDelist, CsqdResultcol, CsdeResultCol, sgCsqdResultcol, sgCsdeResultCol)
            If isCSQdDEFirst Then
                qdDeView.DataInsert(False, False, False, False)
                isCSQdDEFirst = False
            End If
            Dim TQDList As ArrayList = Nothing
            qdDeView.AddFbQdDeTree(qdDeView.list, True, False, TQDList)
            If TQDList IsNot Nothing AndAlso TQDList.Count > 0 Then
                orderList.AddRange(TQDList)
                InsertDataToSQLite(sqlitePath, TQDList, "CSQDDE")
            End If
        Catch ex As Exception
            ClearData()
            Return False
        End Try
        ClearData()
        Return True
    End Function

    ''' <summary>
    ''' Replaces the contents of tableName with the rows of orderList. Each element of orderList is
    ''' itself an ArrayList of DataResluts, and the rows are flattened in order.
    ''' </summary>
    Private Sub InsertDataToSQLite(sqlitePath As String, orderList As ArrayList, tableName As String)
        ' Nothing or an empty list returns before the DELETE, so the table keeps its old rows.
        If orderList Is Nothing OrElse orderList.Count = 0 Then
            Return
        End If
        Dim connString As String = "Data Source=" & sqlitePath
        Dim sqliteConn As SQLite.SQLiteConnection

        sqliteConn = New SQLite.SQLiteConnection(connString)
        sqliteConn.Open()
        Dim sql As String = ""
        Dim sqlitecmd As SQLite.SQLiteCommand = Nothing
        ' Every row is deleted before inserting, so each export replaces the table rather than
        ' appending to it.
        sql = "delete from  " & tableName
        sqlitecmd = New SQLite.SQLiteCommand(sql, sqliteConn)
        sqlitecmd.ExecuteNonQuery()
        ' One counter runs across all inner lists. For example, inner lists of 3 and 2 rows get
        ' ids 1 to 5.
        Dim i As Integer = 1
        For Each resultList As ArrayList In orderList
            For Each dataResult As DataResluts In resultList
                Dim path As String = ""
                Dim parentId As String = ""
                ' GetTz is called for each row before its insert to produce the path value, and it
                ' is also given the row's TQD and remark.
                GetTz(dataResult.qd_no, dataResult, path, dataResult.TQD, dataResult.remark, True)
                ' The INSERT has no column list, so the table must have exactly these thirteen
                ' columns in this order.
                sql = "insert into " & tableName & " values(@id,@path,@qd_no,@qd_na,@dw,@pro,@formula,@result,@cptclass,@remark,@TQD,@floorfrom,@fid)"
                sqlitecmd = New SQLite.SQLiteCommand(sql, sqliteConn)
                sqlitecmd.Parameters.AddWithValue("@id", i)
                sqlitecmd.Parameters.AddWithValue("@path", path)
                sqlitecmd.Parameters.AddWithValue("@qd_no", dataResult.qd_no)
                sqlitecmd.Parameters.AddWithValue("@qd_na", dataResult.qd_na)
                sqlitecmd.Parameters.AddWithValue("@dw", dataResult.dw)
                sqlitecmd.Parameters.AddWithValue("@pro", dataResult.pro)
                sqlitecmd.Parameters.AddWithValue("@formula", dataResult.formula)
                ' result is stored as text via CStr, not as a number.
                sqlitecmd.Parameters.AddWithValue("@result", CStr(dataResult.result))
                sqlitecmd.Parameters.AddWithValue("@cptclass", dataResult.cptclass)
                sqlitecmd.Parameters.AddWithValue("@remark", dataResult.remark)
                sqlitecmd.Parameters.AddWithValue("@TQD", dataResult.TQD)
                sqlitecmd.Parameters.AddWithValue("@floorfrom", dataResult.floorfrom)
                sqlitecmd.Parameters.AddWithValue("@fid", dataResult.fid)
                sqlitecmd.ExecuteNonQuery()
                i = i + 1
            Next

        Next
        sqliteConn.Close()
    End Sub


    ''' <summary>
    ''' Opens the SQLite file at sqlitePath and applies pwd with SetPassword. A pwd of Nothing
    ''' returns without opening; any other string is passed on.
    ''' </summary>
    Private Sub SetSQLitePassword(sqlitePath As String, pwd As String)
        If pwd Is Nothing Then
            Return
        End If
        Dim connString As String = "Data Source=" & sqlitePath
        Dim sqliteConn As SQLite.SQLiteConnection

        sqliteConn = New SQLite.SQLiteConnection(connString)
        sqliteConn.Open()
        ' Errors from SetPassword are caught and ignored, and the connection is closed either way.
        Try
            sqliteConn.SetPassword(pwd)
        Catch ex As Exception
        End Try

        sqliteConn.Close()
    End Sub

    ''' <summary>
    ''' Builds the Excel workbook and writes it to savePath. Sheets are added in order for the
    ''' combined list-with-quota results, rebar from gj_compute_result, and installation results
    ''' when proAZPath is set. It returns False on an empty path or on a failure in any stage except
    ''' installation.
    ''' </summary>
    Private Function ExpExcel(savePath As String) As Boolean
        If savePath = String.Empty Then
            Return False
        End If
        Dim ele As String = "土建"
        Dim filename As String = savePath

        Dim book As New HSSFWorkbook
        Dim printsheet As HSSFSheet
        ' Row index passed to every row writer as the starting row. Headers occupy row 0, so data
        ' begins at 2.
        Dim i As Integer = 2

        '''直接获取最终结果
        Dim orderList As New ArrayList
        Dim getdata As New GetDataClass
        Dim qdDeView As FbQdDeView

        ''分部清单含定额
        getdata.GetDataResluts(mode, qdkResultCol, DekResultCol, CsqdResultcol, CsdeResultCol, _steelDivisionQdResultCol, sgDekResultCol, sgCsqdResultcol, sgCsdeResultCol)
        Dim isQd As Boolean = False
        qdDeView = New FbQdDeView
        Try
            qdDeView.init(fbQdDeList, qdkResultCol, DekResultCol, _steelDivisionQdResultCol, sgDekResultCol)
            If isFbQdDEFirst Then
                qdDeView.DataInsert(False, False, False, False)
                isFbQdDEFirst = False
            End If
            Dim TQDList As ArrayList = Nothing
            qdDeView.AddFbQdDeTree(qdDeView.list, True, False, TQDList)
            ' Unlike the SQLite export, an empty but non-Nothing tree is still added here.
            If TQDList IsNot Nothing Then
                orderList.AddRange(TQDList)
            End If
            If isQd Then
                ele = "分部清单含定额"
                'sheet中放分部清单含定额
                printsheet = book.CreateSheet("分部清单含定额1")
                ExcelHead(book, printsheet, "分部清单含定额")
                CreateTJAZRowsByCol(TQDList, ele, True, book, printsheet, i)
            End If

        Catch ex As Exception
            ClearData()
            Return False
        End Try


        ''措施清单含定额
        Try


            qdDeView = New FbQdDeView
            qdDeView.init(csQdDelist, CsqdResultcol, CsdeResultCol, sgCsqdResultcol, sgCsdeResultCol)
            If isCSQdDEFirst Then
                qdDeView.DataInsert(False, False, False, False)
                isCSQdDEFirst = False
            End If
            Dim TQDList As ArrayList = Nothing
            qdDeView.AddFbQdDeTree(qdDeView.list, True, False, TQDList)
            If TQDList IsNot Nothing Then
                orderList.AddRange(TQDList)
            End If

            If isQd Then
                ele = "措施清单含定额"
                'sheet中放措施清单含定额
                printsheet = book.CreateSheet("措施清单含定额1")
                ExcelHead(book, printsheet, "措施清单含定额")
                CreateTJAZRowsByCol(TQDList, ele, True, book, printsheet, i)
            End If

        Catch ex As Exception
            ClearData()
            Return False
        End Try


        ''放导出的算量结果
        Try
            ' One sheet receives orderList, which is the division tree followed by the measure
            ' tree, in that order.
            ele = "土建"
            'sheet中放土建结果
            printsheet = book.CreateSheet("土建结果1")
            ExcelHead(book, printsheet, "云帆计算结果")
            CreateTJAZRowsByCol(orderList, ele, True, book, printsheet, i)

        Catch ex As Exception
            ClearData()
            Return False
        End Try

        ''钢筋结果
        Dim gjdt As DataSet = Nothing
        Dim gjsql As String = String.Empty
        Try
            ele = "钢筋"
            'sheet中放钢筋结果
            printsheet = book.CreateSheet("钢筋结果1")
            ExcelGJHead(book, printsheet, "云帆计算结果")

            ' Rebar rows come from the current db session, which at this point must still be the
            ' project database logged in by the caller.
            gjsql = "select * from gj_compute_result"
            db.SqlParameters.Clear()
            gjdt = Nothing
            db.QueryInterfacePara(gjsql, gjdt, "")
            CreateGJRows(gjdt, book, printsheet, i)
        Catch ex As Exception
            ClearData()
            Return False
        End Try


        ''安装结果
        Try
            ' The installation stage runs only when proAZPath is non-empty. Any exception in this
            ' block is swallowed, so the workbook is still written without the sheet.
            If proAZPath IsNot Nothing AndAlso proAZPath.Length > 0 Then
                ' db is replaced by a session on the installation database, and it stays that way
                ' after this method returns.
                db = New DbClass
                db.DbLogin(proAZPath, "YOUR_DB_PASSWORD")
                ele = "安装"
                'sheet中放安装结果
                printsheet = book.CreateSheet("安装结果1")
                ExcelAZHead(book, printsheet, "云帆计算结果")

                ' Zero-result rows of ins_compute_zdy_result are left out. The
                ' outer join to sys_qd_xmtz2 keeps items that have no feature text.
                gjsql = "select d.tz_nr,c.* from (
select b.qd_no,b.qd_name,b.qd_dw,b.property,a.* from ins_compute_zdy_result as a
left join pub_cpt_item_detail as b on a.pid =b.id where a.result<>'0'
) as c
left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no"
                db.SqlParameters.Clear()
                gjdt = Nothing
                db.QueryInterfacePara(gjsql, gjdt, "")
                CreateTJAZRows(gjdt, ele, book, printsheet, i)
            End If
        Catch ex As Exception
        End Try
        ' Only IOException is caught while writing; other exceptions propagate to the caller.
        Try
            ' FileMode.Create overwrites an existing file at the path.
            Using fs As FileStream = New FileStream(filename, FileMode.Create)
                book.Write(fs)
            End Using
        Catch ex As IOException
            ClearData()
            Return False
        End Try
        book = Nothing
        printsheet = Nothing
        ' Collections are cleared after a successful write, as they are on each failure path
        ' above.
        ClearData()
        Return True
    End Function

    ''' <summary>
    ''' Resets isShow to True and empties every shared list and result collection, so the next
    ''' GetDataResluts call starts from nothing. The isFbQdDEFirst and isCSQdDEFirst flags are left
    ''' as they are.
    ''' </summary>
    Private Sub ClearData()
        isShow = True
        gjNameCol.Clear()
        floorCol.Clear()
        gjQdDeList.Clear()
        _steelQdDeCol.Clear()
        gjDeList.Clear()
        gjdeCol.Clear()
        fbQdList.Clear()
        fbQdDeList.Clear()
        fbDeList.Clear()
        csQdList.Clear()
        csQdDelist.Clear()
        csDeList.Clear()
        zslist.Clear()
        _decorationCol.Clear()
        mcdList.Clear()
        qdkResultCol.Clear() 'link qdklist
        DekResultCol.Clear() 'link dklist
        CsqdResultcol.Clear() 'link csqdlist
        CsdeResultCol.Clear() 'link csdelist
        _steelDivisionQdResultCol.Clear() 'link qdklist
        sgDekResultCol.Clear() 'link dklist
        sgCsqdResultcol.Clear() 'link csqdlist
        sgCsdeResultCol.Clear() 'link csdelist
    End Sub

    ''' <summary>
    ''' Builds three sheets from SQL on ins_compute_result_naviswork through db, which must already
    ''' be logged in: all non-zero results, then the is_cs=0 lists with their quotas, then the
    ''' is_cs=1 lists with their quotas. It does not call ClearData.
    ''' </summary>
    Private Function ExpExcel1(savePath As String) As Boolean
        If savePath = String.Empty Then
            Return False
        End If
        Dim ele As String = "土建"
        Dim filename As String = savePath

        Dim book As New HSSFWorkbook
        Dim printsheet = book.CreateSheet("土建结果1")
        Dim i As Integer = 2

        'sheet中放土建结果
        ExcelHead(book, printsheet, "计算结果")
        ' Item details are inner-joined to non-zero results, and feature text is outer-joined only
        ' where tz_nr is not empty, so items without features get a null tz_nr.
        Dim sql As String = "select d.tz_nr, c.* from( select a.qd_no,a.qd_name,a.qd_dw,a.property,b.formula,b.result,b.cptclass,b.remark,b.TQD from pub_cpt_item_detail as a,ins_compute_result_naviswork as b where a.id=b.pid and b.result<>'0' )
as c left join sys_qd_xmtz2 as d on c.qd_no=d.fx_no and d.tz_nr<>''"
        db.SqlParameters.Clear()
        Dim sqlDS As DataSet = Nothing
        db.QueryInterfacePara(sql, sqlDS, "")
        CreateTJAZRows(sqlDS, ele, book, printsheet, i)
        ''分部清单含定额
        ele = "分部清单含定额"
        'sheet中放分部清单含定额
        printsheet = book.CreateSheet("分部清单含定额1")
        ExcelHead(book, printsheet, "分部清单含定额")
        Dim sqlQd As DataSet = Nothing
        ' List rows (property '清单') with is_cs=0 are joined to their non-zero results and to their
        ' feature text.
        sql = "select g.tz_nr,f.* from(select c.*,d.formula,d.result,d.cptclass,d.remark,d.TQD from (select a.is_cs,b.qd_no,b.id,b.qd_name,b.qd_dw,b.property from pub_qdk as a ,pub_cpt_item_detail as b where a.qd_no=b.qd_no and b.property='清单' and a.is_cs=0) as c ,ins_compute_result_naviswork as d where c.id=d.pid and d.result<>'0')as f left join sys_qd_xmtz2 as g on f.qd_no=g.fx_no and g.tz_nr<>''"
        db.SqlParameters.Clear()
        sqlDS = Nothing
        db.QueryInterfacePara(sql, sqlQd, "")

        ' Quota rows (property '定额') are reached through pub_dek links from is_cs=0 lists and kept
        ' only with non-zero results; parent_id is selected for MergeDataResult.
        sql = "select f.*,g.formula,g.result,g.cptclass,g.remark,g.TQD from(select c.de_no,d.id,d.qd_no,d.qd_name,d.qd_dw,d.property,d.parent_id from (select a.fx_no,a.de_no,b.qd_no,b.is_cs from pub_dek as a,pub_qdk as b where a.fx_no=b.qd_no and b.is_cs=0)as c ,pub_cpt_item_detail as d where d.property='定额' and c.de_no=d.qd_no) as f ,ins_compute_result_naviswork as g where f.id=g.pid and g.result<>'0'"
        Dim sqlDe As DataSet = Nothing
        Dim colDe As Collection
        db.SqlParameters.Clear()
        db.QueryInterfacePara(sql, sqlDe, "")
        ' MergeDataResult combines the list query and the quota query into one Collection, which
        ' is then written as the sheet's rows.
        colDe = MergeDataResult(sqlQd, sqlDe)
        CreateTJAZRowsByCol(colDe, ele, book, printsheet, i)


        ''措施清单含定额
        ele = "措施清单含定额"
        'sheet中放措施清单含定额
        printsheet = book.CreateSheet("措施清单含定额1")
        ExcelHead(book, printsheet, "措施清单含定额")
        ' These two queries are the same as the division pair except for is_cs=1, which selects
        ' the measure lists and their quotas.
        sql = "select g.tz_nr,f.* from(select c.*,d.formula,d.result,d.cptclass,d.remark,d.TQD from (select a.is_cs,b.qd_no,b.id,b.qd_name,b.qd_dw,b.property from pub_qdk as a ,pub_cpt_item_detail as b where a.qd_no=b.qd_no and b.property='清单' and a.is_cs=1) as c ,ins_compute_result_naviswork as d where c.id=d.pid and d.result<>'0')as f left join sys_qd_xmtz2 as g on f.qd_no=g.fx_no and g.tz_nr<>''"
        db.SqlParameters.Clear()
        sqlQd = Nothing
        db.QueryInterfacePara(sql, sqlQd, "")

        sql = "select f.*,g.formula,g.result,g.cptclass,g.remark,g.TQD from(select c.de_no,d.id,d.qd_no,d.qd_name,d.qd_dw,d.property,d.parent_id from (select a.fx_no,a.de_no,b.qd_no,b.is_cs from pub_dek as a,pub_qdk as b where a.fx_no=b.qd_no and b.is_cs=1)as c ,pub_cpt_item_detail as d where d.property='定额' and c.de_no=d.qd_no) as f ,ins_compute_result_naviswork as g where f.id=g.pid and g.result<>'0'"
        sqlDe = Nothing
        db.QueryInterfacePara(sql, sqlDe, "")
        colDe = Nothing
        colDe = MergeDataResult(sqlQd, sqlDe)
        CreateTJAZRowsByCol(colDe, ele, book, printsheet, i)

        ' On an IOException this returns False without clearing data. Other exceptions are not
        ' caught.
        Try
            Using fs As FileStream = New FileStream(filename, FileMode.Create)
                book.Write(fs)
            End Using
        Catch ex As IOException
            Return False
        End Try


        book = Nothing
        printsheet = Nothing
        Return True
    End Function
End Class
