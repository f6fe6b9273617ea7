Public Class QueryTests
    <Fact>
    Sub PixelAndDepthQueriesReadTheStoredRows()
        Dim c As New Tools(20, 10) With {.Alpha = 128}
        ' Channels are clamped, and the current Alpha goes on top.
        Dim colour = c.RGB(300, 20, -5)
        Assert.Equal(&H80FF1400, colour)
        c.DrawPixel(3, 4, colour)
        ' Drawn at y 4, stored on row 10 - 4.
        Assert.Equal({colour, colour, colour, colour}, {c.GetColour(3, 6), c.GetColour(3 + 6 * 20), c.GetColour(New Vector2(3, 6)), c.GetColour(New Vector3(3, 6, 9))})
        Dim argb As Byte() = {&H80, &HFF, &H14, 0, 0}
        Assert.Equal(argb, c.GetARGB(3, 6))
        Assert.Equal(argb, c.GetARGB(New Vector2(3, 6)))
        Assert.Equal(argb, c.GetARGB(colour))
        Assert.Equal({255, 20, 0, 128}, {c.GetRed(3, 6), c.GetGreen(3, 6), c.GetBlue(3, 6), c.GetAlpha(3, 6)}.Select(Function(b) CInt(b)))
        Dim at As New Vector2(3, 6)
        Assert.Equal({255, 20, 0, 128}, {c.GetRed(at), c.GetGreen(at), c.GetBlue(at), c.GetAlpha(at)}.Select(Function(b) CInt(b)))
        ' An index outside the canvas reads pixel 0 and is set to 0.
        Dim outside As Integer = 999
        Assert.Equal(c.GetColour(0), c.GetColour(outside))
        Assert.Equal(0, outside)
        c.SetZbuffer(3, 6, 42.6!)
        c.SetZbuffer(New Vector2(4, 6), 7)
        c.SetZbuffer(New Vector3(5, 6, 8))
        Assert.Equal({43.0, 7, 8}, {c.GetZbuffer(3, 6), c.GetZbuffer(New Vector2(4, 6)), c.GetZbuffer(5, 6)})
    End Sub
End Class
