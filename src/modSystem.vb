Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Imports System.Text

Public Module modSystem

    ''' <summary>
    ''' Win32 INI-file readers. The Auto declaration lets the runtime pick the ANSI or Unicode entry
    ''' point and fills the caller-sized StringBuilder, while the integer reader is bound explicitly
    ''' to the ANSI entry point.
    ''' </summary>
    Declare Auto Function GetPrivateProfileString Lib "kernel32" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As UInteger, ByVal lpFileName As String) As UInteger
    Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' SendMessage is bound to the ANSI entry point with lParam typed as String, so the search text
    ''' is marshalled as an ANSI character pointer. LookupItem uses it to send the list and combo
    ''' box search messages declared below.
    ''' </summary>
    Declare Function SendMessagebyString Lib "user32" Alias "SendMessageA" (ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Public strAppTitle As String
    Public strAppVer As String

    '共有の接続とパス
    Public objOleDbconnection As OleDbConnection
    Public GOleDbconnection As OleDbConnection
    Public AtenaOleDbconnection As OleDbConnection
    Public MiraiOleDbconnection As OleDbConnection
    Public ZOleDbconnection As OleDbConnection
    Public HOleDbconnection As OleDbConnection
    Public KOleDbconnection As OleDbConnection
    Public KOleDbCon As String
    Public CSVAddress As String
    ''' <summary>
    ''' Reset to False by INIFileRead at startup.
    ''' </summary>
    Public MSummary As Boolean

    '起動中のソフト(0 はどれでもない)
    Public Enum EnumSoftList
        GenzaiSystem = 1
        Zaisan = 2
        Bochikazari = 3
    End Enum
    ''' <summary>
    ''' INIFileRead stores 0 here, which is none of the named members, so code that tests for a
    ''' specific program sees no match until another value is assigned.
    ''' </summary>
    Public SARASoftName As EnumSoftList

    '寺院情報
    Public TeraPost As String
    ''' <summary>
    ''' Filled from the first row of MasterUserEntry by INIFileRead. TeraTel and TeraFax hold three
    ''' number parts widened to full-width and joined with a "│" bar, and the JP variants hold the
    ''' same parts spelled in kanji digits.
    ''' </summary>
    Public TeraAddress As String
    Public Sangou As String
    Public CultShuuha As String
    Public TeraTel As String
    Public TeraFax As String
    Public SakuJyuushoku As String
    Public JPTeraTel As String
    Public JPTeraFax As String
    ''' <summary>
    ''' Cleared to empty strings by INIFileRead; nothing in this module assigns them otherwise.
    ''' </summary>
    Public KaikeiHouseNo As String
    Public KaikeiSetainushi As String

    '年忌の名称
    Public NName1 As String = "一周忌"
    ''' <summary>
    ''' These defaults keep the 忌 suffix until ChangeNenE finds the NenE setting equal to "1" and
    ''' replaces it with 会 in every one of the fourteen names.
    ''' </summary>
    Public NName3 As String = "三回忌"
    Public NName7 As String = "七回忌"
    Public NName13 As String = "十三回忌"
    Public NName17 As String = "十七回忌"
    Public NName23 As String = "二十三回忌"
    Public NName25 As String = "二十五回忌"
    Public NName27 As String = "二十七回忌"
    Public NName33 As String = "三十三回忌"
    Public NName37 As String = "三十七回忌"
    Public NName43 As String = "四十三回忌"
    Public NName47 As String = "四十七回忌"
    Public NName50 As String = "五十回忌"
    Public NName70 As String = "七十回忌"

    '定数宣言
    Public Const LB_FINDSTRING As Short = 399
    ''' <summary>
    ''' Standard Win32 search messages sent by LookupItem. The FINDSTRING forms match items that
    ''' begin with the text, and the EXACT forms match the whole item text; both ignore case.
    ''' </summary>
    Public Const LB_FINDSTRINGEXACT As Short = 418
    Public Const CB_FINDSTRING As Short = 332
    Public Const CB_FINDSTRINGEXACT As Short = 344

    ''' <summary>
    ''' Restores each working database that is missing from the data folder by copying its
    ''' counterpart from the SaraBackUpData subfolder, checking the files one after another in a
    ''' fixed order.
    ''' </summary>
    Public Sub MDBcheck()

        'SaraBackUpData をコピー
        'Atena
        If File.Exists("C:/SARA2004/Atena.mdb") = False Then
            ' The copy runs only when the target is absent, so a database already in the working
            ' folder is never replaced by the backup, even though overwrite is passed as True.
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/Atena.mdb", "C:/SARA2004/Atena.mdb", True)
            Catch ex As Exception
                ' On any copy failure the message is shown and End stops the whole process at
                ' once, so databases later in the list are not checked. IE, the three accounting
                ' files, Zaisan, sara and csv pass 15 to the message lookup; the others pass 14.
                MessageBox.Show("Atena.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Chizu
        If File.Exists("C:/SARA2004/chizu.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/chizu.mdb", "C:/SARA2004/chizu.mdb", True)
            Catch ex As Exception
                MessageBox.Show("chizu.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Genzai2004
        If File.Exists("C:/SARA2004/Genzai2004.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/Genzai2004.mdb", "C:/SARA2004/Genzai2004.mdb", True)
            Catch ex As Exception
                MessageBox.Show("Genzai2004.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Houdic2004
        If File.Exists("C:/SARA2004/houdic2004.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/houdic2004.mdb", "C:/SARA2004/houdic2004.mdb", True)
            Catch ex As Exception
                MessageBox.Show("houdic2004.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'IE
        If File.Exists("C:/SARA2004/IE.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/IE.mdb", "C:/SARA2004/IE.mdb", True)
            Catch ex As Exception
                MessageBox.Show("IE.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Mirai
        If File.Exists("C:/SARA2004/Mirai.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/Mirai.mdb", "C:/SARA2004/Mirai.mdb", True)
            Catch ex As Exception
                MessageBox.Show("Mirai.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Sara2004
        If File.Exists("C:/SARA2004/SARA2004.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/SARA2004.mdb", "C:/SARA2004/SARA2004.mdb", True)
            Catch ex As Exception
                MessageBox.Show("SARA2004.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'SaraKeiri
        If File.Exists("C:/SARA2004/SARAKEIRI.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/SARAKEIRI.mdb", "C:/SARA2004/SARAKEIRI.mdb", True)
            Catch ex As Exception
                MessageBox.Show("SARAKEIRI.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'SaraKeiriA
        If File.Exists("C:/SARA2004/SaraKeiriA.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/SaraKeiriA.mdb", "C:/SARA2004/SaraKeiriA.mdb", True)
            Catch ex As Exception
                MessageBox.Show("SaraKeiriA.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'SaraKeiriB
        If File.Exists("C:/SARA2004/SaraKeiriB.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/SaraKeiriB.mdb", "C:/SARA2004/SaraKeiriB.mdb", True)
            Catch ex As Exception
                MessageBox.Show("SaraKeiriB.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Sqldata
        If File.Exists("C:/SARA2004/Sqldata.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/Sqldata.mdb", "C:/SARA2004/Sqldata.mdb", True)
            Catch ex As Exception
                MessageBox.Show("Sqldata.mdb" & ERRORMSG.InitErrorMsg(14), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Zaisan
        If File.Exists("C:/SARA2004/Zaisan.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/Zaisan.mdb", "C:/SARA2004/Zaisan.mdb", True)
            Catch ex As Exception
                MessageBox.Show("Zaisan.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'Sara
        If File.Exists("C:/SARA2004/sara.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/sara.mdb", "C:/SARA2004/sara.mdb", True)
            Catch ex As Exception
                MessageBox.Show("sara.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If
        'csv
        If File.Exists("C:/SARA2004/csv.mdb") = False Then
            Try
                File.Copy("C:/SARA2004/SaraBackUpData/csv.mdb", "C:/SARA2004/csv.mdb", True)
            Catch ex As Exception
                MessageBox.Show("csv.mdb" & ERRORMSG.InitErrorMsg(15), "データインストール", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End Try
        End If


    End Sub
    ''' <summary>
    ''' INIFileRead runs first so the temple details, the report XML files and the shared connection
    ''' are in place before Form1 opens. Application.Run then blocks until that form closes.
    ''' </summary>
    Public Sub Main()
        'アプリケーションの開放に必要なものを確認
        Call INIFileRead()

        '起動ウィンドウ
        Application.Run(New Form1)

    End Sub

    ''' <summary>
    ''' Loads the temple's own record and the seven notice layouts from the database named by the
    ''' INI setting. It exports both to XML files under bin/Reports and fills the shared temple
    ''' fields, including kanji-digit phone and fax strings. It then resets the run-state globals.
    ''' Any failure is reported with one message box and is not rethrown.
    ''' </summary>
    Public Function INIFileRead()

        Dim lngI As Long
        Dim i As Integer
        Dim strJPTel As String
        Dim strJPFax As String

        Try
            ' The connection is kept in the shared field for use elsewhere. Fill opens a closed
            ' connection itself and closes it again, so no explicit Open is needed here.
            objOleDbconnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & IniSara_InitialValues("SaraFileName") & ";")
            Dim objOleDbCommand As New System.Data.OleDb.OleDbCommand("SELECT * FROM MasterUserEntry", objOleDbconnection)
            Dim objOleDbDataAdapter As New System.Data.OleDb.OleDbDataAdapter
            Dim objDataSet As New System.Data.DataSet
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(objDataSet, "MasterUserEntry")
            ' The Reports folder must exist before WriteXml; otherwise the write would throw and
            ' fall into the Catch.
            If System.IO.Directory.Exists(GetAppPath() & "/bin/Reports/") = False Then
                MkDir(GetAppPath() & "/bin/Reports/")
            End If
            ' WriteSchema stores column definitions alongside the rows, so a reader of the file
            ' gets typed columns even when the table has no rows.
            objDataSet.WriteXml(GetAppPath() & "/bin/Reports/UserList.xml", System.Data.XmlWriteMode.WriteSchema)

            ' Every value comes from row 0 of the default view. An empty table makes Item(0)
            ' throw, which lands in the Catch, shows the message and leaves this and all later
            ' globals unset.
            TeraPost = objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("PostalCode").ToString
            TeraAddress = StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Address1").ToString, VbStrConv.Wide, 0)
            Sangou = objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("MountainTitle").ToString
            CultShuuha = objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Sect").ToString


            ' Each part is widened separately and then joined. For example, Tel1 "03", Tel2 "1234"
            ' and Tel3 "5678" give "０３│１２３４│５６７８".
            TeraTel = StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel1").ToString, VbStrConv.Wide, 0) & "│" & StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel2").ToString, VbStrConv.Wide, 0) & "│" & StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel3").ToString, VbStrConv.Wide, 0)
            TeraFax = StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax1").ToString, VbStrConv.Wide, 0) & "│" & StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax2").ToString, VbStrConv.Wide, 0) & "│" & StrConv(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax3").ToString, VbStrConv.Wide, 0)
            SakuJyuushoku = objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("BuddhistTemple").ToString


            ' Each character is turned into a number and used to pick from the ten kanji digits.
            ' The +1 is needed because Mid is 1-based, so "0" selects position 1 (〇) and "3"
            ' selects position 4 (三). A non-digit character such as "-" makes CInt throw and ends
            ' the whole method in the Catch.
            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel1").ToString)
                strJPTel = strJPTel & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel1").ToString, i, 1)) + 1, 1)
            Next
            ' The bar is added even when a part is empty. An empty Tel2 therefore gives
            ' "〇三││五六七八", so the result always has exactly two bars.
            strJPTel = strJPTel & "│"
            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel2").ToString)
                strJPTel = strJPTel & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel2").ToString, i, 1)) + 1, 1)
            Next
            strJPTel = strJPTel & "│"
            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel3").ToString)
                strJPTel = strJPTel & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Tel3").ToString, i, 1)) + 1, 1)
            Next
            JPTeraTel = strJPTel

            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax1").ToString)
                strJPFax = strJPFax & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax1").ToString, i, 1)) + 1, 1)
            Next
            strJPFax = strJPFax & "│"
            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax2").ToString)
                strJPFax = strJPFax & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax2").ToString, i, 1)) + 1, 1)
            Next
            strJPFax = strJPFax & "│"
            For i = 1 To Len(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax3").ToString)
                strJPFax = strJPFax & Mid("〇一二三四五六七八九", CInt(Mid(objDataSet.Tables("MasterUserEntry").DefaultView.Item(0).Item("Fax3").ToString, i, 1)) + 1, 1)
            Next
            JPTeraFax = strJPFax

            ' Fetches the MasterAnnai rows with IDs 1 to 7 one at a time, each into a fresh
            ' DataSet. Each ID is exported to the report XML file chosen for it below.
            For lngI = 1 To 7
                Dim objOleDbCommandWareki As New System.Data.OleDb.OleDbCommand("SELECT MasterAnnai.* FROM MasterAnnai WHERE ID=" & lngI & "", objOleDbconnection)
                Dim objOleDbDataAdapterWareki As New System.Data.OleDb.OleDbDataAdapter
                Dim objDataSetWareki As New System.Data.DataSet
                objOleDbDataAdapterWareki.SelectCommand = objOleDbCommandWareki
                objOleDbDataAdapterWareki.Fill(objDataSetWareki, "MasterAnnai")

                Select Case lngI
                    Case 1
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/A4MadoAnnai.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 2
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/A4TateAnnai.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 3
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/B5Annai.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 4
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/HagakiAnnai.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 5
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/ChuuinNenki.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 6
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/EidaiAnnai.xml", System.Data.XmlWriteMode.WriteSchema)
                    Case 7
                        objDataSetWareki.WriteXml(GetAppPath() & "/bin/Reports/BelieverAnnai.xml", System.Data.XmlWriteMode.WriteSchema)
                End Select
                objDataSetWareki.Tables("MasterAnnai").DefaultView.RowFilter = ""
            Next lngI
            ' 0 marks that none of the programs in EnumSoftList is running yet.
            SARASoftName = 0
            MSummary = False

            KaikeiHouseNo = ""
            KaikeiSetainushi = ""

        Catch ex As Exception
            ' Any failure in the Try block ends here, from a bad database path to a non-digit
            ' phone character. The method then returns normally, so Main still opens the form with
            ' whatever globals were set before the failure.
            MsgBox("データベースが異常です。sara2004.INIファイルを確認してください")

        Finally
            ' Closes the shared connection whatever happened. The object itself stays in
            ' objOleDbconnection and can be reopened later.
            If Not (objOleDbconnection Is Nothing) Then
                objOleDbconnection.Close()
            End If
        End Try

    End Function


    Public Sub ShutDown()

    End Sub

    ''' <summary>
    ''' Finds sItem in a list or combo box by sending the control a Win32 search message. It returns
    ''' the zero-based index of the first match, or -1 when nothing matches or the control is of
    ''' another kind. lFlag chooses a whole-text match over a prefix match.
    ''' </summary>
    Public Function LookupItem(ByRef ctl As Object, ByRef sItem As String, Optional ByRef lFlag As Boolean = False) As Integer

        Dim lFindExact As Boolean


        If IsNothing(lFlag) Then
            lFindExact = False
        Else
            lFindExact = lFlag
        End If

        LookupItem = -1

        ' TypeName gives the runtime class name, so only controls whose class is exactly ComboBox
        ' or ListBox are searched. Any other control leaves the result at -1.
        Select Case TypeName(ctl)
            Case "ComboBox"
                If lFindExact Then
                    ' A start index of -1 makes the control search the whole list from the top. It
                    ' returns -1 when nothing matches, which is the same value as the default set
                    ' above.
                    LookupItem = SendMessagebyString(ctl.Handle.ToInt32, CB_FINDSTRINGEXACT, -1, sItem)
                Else
                    LookupItem = SendMessagebyString(ctl.Handle.ToInt32, CB_FINDSTRING, -1, sItem)
                End If

            Case "ListBox"
                If lFindExact Then
                    LookupItem = SendMessagebyString(ctl.Handle.ToInt32, LB_FINDSTRINGEXACT, -1, sItem)
                Else
                    LookupItem = SendMessagebyString(ctl.Handle.ToInt32, LB_FINDSTRING, -1, sItem)
                End If
        End Select

    End Function


    ''' <summary>
    ''' Writes the default style "0" only when the key does not exist yet, so a value the user has
    ''' already chosen is kept.
    ''' </summary>
    Public Sub CheckRegistForm()
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        '機能     :レジストリが無い場合書き込み
        '入力     : なし
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        Dim reg As Microsoft.Win32.RegistryKey

        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Rhizome\Sara\FORMSTYLE", False)
        If reg Is Nothing Then
            Call FORMSTYLE("0")
        End If

    End Sub


    ''' <summary>
    ''' Writes the default "0" only when the NenE key is absent. ChangeNenE later reads this value
    ''' to choose between the 忌 and 会 name forms.
    ''' </summary>
    Public Sub CheckRegistNenE()
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        '機能     :レジストリが無い場合書き込み
        '入力     : なし
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        Dim reg As Microsoft.Win32.RegistryKey

        reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Rhizome\Sara\NenE", False)
        If reg Is Nothing Then
            Call SetNenE("0")
        End If

    End Sub

    ''' <summary>
    ''' A fresh 16-byte random salt is drawn on every call, so setting the same password twice
    ''' stores two different records. The previous record is overwritten.
    ''' </summary>
    Public Sub SetPasswd(ByVal Password As String)
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        '                                                             SetPasswd
        '機能     :レジストリ c:PWD にパスワードのハッシュ(ソルト付き)を記録する
        '入力     : パスワード(ByVal Password As String)
        '
        '出力     : なし
        '－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－－
        Dim reg As Microsoft.Win32.RegistryKey
        Dim bytSalt(15) As Byte

        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(bytSalt)
        End Using
        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Rhizome\Sara\PWD")
        ' The stored value is the base64 salt (24 characters), a colon and the base64 hash (44
        ' characters). Base64 never contains ":", so CheckPasswd's Split yields exactly two parts
        ' for a record written here.
        reg.SetValue("string", Convert.ToBase64String(bytSalt) & ":" & PasswdHash(Password, bytSalt))
        reg.Close()

        MsgBox("パスワードを設定しました。", MsgBoxStyle.OKOnly, "沙羅.NET 起動パスワードの設定")

    End Sub

    ''' <summary>
    ''' Overwrites the style value unconditionally; CheckRegistForm calls it with "0" to create the
    ''' first value.
    ''' </summary>
    Public Sub FORMSTYLE(ByVal Number As String)
        Dim reg As Microsoft.Win32.RegistryKey

        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Rhizome\Sara\FORMSTYLE")
        reg.SetValue("string", Number)
        reg.Close()
    End Sub

    ''' <summary>
    ''' Overwrites the NenE value unconditionally; a value of "1" makes ChangeNenE switch the names
    ''' to the 会 form.
    ''' </summary>
    Public Sub SetNenE(ByVal Number As String)
        Dim reg As Microsoft.Win32.RegistryKey

        reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Rhizome\Sara\NenE")
        reg.SetValue("string", Number)
        reg.Close()
    End Sub

    ''' <summary>
    ''' Returns a boxed Boolean. It expects the PWD key written by SetPasswd to exist when called.
    ''' </summary>
    Public Function CheckPasswd(ByVal Password As String) As Object

        Dim PWD As String
        Dim Reg As Microsoft.Win32.RegistryKey
        Reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Rhizome\Sara\PWD", False)

        PWD = Reg.GetValue("string")
        Reg.Close()

        '記録は「ソルト:ハッシュ」
        Dim strParts() As String = Split(PWD, ":")
        ' Rehashes the entered password with the stored salt and compares the base64 strings. A
        ' record without exactly one colon gives False, and AndAlso ensures the salt is never
        ' decoded in that case.
        If strParts.Length = 2 AndAlso PasswdHash(Password, Convert.FromBase64String(strParts(0))) = strParts(1) Then
            CheckPasswd = True
        Else
            CheckPasswd = False
        End If

    End Function

    ''' <summary>
    ''' PBKDF2 with HMAC-SHA256, 100000 iterations and a 32-byte output gives a 44-character base64
    ''' string. The same password and salt always give the same string, which CheckPasswd relies on.
    ''' Changing the iteration count, algorithm or length would make every stored record fail to
    ''' verify.
    ''' </summary>
    Private Function PasswdHash(ByVal Password As String, ByVal Salt() As Byte) As String
        Using kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(Password, Salt, 100000, System.Security.Cryptography.HashAlgorithmName.SHA256)
            Return Convert.ToBase64String(kdf.GetBytes(32))
        End Using
    End Function

    ''' <summary>
    ''' CreateSubKey opens the key or creates it if absent. A missing value comes back as Nothing,
    ''' which is not equal to "1", so the names keep 忌.
    ''' </summary>
    Public Sub ChangeNenE()

        Dim Reg As Microsoft.Win32.RegistryKey
        Dim sNenE As String

        Reg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Rhizome\Sara\NenE")

        sNenE = Reg.GetValue("string")
        Reg.Close()

        If sNenE = "1" Then

            ' For example, 三回忌 becomes 三回会. A second call finds no 忌 left and changes nothing, and
            ' this module has no step that puts 忌 back.
            NName1 = Replace(NName1, "忌", "会")
            NName3 = Replace(NName3, "忌", "会")
            NName7 = Replace(NName7, "忌", "会")
            NName13 = Replace(NName13, "忌", "会")
            NName17 = Replace(NName17, "忌", "会")
            NName23 = Replace(NName23, "忌", "会")
            NName25 = Replace(NName25, "忌", "会")
            NName27 = Replace(NName27, "忌", "会")
            NName33 = Replace(NName33, "忌", "会")
            NName37 = Replace(NName37, "忌", "会")
            NName43 = Replace(NName43, "忌", "会")
            NName47 = Replace(NName47, "忌", "会")
            NName50 = Replace(NName50, "忌", "会")
            NName70 = Replace(NName70, "忌", "会")

        End If



    End Sub
End Module
