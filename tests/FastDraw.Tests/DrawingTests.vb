Public Class DrawingTests
    ''' <summary>Reads a pixel in drawing coordinates: DrawPixel puts y on row ImageHeight - y.</summary>
    Friend Shared Function At(c As Tools, x As Integer, y As Integer) As Integer
        Return c.GetColour(x, c.ImageHeight - y)
    End Function

    <Fact>
    Sub FilledTriangleColoursInsideOnly()
        Dim c As New Tools(200, 200)
        Dim red As Integer = c.RGB(255, 0, 0)
        c.DrawFilledTriangle(New Vector2(50, 50), New Vector2(150, 50), New Vector2(100, 150), red)
        Assert.Equal(red, At(c, 100, 80))
        Assert.Equal(c.BackColour, At(c, 20, 20))
        Assert.Equal(c.BackColour, At(c, 60, 140))
    End Sub
End Class
