''' <summary>
''' Checks the canvas buffer: every constructor form gives a 30 x 20 picture that Makebmp returns,
''' FadeImage blends white toward the background, and ClearImage and both FadeImage forms reach the
''' last pixel and reset the depth buffer.
''' </summary>
Public Class CanvasTests
    <Fact>
    Sub EachConstructorGivesACanvasThatMakebmpHandsOut()
        Dim canvases = {New Tools(30, 20), New Tools(New Size(30, 20)), New Tools(New Rectangle(0, 0, 30, 20)), New Tools(30, 20, False)}
        For Each c In canvases
            Dim red As Integer = c.RGB(255, 0, 0)
            c.DrawPixel(5, 5, red)
            Dim bmp As Bitmap = Nothing
            c.Makebmp(bmp)
            Assert.Equal(New Size(30, 20), bmp.Size)
            ' y counts up from the bottom, so the pixel drawn at y 5 is read from bitmap row 20 -
            ' 5 = 15. It comes back opaque red.
            Assert.Equal(Color.FromArgb(255, 255, 0, 0).ToArgb, bmp.GetPixel(5, 20 - 5).ToArgb)
            Assert.Equal(Color.Black.ToArgb, bmp.GetPixel(6, 6).ToArgb)
            Dim data(c.GetArraySize - 1) As Integer
            c.GetImageData(data)
            ' The image array is in bitmap row order: x + row * width = 5 + 15 * 30 = 455.
            Assert.Equal(red, data(5 + 15 * 30))
        Next
        Dim argb As Bitmap = Nothing
        canvases(3).Makebmp(argb)
        Assert.Equal(Imaging.PixelFormat.Format32bppArgb, argb.PixelFormat)
        ' Sides below 4 are raised to 4.
        Assert.Equal(16, New Tools(1, 2).GetArraySize)
    End Sub

    <Fact>
    Sub FadeImageBlendsEveryPixelTowardTheBackground()
        Dim c As New Tools(50, 40)
        Dim white(c.GetArraySize - 1) As Integer
        For i = 0 To white.Length - 1 : white(i) = &HFFFFFF : Next
        c.SetImageData(white)
        c.FadeImage(200)
        ' 0 + ((255 - 0) * 200) >> 8 = 199 in each channel, the top byte takes the fade.
        Assert.Equal(&HC8C7C7C7, c.GetColour(0))
        Assert.Equal(199, c.GetRed(10, 10))
        Assert.Equal(199, c.GetBlue(10, 10))
    End Sub

    <Fact>
    Sub ClearAndFadeReachTheLastPixel()
        Dim c As New Tools(20, 10)
        Dim last As Integer = c.GetArraySize - 1
        For Each change As Action In {Sub() c.ClearImage(), Sub() c.FadeImage(100), Sub() c.FadeImage()}
            Dim white(last) As Integer
            For i = 0 To last : white(i) = &HFFFFFF : Next
            c.SetImageData(white)
            ' The depth is set at both the first and the last pixel, so a loop that stops one
            ' pixel short leaves 5 at (19, 9) and fails.
            c.SetZbuffer(0, 0, 5) : c.SetZbuffer(19, 9, 5)
            change()
            ' The last pixel must match the first and no longer be white, for all three calls.
            Assert.Equal(c.GetColour(0), c.GetColour(last))
            Assert.NotEqual(&HFFFFFF, c.GetColour(last))
            ' After each call, every depth entry is expected back at 268435455.
            Assert.Equal(268435455, c.GetZbuffer(19, 9))
        Next
    End Sub
End Class
