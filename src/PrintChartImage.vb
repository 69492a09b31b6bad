Imports System.Drawing
Imports System.Drawing.Printing


Friend Class PrintChartImage
    'Printing PictureBox Image - Begin=====================================================================
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Private Const KEYEVENTF_KEYUP As Short = &H2S
    Private Const VK_SNAPSHOT As Short = &H2CS
    Private Const VK_MENU As Short = &H12S

    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As System.Object) As Integer
    Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer 'Retrieves a device context (DC) for the client area of a specified window or for the entire screen
    Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hDC As Integer) As Integer
    Declare Function CreateCompatibleBitmap Lib "Gdi32" (ByVal hDC As Integer, ByVal width As Integer, ByVal height As Integer) As Integer 'Creates a bitmap compatible with the device that is associated with the specified device context. 

    Private Shared OsMajorVersion As Integer = 0
    Private Shared _controlImage As Image = Nothing
    Private Shared _nodeHeight As Integer = 0
    Private Shared _scrollBarHeight As Integer = 0
    Private Shared _scrollBarWidth As Integer = 0
    Public Shared Sub CopyScreen()
        If OsMajorVersion = 0 Then
            OsMajorVersion = Environment.OSVersion.Version.Major
        End If
        If OsMajorVersion > 4 Then      'win XP и выше
            Call keybd_event(VK_SNAPSHOT, 0, 0, 0)
        Else
            Call keybd_event(VK_SNAPSHOT, &H1S, 0, 0)
        End If
    End Sub
    Public Shared Sub CopyActiveWindow()

        If OsMajorVersion = 0 Then
            OsMajorVersion = Environment.OSVersion.Version.Major
        End If
        If OsMajorVersion > 4 Then  'win XP и выше
            'copies the active window within the whole screen.
            Call keybd_event(VK_SNAPSHOT, &H1S, 0, 0)
        Else
            'Copies the active window
            'Press the ALT+PRINTSCRN keys.
            Call keybd_event(VK_MENU, 0, 0, 0)  '18
            ' Alt must be down before Print Screen and released after it, or only the plain screen
            ' copy is taken.
            Call keybd_event(VK_SNAPSHOT, &H0S, 0, 0)
            Call keybd_event(VK_SNAPSHOT, &H0S, KEYEVENTF_KEYUP, 0)
            Call keybd_event(VK_MENU, 0, KEYEVENTF_KEYUP, 0)
        End If

    End Sub
    Public Shared Function PrepareChartImage(ByRef FormWhichIsImage As FormPrintImage, logPixel As Integer) As Image


        FormWhichIsImage.Size = New Size(632, 177)
        FormWhichIsImage.Show()
        FormWhichIsImage.BringToFront()
        FormWhichIsImage.Activate()

        ' Lets the shown form paint before its image is taken.
        Application.DoEvents()

        Return FormWhichIsImage.GetChartImage()

    End Function
    Public Shared Sub PrintPage(ByVal TheImage As Image, ByVal e As PrintPageEventArgs, Optional ByVal TopSpace As Integer = 0)

        Dim xLeftMargin As Integer = 30

        Using drawBrush As Brush = New SolidBrush(Color.Black)
            Dim g As Graphics = e.Graphics

            ' The source slice starts where the previous page stopped and takes the size of the
            ' margin area, in image pixels.
            Dim r As Rectangle = New Rectangle(PrintManager.ImageLastPrintPosition, e.MarginBounds.Size)

            r.Height = r.Height - TopSpace


            ' The destination starts 30 units right and TopSpace down and keeps the slice's size.
            ' For a 650x900 margin with TopSpace 50, a 650x850 slice is drawn into 650x850.
            Dim DestR As Rectangle = e.MarginBounds
            DestR.X += xLeftMargin
            DestR.Y += TopSpace ' Shift for text in top
            DestR.Height = DestR.Height - TopSpace


            g.DrawImage(TheImage, DestR, r, GraphicsUnit.Pixel)

            ' A further page is needed while any part of the image lies below or to the right of
            ' the slice just drawn, not counting the scroll bar strips.
            If TheImage.Height - _scrollBarHeight > r.Bottom OrElse TheImage.Width - _scrollBarWidth > r.Right Then
                e.HasMorePages = True
            Else
                ' Clearing the flag hands the page back to PrintManager.PrintPageEvent, which goes
                ' on with it and numbers it.
                PrintManager.PrintingChartImageNow = False
                ' Height left from the top of the last slice, e.g. a 2000 pixel image with the
                ' slice starting at 1802 gives 198.
                PrintManager.LastImagePositionY = TheImage.Height - r.Top  'assume that get full height of TheImage
            End If


            'CHECK WHOLE IMAGE (Scrol Control)
            If PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal Then
                If r.Right < TheImage.Width - _scrollBarWidth Then  'Right :=X+Width
                    PrintManager.ImageLastPrintPosition.X = PrintManager.ImageLastPrintPosition.X + r.Width + 1
                Else
                    PrintManager.ImageLastPrintPosition.X = 0
                    PrintManager.ImageLastPrintPosition.Y = PrintManager.ImageLastPrintPosition.Y + r.Height + 1
                    PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical
                End If
            ElseIf PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical AndAlso r.Right < TheImage.Width - _scrollBarWidth Then
                PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal
                PrintManager.ImageLastPrintPosition.X = PrintManager.ImageLastPrintPosition.X + r.Width + 1
            Else
                PrintManager.ImageLastPrintPosition.Y = PrintManager.ImageLastPrintPosition.Y + r.Height + 1
            End If

            'Print page number local in bootom
            If PrintManager.PrintingChartImageNow = True Then
                PrintManager.PageNumber += 1
                Dim _PageNumber As String = PrintManager.PageNumber.ToString(System.Globalization.NumberFormatInfo.CurrentInfo)
                Using Font As New Font(FontFamily.GenericSansSerif, 10)
                    ' Define text layout. 
                    Dim Size As SizeF
                    Size = g.MeasureString(_PageNumber, Font)
                    ' Centre of the bottom margin strip, e.g. page 850x1100 with margin bottom
                    ' 1000 gives (425, 1050).
                    Dim pointF As New PointF(e.PageBounds.Width / 2, e.MarginBounds.Bottom + (e.PageBounds.Bottom - e.MarginBounds.Bottom) / 2)
                    Dim r2 As PointF = New PointF(pointF.X - (Size.Width / 2), pointF.Y - (Size.Height / 2))
                    g.DrawString(_PageNumber, Font, drawBrush, r2)
                End Using
            End If
        End Using
    End Sub
End Class
