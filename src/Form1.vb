''' <summary>
''' The main window: shows the Japanese era of a date typed as yyyy/MM/dd, and prints itself.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtDate As New TextBox
    Friend WithEvents btnWareki As New Button
    Friend WithEvents btnPrint As New Button

    ''' <summary>
    ''' Places the controls by hand in a 300 by 46 client area: the date box on the left, then the
    ''' era button and the print button to its right.
    ''' </summary>
    Public Sub New()
        Me.Text = "和暦/西暦"
        Me.ClientSize = New Size(300, 46)
        txtDate.SetBounds(12, 13, 120, 20)
        btnWareki.SetBounds(140, 11, 70, 24)
        btnWareki.Text = "和暦"
        btnPrint.SetBounds(218, 11, 70, 24)
        btnPrint.Text = "印刷"
        Me.Controls.AddRange(New Control() {txtDate, btnWareki, btnPrint})
    End Sub

    Private Sub btnWareki_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWareki.Click
        Dim dtDate As Date
        Dim intFirstYear As Integer

        ' The parse wants exactly four-digit year, two-digit month and day with slashes under the
        ' invariant culture, so "1990-01-01" fails here and message 1 is shown before any era
        ' lookup.
        If Date.TryParseExact(txtDate.Text, "yyyy/MM/dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtDate) = False Then
            MessageBox.Show(ERRORMSG.InitErrorMsg(1), "和暦", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        '元年の西暦
        Dim strNengou As String = New clsJapaneseYear(dtDate).JapaneseCalendar
        ' Maps the era name from clsJapaneseYear to the Gregorian year of that era's first year;
        ' any other name falls to Case Else and shows message 10.
        Select Case strNengou
            Case "明治"
                intFirstYear = 1868
            Case "大正"
                intFirstYear = 1912
            Case "昭和"
                intFirstYear = 1926
            Case "平成"
                intFirstYear = 1989
            Case "令和"
                intFirstYear = 2019
            Case Else
                MessageBox.Show(ERRORMSG.InitErrorMsg(10), "和暦", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
        End Select
        ' Year within the era counts the first year as 1: 1912/07/29 under 明治 gives 1912 - 1868 +
        ' 1 = 45, and 1912/07/30 under 大正 gives 1912 - 1912 + 1 = 1.
        MessageBox.Show(strNengou & (dtDate.Year - intFirstYear + 1) & "年", "和暦")
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
        Dim prtForm As New PrintForm
        prtForm.Print(Me)
    End Sub

End Class
