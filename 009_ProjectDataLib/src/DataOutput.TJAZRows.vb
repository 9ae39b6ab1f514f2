' Writes the rows of a DataSet's first table into an NPOI HSSF (.xls) worksheet, one spreadsheet
' row per data row with twenty-one cells each. When the current sheet nears the .xls row limit, it
' opens a continuation sheet whose name and heading depend on the type string. The new sheet and
' the advanced sheet counter go back to the caller through ByRef parameters, so later writes
' continue on the latest sheet.
Imports System.Data.SQLite
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel


Partial Public Class DataOutput

    ''' <summary>
    ''' curSheet and sheetNum are ByRef because a rollover replaces the sheet and bumps the counter,
    ''' and the caller must see both. The type argument only matters at a rollover, where it picks
    ''' the sheet name and heading.
    ''' </summary>
    Private Sub CreateTJAZRows(ds As DataSet, type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        ' Writing starts at row 1, so row 0 of each sheet is left for the heading. The same start
        ' is used again after a rollover.
        Dim rowNum As Integer = 1
        '创建每行数据
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Exit Sub
        Dim row As HSSFRow
        Dim cell As HSSFCell
        ' Each row is read by position 0 through 20, so the first table must have at least
        ' twenty-one columns or the indexer throws.
        For i = 0 To ds.Tables(0).Rows.Count - 1
            row = curSheet.CreateRow(rowNum)
            rowNum += 1
            cell = row.CreateCell(0)
            ' Null and DBNull fields are skipped, leaving an empty cell so the column layout still
            ' lines up. The same rule applies to every column below.
            If ds.Tables(0).Rows(i)(0) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(0)) = False Then
                ' Column 0 is always written as text via ToString. Columns 1 to 20 pass the raw
                ' field value, so the SetCellValue overload is picked from that value's runtime
                ' type.
                cell.SetCellValue(ds.Tables(0).Rows(i)(0).ToString)
            End If
            cell = row.CreateCell(1)
            If ds.Tables(0).Rows(i)(1) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(1)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(1))
            End If
            cell = row.CreateCell(2)
            If ds.Tables(0).Rows(i)(2) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(2)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(2))
            End If
            cell = row.CreateCell(3)
            If ds.Tables(0).Rows(i)(3) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(3)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(3))
            End If
            cell = row.CreateCell(4)
            If ds.Tables(0).Rows(i)(4) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(4)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(4))
            End If
            cell = row.CreateCell(5)
            If ds.Tables(0).Rows(i)(5) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(5)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(5))
            End If
            cell = row.CreateCell(6)
            If ds.Tables(0).Rows(i)(6) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(6)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(6))
            End If
            cell = row.CreateCell(7)
            If ds.Tables(0).Rows(i)(7) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(7)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(7))
            End If
            cell = row.CreateCell(8)
            If ds.Tables(0).Rows(i)(8) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(8)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(8))
            End If
            cell = row.CreateCell(9)
            If ds.Tables(0).Rows(i)(9) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(9)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(9))
            End If
            cell = row.CreateCell(10)
            If ds.Tables(0).Rows(i)(10) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(10)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(10))
            End If
            cell = row.CreateCell(11)
            If ds.Tables(0).Rows(i)(11) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(11)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(11))
            End If
            cell = row.CreateCell(12)
            If ds.Tables(0).Rows(i)(12) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(12)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(12))
            End If
            cell = row.CreateCell(13)
            If ds.Tables(0).Rows(i)(13) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(13)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(13))
            End If
            cell = row.CreateCell(14)
            If ds.Tables(0).Rows(i)(14) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(14)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(14))
            End If
            cell = row.CreateCell(15)
            If ds.Tables(0).Rows(i)(15) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(15)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(15))
            End If
            cell = row.CreateCell(16)
            If ds.Tables(0).Rows(i)(16) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(16)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(16))
            End If
            cell = row.CreateCell(17)
            If ds.Tables(0).Rows(i)(17) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(17)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(17))
            End If
            cell = row.CreateCell(18)
            If ds.Tables(0).Rows(i)(18) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(18)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(18))
            End If
            cell = row.CreateCell(19)
            If ds.Tables(0).Rows(i)(19) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(19)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(19))
            End If
            cell = row.CreateCell(20)
            If ds.Tables(0).Rows(i)(20) IsNot Nothing AndAlso IsDBNull(ds.Tables(0).Rows(i)(20)) = False Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(20))
            End If

            ' The check runs after each row is written. Rows 1 through 65534 get filled: writing
            ' row 65534 makes rowNum 65535 and triggers the switch. Because of this order, a last
            ' data row landing on 65534 still produces a further sheet holding only its heading.
            If rowNum >= 65535 Then
                ' The new sheet name is the type's label followed by the current sheetNum.
                ' Reinforcement (钢筋) gets ExcelGJHead and every other listed type gets ExcelHead,
                ' with the third argument as the heading title.
                Select Case type
                    Case "土建"
                        curSheet = workbook.CreateSheet("土建结果" & sheetNum)
                        ExcelHead(workbook, curSheet, "计算结果")
                    Case "安装"
                        curSheet = workbook.CreateSheet("安装结果" & sheetNum)
                        ExcelHead(workbook, curSheet, "计算结果")
                    Case "钢筋"
                        curSheet = workbook.CreateSheet("钢筋结果" & sheetNum)
                        ExcelGJHead(workbook, curSheet, "计算结果")
                    Case "分部清单含定额"
                        curSheet = workbook.CreateSheet("分部清单含定额" & sheetNum)
                        ExcelHead(workbook, curSheet, "分部清单含定额")
                    Case "分部清单"
                        curSheet = workbook.CreateSheet("分部清单" & sheetNum)
                        ExcelHead(workbook, curSheet, "分部清单")
                    Case "措施清单含定额"
                        curSheet = workbook.CreateSheet("措施清单含定额" & sheetNum)
                        ExcelHead(workbook, curSheet, "措施清单含定额")
                    Case "措施清单"
                        curSheet = workbook.CreateSheet("措施清单" & sheetNum)
                        ExcelHead(workbook, curSheet, "措施清单")

                End Select

                ' The counter moves on only after it has named the sheet, so the next rollover
                ' gets a new suffix. rowNum goes back to 1 so writing resumes under the new
                ' heading.
                sheetNum = sheetNum + 1
                rowNum = 1
            End If
        Next
    End Sub

End Class
