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
End Class
