Public Class clsJapaneseYear

    Private ret As String

    ''' <summary>
    ''' The era is worked out once here, when the object is created.
    ''' </summary>
    Public Sub New(ByVal JPDate As Date)
        ' Only the day counts, so a time on an era's last day still falls in that era.
        Select Case JPDate.Date
            Case CDate("1868/10/23") To CDate("1912/07/29")
                ret = "明治"
            Case CDate("1912/07/30") To CDate("1926/12/24")
                ret = "大正"
            Case CDate("1926/12/25") To CDate("1989/01/07")
                ret = "昭和"
            Case CDate("1989/01/08") To CDate("2019/04/30")
                ret = "平成"
            ' Bounded by Now, so any future date falls through to Case Else and gives an empty
            ' name.
            Case CDate("2019/05/01") To Now
                ret = "令和"
            Case Else
                ret = ""
        End Select
    End Sub

    ReadOnly Property JapaneseCalendar() As String
        Get
            Return ret
        End Get
    End Property

End Class
