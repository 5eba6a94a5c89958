Imports Microsoft.Win32

''' <summary>
''' The shared helpers beside the database calls: message texts, XML reports, data-file restore
''' and registry settings.
''' </summary>
Public Class HelperTests

    Public Sub New()
        Enter()
    End Sub

    <Fact>
    Public Sub ErrorMessagesGiveTheTextOfTheirCode()
        ' Message 1 matches the yyyy/MM/dd format that Form1 parses with.
        Assert.Equal("『 yyyy/MM/dd 』形式で入力して下さい。", ERRORMSG.InitErrorMsg(1))
        ' 13 puts the MeinichiName setting of sara2004.INI in front.
        Assert.Equal("命日を選択して下さい。", ERRORMSG.InitErrorMsg(13))
        ' A code that has no text gives Nothing rather than an empty string.
        Assert.Null(ERRORMSG.InitErrorMsg(7))
    End Sub

    <Fact>
    Public Sub XmlReportReadsBackAsATypedTable()
        Using xw As New System.Xml.XmlTextWriter("Report.xml", System.Text.Encoding.UTF8)
            ' The header, its column lines and the footer write an inline schema before any data
            ' rows, which is why the rows are read back with types.
            WriteXMLCode.InitWriteXmlHeader(xw, "Report")
            WriteXMLCode.InitWriteXmlHeaderLine(xw, "Name", "xs:string")
            WriteXMLCode.InitWriteXmlHeaderLine(xw, "Age", "xs:int")
            WriteXMLCode.InitWriteXmlHeaderFooter(xw)
            For Each strRow() As String In {({"東光寺", "7"}), ({"西光寺", "12"})}
                xw.WriteStartElement("Report")
                WriteXMLCode.InitWriteXmlLine(xw, "Name", strRow(0))
                WriteXMLCode.InitWriteXmlLine(xw, "Age", strRow(1))
                xw.WriteEndElement()
            Next
            xw.WriteEndDocument()
        End Using

        Dim ds As New DataSet
        ds.ReadXml("Report.xml")
        ' Because Age is declared xs:int, ReadXml types the column as Integer, so the row value
        ' compares equal to 12 and not to "12".
        Assert.Equal(GetType(Integer), ds.Tables("Report").Columns("Age").DataType)
        Assert.Equal(12, ds.Tables("Report").Rows(1)("Age"))
        Assert.Equal("東光寺", ds.Tables("Report").Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub MissingDataFilesAreCopiedFromTheBackup()
        Dim strFiles() As String = {"Atena", "chizu", "Genzai2004", "houdic2004", "IE", "Mirai", "SARA2004", "SARAKEIRI", "SaraKeiriA", "SaraKeiriB", "Sqldata", "Zaisan", "sara", "csv"}
        Directory.CreateDirectory("C:/SARA2004/SaraBackUpData")
        For Each strFile As String In strFiles
            File.WriteAllText("C:/SARA2004/SaraBackUpData/" & strFile & ".mdb", "backup")
        Next
        ' Atena already exists, so MDBcheck must leave it as it is and copy only the files that
        ' are missing.
        File.WriteAllText("C:/SARA2004/Atena.mdb", "in use")

        MDBcheck()

        Assert.Equal("in use", File.ReadAllText("C:/SARA2004/Atena.mdb"))
        ' Every name after Atena was missing and now holds the backup copy.
        For Each strFile As String In strFiles.Skip(1)
            Assert.Equal("backup", File.ReadAllText("C:/SARA2004/" & strFile & ".mdb"))
        Next
    End Sub

    <Fact>
    Public Sub FormStyleAndNenEAreWrittenOnlyWhenMissing()
        ' The key tree is removed so that both checks find no setting; False stops the call from
        ' throwing when the key is already gone.
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\Rhizome\Sara", False)
        Dim Setting = Function(strName As String) Registry.CurrentUser.OpenSubKey("SOFTWARE\Rhizome\Sara\" & strName).GetValue("string")

        ' With nothing stored, each check writes "0".
        CheckRegistForm()
        CheckRegistNenE()
        Assert.Equal("0", Setting("FORMSTYLE"))
        Assert.Equal("0", Setting("NenE"))

        FORMSTYLE("2")
        SetNenE("1")
        ' Once values are stored, the checks keep "2" and "1" instead of writing defaults over
        ' them.
        CheckRegistForm()
        CheckRegistNenE()
        Assert.Equal("2", Setting("FORMSTYLE"))
        Assert.Equal("1", Setting("NenE"))
    End Sub

    <Fact>
    Public Sub PasswordIsSetThenChecked()
        ' Setting the password shows a confirmation box, whose text Answer returns.
        Assert.Equal("パスワードを設定しました。", Answer(Sub() SetPasswd("hasu")))
        ' The registry keeps no plain text of it.
        Assert.DoesNotContain("hasu", Registry.CurrentUser.OpenSubKey("SOFTWARE\Rhizome\Sara\PWD").GetValue("string"))
        Assert.True(CheckPasswd("hasu"))
        ' The check is case-sensitive: "HASU" is rejected.
        Assert.False(CheckPasswd("HASU"))
    End Sub

    <Fact>
    Public Sub MemorialNamesTakeKaiWhenNenEIsOne()
        SetNenE("0")
        ' With NenE "0" the names end in 忌; with "1", all fourteen end in 会.
        ChangeNenE()
        Assert.Equal("三十三回忌", NName33)

        SetNenE("1")
        ChangeNenE()
        Assert.Equal({"一周会", "三回会", "七回会", "十三回会", "十七回会", "二十三回会", "二十五回会", "二十七回会", "三十三回会", "三十七回会", "四十三回会", "四十七回会", "五十回会", "七十回会"},
                     {NName1, NName3, NName7, NName13, NName17, NName23, NName25, NName27, NName33, NName37, NName43, NName47, NName50, NName70})
    End Sub

End Class
