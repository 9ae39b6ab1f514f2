' Copies the first table of a DataSet into an NPOI .xls sheet, one spreadsheet row per data row
' across seventeen columns. Writing starts at row index 1 of the sheet passed in. When a sheet
' approaches the .xls row limit, writing moves to a fresh sheet for the "装饰总表" type. The current
' sheet and the sheet counter are ByRef, so after the call the caller holds the last sheet written
' and the updated count.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Partial Public Class DataOutput

#Region "输出装饰数据"
    ''' <summary>
    ''' The table must have at least seventeen columns, because indexes 0 to 16 are read without
    ''' checking the column count. Rows are written from row index 1, and row 0 of the sheet is left
    ''' alone.
    ''' </summary>
    Private Sub CreateZSRows(ds As DataSet, type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        Dim rowIndex = 1
        ' A null DataSet or one with no tables returns before the sheet is touched, and a table
        ' with zero rows writes nothing.
        If (ds Is Nothing OrElse ds.Tables.Count = 0) Then
            Exit Sub
        End If

        Dim row As HSSFRow
        Dim cell As HSSFCell
        For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
            row = curSheet.CreateRow(rowIndex)
            rowIndex += 1

            ' Every cell is created, even when its value is null or DBNull, so empty values leave
            ' a blank cell. Column 0 is always written as text.
            cell = row.CreateCell(0)
            If (ds.Tables(0).Rows(i)(0) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(0))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(0).ToString)
            End If

            cell = row.CreateCell(1)
            If (ds.Tables(0).Rows(i)(1) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(1))) Then
                ' Columns 1 to 16 pass the raw Object, so the SetCellValue overload is chosen from
                ' the value's runtime type.
                cell.SetCellValue(ds.Tables(0).Rows(i)(1))
            End If

            cell = row.CreateCell(2)
            If (ds.Tables(0).Rows(i)(2) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(2))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(2))
            End If

            cell = row.CreateCell(3)
            If (ds.Tables(0).Rows(i)(3) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(3))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(3))
            End If

            cell = row.CreateCell(4)
            If (ds.Tables(0).Rows(i)(4) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(4))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(4))
            End If

            cell = row.CreateCell(5)
            If (ds.Tables(0).Rows(i)(5) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(5))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(5))
            End If

            cell = row.CreateCell(6)
            If (ds.Tables(0).Rows(i)(6) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(6))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(6))
            End If

            cell = row.CreateCell(7)
            If (ds.Tables(0).Rows(i)(7) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(7))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(7))
            End If

            cell = row.CreateCell(8)
            If (ds.Tables(0).Rows(i)(8) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(8))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(8))
            End If

            cell = row.CreateCell(9)
            If (ds.Tables(0).Rows(i)(9) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(9))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(9))
            End If

            cell = row.CreateCell(10)
            If (ds.Tables(0).Rows(i)(10) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(10))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(10))
            End If

            cell = row.CreateCell(11)
            If (ds.Tables(0).Rows(i)(11) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(11))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(11))
            End If

            cell = row.CreateCell(12)
            If (ds.Tables(0).Rows(i)(12) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(12))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(12))
            End If

            cell = row.CreateCell(13)
            If (ds.Tables(0).Rows(i)(13) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(13))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(13))
            End If

            cell = row.CreateCell(14)
            If (ds.Tables(0).Rows(i)(14) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(14))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(14))
            End If

            cell = row.CreateCell(15)
            If (ds.Tables(0).Rows(i)(15) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(15))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(15))
            End If

            cell = row.CreateCell(16)
            If (ds.Tables(0).Rows(i)(16) IsNot Nothing AndAlso Not IsDBNull(ds.Tables(0).Rows(i)(16))) Then
                cell.SetCellValue(ds.Tables(0).Rows(i)(16))
            End If

            ' The check runs after rowIndex is advanced. Starting at 1, the 65534th data row lands
            ' on index 65534, which brings rowIndex to 65535 and triggers the switch before the
            ' next row.
            If (rowIndex >= 65535) Then
                Select Case type
                    Case "装饰总表"
                        ' The sheet name uses sheetNum before the increment below. A call with
                        ' sheetNum 2 therefore names the sheet "装饰总表2" and returns 3.
                        curSheet = workbook.CreateSheet("装饰总表" & sheetNum)
                        ExcelZSHead(workbook, curSheet, "装饰总表")
                        Exit Select
                End Select
                sheetNum = sheetNum + 1
                ' Rows on the new sheet start again at index 1.
                rowIndex = 1
            End If
        Next

    End Sub
#End Region

End Class
