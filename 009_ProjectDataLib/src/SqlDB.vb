Imports System.Data.SQLite

Namespace Global.SqlDB
    ''' <summary>
    ''' The project database: one file opened by path, queried with positional ? parameters.
    ''' Backed by SQLite.
    ''' </summary>
    Public Class DbClass
        ''' <summary>
        ''' Values bound in order to the ? marks of the next query.
        ''' </summary>
        Public SqlParameters As New ArrayList
        Private connString As String = String.Empty

        ''' <summary>
        ''' Opens the project file at path. The file must exist. The password belongs to the
        ''' original encrypted project files and is not applied to the plain SQLite ones.
        ''' </summary>
        Public Function DbLogin(ByVal path As String, ByVal password As String) As Boolean
            connString = "Data Source=" & path & ";FailIfMissing=True"
            Try
                Using conn As New SQLiteConnection(connString)
                    conn.Open()
                End Using
                Return True
            Catch ex As Exception
                Trace.WriteLine("DbLogin " & path & ": " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Runs sql with SqlParameters and puts the rows in a new DataSet (Tables(0)). Returns
        ''' False on failure and logs errMsg with the reason.
        ''' </summary>
        Public Function QueryInterfacePara(ByVal sql As String, ByRef ds As DataSet, ByVal errMsg As String) As Boolean
            Try
                Using conn As New SQLiteConnection(connString)
                    conn.Open()
                    Using cmd As New SQLiteCommand(sql, conn)
                        For Each value As Object In SqlParameters
                            cmd.Parameters.Add(New SQLiteParameter With {.Value = value})
                        Next
                        Dim result As New DataSet
                        Using adapter As New SQLiteDataAdapter(cmd)
                            adapter.Fill(result)
                        End Using
                        ds = result
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Trace.WriteLine(errMsg & " " & ex.Message)
                Return False
            End Try
        End Function
    End Class
End Namespace

''' <summary>
''' The project database every loader reads; the exports log it in before they load.
''' </summary>
Public Module DbModule
    Public g_db As SqlDB.DbClass
End Module
