' Copies every row of the first table in the DataSet into an NPOI HSSF sheet, one spreadsheet row
' per data row, filling 23 cells in a fixed column order starting at row index 1. Each cell is
' created even when its source value is missing, so gaps stay aligned with their column. When a
' sheet fills up, a new sheet is created, given a header through ExcelGJHead and numbered from
' sheetNum. Because curSheet and sheetNum are passed ByRef, the caller ends up with the last sheet
' written and the number the next new sheet would take.
Imports SqlDB
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util

Partial Public Class DataOutput

    '钢筋列表(NPOI2.4.1)
    Private Sub CreateGJRows(ds As DataSet, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        '第0页，第1行开始
        Dim rowNum As Integer = 1
        '加行
        Dim curRow As HSSFRow
        '加列
        Dim curCell As HSSFCell
        '循环加入行
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            '加行
            curRow = curSheet.CreateRow(rowNum)
            '行加1
            rowNum += 1
            '第一列
            '加列
            curCell = curRow.CreateCell(0)
            ' The id value is turned into a string before it is stored, so it always lands as
            ' text. Both Nothing and DBNull are skipped, which leaves cell 0 created but blank. A
            ' column name missing from the table makes the DataRow indexer throw, and that stops
            ' the whole export.
            If ds.Tables(0).Rows(i)("id") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("id")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("id").ToString)
            '第二列
            '加列
            curCell = curRow.CreateCell(1)
            ' This and the following cells pass the raw column value as Object, so the
            ' SetCellValue overload is chosen at run time from the value's actual type rather than
            ' forced to text as id is.
            If ds.Tables(0).Rows(i)("th") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("th")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("th"))
            '第三列
            '加列
            curCell = curRow.CreateCell(2)
            If ds.Tables(0).Rows(i)("gh") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("gh")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("gh"))
            '第四列
            '加列
            curCell = curRow.CreateCell(3)
            If ds.Tables(0).Rows(i)("zj") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("zj")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("zj"))

            '第五列
            '加列
            curCell = curRow.CreateCell(4)
            If ds.Tables(0).Rows(i)("gs") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("gs")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("gs"))
            '第六列
            '加列
            curCell = curRow.CreateCell(5)
            ' The same guard pattern repeats for every column, so a null in one column never
            ' shifts later values into the wrong cell.
            If ds.Tables(0).Rows(i)("dgcd") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("dgcd")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("dgcd"))
            '第七列
            '加列
            curCell = curRow.CreateCell(6)
            If ds.Tables(0).Rows(i)("dgzl") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("dgzl")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("dgzl"))
            '第八列
            '加列
            curCell = curRow.CreateCell(7)
            If ds.Tables(0).Rows(i)("gjzl") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("gjzl")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("gjzl"))
            '第九列
            '加列
            curCell = curRow.CreateCell(8)
            If ds.Tables(0).Rows(i)("zgs") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("zgs")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("zgs"))
            '第十列
            '加列
            curCell = curRow.CreateCell(9)
            ' The cell index is always one less than the ordinal in the comment above it; for
            ' example, the tenth column uses index 9.
            If ds.Tables(0).Rows(i)("hjzl") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("hjzl")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("hjzl"))

            '第十一列
            '加列
            curCell = curRow.CreateCell(10)
            If ds.Tables(0).Rows(i)("jsj") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("jsj")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("jsj"))
            '第十二列
            '加列
            curCell = curRow.CreateCell(11)
            If ds.Tables(0).Rows(i)("gszj") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("gszj")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("gszj"))
            '第十三列
            '加列
            curCell = curRow.CreateCell(12)
            If ds.Tables(0).Rows(i)("jtgs") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("jtgs")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("jtgs"))
            '第十四列
            '加列
            curCell = curRow.CreateCell(13)
            If ds.Tables(0).Rows(i)("jtzs") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("jtzs")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("jtzs"))
            '第十五列
            '加列
            curCell = curRow.CreateCell(14)
            If ds.Tables(0).Rows(i)("dcjts") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("dcjts")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("dcjts"))
            '第十六列
            '加列
            curCell = curRow.CreateCell(15)
            If ds.Tables(0).Rows(i)("dcjtcd") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("dcjtcd")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("dcjtcd"))
            '第十七列
            '加列
            curCell = curRow.CreateCell(16)
            If ds.Tables(0).Rows(i)("zhujie") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("zhujie")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("zhujie"))
            '第十八列
            '加列
            curCell = curRow.CreateCell(17)
            If ds.Tables(0).Rows(i)("djfs") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("djfs")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("djfs"))
            '第十九列
            '加列
            curCell = curRow.CreateCell(18)
            ' The data column read here must exist in ds.Tables(0) under exactly this name, as
            ' must every other name in the loop.
            If ds.Tables(0).Rows(i)("pid") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("pid")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("pid"))
            '第二十列
            '加列
            curCell = curRow.CreateCell(19)
            If ds.Tables(0).Rows(i)("fid") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("fid")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("fid"))
            '第二十一列
            '加列
            curCell = curRow.CreateCell(20)
            If ds.Tables(0).Rows(i)("type") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("type")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("type"))
            '第二十二列
            '加列
            curCell = curRow.CreateCell(21)
            If ds.Tables(0).Rows(i)("name") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("name")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("name"))
            '第二十三列
            '加列
            curCell = curRow.CreateCell(22)
            ' The last of the 23 columns, at index 22; the sheet-size check below runs only after
            ' every cell of the row is written.
            If ds.Tables(0).Rows(i)("lb") IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)("lb")) Then curCell.SetCellValue(ds.Tables(0).Rows(i)("lb"))

            '行数达到65535时创建一个新页
            If rowNum >= 65535 Then
                ' rowNum was advanced right after CreateRow, so this fires once row index 65534
                ' has been written, giving 65534 data rows per sheet below the row-0 header. If
                ' the final data row is what fills a sheet, a new sheet is still created and holds
                ' only the header.
                curSheet = workbook.CreateSheet("钢筋结果" & sheetNum)
                ' The header is added before any data reaches the new sheet, because its rows then
                ' restart at index 1.
                ExcelGJHead(workbook, curSheet, "远帆计算结果")
                ' The name uses sheetNum before this increment; if it was 2, the sheet is "钢筋结果2"
                ' and the next overflow sheet gets 3.
                sheetNum += 1
                '新页从第1行开始
                rowNum = 1
            End If
        Next
    End Sub

End Class
