Imports System.IO
Imports System.Data.SQLite
Imports NPOI.HSSF.UserModel
Imports ProjectDataLib

''' <summary>
''' Does a caller's part: exports the project database(s) given on the command line to
''' workbooks and to a SQLite file, then prints what came back.
''' Usage: ProjectDataLibExample project.db [install.db] | --dialog [project.db [install.db]]
''' </summary>
Module Program
    <STAThread>
    Function Main(args As String()) As Integer
        ' Any argument starting with "--" is dropped from the paths, so flags never count as
        ' databases; for example {"--dialog", "p.db"} gives paths {"p.db"}.
        Dim paths = args.Where(Function(a) Not a.StartsWith("--")).ToArray()
        ' Missing paths are passed as empty strings, and the exit code is 0 whatever ExportSLMX
        ' returns.
        If args.Contains("--dialog") Then
            ' The dialogs ask for the project (when none is given) and for the workbook.
            Dim dialogOutput As New DataOutput(If(paths.Length > 0, Path.GetFullPath(paths(0)), ""), If(paths.Length > 1, Path.GetFullPath(paths(1)), ""))
            dialogOutput.ExportSLMX()
            Return 0
        End If
        ' Without --dialog a project path is required; exit code 2 marks the usage error.
        If paths.Length = 0 Then
            Console.WriteLine("usage: ProjectDataLibExample project.db [install.db] | --dialog [project.db [install.db]]")
            Return 2
        End If
        Dim tjgj As String = Path.GetFullPath(paths(0))
        Dim az As String = If(paths.Length > 1, Path.GetFullPath(paths(1)), "")
        ' All outputs sit beside the project under its base name; for example /data/p.db gives
        ' /data/p.xls, /data/p-combined.xls and /data/p.sqlite.
        Dim baseName As String = Path.Combine(Path.GetDirectoryName(tjgj), Path.GetFileNameWithoutExtension(tjgj))

        Dim full As String = baseName & ".xls"
        ' Each export gets its own DataOutput, and its Boolean result is printed as True or False.
        Console.WriteLine("ExportSLMX " & full & ": " & New DataOutput(tjgj, az).ExportSLMX(full))
        ' PrintWorkbook returns quietly when the file is missing, so a failed export shows only
        ' the False line.
        PrintWorkbook(full)

        Dim combined As String = baseName & "-combined.xls"
        Console.WriteLine("ExportSLMX1 " & combined & ": " & New DataOutput(tjgj, az).ExportSLMX1(combined))
        PrintWorkbook(combined)

        ' The output file with its two tables is the caller's; the export replaces their rows.
        Dim sqlite As String = baseName & ".sqlite"
        ' Same column list as the tests' OutputDb, which sets up the two tables ExportSLMXToSQLite
        ' fills.
        Dim columns As String = "(id integer, path text, qd_no text, qd_na text, dw text, pro text, formula text, result text, cptclass text, remark text, TQD text, floorfrom integer, fid integer)"
        Using conn As New SQLiteConnection("Data Source=" & sqlite)
            conn.Open()
            ' "if not exists" lets a rerun reuse the tables left by an earlier run instead of
            ' failing on them.
            Using cmd As New SQLiteCommand("create table if not exists FBFXQDDE " & columns & "; create table if not exists CSQDDE " & columns, conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Console.WriteLine("ExportSLMXToSQLite " & sqlite & ": " & New DataOutput(tjgj, az).ExportSLMXToSQLite(sqlite))
        ' A second connection reads the tables back after the export has written them.
        Using conn As New SQLiteConnection("Data Source=" & sqlite)
            conn.Open()
            For Each table In {"FBFXQDDE", "CSQDDE"}
                Console.WriteLine("  table " & table)
                Using cmd As New SQLiteCommand("select id, path, qd_no, qd_na, pro, formula, result, floorfrom, fid from " & table & " order by id", conn)
                    Using reader = cmd.ExecuteReader()
                        Do While reader.Read()
                            ' The array is sized to the selected columns; null columns print as
                            ' empty text in the join.
                            Dim values(reader.FieldCount - 1) As Object
                            reader.GetValues(values)
                            Console.WriteLine("    " & String.Join(" | ", values))
                        Loop
                    End Using
                End Using
            Next
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Prints each sheet's name and its first rows.
    ''' </summary>
    Private Sub PrintWorkbook(path As String)
        If Not File.Exists(path) Then Return
        Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
            Dim book As New HSSFWorkbook(stream)
            For i As Integer = 0 To book.NumberOfSheets - 1
                Dim sheet = book.GetSheetAt(i)
                ' LastRowNum is zero-based, hence the +1 in the row count.
                Console.WriteLine("  sheet " & sheet.SheetName & " (" & (sheet.LastRowNum + 1) & " rows)")
                ' Prints rows 0 to 6 at most, so the header row and up to six data rows.
                For r As Integer = 0 To Math.Min(sheet.LastRowNum, 6)
                    Dim row = sheet.GetRow(r)
                    ' GetRow gives Nothing for rows never created, which are skipped.
                    If row Is Nothing Then Continue For
                    ' Cells holds only the cells that exist, so a row with gaps prints fewer
                    ' values than it has columns.
                    Console.WriteLine("    " & String.Join(" | ", row.Cells.Select(Function(c) c.ToString())))
                Next
            Next
        End Using
    End Sub
End Module
