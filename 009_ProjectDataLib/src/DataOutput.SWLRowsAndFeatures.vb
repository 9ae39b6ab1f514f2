' Exports calculation results to legacy .xls workbooks through NPOI and builds numbered feature
' text for a code (qd_no). The two row writers put one record per row, starting at row 1. Once the
' row counter reaches 65535, they open a new sheet named from type and sheetNum, write its header,
' and hand the new sheet and counter back through ByRef parameters so the caller keeps filling
' from where they stopped. GetTz and GetTz1 assemble a "(1)...(2)..." list from three sources:
' feature rows in sys_qd_xmtz2 for the code, concrete values that GetTZValue parses from a
' semicolon-separated TQD string, and labelled tokens from the remark. GetQDNb rewrites a code's
' last three digits into a per-prefix running number, kept in a Collection that the caller holds
' across records.
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Partial Public Class DataOutput
    ''' <summary>
    ''' Writes each DataResluts of each inner list as one 15-column row, starting at row 1 of
    ''' curSheet and leaving row 0 untouched. curSheet and sheetNum are ByRef, so the caller gets
    ''' back the sheet holding the last row and the next suffix to use. A null or empty list writes
    ''' nothing and leaves both unchanged.
    ''' </summary>
    Private Sub CreateSWLRowsByCol(list As ArrayList, type As String, isBmcp As Boolean, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        Dim ct As Integer = 1
        If list Is Nothing OrElse list.Count = 0 Then
            Exit Sub
        End If

        Dim row As HSSFRow
        Dim cell As HSSFCell
        ' Holds, per code prefix, the last sequence number GetQDNb handed out. It is created once
        ' per call, so numbering continues across inner lists and sheet rollovers but restarts on
        ' the next call.
        Dim col As New Collection
        ' list is untyped, so each element must be an ArrayList whose elements are DataResluts, or
        ' the For Each casts throw at run time.
        For Each rowData As ArrayList In list
            For Each sr As DataResluts In rowData
                ' ct is incremented right after use, so it always names the next free row index on
                ' curSheet.
                row = curSheet.CreateRow(ct)
                ct += 1
                Dim qdname As String = ""
                Dim TQD As String = ""
                ' TQD is passed empty here, so GetTZValue yields empty concrete values and only
                ' database features and remark tokens can contribute text to the local qdname.
                GetTz(sr.qd_no, sr, qdname, TQD, sr.remark, True)
                If isBmcp Then
                    ' Renumbering comes after GetTz, so the feature lookup uses the original code.
                    ' The new code is written back into sr itself, so the list element stays
                    ' changed for any later reader.
                    sr.qd_no = GetQDNb(col, sr.qd_no)
                End If
                cell = row.CreateCell(0)
                cell.SetCellValue(sr.qd_no)
                cell = row.CreateCell(1)
                cell.SetCellValue(sr.countitem)
                cell = row.CreateCell(2)
                cell.SetCellValue(sr.resultNo)
                cell = row.CreateCell(3)
                cell.SetCellValue(sr.itemid)
                cell = row.CreateCell(4)
                cell.SetCellValue(sr.cptclass)
                cell = row.CreateCell(5)
                cell.SetCellValue(sr.floorfrom)

                cell = row.CreateCell(6)
                cell.SetCellValue(sr.floorto)

                cell = row.CreateCell(7)
                cell.SetCellValue(sr.position)
                cell = row.CreateCell(8)
                cell.SetCellValue(sr.Gj_name)
                cell = row.CreateCell(9)
                cell.SetCellValue(sr.fid)
                cell = row.CreateCell(10)
                cell.SetCellValue(sr.TQD)
                cell = row.CreateCell(11)
                cell.SetCellValue(sr.remark)
                cell = row.CreateCell(12)
                cell.SetCellValue(sr.dw)
                cell = row.CreateCell(13)
                cell.SetCellValue(sr.result)
                cell = row.CreateCell(14)
                cell.SetCellValue(sr.formula)
                ' After writing, ct >= 65535 means rows up to index 65534 are used; the .xls
                ' format stops at 65536 rows. A new sheet is named with the current sheetNum,
                ' after which sheetNum advances and ct returns to 1.
                If ct >= 65535 Then
                    Select Case type
                        Case "实物量明细表"
                            curSheet = workbook.CreateSheet("实物量明细表" & sheetNum)
                            ExcelSWLHead(workbook, curSheet, "实物量明细表")
                        Case "实物量汇总表"
                            curSheet = workbook.CreateSheet("实物量汇总表" & sheetNum)
                            ExcelSWLHead(workbook, curSheet, "实物量汇总表")
                    End Select

                    sheetNum += 1
                    ct = 1
                End If

            Next
        Next

    End Sub
    ''' <summary>
    ''' Appends to qdname a numbered feature list built in order from the feature rows for qd_no,
    ''' then concrete strength and type from TQD, then depth and soil tokens from remark. When bn is
    ''' False or the query fails, qdname is left as it was.
    ''' </summary>
    Private Sub GetTz(qd_no As String, result As DataResluts, ByRef qdname As String, ByRef TQD As String, remark As String, bn As Boolean)
        If Not bn Then Exit Sub
        Dim strStandard As String = ""
        Dim strStandardNR As String = ""
        Dim strStandardNa As String = ""
        Dim colprojVar As Collection = New Collection
        ' GetTZValue always adds both keys, so the colprojVar lookups below never miss. The
        ' Collection must be fresh because adding an existing key throws.
        GetTZValue(TQD, colprojVar)
        Dim fd As String = ""
        Dim torg = ""
        Dim cpts = ""
        Dim tArray() As String = Nothing
        ' Full-width commas are normalized so remarks typed either way split alike. For each
        ' label, the value is the matching token with the label removed, and the last matching
        ' token wins. Example: "挖土深度2m，土壤类别三类" gives fd "2m" and torg "三类".
        If remark <> "" Then
            remark = remark.Replace("，", ",")
            tArray = remark.Split(",")
            For i = 0 To tArray.Length - 1
                If tArray(i).Contains("挖土深度") Then
                    fd = tArray(i).Replace("挖土深度", "")
                End If
                If tArray(i).Contains("挖土机械") Then
                    cpts = tArray(i).Replace("挖土机械", "")
                End If
                If tArray(i).Contains("土壤类别") Then
                    torg = tArray(i).Replace("土壤类别", "")
                End If
            Next
        End If
        ' These flags record which features the database rows already supplied, so the remark and
        ' TQD steps below do not add them a second time.
        Dim isDepth As Boolean = False
        Dim isStrength As Boolean = False
        Dim isSoilClass As Boolean = False
        Dim isConcrete As Boolean = False
        Dim isExcavator As Boolean = False
        ' itol is the running item number shared by every append below. The itol = 0 branches
        ' assign rather than append, so the first item starts the string.
        Dim itol As Integer = 0
        If (bn) Then

            'Read TZ
            Dim col As Collection = New Collection
            ReadPrjParam(result.fid, col)
            Dim dsTz As DataSet = Nothing
            ' qd_no binds positionally to the ? placeholder. Rows come back sorted by orderid,
            ' which fixes the numbering order of the list.
            Dim sSql As String = " select tz_na,tz_nr,islook from sys_qd_xmtz2 where fx_no=? order by orderid  "
            g_db.SqlParameters.Clear()
            g_db.SqlParameters.Add(qd_no)
            If (g_db.QueryInterfacePara(sSql, dsTz, "工程量清单表的清单号出错") = False) Then
                Exit Sub
            End If
            For i = 0 To dsTz.Tables(0).Rows.Count - 1
                ' Rows with a null name or null content are skipped without using up an item
                ' number.
                If (IsDBNull(dsTz.Tables(0).Rows(i)(0)) Or IsDBNull(dsTz.Tables(0).Rows(i)(1))) Then Continue For

                strStandardNa = CType(dsTz.Tables(0).Rows(i)(0), String)

                strStandard = CType(dsTz.Tables(0).Rows(i)(1), String)

                ' When a row's name contains one of these labels, its stored content is replaced
                ' by the TQD or remark value; the strength row is replaced only when TQD is
                ' non-blank. If the replacement turns out empty, the check below drops the row.
                If (strStandardNa.Contains("混凝土强度等级") And Trim(TQD) <> "") Then
                    strStandard = colprojVar("砼强度").ToString()
                    isStrength = True
                End If
                If (strStandardNa.Contains("混凝土种类")) Then
                    strStandard = colprojVar("混凝土种类").ToString()
                    isConcrete = True
                End If
                If (strStandardNa.Contains("土壤类别")) Then
                    strStandard = torg
                    isSoilClass = True
                End If
                If (strStandardNa.Contains("挖土机械")) Then
                    strStandard = cpts
                    isExcavator = True
                End If
                If (strStandardNa.Contains("挖土深度")) Then
                    strStandard = fd
                    isDepth = True
                End If
                ' Both "" and a single space count as empty; longer runs of whitespace are still
                ' written.
                If strStandard = "" Or strStandard = " " Then
                    Continue For
                End If
                ' With islook False, the label precedes the content unless the trimmed label is
                ' blank; with islook True, only the content is shown. Example: name "挖土深度",
                ' content replaced by fd "2m", islook False and itol 0 gives "(1)挖土深度:2m".
                If Not CBool(dsTz.Tables(0).Rows(i).Item("islook")) Then

                    If CType(dsTz.Tables(0).Rows(i)(0), String).Trim().Length = 0 Then
                        If itol = 0 Then
                            itol += 1
                            strStandardNR = "(" & itol & ")" & strStandard
                        Else
                            itol += 1
                            strStandardNR += "(" & itol & ")" & strStandard
                        End If
                    Else
                        If itol = 0 Then
                            itol += 1
                            strStandardNR = "(" & itol & ")" & strStandardNa & ":" & strStandard
                        Else
                            itol += 1
                            strStandardNR += "(" & itol & ")" & strStandardNa & ":" & strStandard
                        End If

                    End If
                Else
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")" & strStandard
                    Else
                        itol += 1
                        strStandardNR += "(" & itol & ")" & strStandard
                    End If

                End If
            Next

            dsTz.Dispose()
            dsTz = Nothing
        Else

        End If
        Dim value As String = ""
        ' Strength and type are added only when countitem contains "体积" and no feature row already
        ' handled them; an empty value adds nothing and uses no number.
        If Not isStrength Then
            If result.countitem.Contains("体积") Then
                value = colprojVar("砼强度").ToString()
                If value <> "" Then
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")混凝土强度等级:" & value
                    Else
                        itol += 1
                        strStandardNR += "(" & itol & ")混凝土强度等级:" & value
                    End If
                End If
            End If
        End If
        If Not isConcrete Then
            If result.countitem.Contains("体积") Then
                value = colprojVar("混凝土种类").ToString()
                If value <> "" Then
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")混凝土种类:" & value
                    Else
                        itol += 1
                        strStandardNR += "(" & itol & ")混凝土种类:" & value
                    End If

                End If
            End If
        End If
        ' Remark tokens are revisited here. Excavator tokens are never appended; depth and soil
        ' tokens are appended with a label only if no feature row consumed them; tokens with none
        ' of the three labels are ignored. Continuing the example with isDepth True, "(2)土壤类别:三类"
        ' follows.
        If tArray IsNot Nothing Then
            For i = 0 To tArray.Length - 1
                Dim v As String = tArray(i)
                If v = "" Then Continue For
                If v.Contains("挖土机械") Then Continue For
                If (v.Contains("挖土深度") Or v.Contains("土壤类别")) Then
                    Dim strFormat As String = String.Empty
                    If v.Contains("挖土深度") Then
                        If isDepth Then Continue For
                        v = v.Replace("挖土深度", "")
                        strFormat = "挖土深度:"
                    ElseIf v.Contains("土壤类别") Then
                        If isSoilClass Then Continue For
                        v = v.Replace("土壤类别", "")
                        strFormat = "土壤类别:"
                    End If

                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")" & strFormat & v
                    Else
                        itol += 1
                        strStandardNR += "(" & itol & ")" & strFormat & v
                    End If
                End If
            Next
        End If

        ' qdname keeps its incoming text, and the list is appended directly with no separator.
        If strStandardNR <> "" Then
            qdname = qdname + strStandardNR
        End If
    End Sub
    ''' <summary>
    ''' Replaces the last three characters of qdno with a per-prefix counter padded to three digits,
    ''' whatever the original ending was. Codes shorter than three characters return unchanged and
    ''' are not counted. Example: "010101005" then "010101009" return "010101001" and "010101002".
    ''' </summary>
    Public Function GetQDNb(ByRef col As Collection, qdno As String) As String
        Dim strReturn As String = qdno
        If qdno.Length < 3 Then Return qdno
        Dim strLastNb = qdno.Substring(qdno.Length() - 3, 3)
        Dim qdhead = qdno.Substring(0, qdno.Length - 3)
        If col.Contains(qdhead) Then
            Dim no = CType(col(qdhead), Integer)
            no = no + 1
            strLastNb = no.ToString()
            ' Beyond 999 no padding applies, so the 1000th code for a prefix ends in "1000" and
            ' the code becomes one character longer.
            If strLastNb.Length() = 1 Then
                strLastNb = "00" + strLastNb
            ElseIf strLastNb.Length() = 2 Then
                strLastNb = "0" + strLastNb
            End If
            ' Collection items cannot be replaced in place, so the counter is removed and re-added
            ' under the same key. Collection keys compare case-insensitively, so prefixes that
            ' differ only in letter case share one counter.
            col.Remove(qdhead)
            col.Add(no, qdhead)
            Return qdhead + strLastNb
        Else
            Dim no = 0
            no = no + 1
            strLastNb = no.ToString()
            If strLastNb.Length() = 1 Then
                strLastNb = "00" + strLastNb
            ElseIf strLastNb.Length() = 2 Then
                strLastNb = "0" + strLastNb
            End If
            col.Add(no, qdhead)
            Return qdhead + strLastNb
        End If
    End Function
    ''' <summary>
    ''' Builds the same kind of numbered list as GetTz, but each item goes on its own line and the
    ''' list starts on a new line after qdname. Database content is shown as stored, with no TQD or
    ''' remark substitution. No flag is ever set, so strength and type are added whenever countitem
    ''' contains "体积", as bare values without a label.
    ''' </summary>
    Private Sub GetTz1(qd_no As String, result As DataResluts, ByRef qdname As String, ByRef TQD As String, remark As String, bn As Boolean)
        If Not bn Then Exit Sub
        Dim strStandard As String = ""
        Dim strStandardNR As String = ""
        Dim strStandardNa As String = ""
        Dim colprojVar As Collection = New Collection
        GetTZValue(TQD, colprojVar)
        Dim fd As String = ""
        Dim tArray() As String = Nothing
        If remark <> "" Then
            remark = remark.Replace("，", ",")
            tArray = remark.Split(",")
            ' Only the first depth token is taken here, whereas in GetTz the last match wins.
            For i = 0 To tArray.Length - 1
                If tArray(i).Contains("挖土深度") Then
                    fd = tArray(i).Replace("挖土深度", "")
                    Exit For
                End If
            Next
        End If
        Dim isDepth As Boolean = False
        Dim isStrength As Boolean = False
        Dim isConcrete As Boolean = False
        Dim isSoilClass As Boolean = False
        Dim isExcavator As Boolean = False
        Dim itol As Integer = 0
        If (bn) Then

            'Read TZ
            Dim col As Collection = New Collection
            ReadPrjParam(result.fid, col)
            Dim dsTz As DataSet = Nothing
            Dim sSql As String = " select tz_na,tz_nr,islook from sys_qd_xmtz2 where fx_no=? order by orderid  "
            g_db.SqlParameters.Clear()
            g_db.SqlParameters.Add(qd_no)
            If (g_db.QueryInterfacePara(sSql, dsTz, "工程量清单表的清单号出错") = False) Then
                Exit Sub
            End If
            ' The line break is added as soon as the query succeeds, even if no feature follows;
            ' if the query fails, qdname stays unchanged.
            qdname = qdname + vbNewLine
            For i = 0 To dsTz.Tables(0).Rows.Count - 1
                If (IsDBNull(dsTz.Tables(0).Rows(i)(0)) Or IsDBNull(dsTz.Tables(0).Rows(i)(1))) Then Continue For

                strStandardNa = CType(dsTz.Tables(0).Rows(i)(0), String)

                strStandard = CType(dsTz.Tables(0).Rows(i)(1), String)

                If strStandard = "" Or strStandard = " " Then
                    Continue For
                End If
                If Not CBool(dsTz.Tables(0).Rows(i).Item("islook")) Then

                    If CType(dsTz.Tables(0).Rows(i)(0), String).Trim().Length = 0 Then
                        If itol = 0 Then
                            itol += 1
                            strStandardNR = "(" & itol & ")" & strStandard
                        Else
                            itol += 1
                            ' vbNewLine goes before every item except the first, so the list never
                            ' ends with a break.
                            strStandardNR += vbNewLine + "(" & itol & ")" & strStandard
                        End If
                    Else
                        If itol = 0 Then
                            itol += 1
                            strStandardNR = "(" & itol & ")" & strStandardNa & ":" & strStandard
                        Else
                            itol += 1
                            strStandardNR += vbNewLine + "(" & itol & ")" & strStandardNa & ":" & strStandard
                        End If

                    End If
                Else
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")" & strStandard
                    Else
                        itol += 1
                        strStandardNR += vbNewLine + "(" & itol & ")" & strStandard
                    End If

                End If
            Next

            dsTz.Dispose()
            dsTz = Nothing
        Else

        End If
        Dim value As String = ""
        If Not isStrength Then
            If result.countitem.Contains("体积") Then
                value = colprojVar("砼强度").ToString()
                If value <> "" Then
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")" & value
                    Else
                        itol += 1
                        strStandardNR += vbNewLine + "(" & itol & ")" & value
                    End If
                End If
            End If
        End If
        If Not isConcrete Then
            If result.countitem.Contains("体积") Then
                value = colprojVar("混凝土种类").ToString()
                If value <> "" Then
                    If itol = 0 Then
                        itol += 1
                        strStandardNR = "(" & itol & ")" & value
                    Else
                        itol += 1
                        strStandardNR += vbNewLine + "(" & itol & ")" & value
                    End If
                End If
            End If
        End If
        ' Every non-empty remark token is appended as written, label included. isDepth is never
        ' set in this method, so depth tokens are not skipped either.
        If tArray IsNot Nothing Then
            For i = 0 To tArray.Length - 1
                Dim v As String = tArray(i)
                If v = "" Then Continue For
                If (v.Contains("挖土深度")) Then
                    If isDepth Then Continue For
                End If
                If itol = 0 Then
                    itol += 1
                    strStandardNR = "(" & itol & ")" & v
                Else
                    itol += 1
                    strStandardNR += vbNewLine + "(" & itol & ")" & v
                End If
            Next
        End If

        If strStandardNR <> "" Then
            qdname = qdname + strStandardNR
        End If
    End Sub

    ''' <summary>
    ''' Splits TQD on semicolons and fills Col with two keys. Exactly three parts give "砼强度" as
    ''' parts one and two joined, and "混凝土种类" as part three; any other count gives both as empty
    ''' strings. Example: "A;B;C" yields "AB" and "C".
    ''' </summary>
    Private Sub GetTZValue(tqd As String, ByRef Col As Collection)
        ' Full-width semicolons are accepted as separators. Manual entries carry no TQD.
        If tqd Is Nothing Then tqd = ""
        tqd = tqd.Replace("；", ";")
        Dim tArray() = tqd.Split(";")
        If tArray Is Nothing OrElse Not tArray.Length = 3 Then
            Col.Add("", "砼强度")
            Col.Add("", "混凝土种类")
        Else
            Col.Add(tArray(0) & tArray(1), "砼强度")
            Col.Add(tArray(2), "混凝土种类")
        End If
    End Sub
    Private Sub ReadPrjParam(elementid As Integer, ByRef Col As Collection)
    End Sub
    ''' <summary>
    ''' Writes each DataResult as one 10-column row from row 1 of curSheet, with the same 65535-row
    ''' rollover and ByRef sheet handover as CreateSWLRowsByCol. Three type strings choose the new
    ''' sheet's name and the header text passed to ExcelHead. A null or empty collection writes
    ''' nothing.
    ''' </summary>
    Private Sub CreateTJAZRowsByCol(colDataResult As Collection, type As String, ByRef workbook As HSSFWorkbook, ByRef curSheet As HSSFSheet, ByRef sheetNum As Integer)
        Dim ct As Integer = 1
        If colDataResult Is Nothing OrElse colDataResult.Count = 0 Then
            Exit Sub
        End If
        Dim row As HSSFRow
        Dim cell As HSSFCell
        ' colDataResult is untyped, so every item must be a DataResult or the loop cast throws.
        For Each sr As DataResult In colDataResult
            row = curSheet.CreateRow(ct)
            ct += 1
            cell = row.CreateCell(0)
            cell.SetCellValue(sr.tz_nr)
            cell = row.CreateCell(1)
            cell.SetCellValue(sr.qd_no)
            cell = row.CreateCell(2)
            cell.SetCellValue(sr.qd_name)
            cell = row.CreateCell(3)
            cell.SetCellValue(sr.qd_dw)
            cell = row.CreateCell(4)
            cell.SetCellValue(sr.prop)
            cell = row.CreateCell(5)
            cell.SetCellValue(sr.formula)
            cell = row.CreateCell(6)
            cell.SetCellValue(sr.result)
            cell = row.CreateCell(7)
            cell.SetCellValue(sr.cptClass)
            cell = row.CreateCell(8)
            cell.SetCellValue(sr.remark)
            cell = row.CreateCell(9)
            cell.SetCellValue(sr.TQD)

            If ct >= 65535 Then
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
                End Select
                sheetNum += 1
                ct = 1
            End If
        Next

    End Sub
    ''' <summary>
    ''' Prepares a sheet: hides gridlines, sets widths for columns 0 to 20, writes 21 bold, bordered
    ''' field labels into row 0 and sets portrait printing. Each call creates new font and style
    ''' objects in workbook rather than reusing earlier ones.
    ''' </summary>
    Private Sub ExcelHead(workbook As HSSFWorkbook, curSheet As HSSFSheet, headStr As String)
        curSheet.DisplayGridlines = False

        Dim font As HSSFFont = workbook.CreateFont()
        font.FontHeightInPoints = 16
        font.Boldweight = FontBoldWeight.Bold
        Dim cellStyle As HSSFCellStyle = workbook.CreateCellStyle()
        cellStyle.SetFont(font)
        cellStyle.Alignment = HorizontalAlignment.CenterSelection
        cellStyle.VerticalAlignment = VerticalAlignment.Center
        cellStyle.WrapText = True
        ' Widths are in 1/256 of a character, so 20 * 128 is 10 characters, 30 * 128 is 15, 60 *
        ' 128 is 30 and 100 * 128 is 50.
        curSheet.SetColumnWidth(0, 20 * 128)
        curSheet.SetColumnWidth(1, 30 * 128)
        curSheet.SetColumnWidth(2, 60 * 128)
        curSheet.SetColumnWidth(3, 30 * 128)
        curSheet.SetColumnWidth(4, 30 * 128)
        curSheet.SetColumnWidth(5, 30 * 128)
        curSheet.SetColumnWidth(6, 30 * 128)
        curSheet.SetColumnWidth(7, 30 * 128)
        curSheet.SetColumnWidth(8, 30 * 128)
        curSheet.SetColumnWidth(9, 30 * 128)
        curSheet.SetColumnWidth(10, 30 * 128)
        curSheet.SetColumnWidth(11, 30 * 128)
        curSheet.SetColumnWidth(12, 30 * 128)
        curSheet.SetColumnWidth(13, 30 * 128)
        curSheet.SetColumnWidth(14, 30 * 128)
        curSheet.SetColumnWidth(15, 100 * 128)
        curSheet.SetColumnWidth(16, 30 * 128)
        curSheet.SetColumnWidth(17, 30 * 128)
        curSheet.SetColumnWidth(18, 30 * 128)
        curSheet.SetColumnWidth(19, 30 * 128)
        curSheet.SetColumnWidth(20, 30 * 128)

        font = workbook.CreateFont()
        font.FontHeightInPoints = 11
        font.Boldweight = FontBoldWeight.Bold

        ' This bordered 11-point bold style is the one every header cell below shares.
        cellStyle = workbook.CreateCellStyle()
        cellStyle.SetFont(font)
        cellStyle.Alignment = HorizontalAlignment.Center
        cellStyle.BorderBottom = BorderStyle.Thin
        cellStyle.BorderRight = BorderStyle.Thin
        cellStyle.BorderTop = BorderStyle.Thin
        cellStyle.BorderLeft = BorderStyle.Thin
        cellStyle.WrapText = True

        Dim row As HSSFRow = curSheet.CreateRow(0)


        Dim cell As HSSFCell = row.CreateCell(0)
        cell.SetCellValue("tz_nr")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(1)
        cell.SetCellValue("qd_no")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(2)
        cell.SetCellValue("qd_name")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(3)
        cell.SetCellValue("qd_dw")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(4)
        cell.SetCellValue("qd_type")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(5)
        cell.SetCellValue("id")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(6)
        cell.SetCellValue("pid")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(7)
        cell.SetCellValue("floorfrom")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(8)
        cell.SetCellValue("floorto")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(9)
        cell.SetCellValue("papername")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(10)
        cell.SetCellValue("cptclass")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(11)
        cell.SetCellValue("fno")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(12)
        cell.SetCellValue("fid")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(13)
        cell.SetCellValue("name")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(14)
        cell.SetCellValue("position")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(15)
        cell.SetCellValue("formula")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(16)
        cell.SetCellValue("result")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(17)
        cell.SetCellValue("pfid")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(18)
        cell.SetCellValue("orderid")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(19)
        cell.SetCellValue("remark")
        cell.CellStyle = cellStyle
        cell = row.CreateCell(20)
        cell.SetCellValue("TQD")
        cell.CellStyle = cellStyle
        curSheet.PrintSetup.Landscape = False
        curSheet.PrintSetup.PaperSize = CShort(8)

    End Sub

End Class
