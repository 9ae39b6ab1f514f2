Imports System.Data.SQLite
Imports System.IO
Imports NPOI.HSSF.UserModel
Imports Xunit

''' <summary>
''' Builds the sample project database in a temporary folder, and reads back what an export wrote.
''' </summary>
Public Class ProjectDb
    Implements IDisposable
    ''' <summary>
    ''' Each instance gets its own folder under the temp path, named with a new GUID in plain hex,
    ''' so tests never share a database file.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "pdl-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly DbPath As String = Path.Combine(Folder, "tj.db")

    ''' <summary>
    ''' Loads sample-project.sql from the test output folder and runs it as one batch with the extra
    ''' statements; these are joined by ";" and appended straight after the script's text.
    ''' </summary>
    Public Sub New(ParamArray extraSql As String())
        Directory.CreateDirectory(Folder)
        Dim script As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample-project.sql"))
        Execute(DbPath, script & String.Join(";", extraSql))
    End Sub

    ''' <summary>
    ''' Opens a new connection for each call, so the file is not held open between calls.
    ''' </summary>
    Public Shared Sub Execute(dbFile As String, sql As String)
        Using conn As New SQLiteConnection("Data Source=" & dbFile)
            conn.Open()
            Using cmd As New SQLiteCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each row becomes an object array sized to the column count and filled by GetValues; a query
    ''' with no rows gives an empty list.
    ''' </summary>
    Public Shared Function Rows(dbFile As String, sql As String) As List(Of Object())
        Dim result As New List(Of Object())
        Using conn As New SQLiteConnection("Data Source=" & dbFile)
            conn.Open()
            Using cmd As New SQLiteCommand(sql, conn)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        result.Add(values)
                    Loop
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' The workbook is read fully in its constructor, so closing the stream on return does not
    ''' affect it.
    ''' </summary>
    Public Shared Function ReadBook(file As String) As HSSFWorkbook
        Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
            Return New HSSFWorkbook(stream)
        End Using
    End Function

    Public Shared Function Cell(book As HSSFWorkbook, sheet As String, row As Integer, col As Integer) As String
        ' Row and column are zero-based; a missing sheet, row or cell raises an exception rather
        ' than giving empty text.
        Return book.GetSheet(sheet).GetRow(row).GetCell(col).ToString()
    End Function

    Public Shared Function SheetNames(book As HSSFWorkbook) As String()
        Return Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) book.GetSheetName(i)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Pooled connections can keep the database file open, and that would stop the folder
        ' delete; an IOException is ignored so cleanup never fails a test.
        SQLiteConnection.ClearAllPools()
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
