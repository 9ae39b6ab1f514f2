' Builds a formatted header row for an NPOI Excel sheet, filters calculation results into a shared
' list for display, and sorts result objects with comparers. ExcelAZHead sets column widths and
' writes 21 bordered header cells to row 0 of the sheet it is given. FbQdDeView and FbQdView use
' the same flow: init stores a caller-owned ArrayList and source collections, and DataInsert
' clears that list and refills it through AddCol. When combining is requested, AddCol sets aside
' rows whose cptclass is one of the beam classes, and CombingGrid merges consecutive matching rows
' into one. The tree methods sort a group list with FbQddeReverserClass, then walk it with the
' inherited GetFBFZ and GetqdFZ loops.
Imports NPOI.HSSF.UserModel
Imports NPOI.HSSF.Util
Imports NPOI.SS.UserModel
Partial Public Class DataOutput
    ''' <summary>
    ''' Lays out row 0 of curSheet with fixed column widths, bold bordered header labels and
    ''' portrait print setup. Widths are in 1/256 of a character, so 2560 gives about 10 characters,
    ''' 3840 about 15, 7680 about 30 and 12800 about 50. Only the second style created here is
    ''' applied to cells. Calling it twice on the same sheet recreates row 0 and adds more fonts and
    ''' styles to the workbook.
    ''' </summary>
    Private Sub ExcelAZHead(ByVal workbook As HSSFWorkbook, ByVal curSheet As HSSFSheet, ByVal headStr As String)
        ' Gridlines are turned off so the thin cell borders are the only lines shown on the sheet.
        curSheet.DisplayGridlines = False
        Dim titleRow As HSSFRow
        Dim titleCell As HSSFCell
        Dim titleFont As HSSFFont
        Dim titleCellStyle As HSSFCellStyle
        titleFont = workbook.CreateFont()
        titleFont.FontHeightInPoints = 16
        titleFont.Boldweight = FontBoldWeight.Bold
        titleCellStyle = workbook.CreateCellStyle()
        titleCellStyle.SetFont(titleFont)
        titleCellStyle.Alignment = HorizontalAlignment.CenterSelection
        titleCellStyle.VerticalAlignment = VerticalAlignment.Center
        titleCellStyle.WrapText = True
        curSheet.SetColumnWidth(0, 2560)
        curSheet.SetColumnWidth(1, 3840)
        ' Column 2 is given double the standard width (7680 against 3840) to hold the longer text
        ' under the third header.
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
        ' Column 15 holds the header "formula" and gets the widest setting, 12800, because formula
        ' text is the longest content.
        curSheet.SetColumnWidth(15, 12800)
        curSheet.SetColumnWidth(16, 3840)
        curSheet.SetColumnWidth(17, 3840)
        curSheet.SetColumnWidth(18, 3840)
        curSheet.SetColumnWidth(19, 3840)
        curSheet.SetColumnWidth(20, 3840)
        ' The header font and style variables are reused for a new object, so the 16-point,
        ' centre-across-selection style above is never assigned to a cell.
        titleFont = workbook.CreateFont()
        titleFont.FontHeightInPoints = 11
        titleFont.Boldweight = FontBoldWeight.Bold
        titleCellStyle = workbook.CreateCellStyle()
        titleCellStyle.SetFont(titleFont)
        titleCellStyle.Alignment = HorizontalAlignment.Center
        titleCellStyle.BorderBottom = BorderStyle.Thin
        titleCellStyle.BorderRight = BorderStyle.Thin
        titleCellStyle.BorderTop = BorderStyle.Thin
        titleCellStyle.BorderLeft = BorderStyle.Thin
        titleCellStyle.WrapText = True
        ' Each header label goes in one cell of row 0, from column 0 to column 20, matching the
        ' widths set above. The labels are literal strings written exactly as they appear.
        titleRow = curSheet.CreateRow(0)
        titleCell = titleRow.CreateCell(0)
        titleCell.SetCellValue("tz_nr")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(1)
        titleCell.SetCellValue("qd_no")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(2)
        titleCell.SetCellValue("qd_name")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(3)
        titleCell.SetCellValue("qd_dw")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(4)
        titleCell.SetCellValue("qd_type")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(5)
        titleCell.SetCellValue("id")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(6)
        titleCell.SetCellValue("pid")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(7)
        titleCell.SetCellValue("floorfrom")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(8)
        titleCell.SetCellValue("floorto")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(9)
        titleCell.SetCellValue("papername")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(10)
        titleCell.SetCellValue("cptclass")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(11)
        titleCell.SetCellValue("fno")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(12)
        titleCell.SetCellValue("fid")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(13)
        titleCell.SetCellValue("name")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(14)
        titleCell.SetCellValue("position")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(15)
        titleCell.SetCellValue("formula")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(16)
        titleCell.SetCellValue("result")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(17)
        titleCell.SetCellValue("pfid")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(18)
        titleCell.SetCellValue("orderid")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(19)
        titleCell.SetCellValue("remark")
        titleCell.CellStyle = titleCellStyle
        titleCell = titleRow.CreateCell(20)
        titleCell.SetCellValue("TQD")
        titleCell.CellStyle = titleCellStyle
        ' Portrait orientation and paper size code 8 apply to printing only and leave the cell
        ' contents unchanged.
        curSheet.PrintSetup.Landscape = False
        curSheet.PrintSetup.PaperSize = 8
    End Sub
End Class
''' <summary>
''' Holds four result collections (two main and two with the sg prefix) and refills the shared list
''' from them when DataInsert is called.
''' </summary>
Public Class FbQdDeView
    Inherits ViewClass
    ''' <summary>
    ''' Each of these four fields is replaced by the collection passed to init, so the empty
    ''' Collections created here are only used if DataInsert runs before init.
    ''' </summary>
    Private qdkResultCol As New Collection
    Private DekResultCol As New Collection
    Private sgqdkResultCol As New Collection
    Private sgDekResultCol As New Collection
    ''' <summary>
    ''' Must run before DataInsert. The list reference is shared with the caller, so later Clear and
    ''' Add calls change the caller's ArrayList. The five names added to GridCptClass decide which
    ''' cptclass values AddCol sets aside for merging.
    ''' </summary>
    Public Sub init(ByRef list As ArrayList, ByVal qdkResultcol As Collection, DekResultCol As Collection, ByRef sgQdkResultcol As Collection, ByRef sgDekResultCol As Collection)
        Me.list = list
        Me.qdkResultCol = qdkResultcol
        Me.DekResultCol = DekResultCol
        Me.sgqdkResultCol = sgQdkResultcol
        Me.sgDekResultCol = sgDekResultCol
        GridCptClass.Add("基础梁", "基础梁")
        GridCptClass.Add("框架梁", "框架梁")
        GridCptClass.Add("次梁", "次梁")
        GridCptClass.Add("独立梁", "独立梁")
        GridCptClass.Add("连梁", "连梁")
    End Sub
    ''' <summary>
    ''' Always clears the list first, then appends the four sources in a fixed order. The two sg
    ''' collections always keep negative results and are never merged, whatever the caller passes
    ''' for nebn and iscombine.
    ''' </summary>
    Public Sub DataInsert(ByVal nebn As Boolean, ByVal ZeroBn As Boolean, ByVal floorbn As Boolean, ByVal iscombine As Boolean)
        list.Clear()
        AddCol(qdkResultCol, nebn, ZeroBn, floorbn, iscombine)
        AddCol(DekResultCol, nebn, ZeroBn, floorbn, iscombine)
        AddCol(sgqdkResultCol, True, ZeroBn, floorbn, False)
        AddCol(sgDekResultCol, True, ZeroBn, floorbn, False)
    End Sub
    ''' <summary>
    ''' Filters one collection into the list. When floorbn is True, rows must pass both the
    ''' IsInFloor and IsInCptClass checks. When iscombine is True, rows of the GridCptClass classes
    ''' are grouped by cptclass instead of being added at once. Those groups are appended after all
    ''' other rows of the same collection, in the order each cptclass first appeared.
    ''' </summary>
    Private Sub AddCol(ByVal col As Collection, ByVal nebn As Boolean, ByVal ZeroBn As Boolean, ByVal floorbn As Boolean, ByVal iscombine As Boolean)
        Dim dataR As DataResluts
        Dim gridrColl As New Collection
        For Each dataR In col
            If floorbn Then
                If IsInFloor(dataR) = False Then Continue For
                If IsInCptClass(dataR) = False Then Continue For
            End If
            ' Negative results are dropped unless nebn is True. Near-zero results are dropped next
            ' unless ZeroBn is True, so with nebn True and ZeroBn False a result of -0.0004 is
            ' still removed.
            If dataR.result < 0 And nebn = False Then Continue For
            If Math.Abs(dataR.result) < 0.0005 And ZeroBn = False Then Continue For
            If iscombine Then
                If GridCptClass.Contains(dataR.cptclass) Then
                    ' The cptclass string serves as both the Collection key and the group name, so
                    ' all rows of one beam class end up in one ArrayList.
                    If gridrColl.Contains(dataR.cptclass) Then
                        CType(gridrColl.Item(dataR.cptclass), ArrayList).Add(dataR)
                    Else
                        Dim tArrList As New ArrayList
                        tArrList.Add(dataR)
                        gridrColl.Add(tArrList, dataR.cptclass)
                    End If
                    ' Grouped rows skip the direct Add below, so each row reaches the list only
                    ' once, either here through CombingGrid or through the direct Add.
                    Continue For
                End If
            End If
            list.Add(dataR)
        Next
        '混凝土梁通长合并
        If iscombine Then CombingGrid(gridrColl)
    End Sub
    ''' <summary>
    ''' Merges runs of matching rows inside each cptclass group, after sorting that group with
    ''' GridReverserClass. Only rows that sit next to each other after the sort, and that match the
    ''' first row of the current run on all seven compared fields, are joined. The first row of each
    ''' run receives the summed result, the joined formula and the chosen position, then is added to
    ''' the list. The other rows in the run are not added.
    ''' </summary>
    Private Sub CombingGrid(ByVal gridCol As Collection)

        If gridCol Is Nothing OrElse gridCol.Count = 0 Then
            Exit Sub
        End If
        Dim gridColArray As ArrayList
        Dim greed As New GridReverserClass
        Dim tdata, tdata1 As New DataResluts
        Dim formula As String
        Dim result As Double
        Dim position As String
        Dim i As Integer
        For i = 1 To gridCol.Count
            gridColArray = CType(gridCol.Item(i), ArrayList)
            ' Sorting puts matching rows side by side, which the single forward pass below depends
            ' on.
            gridColArray.Sort(greed)
            tdata = gridColArray.Item(0)
            formula = tdata.formula
            result = tdata.result
            position = tdata.position
            Dim rowI As Integer
            rowI = 1
            ' A group with one row is passed through unchanged, because the inner loop would not
            ' run for it.
            If gridColArray.Count = 1 Then
                list.Add(tdata)
                Continue For
            End If
            For j = 1 To gridColArray.Count - 1
                tdata1 = gridColArray(j)
                ' Each row is compared with tdata, the first row of the current run, not with the
                ' row just before it.
                If tdata.qd_no = tdata1.qd_no And
                        tdata.value = tdata1.value And
                        tdata.floorfrom = tdata1.floorfrom And
                        tdata.Gj_name = tdata1.Gj_name And
                        tdata.remark = tdata1.remark And
                        tdata.TQD = tdata1.TQD And
                        tdata.pfid = tdata1.pfid Then
                    result = result + tdata1.result
                    ' The merged position is taken from a later row only when its fid equals its
                    ' pfid. Otherwise the first row's position is kept.
                    If tdata1.fid = tdata1.pfid Then
                        position = tdata1.position
                    End If
                    ' For the second row of a run, the formula is rebuilt from both rows, each
                    ' prefixed with its bracketed Gj_name and GetGirdMS text. Later rows only
                    ' append another "+【...】formula" part.
                    If rowI = 1 Then
                        Dim s1, s2 As String
                        s1 = GetGirdMS(tdata.Gj_id)
                        s2 = GetGirdMS(tdata1.Gj_id)
                        formula = "【" & tdata.Gj_name & "(" & s1 & ")】" & tdata.formula & "+" & "【" & tdata1.Gj_name & "(" & s2 & ")】" & tdata1.formula
                    Else
                        Dim s1 As String
                        s1 = GetGirdMS(tdata1.Gj_id)
                        formula = formula & "+【" & tdata1.Gj_name & "(" & s1 & ")】" & tdata1.formula
                    End If
                    rowI = rowI + 1
                Else

                    ' A non-matching row closes the current run. The run's first row is written,
                    ' holding the merged values if the run had more than one row, and the new row
                    ' starts the next run. Example with sorted rows A, B, C, where B matches A and
                    ' C does not: at j=1 A takes the merged values, at j=2 A is added and C starts
                    ' a new run, and the last-row check then adds C.
                    If rowI = 1 Then
                        list.Add(tdata)
                    Else
                        tdata.formula = formula
                        tdata.result = result
                        tdata.position = position
                        list.Add(tdata)
                    End If
                    tdata = tdata1
                    formula = tdata.formula
                    result = tdata.result
                    position = tdata.position
                    rowI = 1
                End If
                ' After the last row the open run is written, because no later non-matching row
                ' will close it.
                If j = gridColArray.Count - 1 Then
                    If rowI = 1 Then
                        list.Add(tdata)
                    Else
                        tdata.formula = formula
                        tdata.result = result
                        tdata.position = position
                        list.Add(tdata)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sorts Grouplist in place with FbQddeReverserClass, then walks it in two levels: GetFBFZ
    ''' yields each outer group into qdlistcollc, and GetqdFZ yields each inner deList. Each
    ''' non-empty deList is passed to QDOrderArraylist and appended to a new orderList returned to
    ''' the caller. An empty or Nothing Grouplist exits before orderList is assigned, so the
    ''' caller's variable is left as it was.
    ''' </summary>
    Public Sub AddFbQdDeTree(ByVal Grouplist As ArrayList, ByVal tzbn As Boolean, Isbmcp As Boolean, ByRef orderList As ArrayList)
        If Grouplist Is Nothing OrElse Grouplist.Count = 0 Then
            Exit Sub
        End If
        Dim fd As New FbQddeReverserClass
        Grouplist.Sort(fd)
        Dim index As Integer
        index = 0
        Dim CliQdCol, CliDeCol, groundQdColl, groundDeColl As New Collection
        Dim qdlistcollc As ArrayList
        orderList = New ArrayList
        ' Both loops end when their Get function returns False. The index and dataindex values
        ' passed in are the only position these loops keep between calls.
        Do Until GetFBFZ(Grouplist, index, qdlistcollc) = False
            Dim dataindex As Integer
            dataindex = 0
            Dim ddvalue As String
            ddvalue = "0"
            Dim deList As ArrayList
            Do Until GetqdFZ(qdlistcollc, dataindex, deList) = False
                If deList Is Nothing OrElse deList.Count = 0 Then
                    Continue Do
                End If
                QDOrderArraylist(deList)
                orderList.Add(deList)
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Sorts and walks grouplist the same way as AddFbQdDeTree and calls QDOrderArraylist on each
    ''' non-empty inner list. It hands no list back to the caller.
    ''' </summary>
    Public Sub AddGCLTree(grouplist As ArrayList, tzbn As Boolean, Isbmcp As Boolean)
        If grouplist Is Nothing OrElse grouplist.Count = 0 Then
            Exit Sub
        End If
        Dim fd As New FbQddeReverserClass
        grouplist.Sort(fd)
        Dim orderList As New ArrayList
        Dim CliQdCol, CliDeCol, groundQdColl, groundDeColl As New Collection
        Dim index As Integer
        index = 0
        Dim qdlistcollc As ArrayList
        Do While GetFBFZ(grouplist, index, qdlistcollc) = True
            Dim dataindex As Integer
            dataindex = 0
            Dim ddvalue As String
            ddvalue = "0"
            Dim deList As ArrayList
            Do While GetqdFZ(qdlistcollc, dataindex, deList) = True
                If deList Is Nothing OrElse deList.Count = 0 Then
                    Continue Do
                End If
                QDOrderArraylist(deList)
            Loop
        Loop
    End Sub

End Class
''' <summary>
''' Sorts results by fb_orderid, then qd_orderid, trimmed value_orderid, qdde_orderid, de_orderid,
''' floorfrom as an Integer, Gj_name and ps_orderid. It returns 0 only when all eight keys are
''' equal.
''' </summary>
Public Class FbQddeReverserClass
    Implements IComparer
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim data1 As DataResluts = x
        Dim data2 As DataResluts = y
        If data1.fb_orderid <> data2.fb_orderid Then
            If data1.fb_orderid < data2.fb_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.qd_orderid <> data2.qd_orderid Then
            If data1.qd_orderid < data2.qd_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        ' value_orderid is compared as trimmed text, so "10" sorts before "9" here, unlike
        ' floorfrom below.
        If Trim(data1.value_orderid) <> Trim(data2.value_orderid) Then
            If Trim(data1.value_orderid) < Trim(data2.value_orderid) Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.qdde_orderid <> data2.qdde_orderid Then
            If data1.qdde_orderid < data2.qdde_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.de_orderid <> data2.de_orderid Then
            If data1.de_orderid < data2.de_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        ' floorfrom is converted to Integer before comparing, so floor 9 sorts before floor 10.
        If CType(data1.floorfrom, Integer) <> CType(data2.floorfrom, Integer) Then
            If CType(data1.floorfrom, Integer) < CType(data2.floorfrom, Integer) Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.Gj_name <> data2.Gj_name Then
            If data1.Gj_name < data2.Gj_name Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.ps_orderid <> data2.ps_orderid Then
            If data1.ps_orderid < data2.ps_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        Return 0
    End Function
End Class
''' <summary>
''' Works like FbQdDeView but holds only the two result collections whose names contain qdk, with
''' the same filtering, merging and tree walk.
''' </summary>
Public Class FbQdView
    Inherits ViewClass
    Private qdkResultCol As New Collection
    Private sgqdkResultCol As New Collection
    ''' <summary>
    ''' Must run before DataInsert. It shares the caller's list and adds the same five beam classes
    ''' to GridCptClass that decide which rows can be merged.
    ''' </summary>
    Public Sub init(ByRef list As ArrayList, ByVal qdkResultcol As Collection, ByVal sgqdkResultCol As Collection)
        Me.list = list
        Me.qdkResultCol = qdkResultcol
        Me.sgqdkResultCol = sgqdkResultCol
        GridCptClass.Add("基础梁", "基础梁")
        GridCptClass.Add("框架梁", "框架梁")
        GridCptClass.Add("次梁", "次梁")
        GridCptClass.Add("独立梁", "独立梁")
        GridCptClass.Add("连梁", "连梁")
    End Sub

    ''' <summary>
    ''' Clears the list, then adds the main results with the caller's options, followed by the sg
    ''' results, which always keep negatives and are never merged.
    ''' </summary>
    Public Sub DataInsert(ByVal nebn As Boolean, ByVal ZeroBn As Boolean, ByVal floorbn As Boolean, ByVal iscombine As Boolean)

        list.Clear()
        AddCol(qdkResultCol, nebn, ZeroBn, floorbn, iscombine)
        AddCol(sgqdkResultCol, True, ZeroBn, floorbn, False)
    End Sub
    ''' <summary>
    ''' Filters rows the same way as FbQdDeView.AddCol: floor and class checks only when floorbn is
    ''' True, then the sign and near-zero checks, then grouping of beam classes when iscombine is
    ''' True.
    ''' </summary>
    Private Sub AddCol(ByVal col As Collection, ByVal nebn As Boolean, ByVal ZeroBn As Boolean, ByVal floorbn As Boolean, ByVal iscombine As Boolean)
        Dim dataR As DataResluts
        Dim gridrColl As New Collection
        For Each dataR In col
            If floorbn Then
                If IsInFloor(dataR) = False Then Continue For
                If IsInCptClass(dataR) = False Then Continue For
            End If
            If dataR.result < 0 And nebn = False Then Continue For
            If Math.Abs(dataR.result) < 0.0005 And ZeroBn = False Then Continue For
            If iscombine Then
                If GridCptClass.Contains(dataR.cptclass) Then
                    If gridrColl.Contains(dataR.cptclass) Then
                        CType(gridrColl.Item(dataR.cptclass), ArrayList).Add(dataR)
                    Else
                        Dim tArrList As New ArrayList
                        tArrList.Add(dataR)
                        gridrColl.Add(tArrList, dataR.cptclass)
                    End If
                    Continue For
                End If
            End If
            list.Add(dataR)
        Next
        '混凝土梁通长合并
        If iscombine Then CombingGrid(gridrColl)
    End Sub
    ''' <summary>
    ''' Sorts each beam-class group with GridReverserClass and merges consecutive rows that match
    ''' the run's first row on qd_no, value, floorfrom, Gj_name, remark, TQD and pfid. The first row
    ''' of each run keeps the summed result and the joined formula and is the only row of the run
    ''' added to the list.
    ''' </summary>
    Private Sub CombingGrid(ByVal gridCol As Collection)

        If gridCol Is Nothing OrElse gridCol.Count = 0 Then
            Exit Sub
        End If
        Dim gridColArray As ArrayList
        Dim greed As New GridReverserClass
        Dim tdata, tdata1 As New DataResluts
        Dim formula As String
        Dim result As Double
        Dim position As String
        Dim i As Integer
        For i = 1 To gridCol.Count
            gridColArray = CType(gridCol.Item(i), ArrayList)
            gridColArray.Sort(greed)
            tdata = gridColArray.Item(0)
            formula = tdata.formula
            result = tdata.result
            position = tdata.position
            Dim rowI As Integer
            rowI = 1
            If gridColArray.Count = 1 Then
                list.Add(tdata)
                Continue For
            End If
            For j = 1 To gridColArray.Count - 1
                tdata1 = gridColArray(j)
                ' All seven fields must be equal, and every row is compared with the run's first
                ' row, tdata.
                If tdata.qd_no = tdata1.qd_no And
                        tdata.value = tdata1.value And
                        tdata.floorfrom = tdata1.floorfrom And
                        tdata.Gj_name = tdata1.Gj_name And
                        tdata.remark = tdata1.remark And
                        tdata.TQD = tdata1.TQD And
                        tdata.pfid = tdata1.pfid Then
                    result = result + tdata1.result
                    ' Position moves to a later row's value only when that row's fid equals its
                    ' pfid.
                    If tdata1.fid = tdata1.pfid Then
                        position = tdata1.position
                    End If
                    If rowI = 1 Then
                        Dim s1, s2 As String
                        s1 = GetGirdMS(tdata.Gj_id)
                        s2 = GetGirdMS(tdata1.Gj_id)
                        formula = "【" & tdata.Gj_name & "(" & s1 & ")】" & tdata.formula & "+" & "【" & tdata1.Gj_name & "(" & s2 & ")】" & tdata1.formula
                    Else
                        Dim s1 As String
                        s1 = GetGirdMS(tdata1.Gj_id)
                        formula = formula & "+【" & tdata1.Gj_name & "(" & s1 & ")】" & tdata1.formula
                    End If
                    rowI = rowI + 1
                Else

                    ' This closes the previous run and starts a new one at tdata1. The last-row
                    ' check below writes whichever run is still open after the final row.
                    If rowI = 1 Then
                        list.Add(tdata)
                    Else
                        tdata.formula = formula
                        tdata.result = result
                        tdata.position = position
                        list.Add(tdata)
                    End If
                    tdata = tdata1
                    formula = tdata.formula
                    result = tdata.result
                    position = tdata.position
                    rowI = 1
                End If
                If j = gridColArray.Count - 1 Then
                    If rowI = 1 Then
                        list.Add(tdata)
                    Else
                        tdata.formula = formula
                        tdata.result = result
                        tdata.position = position
                        list.Add(tdata)
                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Sorts Grouplist in place and returns, through orderList, every non-empty inner list produced
    ''' by the GetFBFZ and GetqdFZ walk, each after QDOrderArraylist has run on it. An empty or
    ''' Nothing Grouplist leaves orderList unassigned.
    ''' </summary>
    Public Sub AddZDYGCLTree(ByVal Grouplist As ArrayList, ByVal tzbn As Boolean, Isbmcp As Boolean, ByRef orderList As ArrayList)
        If Grouplist Is Nothing OrElse Grouplist.Count = 0 Then
            Exit Sub
        End If
        Dim fd As New FbQddeReverserClass
        Grouplist.Sort(fd)
        Dim index As Integer
        index = 0
        Dim CliQdCol, CliDeCol, groundQdColl, groundDeColl As New Collection
        Dim qdlistcollc As ArrayList
        orderList = New ArrayList
        Do Until GetFBFZ(Grouplist, index, qdlistcollc) = False
            Dim dataindex As Integer
            dataindex = 0
            Dim ddvalue As String
            ddvalue = "0"
            Dim deList As ArrayList
            Do Until GetqdFZ(qdlistcollc, dataindex, deList) = False
                If deList Is Nothing OrElse deList.Count = 0 Then
                    Continue Do
                End If
                QDOrderArraylist(deList)
                orderList.Add(deList)
            Loop
        Loop
    End Sub
End Class
''' <summary>
''' Orders results by fb_orderid, then trimmed qd_no, then trimmed remark, then value. Equal values
''' on all four keys compare as 0.
''' </summary>
Public Class GCLReverserClass
    Implements IComparer
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim data1 As New DataResluts
        Dim data2 As New DataResluts
        data1 = x
        data2 = y
        If data1.fb_orderid <> data2.fb_orderid Then
            If data1.fb_orderid < data2.fb_orderid Then
                Return -1
            Else
                Return 1
            End If
        End If
        ' Trimming stops leading or trailing spaces in qd_no and remark from splitting otherwise
        ' equal entries or changing their order.
        If Trim(data1.qd_no) <> Trim(data2.qd_no) Then
            If Trim(data1.qd_no) < Trim(data2.qd_no) Then
                Return -1
            Else
                Return 1
            End If
        End If
        If Trim(data1.remark) <> Trim(data2.remark) Then
            If Trim(data1.remark) < Trim(data2.remark) Then
                Return -1
            Else
                Return 1
            End If
        End If
        If data1.value <> data2.value Then
            If data1.value < data2.value Then
                Return -1
            Else
                Return 1
            End If
        End If
        Return 0
    End Function
End Class
''' <summary>
''' Holds one fid and detailid pair with its formula text and numeric result, starting at an empty
''' string and 0 so unset values are never Nothing.
''' </summary>
Public Class ins_compute_result2
    Public fid As Integer
    Public detailid As Integer
    Public formula As String = ""
    Public result As Double = 0
End Class
