''' <summary>
''' Reads the settings file sara2004.INI, which ships in the program's folder.
''' </summary>
Public Module InitialValues

    ''' <summary>
    ''' The program's folder, without a trailing separator.
    ''' </summary>
    Public Function GetAppPath() As String
        Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' Returns the value of KeyName (any section, any case) from sara2004.INI, or "" when the key
    ''' is not there.
    ''' </summary>
    Public Function IniSara_InitialValues(ByVal KeyName As String) As String
        For Each strLine As String In System.IO.File.ReadAllLines(System.IO.Path.Combine(GetAppPath(), "sara2004.INI"))
            If InStr(strLine, "=") > 0 AndAlso StrComp(Trim(Left(strLine, InStr(strLine, "=") - 1)), KeyName, CompareMethod.Text) = 0 Then
                Return Trim(Mid(strLine, InStr(strLine, "=") + 1))
            End If
        Next
        Return ""
    End Function

End Module
