''' <summary>
''' Checks the drawing counters. One line and one filled triangle count once each in slots 2 and 3,
''' and slot 1 counts pixels. A second canvas reads the same values, and ClearStats on it zeroes
''' them.
''' </summary>
Public Class StatsTests
    <Fact>
    Sub StatsCountWhatIsDrawnOnEveryCanvasUntilCleared()
        Dim c As New Tools(100, 100), other As New Tools(10, 10)
        c.ClearStats()
        c.DrawLine(10, 10, 50, 10, &HFFFFFF)
        c.DrawFilledTriangle({New Vector3(10, 10, 0), New Vector3(60, 10, 0), New Vector3(30, 60, 0)}, &HFFFFFF)
        Assert.Equal({1, 1}, {c.Stats(2), c.Stats(3)})
        ' The counters are shared, and a slot outside 1 to 16 reads slot 1, the pixels.
        Assert.Equal(c.Stats(1), other.Stats(99))
        ' The 41-pixel line alone exceeds 40.
        Assert.True(c.Stats(1) > 40)
        Assert.Equal(" Lines 1", c.Statstext(2))
        Dim lines = c.Statstext().Split({vbCrLf}, StringSplitOptions.None)
        Assert.Equal(17, lines.Length)
        Assert.Equal(" Spheres 0", lines(15))
        Assert.Equal(c.Statstext(), c.Statstext(-1))
        other.ClearStats()
        Assert.Equal(0, c.Stats(1))
        Assert.Equal(0, c.Stats(2))
    End Sub
End Class
