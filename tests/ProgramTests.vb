''' <summary>
''' The program's jobs: the start (INIFileRead), and the main window's conversion and printing.
''' </summary>
Public Class ProgramTests

    Public Sub New()
        Enter()
    End Sub

    <Fact>
    Public Sub StartWritesTheReportsAndFillsTheTempleFields()
        ' Builds SARA2004.mdb from the schema script in the program's folder, plus one temple row
        ' and seven notice rows numbered 1 to 7.
        MakeDb("C:/SARA2004/SARA2004.mdb", File.ReadAllText(Path.Combine(GetAppPath(), "sara2004.sql")) &
               "INSERT INTO MasterUserEntry (PostalCode, Address1, MountainTitle, Sect, Tel1, Tel2, Tel3, Fax1, Fax2, Fax3, BuddhistTemple)" &
               " VALUES ('100-0001', '千代田1-2', '東光山', '浄土宗', '03', '1234', '5678', '03', '1234', '5679', '東光寺');" &
               "INSERT INTO MasterAnnai (ID) VALUES (1), (2), (3), (4), (5), (6), (7);")
        Dim strReports As String = Path.Combine(GetAppPath(), "bin/Reports")
        ' The reports folder is removed so the files read below can only be the ones this start
        ' wrote.
        If Directory.Exists(strReports) Then Directory.Delete(strReports, True)
        ' Set to Zaisan so the final check shows that the start puts it back to 0.
        SARASoftName = EnumSoftList.Zaisan

        ' A successful start shows no message box.
        Assert.Null(Answer(Sub() INIFileRead()))

        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(strReports, "UserList.xml"))
        Assert.Equal("100-0001", ds.Tables("MasterUserEntry").Rows(0)("PostalCode"))
        ' Each notice file holds the MasterAnnai row of its own number.
        Dim strNotices() As String = {"A4MadoAnnai", "A4TateAnnai", "B5Annai", "HagakiAnnai", "ChuuinNenki", "EidaiAnnai", "BelieverAnnai"}
        For i As Integer = 0 To 6
            ds = New DataSet
            ds.ReadXml(Path.Combine(strReports, strNotices(i) & ".xml"))
            ' Notice file i holds ID i + 1, and the value read back is a Long.
            Assert.Equal(CLng(i + 1), ds.Tables("MasterAnnai").Rows(0)("ID"))
        Next
        Assert.Equal("100-0001", TeraPost)
        ' The address is stored in full-width form: "千代田1-2" becomes "千代田１－２".
        Assert.Equal("千代田１－２", TeraAddress)
        Assert.Equal("東光山", Sangou)
        Assert.Equal("浄土宗", CultShuuha)
        Assert.Equal("東光寺", SakuJyuushoku)
        ' The three phone parts are joined with │ in full-width digits; the JP forms below use
        ' kanji numerals instead.
        Assert.Equal("０３│１２３４│５６７８", TeraTel)
        Assert.Equal("０３│１２３４│５６７９", TeraFax)
        Assert.Equal("〇三│一二三四│五六七八", JPTeraTel)
        Assert.Equal("〇三│一二三四│五六七九", JPTeraFax)
        Assert.Equal(0, CInt(SARASoftName))
    End Sub

    <Fact>
    Public Sub StartWithoutTheDatabaseSaysSo()
        ' Enter leaves no SARA2004.mdb, so the start reports the database as broken.
        Assert.Equal("データベースが異常です。sara2004.INIファイルを確認してください", Answer(Sub() INIFileRead()))
    End Sub

    <Fact>
    Public Sub ConvertButtonShowsTheEraAndYearOrAMessage()
        Using frm As New Form1
            ' The form is shown so that PerformClick, which acts only on a visible and enabled
            ' button, raises Click.
            frm.Show()
            Dim Convert = Function(strDate As String)
                              frm.txtDate.Text = strDate
                              Return Answer(Sub() frm.btnWareki.PerformClick())
                          End Function
            ' Each pair of dates falls on either side of an era change, checking both the last
            ' year of the old era and year 1 of the new one.
            Assert.Equal("明治45年", Convert("1912/07/29"))
            Assert.Equal("大正1年", Convert("1912/07/30"))
            Assert.Equal("昭和64年", Convert("1989/01/07"))
            Assert.Equal("平成2年", Convert("1990/01/01"))
            Assert.Equal("平成31年", Convert("2019/04/30"))
            Assert.Equal("令和1年", Convert("2019/05/01"))
            ' Hyphens fail the exact format and give message 1; a date that maps to none of the
            ' five eras gives message 10.
            Assert.Equal(ERRORMSG.InitErrorMsg(1), Convert("1990-01-01"))
            Assert.Equal(ERRORMSG.InitErrorMsg(10), Convert("1868/10/22"))
        End Using
    End Sub

    <Fact>
    Public Sub PrintButtonPrintsTheWindowOnTheDefaultPrinter()
        Dim strPdf As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "PDF")
        ' One second of slack lets a PDF written in the same second as the start still count.
        Dim dtStart As Date = Now.AddSeconds(-1)
        Using frm As New Form1
            frm.Show()
            Application.DoEvents()
            ' Printing shows no message box.
            Assert.Null(Answer(Sub() frm.btnPrint.PerformClick()))
        End Using
        ' The CUPS PDF printer writes the file once the job has passed through CUPS; the page
        ' carries the window as an image.
        Dim Printed = Function() Directory.Exists(strPdf) AndAlso Directory.GetFiles(strPdf, "*.pdf").Any(
                          Function(f) File.GetLastWriteTime(f) >= dtStart AndAlso File.ReadAllText(f).Contains("/Subtype/Image"))
        ' The PDF appears only after the job passes through CUPS, so the test checks every half
        ' second for up to 30 seconds.
        Dim dtLimit As Date = Now.AddSeconds(30)
        Do Until Printed() OrElse Now > dtLimit
            Threading.Thread.Sleep(500)
        Loop
        ' Checked once more after the loop, so a timeout fails the test.
        Assert.True(Printed())
    End Sub

End Class
