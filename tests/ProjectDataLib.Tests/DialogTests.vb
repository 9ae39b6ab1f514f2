Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The interactive export: its save dialog and message box answered as a user would, under a
''' display (Xvfb).
''' </summary>
Public Class DialogTests
    <DialogFact>
    Public Sub ExportSLMX_AsksForTheWorkbookThenSaysDone()
        Using db As New ProjectDb()
            Dim xls As String = Path.Combine(db.Folder, "dialog.xls")
            Assert.Equal({"导出算量明细", "提示: 导出算量明细成功"}, ExportThroughDialogs(db, xls))
            Dim book = ProjectDb.ReadBook(xls)
            Assert.Equal({"土建结果1", "钢筋结果1"}, ProjectDb.SheetNames(book))
            Assert.Equal("矩形柱模板", ProjectDb.Cell(book, "土建结果1", 7, 2))
        End Using
    End Sub

    <DialogFact>
    Public Sub ExportSLMX_SaysSoWhenTheExportFails()
        Using db As New ProjectDb("drop table gj_compute_result")
            Assert.Equal({"导出算量明细", "提示: 导出算量明细失败"}, ExportThroughDialogs(db, Path.Combine(db.Folder, "dialog.xls")))
        End Using
    End Sub

    ''' <summary>
    ''' Runs the interactive export on the test's project with its dialogs answered; returns the
    ''' windows seen, a message box with its text.
    ''' </summary>
    Private Shared Function ExportThroughDialogs(db As ProjectDb, xls As String) As List(Of String)
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   ticks += 1
                                   Answer(seen, xls, ticks > 100)
                               End Sub
        ' Mono's save dialog opens in its last folder or else on the desktop, and refuses to
        ' save while that folder is missing: the desktop is the test's folder.
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", db.Folder)
        timer.Start()
        Try
            ' With the project given, only the save dialog shows (the open dialog would make
            ' its default folder beside the test host).
            Dim output As New DataOutput(db.DbPath, "")
            output.ExportSLMX()
        Finally
            timer.Stop()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Types the workbook's path into the save dialog and confirms it; closes the message box.
    ''' Any other window, and everything once timed out, is closed and noted.
    ''' </summary>
    Private Shared Sub Answer(seen As List(Of String), workbook As String, timedOut As Boolean)
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            ' Mono's message box keeps its text in msgbox_text.
            Dim message = form.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim title As String = form.Text & If(message Is Nothing, "", ": " & CStr(message.GetValue(form)))
            If Not form.Visible OrElse (seen.Contains(title) AndAlso Not timedOut) Then Continue For
            seen.Add(title)
            If form.Text = "导出算量明细" AndAlso Not timedOut Then
                Dim controls = form.Controls.Cast(Of Control)().ToList()
                controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso Not c.Text.Contains("(*.")).Text = workbook
                Dim save = controls.OfType(Of Button)().First(Function(b) b.Text = "Save")
                form.BeginInvoke(New MethodInvoker(AddressOf save.PerformClick))
            Else
                form.Close()
            End If
        Next
    End Sub
End Class

''' <summary>
''' A dialog test: needs a display to show the dialogs on.
''' </summary>
Public Class DialogFactAttribute
    Inherits FactAttribute
    Public Sub New()
        If Skip Is Nothing AndAlso Environment.OSVersion.Platform = PlatformID.Unix AndAlso String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            Skip = "no display: run under xvfb-run"
        End If
    End Sub
End Class
