Public Class Drawing2DTests
    <Fact>
    Sub FilledTriangleColoursInsideOnly()
        Dim c As New Tools(200, 200)
        Dim red As Integer = c.RGB(255, 0, 0)
        c.DrawFilledTriangle(New Vector2(50, 50), New Vector2(150, 50), New Vector2(100, 150), red)
        Assert.Equal(red, At(c, 100, 80))
        Assert.Equal(c.BackColour, At(c, 20, 20))
        Assert.Equal(c.BackColour, At(c, 60, 140))
    End Sub

    <Fact>
    Sub ZeroLengthLineDrawsItsPoint()
        Dim c As New Tools(200, 200)
        c.DrawLine(New Vector3(50, 60, 0), New Vector3(50, 60, 0), c.RGB(255, 255, 255))
        Assert.Equal({New Point(50, 60)}, Drawn(c))
    End Sub

    <Fact>
    Sub TiltedOutlineTurnsLikeTheFilledRectangle()
        Dim tilt As New Vector3(0, 0, 0.5)
        For Each rp In {Vector3.Zero, New Vector3(150, 150, 0)}
            Dim filled As New Tools(200, 200), outline As New Tools(200, 200)
            filled.DrawFilledRectangle(New Vector2(20, 20), 40, 20, filled.RGB(255, 255, 255), tilt, rp)
            outline.DrawRectangle(New Vector2(20, 20), 40, 20, outline.RGB(255, 255, 255), tilt, rp)
            Assert.True(Vector2.Distance(Centre(Drawn(filled)), Centre(Drawn(outline))) < 3, "Rp " & rp.ToString)
        Next
    End Sub

    <Fact>
    Sub EachFilledCircleCountsOnce()
        Dim c As New Tools(200, 200)
        Dim white As Integer = c.RGB(255, 255, 255)
        c.ClearStats()
        c.DrawFilledCircle(100, 100, 20, white)
        c.DrawFilledCircle(New Point(100, 100), 20, white)
        c.DrawFilledCircle(New PointF(100, 100), 20, white)
        c.DrawFilledCircle(New Vector2(100, 100), 20, white)
        Assert.Equal(4, c.Stats(5))
    End Sub
End Class
