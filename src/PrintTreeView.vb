Imports System.Drawing.Printing

''' <summary>
''' Renders a TreeView to an image and prints that image across pages. The shared fields carry
''' measurements from PrepareTreeImage to PrintPage, so PrepareTreeView must run first. Until it
''' does, _nodeHeight is zero and the Mod in PrintPage divides by zero.
''' </summary>
Public Class PrintTreeview
    Public Shared _controlBitmap As Bitmap = Nothing
    Private Shared _controlImage As Image = Nothing
    ''' <summary>
    ''' Height of the first node. PrintPage uses it to trim each page slice to whole rows.
    ''' </summary>
    Private Shared _nodeHeight As Integer = 0
    Private Shared _scrollBarHeight As Integer = 0
    Private Shared _scrollBarWidth As Integer = 0

    Public Shared Function PrepareTreeView(tree As TreeView) As Image
        Return PrepareTreeImage(tree)
    End Function

    ''' <summary>
    ''' Called once per page. It copies the image slice that starts at
    ''' PrintManager.ImageLastPrintPosition into the margin area, after taking off a 30-pixel left
    ''' margin and TopSpace. It then advances the shared position and sets HasMorePages.
    ''' </summary>
    Public Shared Sub PrintPage(TheImage As Image, e As PrintPageEventArgs, Optional ByVal TopSpace As Integer = 0)
        Dim LeftMargin As Integer = 30
        Dim PageNumberString As String

        Using PageNumberFontBrush = New SolidBrush(Color.Black)

            Dim LeftOverImage As Boolean = False
            Dim G = e.Graphics
            Dim ImageSectionRectangle As Rectangle =
                New Rectangle(PrintManager.ImageLastPrintPosition,
                              New Size(e.MarginBounds.Width - LeftMargin,
                                       e.MarginBounds.Height - TopSpace))

            'Determine Amount Of Image Left To Be Printed
            Dim PageRectangle As Rectangle = e.MarginBounds
            PageRectangle.X += LeftMargin
            PageRectangle.Width -= LeftMargin
            PageRectangle.Y += TopSpace
            PageRectangle.Height -= TopSpace

            ' Trims the slice so no node row is split across pages. Example: a height of 1000 with
            ' 18-pixel nodes gives 1000 Mod 18 = 10, so the height becomes 990, which is exactly
            ' 55 rows.
            If ImageSectionRectangle.Height Mod _nodeHeight > 0 Then _
                ImageSectionRectangle.Height =
                    ImageSectionRectangle.Height _
                    - ImageSectionRectangle.Height Mod _nodeHeight

            G.DrawImage(TheImage, PageRectangle, ImageSectionRectangle,
                            GraphicsUnit.Pixel)

            'Check To See If More Pages Are To Be Printed.
            If TheImage.Height - _scrollBarHeight > ImageSectionRectangle.Bottom _
                OrElse
                TheImage.Width - _scrollBarWidth > ImageSectionRectangle.Right Then

                ' More pages remain if the image extends below or to the right of this slice. The
                ' scroll bar strip captured at the image edges is excluded from that test.
                LeftOverImage = True

                e.HasMorePages = True
            Else
                ' On the last page, clear the printing flag. Record the image height measured from
                ' the top of this slice down.
                PrintManager.PrintingTreeViewNow = False
                PrintManager.LastImagePositionY =
                    TheImage.Height - ImageSectionRectangle.Top
            End If

            'Perform Directional Processing
            If (PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal) Then

                ' Horizontal mode moves right one slice (width plus one) while columns remain.
                ' Otherwise it returns X to 0, moves down one slice, and switches to Vertical.
                ' Example: a 1500-wide image with 700-wide slices uses X values 0, 701 and 1402,
                ' and then wraps.
                If (ImageSectionRectangle.Right < TheImage.Width - _scrollBarWidth) Then
                    PrintManager.ImageLastPrintPosition.X +=
                        ImageSectionRectangle.Width + 1
                Else
                    PrintManager.ImageLastPrintPosition.X = 0
                    PrintManager.ImageLastPrintPosition.Y +=
                        ImageSectionRectangle.Height + 1
                    PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Vertical
                End If

            ElseIf PrintManager.ImageCurrentDir _
                = PrintManager.PrintDirection.Vertical Then

                ' Vertical mode switches back to Horizontal and steps right if the image is wider
                ' than the slice. Otherwise it keeps moving down.
                If (ImageSectionRectangle.Right < TheImage.Width - _scrollBarWidth) Then
                    PrintManager.ImageCurrentDir = PrintManager.PrintDirection.Horizontal
                    PrintManager.ImageLastPrintPosition.X +=
                        ImageSectionRectangle.Width + 1
                Else
                    PrintManager.ImageLastPrintPosition.Y +=
                        ImageSectionRectangle.Height + 1
                End If

            Else
                ' Any other direction value only moves down.
                PrintManager.ImageLastPrintPosition.Y +=
                    ImageSectionRectangle.Height + 1
            End If

            'Draw the page number
            If PrintManager.PrintingTreeViewNow Then
                ' The page counter lives in PrintManager, so numbering continues across calls.
                PrintManager.PageNumber += 1
                PageNumberString = PrintManager.PageNumber.ToString _
                (System.Globalization.NumberFormatInfo.CurrentInfo)

                Using PageNumberFont As New Font(FontFamily.GenericSansSerif, 10)
                Dim PageNumberSize As SizeF = G.MeasureString(PageNumberString, PageNumberFont)

                ' Centres the number horizontally on the page and vertically in the bottom margin
                ' strip. Example: a page bottom of 1100 and a margin bottom of 1000 give Y = 1050.
                Dim PageCenter As New PointF(e.PageBounds.Width / 2,
                                         e.MarginBounds.Bottom +
                                         (e.PageBounds.Bottom - e.MarginBounds.Bottom) / 2)

                ' Shifts by half the measured text size so the text's centre, not its corner, sits
                ' on PageCenter.
                Dim PageNumberCorner As New PointF(PageCenter.X - PageNumberSize.Width / 2,
                                               PageCenter.Y - PageNumberSize.Height / 2)

                G.DrawString(PageNumberString, PageNumberFont, PageNumberFontBrush,
                         PageNumberCorner)
                End Using

            End If

        End Using

    End Sub

    ''' <summary>
    ''' Fits the image to TargetHeight while keeping the aspect ratio, then shrinks it to
    ''' TargetWidth if it is still too wide. Example: a 200-wide, 100-high image with targets of 300
    ''' high and 400 wide first gives a width of 600. That is clamped to 400, which gives a height
    ''' of 200. The Double results are rounded when assigned to Integer.
    ''' </summary>
    Public Function ScaleImage(OldImage As Image, TargetHeight As Integer,
                               TargetWidth As Integer) As Image

        Dim NewImage As Image

        Dim NewHeight As Integer = TargetHeight
        Dim NewWidth As Integer = NewHeight / OldImage.Height * OldImage.Width

        If NewWidth > TargetWidth Then
            NewWidth = TargetWidth
            NewHeight = NewWidth / OldImage.Width * OldImage.Height
        End If

        NewImage = New Bitmap(OldImage, NewWidth, NewHeight)

        Return NewImage
    End Function

    ''' <summary>
    ''' Requires at least one root node, because Nodes(0) is read directly. The width and height
    ''' differences between the control and its client area cover the scroll bars and the border.
    ''' </summary>
    Private Shared Function PrepareTreeImage(tree As TreeView) As Image
        _scrollBarWidth = tree.Width - tree.ClientSize.Width
        _scrollBarHeight = tree.Height - tree.ClientSize.Height

        ' Scrolls the first node into view so that the node bounds are measured from the top of
        ' the tree.
        tree.Nodes(0).EnsureVisible()

        Dim OldTreeHeight As Integer = tree.Nodes(0).Bounds.Height
        _nodeHeight = OldTreeHeight
        Dim nodeWidth As Integer = tree.Nodes(0).Bounds.Right

        'Get the total height the image should be.
        Dim nextNode As TreeNode = tree.Nodes(0).NextVisibleNode
        ' Adds up the heights of all visible nodes (collapsed children are skipped) and tracks the
        ' widest right edge. Together these give the full content size.
        While Not nextNode Is Nothing
            OldTreeHeight += nextNode.Bounds.Height
            If nextNode.Bounds.Right > nodeWidth Then _
                nodeWidth = nextNode.Bounds.Right
            nextNode = nextNode.NextVisibleNode
        End While

        ' Saves the properties that are about to change so they can be restored after the capture.
        ' Clearing SelectedNode keeps the selection highlight out of the image.
        Dim OldHeight As Integer = tree.Height
        Dim OldWidth As Integer = tree.Width
        Dim OldBorderStyle = tree.BorderStyle
        Dim OldScrollable = tree.Scrollable
        Dim OldSelectedNode As TreeNode = tree.SelectedNode
        tree.SelectedNode = Nothing
        Dim OldDock = tree.Dock

        ' Enlarges the control so every visible node fits without scrolling. The border and scroll
        ' bar amounts are added back.
        tree.Height = OldTreeHeight + _scrollBarHeight
        tree.Width = nodeWidth + _scrollBarWidth
        tree.BorderStyle = Windows.Forms.BorderStyle.None
        tree.Dock = Windows.Forms.DockStyle.None

        ' Renders the enlarged control. The clone makes the returned image a separate object from
        ' _controlBitmap.
        _controlBitmap = New Bitmap(tree.Width, tree.Height)
        tree.DrawToBitmap(_controlBitmap, New Rectangle(0, 0, tree.Width, tree.Height))
        _controlImage = CType(_controlBitmap.Clone, Image)

        ' Restores the original layout and selection.
        tree.BorderStyle = OldBorderStyle
        tree.Width = OldWidth
        tree.Height = OldHeight
        tree.Dock = OldDock
        tree.Scrollable = OldScrollable
        tree.SelectedNode = OldSelectedNode

        ' Lets pending messages run so the control repaints at its restored size before the image
        ' is returned.
        Application.DoEvents()
        Return _controlImage

    End Function

    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer,
                                                                    ByVal wMsg As Integer,
                                                                    ByVal wParam As Integer,
                                                                    ByRef lParam As Object) As Integer

    '''''''' This function calls GetDC
    Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer

    '''''''' This function calls ReleaseDC
    Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hDC As Integer) As Integer

    '''''''' This function calls CreateCompatibleBitmap
    Declare Function CreateCompatibleBitmap Lib "Gdi32" (ByVal hDC As Integer, ByVal width As Integer, ByVal height As Integer) As Integer

    Private Declare Function DeleteObject Lib "Gdi32" (ByVal hObject As IntPtr) As Integer

    Private Declare Function SendPrintMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr,
                                                                    ByVal wMsg As Integer,
                                                                    ByVal wParam As IntPtr,
                                                                    ByVal lParam As Integer) As Integer


    ''' <summary>
    ''' Creates a bitmap compatible with the screen at the given size, then asks the window behind
    ''' handle to paint into it through its device context. The GDI bitmap handle is deleted right
    ''' away because FromHbitmap has already made its own copy.
    ''' </summary>
    Private Shared Function GetImage(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Image

        Dim hDC As IntPtr = GetDC(IntPtr.Zero)

        Dim hBmp As New IntPtr(CreateCompatibleBitmap(hDC, width, height))
        Dim bmpImage As Bitmap = Bitmap.FromHbitmap(hBmp)
        DeleteObject(hBmp)

        Dim g As Graphics = Graphics.FromImage(bmpImage)

        Dim thDC As IntPtr = g.GetHdc

        Dim result As Integer = SendPrintMessage(handle, &H318, thDC, 22)

        g.ReleaseHdc(thDC)
        g.Dispose()

        ' Releases the screen device context, which pairs with the GetDC call above.
        ReleaseDC(IntPtr.Zero, hDC)

        Return bmpImage
    End Function

    ''' <summary>
    ''' Repeats the steps of GetImage one for one.
    ''' </summary>
    Private Shared Function GetBitmap(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Image

        Dim hDC As IntPtr = GetDC(IntPtr.Zero)

        Dim hBmp As New IntPtr(CreateCompatibleBitmap(hDC, width, height))
        Dim bmpImage As Bitmap = Bitmap.FromHbitmap(hBmp)
        DeleteObject(hBmp)

        Dim g As Graphics = Graphics.FromImage(bmpImage)

        Dim thDC As IntPtr = g.GetHdc

        Dim result As Integer = SendPrintMessage(handle, &H318, thDC, 22)

        g.ReleaseHdc(thDC)
        g.Dispose()

        ReleaseDC(IntPtr.Zero, hDC)

        Return bmpImage
    End Function


End Class
