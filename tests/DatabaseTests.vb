''' <summary>
''' The database calls, through the SQLite stand-in for Jet. Each file that a call may open holds
''' a table T with one row: the file's own name and its place in strFiles.
''' </summary>
Public Class DatabaseTests

    ''' <summary>
    ''' The position of each name in this array is stored in that file's No column; the Max helper
    ''' below reads that number back to tell which file a call reached.
    ''' </summary>
    Private ReadOnly strFiles() As String = {"SARA2004", "Genzai2004", "Atena", "Mirai", "Zaisan", "houdic2004", "chizu", "Sqldata", "otoba", "Bochi", "IE", "SARAKEIRI", "SaraKeiriA", "csv"}

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from a freshly emptied
    ''' working folder holding all fourteen one-row files.
    ''' </summary>
    Public Sub New()
        Enter()
        For i As Integer = 0 To strFiles.Length - 1
            ' Paths are relative to the working folder that Enter sets. The connection layer reads
            ' backslashes as slashes, so the program's "C:\SARA2004\..." names reach these same
            ' files.
            MakeDb("C:/SARA2004/" & strFiles(i) & ".mdb", "CREATE TABLE T (Name TEXT, No INTEGER); INSERT INTO T VALUES ('" & strFiles(i) & "', " & i & ")")
        Next
        ' Points the program's KOleDbCon and CSVAddress at two of the files just made, in the
        ' backslash form the program uses.
        KOleDbCon = "C:\SARA2004\SaraKeiriA.mdb"
        CSVAddress = "C:\SARA2004\csv.mdb"
    End Sub

    ''' <summary>
    ''' The file whose T a successful write changed, set back afterwards.
    ''' </summary>
    Private Function Written(ByVal write As Func(Of Boolean)) As String
        ' The write calls return an error flag, so False means the statements ran; Quietly also
        ' fails the test if any message box appeared.
        Assert.False(Quietly(write))
        ' Single throws unless exactly one file changed, so this also proves that the write
        ' touched no other file. An INSERT makes the row list read "Zaisan,new", an UPDATE makes
        ' it "new", and a DELETE leaves no rows, so group_concat gives NULL and ExecuteScalar's
        ' DBNull reads as "". All three differ from the file's name.
        Dim strFile As String = strFiles.Single(Function(f) ReadDb("C:/SARA2004/" & f & ".mdb", "SELECT group_concat(Name) FROM T") <> f)
        ' Puts back the original row with its index, so the next call again finds exactly one
        ' changed file.
        MakeDb("C:/SARA2004/" & strFile & ".mdb", "DELETE FROM T; INSERT INTO T VALUES ('" & strFile & "', " & Array.IndexOf(strFiles, strFile) & ")")
        Return strFile
    End Function

    ''' <summary>
    ''' A stand-in class built on a shared connection, late bound: beside System.Data's own
    ''' OleDb classes a test can't name it.
    ''' </summary>
    Private Function OnConnection(ByVal strClass As String, ByVal con As Object) As Object
        ' The connection's own assembly supplies the type, and the constructor gets the fixed text
        ' "SELECT Name FROM T" with the connection.
        Return Activator.CreateInstance(con.GetType().Assembly.GetType("System.Data.OleDb." & strClass), "SELECT Name FROM T", con)
    End Function

    <Fact>
    Public Sub WritesGoToTheFileTheirRouteNames()
        ' Each helper passes the arguments in the order statement, select, table name, route name,
        ' and returns the name of the one file that changed.
        Dim Ins = Function(strMdb As String, strTable As String) Written(Function() CommandDataSet.RegisterSearchCreate("INSERT INTO T VALUES ('new', 0)", "SELECT * FROM T", strTable, strMdb))
        Dim Upd = Function(strMdb As String, strTable As String) Written(Function() CommandDataSet.UpdateSearchCreate("UPDATE T SET Name = 'new'", "SELECT * FROM T", strTable, strMdb))
        Dim Del = Function(strMdb As String, strTable As String) Written(Function() CommandDataSet.DeleteSearchCreate("DELETE FROM T", "SELECT * FROM T", strTable, strMdb))

        ' The same route name can reach different files depending on SARASoftName: "Genzai" writes
        ' to Genzai2004 here but to Zaisan once SARASoftName is Zaisan.
        SARASoftName = EnumSoftList.GenzaiSystem
        Assert.Equal("Genzai2004", Ins("Genzai", "T"))
        Assert.Equal("otoba", Ins("otoba", "T"))
        Assert.Equal("csv", Ins("csv", "T"))
        Assert.Equal("IE", Ins("IE", "T"))
        Assert.Equal("Atena", Upd("Atena", "T"))
        Assert.Equal("otoba", Upd("otoba", "T"))
        Assert.Equal("IE", Upd("IE", "T"))
        Assert.Equal("Sqldata", Del("Sql", "T"))
        Assert.Equal("IE", Del("IE", "T"))
        SARASoftName = EnumSoftList.Zaisan
        Assert.Equal("Zaisan", Ins("Genzai", "T"))
        Assert.Equal("Zaisan", Upd("Genzai", "T"))
        Assert.Equal("Zaisan", Del("Genzai", "T"))
        SARASoftName = EnumSoftList.Bochikazari
        Assert.Equal("Bochi", Ins("Chizu", "T"))
        Assert.Equal("Bochi", Upd("Chizu", "T"))
        Assert.Equal("Bochi", Del("Chizu", "T"))
        ' With SARASoftName at 0, the "Sara" route picks its file by table name: Company and
        ' MasterYakusou go to SARAKEIRI, SqlList to Sqldata, and other tables to SaraKeiriA.
        SARASoftName = 0
        Assert.Equal("chizu", Ins("Chizu", "T"))
        Assert.Equal("IE", Ins("IE", "T"))
        Assert.Equal("IE", Upd("IE", "T"))
        Assert.Equal("IE", Del("IE", "T"))
        Assert.Equal("SARAKEIRI", Ins("Sara", "Company"))
        Assert.Equal("SARAKEIRI", Upd("Sara", "MasterYakusou"))
        Assert.Equal("Sqldata", Ins("Sara", "SqlList"))
        Assert.Equal("Sqldata", Upd("Sara", "SqlList"))
        Assert.Equal("Sqldata", Del("Sara", "SqlList"))
        Assert.Equal("SaraKeiriA", Del("Sara", "T"))
        ' With MSummary set, Company goes to SARA2004 even under the "IE" route.
        MSummary = True
        Assert.Equal("SARA2004", Ins("IE", "Company"))
        Assert.Equal("SARA2004", Upd("IE", "Company"))
        Assert.Equal("SARA2004", Del("IE", "Company"))
    End Sub

    <Fact>
    Public Sub ReadsComeFromTheFileTheirRouteNames()
        ' The select call takes only a table name and no route name, so the file it reads is
        ' chosen from that name and the shared settings.
        Dim Sel = Function(strMaster As String) Quietly(Function() CommandDataSet.FormInitSelectData("SELECT Name FROM T", strMaster, "Name"))
        ' FormInitRMaxID returns TotalCount + 1, so subtracting 1 gives the file's index: the
        ' "Chizu" route reads No 6, returns 7, and strFiles(6) is "chizu".
        Dim Max = Function(strMaster As String, strMdb As String) strFiles(CInt(Quietly(Function() CommandDataSet.FormInitRMaxID("SELECT No AS TotalCount FROM T", strMaster, strMdb))) - 1)

        SARASoftName = EnumSoftList.GenzaiSystem
        Assert.Equal("Mirai", Sel("Mirai"))
        Assert.Equal("SARA2004", Sel("Company"))
        Assert.Equal("chizu", Max("T", "Chizu"))
        SARASoftName = EnumSoftList.Zaisan
        Assert.Equal("Zaisan", Sel("Mirai"))
        Assert.Equal("Zaisan", Max("T", "Mirai"))
        SARASoftName = EnumSoftList.Bochikazari
        ' Under Bochikazari a plain table T is read from IE, while the "Sara" route for the next
        ' number goes to Bochi.
        Assert.Equal("IE", Sel("T"))
        Assert.Equal("Bochi", Max("T", "Sara"))
        SARASoftName = 0
        ' With SARASoftName at 0, the select call goes by table name: "Chizu" reads SaraKeiriA,
        ' even though the "Chizu" route for the next number reads chizu.
        Assert.Equal("SaraKeiriA", Sel("Chizu"))
        Assert.Equal("chizu", Max("T", "Chizu"))
        Assert.Equal("SARAKEIRI", Sel("MasterCompany"))
        Assert.Equal("SARAKEIRI", Max("Yakusou", "Sara"))
        Assert.Equal("SaraKeiriA", Sel("SqlList"))
        Assert.Equal("Sqldata", Max("SqlList", "Sara"))
        Assert.Equal("SaraKeiriA", Max("T", "IE"))
        MSummary = True
        Assert.Equal("SARA2004", Sel("Company"))
        Assert.Equal("SARA2004", Max("Company", "Sara"))
    End Sub

    <Fact>
    Public Sub WritesReportAFailingStatementAndWriteNothing()
        ' Each write breaks a different statement: the INSERT's own table, or the select that runs
        ' alongside the UPDATE and the DELETE.
        Dim writes() As Func(Of Boolean) = {
            Function() CommandDataSet.RegisterSearchCreate("INSERT INTO Nowhere VALUES (1)", "SELECT * FROM T", "T", "Sara"),
            Function() CommandDataSet.UpdateSearchCreate("UPDATE T SET Name = 'new'", "SELECT * FROM Nowhere", "T", "Sara"),
            Function() CommandDataSet.DeleteSearchCreate("DELETE FROM T", "SELECT * FROM Nowhere", "T", "Sara")}
        For Each write As Func(Of Boolean) In writes
            Dim blnError As Boolean
            ' The message box text carries the failing table's name, and the flag comes back True.
            Assert.Contains("Nowhere", Answer(Sub() blnError = write()))
            Assert.True(blnError)
        Next
        ' A failing select stops the write.
        Assert.Equal("SaraKeiriA", ReadDb("C:/SARA2004/SaraKeiriA.mdb", "SELECT group_concat(Name) FROM T"))
    End Sub

    <Fact>
    Public Sub NextNumberIsTotalCountPlusOne()
        ' Table M goes into SaraKeiriA, the file that the "Sara" route reaches for a table with no
        ' special name.
        MakeDb("C:/SARA2004/SaraKeiriA.mdb", "CREATE TABLE M (ID INTEGER); INSERT INTO M VALUES (4), (9)")
        ' MAX(ID) is 9, so the next number is 9 + 1 = 10.
        Assert.Equal(10L, Quietly(Function() CommandDataSet.FormInitRMaxID("SELECT MAX(ID) AS TotalCount FROM M", "M", "Sara")))
        ' No row at all still gives 1, as if TotalCount were 0.
        Assert.Equal(1L, Quietly(Function() CommandDataSet.FormInitRMaxID("SELECT ID AS TotalCount FROM M WHERE ID > 9", "M", "Sara")))
        ' MAX over no rows yields one row holding NULL, which is also treated as 0 and gives 1.
        Assert.Equal(1L, Quietly(Function() CommandDataSet.FormInitRMaxID("SELECT MAX(ID) AS TotalCount FROM M WHERE ID > 9", "M", "Sara")))
        Dim lngID As Long = -1
        ' lngID starts at -1, so the 0 checked next proves that the failing call returned 0 after
        ' its message.
        Assert.Contains("Nowhere", Answer(Sub() lngID = CommandDataSet.FormInitRMaxID("SELECT ID AS TotalCount FROM Nowhere", "M", "Sara")))
        Assert.Equal(0L, lngID)
    End Sub

    <Fact>
    Public Sub SelectDataGivesTheFieldOfTheFirstRow()
        MakeDb("C:/SARA2004/SaraKeiriA.mdb", "CREATE TABLE M (ID INTEGER, Name TEXT); INSERT INTO M VALUES (1, '東光寺'), (2, '西光寺')")
        ' Only the first row counts, so ORDER BY ID decides which name comes back.
        Assert.Equal("東光寺", Quietly(Function() CommandDataSet.FormInitSelectData("SELECT * FROM M ORDER BY ID", "M", "Name")))
        ' When no row matches, the result is an empty string, not Nothing.
        Assert.Equal("", Quietly(Function() CommandDataSet.FormInitSelectData("SELECT * FROM M WHERE ID > 2", "M", "Name")))
        Dim strName As String = Nothing
        ' strName starts as Nothing, so the "" checked next shows that the failing call returned
        ' an empty string.
        Assert.Contains("Nowhere", Answer(Sub() strName = CommandDataSet.FormInitSelectData("SELECT * FROM Nowhere", "M", "Name")))
        Assert.Equal("", strName)
    End Sub

    <Fact>
    Public Sub SharedConnectionsAreSetOnTheFileOfTheirName()
        ' Fill opens and closes a closed connection itself, so each shared connection can be read
        ' right after ConnectionText sets it.
        Dim Reads = Function(con As Object)
                        Dim ds As New DataSet
                        OnConnection("OleDbDataAdapter", con).Fill(ds, "T")
                        Return ds.Tables("T").Rows(0)("Name")
                    End Function
        ' Each name sets its own shared connection variable: "Houdic" reaches houdic2004, "Keiri"
        ' reaches the KOleDbCon file SaraKeiriA, and Nothing sets objOleDbconnection on SARA2004.
        SetOleDbconnection.ConnectionText("Genzai")
        Assert.Equal("Genzai2004", Reads(GOleDbconnection))
        SetOleDbconnection.ConnectionText("Atena")
        Assert.Equal("Atena", Reads(AtenaOleDbconnection))
        SetOleDbconnection.ConnectionText("Mirai")
        Assert.Equal("Mirai", Reads(MiraiOleDbconnection))
        SetOleDbconnection.ConnectionText("Zaisan")
        Assert.Equal("Zaisan", Reads(ZOleDbconnection))
        SetOleDbconnection.ConnectionText("Houdic")
        Assert.Equal("houdic2004", Reads(HOleDbconnection))
        SetOleDbconnection.ConnectionText("Keiri")
        Assert.Equal("SaraKeiriA", Reads(KOleDbconnection))
        SetOleDbconnection.ConnectionText(Nothing)
        Assert.Equal("SARA2004", Reads(objOleDbconnection))
    End Sub

    <Fact>
    Public Sub ConnectionCloseClosesTheConnectionOfItsName()
        ' Both connections are built and opened so that closing one by name can be told apart from
        ' closing both.
        SetOleDbconnection.ConnectionText("Mirai")
        SetOleDbconnection.ConnectionText("Atena")
        MiraiOleDbconnection.Open()
        AtenaOleDbconnection.Open()

        SetOleDbconnection.ConnectionClose("Mirai")

        ' A command runs only on an open connection.
        Assert.ThrowsAny(Of Exception)(Sub() OnConnection("OleDbCommand", MiraiOleDbconnection).ExecuteNonQuery())
        ' Atena stays open and still runs a command after Mirai is closed.
        OnConnection("OleDbCommand", AtenaOleDbconnection).ExecuteNonQuery()
        ' Leaves no connection open when the test ends.
        SetOleDbconnection.ConnectionClose("Atena")
    End Sub

End Class
