' Runs SQL against Access database files through the Microsoft.Jet.OLEDB.4.0 provider, choosing
' the file on each call from the program variant in SARASoftName and from a database or table name
' passed in. Three write helpers share one pattern: they build the connection, fill a DataSet from
' the select text, then execute the insert, update or delete text on the same open connection, and
' return True on failure after showing the error in a message box. Two read helpers fill a DataSet
' from one query and return either the next master number or one field of the first row. Each
' method creates, closes and disposes its own connection, so nothing is kept between calls. The
' routing reads MSummary, KOleDbCon, CSVAddress and the IniSara_InitialValues lookup on every
' call, so changing them affects the next call.
Imports System
Imports System.Data
Imports System.Data.OleDb
''' <summary>
''' Holds only Shared functions, so callers use it without an instance, and every function builds
''' its connection string from scratch with a file path as the Data Source.
''' </summary>
Public Class CommandDataSet

    ' データセットオブジェクトを作成し、データを参照する(Register)
    Public Shared Function RegisterSearchCreate(ByVal RegisterText As String, ByVal SelectText As String, _
                        ByVal SearchTableName As String, ByVal MDBName As String) As Boolean
        ' Runs RegisterText once as an insert after SelectText has been filled into a table named
        ' SearchTableName. The Boolean is an error flag: False means the insert ran and True means
        ' an exception was caught.
        Dim OleDbCon As OleDbConnection
        ' Starts as True so that only reaching the end of the Try can report success.
        Dim ErrFlag As Boolean = True
        Dim OleDbDataAdp As OleDbDataAdapter
        Dim ds As DataSet
        ' Declared here so that the Catch ex below reuses this local.
        Dim ex As Exception

        ' Chooses the database file. Under GenzaiSystem, MDBName picks among named files. Zaisan
        ' and Bochikazari always use one fixed file whatever MDBName is. Every other variant goes
        ' through the nested rules further down.
        Select Case SARASoftName
            Case EnumSoftList.GenzaiSystem
                Select Case MDBName
                    Case "Genzai"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & IniSara_InitialValues("GenzaiFileName") & ";")
                    Case "Atena"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & IniSara_InitialValues("AtenaFileName") & ";")
                    Case "Mirai"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("MiraiFileName") & ";")
                    Case "Chizu"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case "Sql"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                    Case "otoba"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("otobaFileName") & ";")
                    Case "IE"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                    Case "csv"
                        ' Only this method has a csv case, and it takes the path from CSVAddress
                        ' rather than from IniSara_InitialValues; the update and delete helpers
                        ' send "csv" to the SaraFileName file.
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " + CSVAddress + ";")
                    ' Any MDBName not listed, including an empty one, opens the SaraFileName file.
                    Case Else
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                End Select
            Case EnumSoftList.Zaisan
                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ZaisanFileName") & ";")
            Case EnumSoftList.Bochikazari
                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("BochiFileName") & ";")
            Case Else
                ' The order of the tests matters. Chizu is checked first, then MSummary True sends
                ' every other name, IE included, to the SaraFileName file, and only when MSummary
                ' is False are IE and the table name looked at. Example: MDBName "Sara", MSummary
                ' False and SearchTableName "MasterCompany" open the KeiriFileName file.
                Select Case MDBName
                    Case "Chizu"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case Else
                        If MSummary = True Then
                            OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                        Else
                            If MDBName = "IE" Then
                                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                            Else
                                ' Here the table name decides, not MDBName: the four Company and
                                ' Yakusou tables use the KeiriFileName file, SqlList uses the
                                ' SqldataFileName file, and any other table uses the path in
                                ' KOleDbCon.
                                Select Case SearchTableName
                                    Case "Company", "Yakusou", _
                                         "MasterYakusou", "MasterCompany"
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("KeiriFileName") & ";")
                                    Case "SqlList"
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                                    Case Else
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + KOleDbCon + ";")

                                End Select
                            End If
                        End If
                End Select

        End Select

        Try
            ds = New DataSet
            '選択SQL文字列の取得
            OleDbDataAdp = New OleDbDataAdapter(SelectText, OleDbCon)

            '登録SQL文字列の取得
            OleDbDataAdp.InsertCommand = New OleDbCommand(RegisterText, OleDbCon)
            OleDbDataAdp.InsertCommand.CommandType = CommandType.Text
            ' The connection is opened explicitly before Fill, so Fill leaves it open and the
            ' insert command on the same connection can run. If the connection were closed, Fill
            ' would open and close it itself and ExecuteNonQuery would find it closed.
            OleDbCon.Open()
            ' If SelectText fails, it throws here before the insert runs, so nothing is written in
            ' that case.
            OleDbDataAdp.Fill(ds, SearchTableName)
            ' The insert is executed directly rather than through the adapter's Update, so
            ' RegisterText runs exactly once as plain text regardless of the rows Fill loaded.
            OleDbDataAdp.InsertCommand.ExecuteNonQuery()
            ErrFlag = False

        Catch ex
            ' Any exception from Open, Fill or the insert is shown under the 新規登録 caption and not
            ' rethrown; the caller sees only the True result.
            MessageBox.Show(ex.Message, "新規登録", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
            ErrFlag = True
        Finally
            ' Runs on both success and failure, so the connection is released before the flag is
            ' returned.
            If OleDbCon IsNot Nothing Then
                OleDbCon.Close()
                OleDbCon.Dispose()
            End If
        End Try
        Return ErrFlag


    End Function

    ' データセットオブジェクトを作成し、データを参照する(Update)
    Public Shared Function UpdateSearchCreate(ByVal RegisterText As String, ByVal SelectText As String, _
                        ByVal SearchTableName As String, ByVal MDBName As String) As Boolean

        ' Same routing and flow as the insert helper, except that RegisterText is attached as the
        ' UpdateCommand and run once; it also returns False on success and True on failure.
        Dim oleDbCon As OleDbConnection
        Dim ErrFlag As Boolean = True
        Dim OleDbDataAdp As OleDbDataAdapter
        Dim ds As DataSet
        Dim ex As Exception

        Select Case SARASoftName
            Case EnumSoftList.GenzaiSystem
                ' This list has no csv entry, so "csv" and any unknown name open the SaraFileName
                ' file.
                Select Case MDBName
                    Case "Genzai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("GenzaiFileName") & ";")
                    Case "Atena"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("AtenaFileName") & ";")
                    Case "Mirai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("MiraiFileName") & ";")
                    Case "Chizu"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case "Sql"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                    Case "otoba"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("otobaFileName") & ";")
                    Case "IE"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                    Case Else
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                End Select
            Case EnumSoftList.Zaisan
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ZaisanFileName") & ";")
            Case EnumSoftList.Bochikazari
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("BochiFileName") & ";")
            Case Else
                Select Case MDBName

                    Case "Chizu"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case Else
                        ' MSummary True overrides MDBName "IE" here as well, because the IE test
                        ' sits inside the False branch.
                        If MSummary = True Then
                            oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                        Else
                            If MDBName = "IE" Then
                                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                            Else

                                Select Case SearchTableName
                                    Case "Company", "Yakusou", _
                                         "MasterYakusou", "MasterCompany"
                                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("KeiriFileName") & ";")
                                    Case "SqlList"
                                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                                    Case Else
                                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + KOleDbCon + ";")
                                End Select
                            End If
                        End If
                End Select
        End Select
        Try

            ds = New DataSet
            '選択SQL文字列の取得
            OleDbDataAdp = New OleDbDataAdapter(SelectText, oleDbCon)

            '更新SQL文字列の取得
            OleDbDataAdp.UpdateCommand = New OleDbCommand(RegisterText, oleDbCon)
            OleDbDataAdp.UpdateCommand.CommandType = CommandType.Text
            ' Opened before Fill so that the connection is still open for the update command's
            ' ExecuteNonQuery.
            oleDbCon.Open()
            OleDbDataAdp.Fill(ds, SearchTableName)
            ' The affected row count is not checked, so an update that matches no rows still
            ' returns False.
            OleDbDataAdp.UpdateCommand.ExecuteNonQuery()
            ErrFlag = False

        Catch ex
            ' The 更新処理 caption separates update failures from insert and delete failures in the
            ' message box.
            MessageBox.Show(ex.Message, "更新処理", _
                    MessageBoxButtons.OK, _
                    MessageBoxIcon.Exclamation)
            ErrFlag = True

        Finally
            If oleDbCon IsNot Nothing Then
                oleDbCon.Close()
                oleDbCon.Dispose()
            End If
        End Try
        Return ErrFlag
    End Function

    ' データセットオブジェクトを作成し、データを参照する(Delete)
    Public Shared Function DeleteSearchCreate(ByVal RegisterText As String, ByVal SelectText As String, _
                        ByVal SearchTableName As String, ByVal MDBName As String) As Boolean
        ' A third copy of the write flow, with RegisterText run as the DeleteCommand and the same
        ' result convention: True means failure.
        Dim OleDbCon As OleDbConnection
        Dim ErrFlag As Boolean = True
        Dim OleDbDataAdp As OleDbDataAdapter
        Dim ds As DataSet
        Dim ex As Exception

        Select Case SARASoftName
            Case EnumSoftList.GenzaiSystem
                ' Same MDBName list as the update helper, so "csv" and unknown names both open the
                ' SaraFileName file.
                Select Case MDBName
                    Case "Genzai"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("GenzaiFileName") & ";")
                    Case "Atena"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("AtenaFileName") & ";")
                    Case "Mirai"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("MiraiFileName") & ";")
                    Case "Chizu"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case "Sql"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                    Case "otoba"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("otobaFileName") & ";")
                    Case "IE"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                    Case Else
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                End Select
            Case EnumSoftList.Zaisan
                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ZaisanFileName") & ";")
            Case EnumSoftList.Bochikazari
                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("BochiFileName") & ";")
            Case Else
                Select Case MDBName
                    Case "Chizu"
                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")

                    Case Else
                        If MSummary = True Then
                            OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                        Else
                            If MDBName = "IE" Then
                                OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
                            Else
                                Select Case SearchTableName
                                    Case "Company", "Yakusou", _
                                         "MasterYakusou", "MasterCompany"
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("KeiriFileName") & ";")
                                    Case "SqlList"
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                                    Case Else
                                        OleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + KOleDbCon + ";")
                                End Select
                            End If
                        End If
                End Select
        End Select

        Try
            ds = New DataSet
            '選択SQL文字列の取得
            OleDbDataAdp = New OleDbDataAdapter(SelectText, OleDbCon)

            ' 削除SQL文字列の取得
            OleDbDataAdp.DeleteCommand = New OleDbCommand(RegisterText, OleDbCon)
            OleDbDataAdp.DeleteCommand.CommandType = CommandType.Text
            ' Opened explicitly so that Fill does not close the connection before the delete
            ' executes.
            OleDbCon.Open()
            OleDbDataAdp.Fill(ds, SearchTableName)
            ' As with update, the number of deleted rows is not checked, so a delete that removes
            ' nothing still counts as success.
            OleDbDataAdp.DeleteCommand.ExecuteNonQuery()
            ErrFlag = False
        Catch ex
            ' The 削除処理 caption marks the failure as coming from a delete.
            MessageBox.Show(ex.Message, "削除処理", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
            ErrFlag = True
        Finally
            If OleDbCon IsNot Nothing Then
                OleDbCon.Close()
                OleDbCon.Dispose()
            End If
        End Try
        Return ErrFlag

    End Function

    ' マスタNo取得実行 登録毎に加算
    Public Shared Function FormInitRMaxID(ByVal SQLText As String,
                                        ByVal MasterName As String, ByVal MDBName As String) As Long
        ' Returns the next number for a master record. SQLText must yield a column named
        ' TotalCount in its first row, and the result is that value plus one, or 1 when no usable
        ' value is found.
        Dim oleDbCon As OleDbConnection
        Dim oleDbDataAdp As OleDbDataAdapter
        Dim ds As DataSet
        Dim ex As Exception

        Select Case SARASoftName
            Case EnumSoftList.GenzaiSystem
                ' GenzaiSystem has no otoba or IE entries here, so those names open the
                ' SaraFileName file.
                Select Case MDBName
                    Case "Genzai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("GenzaiFileName") & ";")
                    Case "Atena"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("AtenaFileName") & ";")
                    Case "Mirai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("MiraiFileName") & ";")
                    Case "Chizu"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case "Sql"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                    Case Else
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                End Select
            Case EnumSoftList.Zaisan
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ZaisanFileName") & ";")
            Case EnumSoftList.Bochikazari
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("BochiFileName") & ";")
            Case Else
                Select Case MDBName

                    Case "Chizu"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case Else
                        If MSummary = True Then
                            oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                        Else
                            ' MasterName is the DataSet table name and also chooses the file here,
                            ' and unlike the write helpers there is no IE test.
                            Select Case MasterName
                                Case "Company", "Yakusou", _
                                     "MasterYakusou", "MasterCompany"
                                    oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("KeiriFileName") & ";")
                                Case "SqlList"
                                    oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                                Case Else
                                    oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + KOleDbCon + ";")
                            End Select
                        End If
                End Select
        End Select

        Try

            ' There is no explicit Open here: Fill opens the connection itself and closes it
            ' again, so the Close in Finally finds it already closed.
            oleDbDataAdp = New OleDbDataAdapter(SQLText, oleDbCon)
            ds = New DataSet

            oleDbDataAdp.Fill(ds, MasterName)
            If ds.Tables(MasterName).DefaultView.Count = 0 Then
                '0の時は1にしておく。0とすると登録数と重複する。
                FormInitRMaxID = 1
            Else
                ' Example: a TotalCount of 41 returns 42. A DBNull TotalCount becomes "" through
                ' ToString, but IIf evaluates all of its arguments, so the CLng of DBNull in the
                ' third argument throws first. The inner Catch then supplies 1, the same value the
                ' second argument would have given.
                Try
                    ' MaxID値に1加算した値を求める
                    FormInitRMaxID = CLng(IIf(ds.Tables(MasterName).DefaultView(0)("TotalCount").ToString = "", 1, CLng(ds.Tables(MasterName).DefaultView(0)("TotalCount")) + 1))
                Catch ex
                    ' Other conversion failures, such as no TotalCount column or text that is not
                    ' a number, also give 1.
                    FormInitRMaxID = 1
                End Try
            End If
        Catch ex
            ' If Fill throws, no value has been assigned yet, so after the message the function
            ' returns the Long default of 0 rather than 1.
            MessageBox.Show(ex.Message, "DataSet", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Error)
        Finally
            If oleDbCon IsNot Nothing Then
                oleDbCon.Close()
                oleDbCon.Dispose()
            End If
        End Try
    End Function


    Public Shared Function FormInitSelectData(ByVal SQLText As String,
                        ByVal MasterName As String, ByVal FieldName As String) As String
        ' Returns the text of FieldName in the first row that SQLText yields, or an empty string
        ' when there are no rows or an error occurs. There is no database-name parameter, so
        ' MasterName both names the DataSet table and chooses the file.
        Dim oleDbCon As OleDbConnection
        Dim oleDbDataAdp As OleDbDataAdapter
        Dim ds As DataSet
        Dim ex As Exception


        Select Case SARASoftName
            Case EnumSoftList.GenzaiSystem
                ' Under GenzaiSystem, MasterName is matched against the database names: for
                ' example "Atena" opens the AtenaFileName file and any other name opens the
                ' SaraFileName file.
                Select Case MasterName
                    Case "Genzai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("GenzaiFileName") & ";")
                    Case "Atena"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("AtenaFileName") & ";")
                    Case "Mirai"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("MiraiFileName") & ";")
                    Case "Chizu"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ChizuFileName") & ";")
                    Case "Sql"
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SqldataFileName") & ";")
                    Case Else
                        oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                End Select
            Case EnumSoftList.Zaisan
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("ZaisanFileName") & ";")
            Case EnumSoftList.Bochikazari
                ' In this method the Bochikazari variant reads the IEFileName path.
                oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("IEFileName") & ";")
            Case Else
                ' Outside the three named variants there is no Chizu or SqlList case. MSummary
                ' True picks the SaraFileName file; otherwise the four Company and Yakusou tables
                ' use KeiriFileName and every other name uses the KOleDbCon path.
                If MSummary = True Then
                    oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("SaraFileName") & ";")
                Else
                    Select Case MasterName
                        Case "Company", "Yakusou", _
                             "MasterYakusou", "MasterCompany"
                            oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & IniSara_InitialValues("KeiriFileName") & ";")
                        Case Else
                            oleDbCon = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + KOleDbCon + ";")
                    End Select
                End If
        End Select

        Try

            ' Set first so that an exception anywhere after this point leaves the empty string as
            ' the result.
            FormInitSelectData = ""
            ' As in FormInitRMaxID, Fill opens and closes the connection itself.
            oleDbDataAdp = New OleDbDataAdapter(SQLText, oleDbCon)
            ds = New DataSet

            oleDbDataAdp.Fill(ds, MasterName)
            ' Only the first row of the default view is read and any further rows are ignored. A
            ' DBNull field also comes back as an empty string through ToString, so an empty result
            ' does not tell a null field apart from no rows.
            If ds.Tables(MasterName).DefaultView.Count <> 0 Then
                FormInitSelectData = ds.Tables(MasterName).DefaultView(0)(FieldName).ToString
            End If

        Catch ex
            ' A failing SQLText or a FieldName that is not in the result ends up here; the message
            ' is shown and the caller still gets the empty string set above.
            MessageBox.Show(ex.Message, "DataSet", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Error)
        Finally
            ' Close and Dispose run on every path, so no connection outlives the call.
            If oleDbCon IsNot Nothing Then
                oleDbCon.Close()
                oleDbCon.Dispose()
            End If
        End Try

    End Function

End Class
