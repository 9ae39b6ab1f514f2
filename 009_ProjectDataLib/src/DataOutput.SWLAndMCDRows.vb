' Writes query results into .xls worksheets through NPOI. CreateSWLRows copies the first table of
' a DataSet into the 15-column physical-quantity sheets, and CreateMCDRows copies it into the
' 7-column door and window sheets. Each data row becomes one sheet row, starting below the header.
' Both methods take the workbook, current sheet and sheet counter by reference: when a sheet
' fills, they create the next sheet, write its header, and hand the new sheet and counter back to
' the caller. ExcelSWLHead lays out the header row, column widths and print setup for the
' physical-quantity sheets, and its column order must match the order in which CreateSWLRows
' writes fields.
Imports System.Data.SqlClient
Imports SqlDB

Imports NPOI
Imports NPOI.HSSF.UserModel ' 该名称空间下的类是Excel所有的功能的实现类
Imports NPOI.POIFS.FileSystem
Imports NPOI.SS.UserModel


Partial Public Class DataOutput


    ''' <summary>
    ''' Appends every row of ds.Tables(0) to curSheet, copying fields 0 to 14 into cells 0 to 14 by
    ''' position. The query must therefore return at least 15 columns, in the same order as the
    ''' headers ExcelSWLHead writes. type selects which sheet family continues when the current
    ''' sheet fills.
    ''' </summary>
    Private Sub CreateSWLRows(ByVal ds As DataSet, ByVal type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        ' Starts at 1 because row 0 holds the header. It restarts at 1 on every call and after
        ' each sheet rollover.
        Dim rowNum As Integer = 1

        ' A missing DataSet, or one with no tables, writes nothing and leaves curSheet and
        ' sheetNum untouched. A table with zero rows likewise skips the loop.
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Exit Sub
        End If

        Dim row As HSSFRow
        Dim cell As HSSFCell
        For rowIdx As Integer = 0 To ds.Tables(0).Rows.Count - 1
            row = curSheet.CreateRow(rowNum)
            rowNum += 1
            ' Every cell is created even when the field is null or DBNull, so empty fields appear
            ' as blank cells rather than missing ones.
            cell = row.CreateCell(0)
            ' Column 0 is always stored as text via ToString, whatever the field's type.
            If ds.Tables(0).Rows(rowIdx).Item(0) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(0)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(0).ToString())
            End If

            ' From column 1 on, the raw field Object is handed to SetCellValue instead of its
            ' ToString text, unlike column 0.
            cell = row.CreateCell(1)
            If ds.Tables(0).Rows(rowIdx).Item(1) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(1)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(1))
            End If

            cell = row.CreateCell(2)
            If ds.Tables(0).Rows(rowIdx).Item(2) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(2)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(2))
            End If

            cell = row.CreateCell(3)
            If ds.Tables(0).Rows(rowIdx).Item(3) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(3)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(3))
            End If

            cell = row.CreateCell(4)
            If ds.Tables(0).Rows(rowIdx).Item(4) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(4)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(4))
            End If

            cell = row.CreateCell(5)
            If ds.Tables(0).Rows(rowIdx).Item(5) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(5)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(5))
            End If

            cell = row.CreateCell(6)
            If ds.Tables(0).Rows(rowIdx).Item(6) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(6)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(6))
            End If

            cell = row.CreateCell(7)
            If ds.Tables(0).Rows(rowIdx).Item(7) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(7)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(7))
            End If

            cell = row.CreateCell(8)
            If ds.Tables(0).Rows(rowIdx).Item(8) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(8)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(8))
            End If

            cell = row.CreateCell(9)
            If ds.Tables(0).Rows(rowIdx).Item(9) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(9)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(9))
            End If

            cell = row.CreateCell(10)
            If ds.Tables(0).Rows(rowIdx).Item(10) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(10)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(10))
            End If

            cell = row.CreateCell(11)
            If ds.Tables(0).Rows(rowIdx).Item(11) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(11)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(11))
            End If

            cell = row.CreateCell(12)
            If ds.Tables(0).Rows(rowIdx).Item(12) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(12)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(12))
            End If

            cell = row.CreateCell(13)
            If ds.Tables(0).Rows(rowIdx).Item(13) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(13)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(13))
            End If

            cell = row.CreateCell(14)
            If ds.Tables(0).Rows(rowIdx).Item(14) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(14)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(14))
            End If



            ' The check runs after each row is written. Data occupies rows 1 to 65534; once row
            ' 65534 is filled, rowNum becomes 65535. Each full sheet therefore carries 65534 data
            ' rows under its header before the next sheet starts, staying inside the 65536-row
            ' limit of an .xls sheet.
            If rowNum >= 65535 Then
                ' Only the two listed type strings start a new sheet. The new sheet's name is the
                ' type text plus sheetNum, and sheet names must be unique within a workbook.
                Select Case type
                    Case "实物量明细表" '行数限制65535
                        '创建新的Sheet
                        curSheet = workbook.CreateSheet("实物量明细表" & sheetNum)
                        ' Writes header row 0 and the column widths on the new sheet, so rowNum
                        ' can restart at 1 below it.
                        ExcelSWLHead(workbook, curSheet, "实物量明细表")

                    Case "实物量汇总表" '行数限制65535
                        '创建新的Sheet
                        curSheet = workbook.CreateSheet("实物量汇总表" & sheetNum)
                        ExcelSWLHead(workbook, curSheet, "实物量汇总表")
                End Select
                ' Because curSheet and sheetNum are ByRef, the caller sees the new sheet and the
                ' advanced counter after this method returns.
                sheetNum += 1
                rowNum = 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Uses the same row-copying scheme as CreateSWLRows, but for the door and window sheets,
    ''' copying fields 0 to 6 into cells 0 to 6 by position.
    ''' </summary>
    Private Sub CreateMCDRows(ByVal ds As DataSet, ByVal type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        Dim rowNum As Integer = 1

        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Exit Sub
        End If

        Dim row As HSSFRow
        Dim cell As HSSFCell
        For rowIdx As Integer = 0 To ds.Tables(0).Rows.Count - 1
            row = curSheet.CreateRow(rowNum)
            rowNum += 1
            cell = row.CreateCell(0)
            ' As in CreateSWLRows, column 0 is forced to text, while columns 1 to 6 pass the raw
            ' field value.
            If ds.Tables(0).Rows(rowIdx).Item(0) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(0)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(0).ToString())
            End If

            cell = row.CreateCell(1)
            If ds.Tables(0).Rows(rowIdx).Item(1) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(1)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(1))
            End If

            cell = row.CreateCell(2)
            If ds.Tables(0).Rows(rowIdx).Item(2) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(2)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(2))
            End If

            cell = row.CreateCell(3)
            If ds.Tables(0).Rows(rowIdx).Item(3) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(3)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(3))
            End If

            cell = row.CreateCell(4)
            If ds.Tables(0).Rows(rowIdx).Item(4) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(4)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(4))
            End If

            cell = row.CreateCell(5)
            If ds.Tables(0).Rows(rowIdx).Item(5) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(5)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(5))
            End If

            cell = row.CreateCell(6)
            If ds.Tables(0).Rows(rowIdx).Item(6) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(rowIdx).Item(6)) Then
                cell.SetCellValue(ds.Tables(0).Rows(rowIdx).Item(6))
            End If


            ' Follows the same rollover rule as CreateSWLRows: 65534 data rows per sheet, then a
            ' fresh sheet with its header.
            If rowNum >= 65535 Then
                Select Case type
                    Case "门窗总表" '行数限制65535
                        '创建新的Sheet
                        curSheet = workbook.CreateSheet("门窗总表" & sheetNum)
                        ExcelMCDHead(workbook, curSheet, "门窗总表")

                    Case "门窗明细表" '行数限制65535
                        '创建新的Sheet
                        curSheet = workbook.CreateSheet("门窗明细" & sheetNum)
                        ExcelMCDHead(workbook, curSheet, "门窗明细表")

                End Select
                sheetNum += 1
                rowNum = 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Prepares a physical-quantity sheet: hides gridlines, sets widths for columns 0 to 14, writes
    ''' the 15 field names into row 0 with a bold bordered style, and sets portrait printing. It
    ''' must run before any data rows are written, since it creates row 0.
    ''' </summary>
    Private Sub ExcelSWLHead(ByVal workbook As HSSFWorkbook, ByVal curSheet As HSSFSheet, ByVal headStr As String)
        '设置第一行的格式
        curSheet.DisplayGridlines = False
        Dim row As HSSFRow
        Dim headCell As HSSFCell
        Dim headFont As HSSFFont = workbook.CreateFont()
        headFont.FontHeightInPoints = 16
        headFont.Boldweight = FontBoldWeight.Bold
        Dim headStyle As HSSFCellStyle = workbook.CreateCellStyle()
        headStyle.SetFont(headFont)
        '居中
        headStyle.Alignment = HorizontalAlignment.CenterSelection
        headStyle.VerticalAlignment = VerticalAlignment.Center
        headStyle.WrapText = True

        ' Widths are given in 1/256 of a character width, so 10 * 256 makes column 0 about ten
        ' characters wide and 30 * 256 about thirty.
        curSheet.SetColumnWidth(0, 10 * 256)
        curSheet.SetColumnWidth(1, 15 * 256)
        curSheet.SetColumnWidth(2, 30 * 256)
        curSheet.SetColumnWidth(3, 15 * 256)
        curSheet.SetColumnWidth(4, 15 * 256)
        curSheet.SetColumnWidth(5, 15 * 256)
        curSheet.SetColumnWidth(6, 15 * 256)
        curSheet.SetColumnWidth(7, 10 * 256)
        curSheet.SetColumnWidth(8, 15 * 256)
        curSheet.SetColumnWidth(9, 30 * 256)
        curSheet.SetColumnWidth(10, 15 * 256)
        curSheet.SetColumnWidth(11, 15 * 256)
        curSheet.SetColumnWidth(12, 15 * 256)
        curSheet.SetColumnWidth(13, 15 * 256)
        curSheet.SetColumnWidth(14, 30 * 256)


        '设置默认值：加粗 11号 边框
        Dim headerFont As HSSFFont = workbook.CreateFont()
        headerFont.FontHeightInPoints = 11
        headerFont.Boldweight = FontBoldWeight.Bold
        ' One style object is created and shared by all 15 header cells, rather than one per cell,
        ' which keeps the workbook's style count small.
        Dim headerStyle As HSSFCellStyle = workbook.CreateCellStyle()
        headerStyle.SetFont(headerFont)
        '居中
        headerStyle.Alignment = HorizontalAlignment.Center
        headerStyle.BorderBottom = BorderStyle.Thin
        headerStyle.BorderRight = BorderStyle.Thin
        headerStyle.BorderTop = BorderStyle.Thin
        headerStyle.BorderLeft = BorderStyle.Thin
        headerStyle.WrapText = True
        '设置默认值：加粗 11号 边框
        row = curSheet.CreateRow(0)
        ' Header texts are the raw field names, in the same order in which CreateSWLRows copies
        ' fields 0 to 14.
        headCell = row.CreateCell(0)
        headCell.SetCellValue("qd_no")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(1)
        headCell.SetCellValue("countitem")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(2)
        headCell.SetCellValue("id")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(3)
        headCell.SetCellValue("pid")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(4)
        headCell.SetCellValue("cptclass")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(5)
        headCell.SetCellValue("floorfrom")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(6)
        headCell.SetCellValue("floorto")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(7)
        headCell.SetCellValue("position")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(8)
        headCell.SetCellValue("name")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(9)
        headCell.SetCellValue("fid")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(10)
        headCell.SetCellValue("TQD")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(11)
        headCell.SetCellValue("remark")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(12)
        headCell.SetCellValue("qd_dw")
        headCell.CellStyle = headerStyle
        headCell = row.CreateCell(13)
        headCell.SetCellValue("result")
        headCell.CellStyle = headerStyle
        ' formula is the last header, in column 14, which is one of the three columns set to
        ' thirty characters wide above.
        headCell = row.CreateCell(14)
        headCell.SetCellValue("formula")
        headCell.CellStyle = headerStyle


        '设置打印区域的横幅
        curSheet.PrintSetup.Landscape = False
        '设置打印尺寸
        curSheet.PrintSetup.PaperSize = 8
    End Sub

End Class
