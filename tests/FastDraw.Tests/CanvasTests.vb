Public Class CanvasTests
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
            c.SetZbuffer(0, 0, 5) : c.SetZbuffer(19, 9, 5)
            change()
            Assert.Equal(c.GetColour(0), c.GetColour(last))
            Assert.NotEqual(&HFFFFFF, c.GetColour(last))
            Assert.Equal(268435455, c.GetZbuffer(19, 9))
        Next
    End Sub
End Class
