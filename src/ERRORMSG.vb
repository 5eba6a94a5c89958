''' <summary>
''' Turns a numeric code into the Japanese message shown to the user, mostly input-format and
''' required-field errors plus one reset confirmation. Code 7, zero and anything above 15 match no
''' case, so Nothing is returned. Codes 14 and 15 start mid-sentence and read complete only with
''' text placed before them.
''' </summary>
Friend Class ERRORMSG
    Public Shared Function InitErrorMsg(ByVal ERMsg As Long) As String
        Select Case ERMsg
            Case 1
                InitErrorMsg = "『 yyyy/MM/dd 』形式で入力して下さい。"
            Case 2
                InitErrorMsg = "数値で入力して下さい。"
            Case 3
                InitErrorMsg = "入力内容が不正です。"
            Case 4
                InitErrorMsg = "255文字以内で入力して下さい。"
            Case 5
                InitErrorMsg = "『 9999.99 』形式で入力して下さい。"
            Case 6
                InitErrorMsg = "氏名には半角の( ) ? + - / などは使えませんのでご訂正ください。"
            Case 8
                InitErrorMsg = "金額が入力されていません。"
            Case 9
                InitErrorMsg = "必須選択項目です。"
            Case 10
                InitErrorMsg = "年号を確認して下さい。"
            Case 11
                InitErrorMsg = "必須入力項目です。"
            Case 12
                InitErrorMsg = "表示設定を初期化します。よろしいですか？"
            Case 13
                ' The only message built at call time, from the MeinichiName setting.
                InitErrorMsg = InitialValues.IniSara_InitialValues("MeinichiName") & "を選択して下さい。"
            Case 14
                InitErrorMsg = "がインストールされていません。沙羅インストールCDの「新規沙羅データのインストール」を実行して下さい。"
            Case 15
                InitErrorMsg = "がインストールされていません。沙羅インストールCDの「新規出納帳データのインストール」を実行して下さい。"
        End Select
    End Function
End Class
