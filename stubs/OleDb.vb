' Stand-in for the Jet OLE DB provider, which Mono does not have (its OleDbConnection throws).
' warekiseireiki.vbproj compiles it in only when not building on Windows, so the program's own
' lines bind to it unchanged. The database file named by the connection string's Data Source is a
' SQLite file at that path, backslashes read as slashes; the work is handed on to Mono.Data.Sqlite.
' Only the members that the program calls are here.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend ReadOnly Sqlite As SqliteConnection

        Public Sub New(ByVal connectionString As String)
            Dim strSource As String = Split(connectionString, "Data Source", 2, CompareMethod.Text)(1)
            strSource = Split(Mid(strSource, InStr(strSource, "=") + 1), ";")(0).Trim().Replace("\", "/")
            ' Like Jet, a missing file fails on Open instead of being made.
            Sqlite = New SqliteConnection("Data Source=" & strSource & ";FailIfMissing=True")
        End Sub

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Sqlite.Dispose()
        End Sub
    End Class

    Public Class OleDbCommand
        Friend ReadOnly Sqlite As SqliteCommand

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Sqlite = New SqliteCommand(commandText, connection.Sqlite)
        End Sub

        Public Property CommandType As CommandType
            Get
                Return Sqlite.CommandType
            End Get
            Set(ByVal value As CommandType)
                Sqlite.CommandType = value
            End Set
        End Property

        Public Function ExecuteNonQuery() As Integer
            Return Sqlite.ExecuteNonQuery()
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Property InsertCommand As OleDbCommand
        Public Property UpdateCommand As OleDbCommand
        Public Property DeleteCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        ' Opens and closes the connection itself when it is closed, and leaves an open one open.
        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return New SqliteDataAdapter(SelectCommand.Sqlite).Fill(dataSet, srcTable)
        End Function
    End Class

End Namespace
