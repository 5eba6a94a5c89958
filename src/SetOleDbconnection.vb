''' <summary>
''' Creates and later closes the Jet OLE DB connections for the program's Access databases, choosing
''' one by a database name passed as a string. ConnectionText builds a connection object into a
''' shared variable picked by that name, taking the file path from the InitialValues settings.
''' ConnectionClose closes and disposes the variable picked by the same name. ConnectionText does
''' not open the connection.
''' </summary>
Public Class SetOleDbconnection

    Public Shared Function ConnectionText(ByVal MDBName As String)
        Select Case MDBName
            Case "Genzai"
                GOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & InitialValues.IniSara_InitialValues("GenzaiFileName") & ";")
            Case "Atena"
                AtenaOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & InitialValues.IniSara_InitialValues("AtenaFileName") & ";")
            Case "Mirai"
                MiraiOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & InitialValues.IniSara_InitialValues("MiraiFileName") & ";")
            Case "Zaisan"
                ZOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & InitialValues.IniSara_InitialValues("ZaisanFileName") & ";")
            Case "Houdic"
                HOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & InitialValues.IniSara_InitialValues("HoudicFileName") & ";")
            Case "Keiri"
                ' Unlike the other cases, the data source is the value already held in KOleDbCon
                ' rather than a settings lookup.
                KOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source = " & KOleDbCon & ";")
            ' Any name not listed above falls through to the connection built from the
            ' SaraFileName setting.
            Case Else
                objOleDbconnection = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & InitialValues.IniSara_InitialValues("SaraFileName") & ";")
        End Select
    End Function

    Public Shared Function ConnectionClose(ByVal MDBName As String)

        Select Case MDBName
            Case "Genzai"
                GOleDbconnection.Close()
                GOleDbconnection.Dispose()
            Case "Atena"
                AtenaOleDbconnection.Close()
                AtenaOleDbconnection.Dispose()
            Case "Mirai"
                MiraiOleDbconnection.Close()
                MiraiOleDbconnection.Dispose()
            Case "Zaisan"
                ZOleDbconnection.Close()
                ZOleDbconnection.Dispose()
            Case "Houdic"
                HOleDbconnection.Close()
                HOleDbconnection.Dispose()
            Case "Keiri"
                KOleDbconnection.Close()
                KOleDbconnection.Dispose()
            ' Mirrors the fallback in ConnectionText, so an unrecognized name closes and disposes
            ' the default connection.
            Case Else
                objOleDbconnection.Close()
                objOleDbconnection.Dispose()
        End Select
    End Function
End Class
