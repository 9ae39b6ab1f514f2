' Writes result records into NPOI HSSF worksheets, one spreadsheet row per record, starting at row
' 1 so that row 0 stays free for a header. CreateTJAZRowsBOAO copies the first 21 columns of a
' DataSet's first table. CreateTJAZRowsByCol flattens a list of lists of DataResluts, derives
' column 0 through GetTz and can renumber qd_no through GetQDNb. Both routines take the workbook,
' current sheet and sheet counter ByRef, so the caller sees any sheet created during rollover.
' When the row index reaches 65535, a new sheet named from the type and counter is created and
' given a header, keeping each sheet under the HSSF limit of 65536 rows.
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Imports NPOI.SS.Util

Partial Public Class DataOutput
    ''' <summary>
    ''' Reads only ds.Tables(0), and every row must have at least 21 columns or the indexing throws.
    ''' Column 0 is always written as text through ToString, while columns 1 to 20 are passed to
    ''' SetCellValue as they are, so the cell's kind follows the value.
    ''' </summary>
    Private Sub CreateTJAZRowsBOAO(ByVal ds As DataSet, ByVal type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        ' Local, so every call starts writing at row 1 of whatever curSheet it is given, whatever
        ' that sheet already holds.
        Dim rowIndex As Integer = 1
        ' A null DataSet or one with no tables returns without touching the sheet or counter. An
        ' empty first table also writes nothing, because the loop runs zero times.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Return
        End If
        Dim excelRow As HSSFRow
        Dim excelCell As HSSFCell
        For rowNum As Integer = 0 To ds.Tables(0).Rows.Count - 1
            ' The row is created at the current index and the index then moves on, so rowIndex
            ' always names the next free row.
            excelRow = curSheet.CreateRow(rowIndex)
            rowIndex += 1
            excelCell = excelRow.CreateCell(0)
            ' Nothing and DBNull leave the cell created but empty, so each row still has all 21
            ' cells.
            If ds.Tables(0).Rows(rowNum)(0) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(0)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(0).ToString())
            End If
            excelCell = excelRow.CreateCell(1)
            If ds.Tables(0).Rows(rowNum)(1) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(1)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(1))
            End If
            excelCell = excelRow.CreateCell(2)
            If ds.Tables(0).Rows(rowNum)(2) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(2)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(2))
            End If
            excelCell = excelRow.CreateCell(3)
            If ds.Tables(0).Rows(rowNum)(3) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(3)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(3))
            End If
            excelCell = excelRow.CreateCell(4)
            If ds.Tables(0).Rows(rowNum)(4) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(4)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(4))
            End If
            excelCell = excelRow.CreateCell(5)
            If ds.Tables(0).Rows(rowNum)(5) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(5)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(5))
            End If
            excelCell = excelRow.CreateCell(6)
            If ds.Tables(0).Rows(rowNum)(6) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(6)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(6))
            End If
            excelCell = excelRow.CreateCell(7)
            If ds.Tables(0).Rows(rowNum)(7) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(7)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(7))
            End If
            excelCell = excelRow.CreateCell(8)
            If ds.Tables(0).Rows(rowNum)(8) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(8)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(8))
            End If
            excelCell = excelRow.CreateCell(9)
            If ds.Tables(0).Rows(rowNum)(9) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(9)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(9))
            End If
            excelCell = excelRow.CreateCell(10)
            If ds.Tables(0).Rows(rowNum)(10) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(10)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(10))
            End If
            excelCell = excelRow.CreateCell(11)
            If ds.Tables(0).Rows(rowNum)(11) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(11)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(11))
            End If
            excelCell = excelRow.CreateCell(12)
            If ds.Tables(0).Rows(rowNum)(12) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(12)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(12))
            End If
            excelCell = excelRow.CreateCell(13)
            If ds.Tables(0).Rows(rowNum)(13) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(13)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(13))
            End If
            excelCell = excelRow.CreateCell(14)
            If ds.Tables(0).Rows(rowNum)(14) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(14)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(14))
            End If
            excelCell = excelRow.CreateCell(15)
            If ds.Tables(0).Rows(rowNum)(15) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(15)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(15))
            End If
            excelCell = excelRow.CreateCell(16)
            If ds.Tables(0).Rows(rowNum)(16) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(16)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(16))
            End If
            excelCell = excelRow.CreateCell(17)
            If ds.Tables(0).Rows(rowNum)(17) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(17)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(17))
            End If
            excelCell = excelRow.CreateCell(18)
            If ds.Tables(0).Rows(rowNum)(18) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(18)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(18))
            End If
            excelCell = excelRow.CreateCell(19)
            If ds.Tables(0).Rows(rowNum)(19) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(19)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(19))
            End If
            excelCell = excelRow.CreateCell(20)
            If ds.Tables(0).Rows(rowNum)(20) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowNum)(20)) Then
                excelCell.SetCellValue(ds.Tables(0).Rows(rowNum)(20))
            End If
            ' After the row at index 65534 is written, rowIndex becomes 65535 and rollover
            ' happens, so each sheet holds data rows 1 to 65534. For example, 70000 rows put 65534
            ' on the current sheet and 4466 on the next.
            If rowIndex >= 65535 Then
                ' Only the listed types open a new sheet. For any other type, curSheet is
                ' unchanged and rowIndex still goes back to 1, so writing continues on the same
                ' sheet from row 1.
                Select Case type
                    Case "土建"
                        ' The name uses sheetNum before it is incremented, so each rollover of the
                        ' same type gets a distinct suffix.
                        curSheet = workbook.CreateSheet("土建结果" & sheetNum)
                        ExcelHead(workbook, curSheet, "计算结果")
                    Case "分部清单含定额"
                        curSheet = workbook.CreateSheet("分部清单含定额" & sheetNum)
                        ExcelHead(workbook, curSheet, "分部清单含定额")
                    Case "措施清单含定额"
                        curSheet = workbook.CreateSheet("措施清单含定额" & sheetNum)
                        ExcelHead(workbook, curSheet, "措施清单含定额")
                    Case "安装"
                        curSheet = workbook.CreateSheet("安装结果" & sheetNum)
                        ' Installation sheets get their header from ExcelAZHead and a different
                        ' title, unlike the other cases.
                        ExcelAZHead(workbook, curSheet, "星辰计算结果")
                End Select
                ' Incremented on every rollover, even when no case matched and no sheet was
                ' created.
                sheetNum += 1
                rowIndex = 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each element of list must itself be an ArrayList of DataResluts, because For Each casts
    ''' every item to those types. Groups are written one after another with no gap row, and a
    ''' single group can be split across a sheet break. isBmcp switches on renumbering of qd_no.
    ''' </summary>
    Private Sub CreateTJAZRowsByCol(ByVal list As ArrayList, ByVal type As String, ByVal isBmcp As Boolean, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        Dim rowIndex As Integer = 1
        If list Is Nothing OrElse list.Count = 0 Then
            Return
        End If
        Dim excelRow As HSSFRow
        Dim excelCell As HSSFCell
        ' Created once per call and shared by every group, so whatever GetQDNb keeps in it builds
        ' up over the whole export and starts fresh on the next call.
        Dim hsRow As New Collection()
        For Each arrowlist As ArrayList In list
            For Each result As DataResluts In arrowlist
                excelRow = curSheet.CreateRow(rowIndex)
                rowIndex += 1
                ' Both start empty. Column 0 gets whatever qdno holds after GetTz, and sbbodayNo
                ' is never written to the sheet.
                Dim qdno As String = ""
                Dim sbbodayNo As String = ""
                ' Runs before the isBmcp renumbering, so GetTz sees the record's original qd_no.
                GetTz(result.qd_no, result, qdno, sbbodayNo, result.remark, True)
                If isBmcp Then
                    ' Replaces qd_no on the record itself before column 1 is written, so the sheet
                    ' shows the renumbered value.
                    result.qd_no = GetQDNb(hsRow, result.qd_no)
                End If
                ' Unlike CreateTJAZRowsBOAO, the fields are written without null checks, in a
                ' fixed order from column 0 to column 20.
                excelCell = excelRow.CreateCell(0)
                excelCell.SetCellValue(qdno)
                excelCell = excelRow.CreateCell(1)
                excelCell.SetCellValue(result.qd_no)
                excelCell = excelRow.CreateCell(2)
                excelCell.SetCellValue(result.qd_na)
                excelCell = excelRow.CreateCell(3)
                excelCell.SetCellValue(result.dw)
                excelCell = excelRow.CreateCell(4)
                excelCell.SetCellValue(result.pro)
                excelCell = excelRow.CreateCell(5)
                excelCell.SetCellValue(result.resultNo)
                excelCell = excelRow.CreateCell(6)
                excelCell.SetCellValue(result.itemid)
                excelCell = excelRow.CreateCell(7)
                excelCell.SetCellValue(result.floorfrom)
                excelCell = excelRow.CreateCell(8)
                excelCell.SetCellValue(result.floorto)
                excelCell = excelRow.CreateCell(9)
                excelCell.SetCellValue(result.papername)
                excelCell = excelRow.CreateCell(10)
                excelCell.SetCellValue(result.cptclass)
                excelCell = excelRow.CreateCell(11)
                excelCell.SetCellValue(result.fno)
                excelCell = excelRow.CreateCell(12)
                excelCell.SetCellValue(result.fid)
                excelCell = excelRow.CreateCell(13)
                excelCell.SetCellValue(result.Gj_name)
                excelCell = excelRow.CreateCell(14)
                excelCell.SetCellValue(result.position)
                excelCell = excelRow.CreateCell(15)
                excelCell.SetCellValue(result.formula)
                excelCell = excelRow.CreateCell(16)
                excelCell.SetCellValue(result.result)
                excelCell = excelRow.CreateCell(17)
                excelCell.SetCellValue(result.pfid)
                excelCell = excelRow.CreateCell(18)
                excelCell.SetCellValue(result.qdde_orderid)
                excelCell = excelRow.CreateCell(19)
                excelCell.SetCellValue(result.remark)
                excelCell = excelRow.CreateCell(20)
                excelCell.SetCellValue(result.TQD)
                ' Uses the same threshold as CreateTJAZRowsBOAO, giving 65534 data rows per sheet.
                ' Because the check sits inside the inner loop, a break can fall in the middle of
                ' a group.
                If rowIndex >= 65535 Then
                    ' The types here differ from CreateTJAZRowsBOAO. There is no installation
                    ' case, but the two plain bill types are added. Any other type keeps the
                    ' current sheet and restarts at row 1.
                    Select Case type
                        Case "土建"
                            curSheet = workbook.CreateSheet("土建结果" & sheetNum)
                            ExcelHead(workbook, curSheet, "计算结果")
                        Case "分部清单含定额"
                            curSheet = workbook.CreateSheet("分部清单含定额" & sheetNum)
                            ExcelHead(workbook, curSheet, "分部清单含定额")
                        Case "措施清单含定额"
                            curSheet = workbook.CreateSheet("措施清单含定额" & sheetNum)
                            ExcelHead(workbook, curSheet, "措施清单含定额")
                        Case "分部清单"
                            curSheet = workbook.CreateSheet("分部清单" & sheetNum)
                            ExcelHead(workbook, curSheet, "分部清单")
                        Case "措施清单"
                            curSheet = workbook.CreateSheet("措施清单" & sheetNum)
                            ExcelHead(workbook, curSheet, "措施清单")
                    End Select
                    ' Incremented on every rollover, including types with no matching case, so
                    ' later sheet names can skip numbers.
                    sheetNum += 1
                    rowIndex = 1
                End If
            Next
        Next
    End Sub
End Class
