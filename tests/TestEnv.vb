Imports System.Reflection
Imports Mono.Data.Sqlite

''' <summary>
''' What the tests share: a fresh working folder holding C:/SARA2004/, SQLite files made in it, and
''' a way through the program's modal message boxes.
''' </summary>
Public Module TestEnv

    ''' <summary>
    ''' Starts a test in a new, empty working folder, with the program's shared state as at start.
    ''' </summary>
    Public Sub Enter()
        Dim strWork As String = Path.Combine(Path.GetTempPath(), "warekiseireiki-tests")
        Directory.SetCurrentDirectory(Path.GetTempPath())
        If Directory.Exists(strWork) Then Directory.Delete(strWork, True)
        Directory.CreateDirectory(Path.Combine(strWork, "C:/SARA2004"))
        Directory.SetCurrentDirectory(strWork)
        SARASoftName = 0
        MSummary = False
    End Sub

    ''' <summary>
    ''' Makes the SQLite file strFile (under the working folder) and runs strSql in it.
    ''' </summary>
    Public Sub MakeDb(ByVal strFile As String, ByVal strSql As String)
        Using con As New SqliteConnection("Data Source=" & strFile)
            con.Open()
            Using cmd As New SqliteCommand(strSql, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The first column of the first row that strSql reads from strFile, as text.
    ''' </summary>
    Public Function ReadDb(ByVal strFile As String, ByVal strSql As String) As String
        Using con As New SqliteConnection("Data Source=" & strFile & ";FailIfMissing=True")
            con.Open()
            Using cmd As New SqliteCommand(strSql, con)
                Return cmd.ExecuteScalar().ToString
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Runs action. When it shows a message box, the box is closed and its text returned;
    ''' otherwise Nothing.
    ''' </summary>
    Public Function Answer(ByVal action As Action) As String
        Dim strText As String = Nothing
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick,
            Sub()
                For Each frm As Form In Application.OpenForms
                    ' Mono's message box is a Form that keeps its text in this field.
                    Dim fld As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If fld IsNot Nothing Then
                        strText = fld.GetValue(frm)
                        frm.Close()
                        Exit For
                    End If
                Next
            End Sub
        tmr.Start()
        Try
            action()
        Finally
            tmr.Dispose()
        End Try
        Return strText
    End Function

    ''' <summary>
    ''' Runs work, which must show no message box, and returns its value.
    ''' </summary>
    Public Function Quietly(Of T)(ByVal work As Func(Of T)) As T
        Dim value As T
        Assert.Null(Answer(Sub() value = work()))
        Return value
    End Function

End Module
