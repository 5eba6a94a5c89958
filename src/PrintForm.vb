' Prints a snapshot of a form. Print first copies the form's on-screen pixels into a bitmap, then
' prints one page whose PrintPage handler draws that bitmap at the page's top-left corner. The
' bitmap stays in a field between the two steps and is replaced on each call.
Imports System.Drawing.Printing
Imports System.Drawing.Bitmap
Imports System.Drawing.Graphics
Imports System.Runtime.InteropServices

Friend Class PrintForm
    <DllImport("gdi32.dll")> _
    Private Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    End Function
    Private memoryImage As Bitmap
    Public Sub Print(ByVal frm As System.Windows.Forms.Form)
        CaptureScreen(frm)
        Dim printDoc As New PrintDocument()
        AddHandler printDoc.PrintPage, AddressOf PrintDocument1_PrintPage
        printDoc.Print()
    End Sub
    Private Sub CaptureScreen(ByVal frm As System.Windows.Forms.Form)

        Dim myGraphics As Graphics = frm.CreateGraphics()
        Dim s As Size = frm.Size
        If memoryImage IsNot Nothing Then memoryImage.Dispose()
        ' The bitmap takes the whole form size, but BitBlt fills only the client-area width and
        ' height from the form's device context.
        memoryImage = New Bitmap(s.Width, s.Height, myGraphics)
        Dim memoryGraphics As Graphics = Graphics.FromImage(memoryImage)
        Dim dc1 As IntPtr = myGraphics.GetHdc()
        Dim dc2 As IntPtr = memoryGraphics.GetHdc()
        BitBlt(dc2, 0, 0, frm.ClientRectangle.Width, frm.ClientRectangle.Height, dc1, 0, 0, 13369376)
        myGraphics.ReleaseHdc(dc1)
        memoryGraphics.ReleaseHdc(dc2)
        memoryGraphics.Dispose()
        myGraphics.Dispose()
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Runs during printDoc.Print, after CaptureScreen has filled memoryImage.
        e.Graphics.DrawImage(memoryImage, 0, 0)
    End Sub
End Class
