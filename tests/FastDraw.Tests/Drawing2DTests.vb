''' <summary>
''' Checks the 2D drawing calls pixel by pixel: outlines against filled shapes, a flat pie drawn in
''' 2D and in 3D under the same light, line width, alpha blending, triangle fill, a zero-length
''' line, tilted rectangles and the filled-circle count in Stats. Each check draws on its own fresh
''' Tools and compares against its BackColour, so nothing drawn in one check can reach another.
''' </summary>
Public Class Drawing2DTests
    ''' <summary>
    ''' Each call draws round (100, 100) on a 200 x 200 canvas: an outline leaves the centre alone,
    ''' a filled shape covers it.
    ''' </summary>
    <Fact>
    Sub ShapesDrawTheirOutlineOrTheirInside()
        Dim w As Integer = &HFFFFFF
        Dim centre As New Point(100, 100)
        ' Each case gives a point that must turn white and one that must stay background. Row 131
        ' is one below the line. (100, 50) lies on the triangle's base. (100, 80) and (100, 130)
        ' lie on the rectangle's and circle's edges. Turned by 0.5, the filled rectangle no longer
        ' covers its corner (71, 81). The four-sided shape has a corner at (100, 130), so its
        ' corners sit on the axes, and (125, 125), at 25 + 25 = 50 from the centre along the axes,
        ' lies outside.
        Dim cases As (Draw As Action(Of Tools), Inside As Point, Outside As Point)() = {
            (Sub(c) c.DrawPixel(100, 130, w), New Point(100, 130), centre),
            (Sub(c) c.DrawLine(60, 130, 140, 130, w), New Point(120, 130), New Point(120, 131)),
            (Sub(c) c.DrawTriangle(New Point(50, 50), New Point(150, 50), New Point(100, 150), w), New Point(100, 50), centre),
            (Sub(c) c.DrawRectangle(70, 80, 60, 40, w), New Point(100, 80), centre),
            (Sub(c) c.DrawFilledRectangle(70, 80, 60, 40, w), centre, New Point(100, 125)),
            (Sub(c) c.DrawFilledRectangle(New Vector2(70, 80), 60, 40, w, New Vector3(0, 0, 0.5)), centre, New Point(71, 81)),
            (Sub(c) c.DrawCircle(100, 100, 30, w), New Point(100, 130), centre),
            (Sub(c) c.DrawFilledCircle(100, 100, 30, w), centre, New Point(100, 135)),
            (Sub(c) c.DrawEllipse(100, 100, 40, 20, w), New Point(140, 100), centre),
            (Sub(c) c.DrawFilledEllipse(100, 100, 40, 20, w), centre, New Point(100, 125)),
            (Sub(c) c.DrawPie(New Point(100, 100), 40, 90, w), New Point(100, 120), New Point(110, 90)),
            (Sub(c) c.DrawFilledPie(100, 100, 40, 90, w), New Point(90, 110), New Point(110, 90)),
            (Sub(c) c.DrawShape(100, 100, 4, 30, w), New Point(100, 130), centre),
            (Sub(c) c.DrawFilledShape(100, 100, 4, 30, w), centre, New Point(125, 125))}
        For i = 0 To cases.Length - 1
            Dim c As New Tools(200, 200)
            cases(i).Draw.Invoke(c)
            ' The message carries the case index and the point, since all fourteen cases share
            ' these two asserts.
            Assert.True(At(c, cases(i).Inside.X, cases(i).Inside.Y) = w, "case " & i & " left " & cases(i).Inside.ToString & " empty")
            Assert.True(At(c, cases(i).Outside.X, cases(i).Outside.Y) = c.BackColour, "case " & i & " drew " & cases(i).Outside.ToString)
        Next
    End Sub

    <Fact>
    Sub FlatPieLiesAtDepthZero()
        Dim pictures As New List(Of Integer())
        For Each draw As Action(Of Tools) In {Sub(c) c.DrawFilledPie(New Vector2(100, 150), 40, 300, &HFF00), Sub(c) c.DrawFilledPie(New Vector3(100, 150, 0), 40, 300, &HFF00)}
            ' UseLight is on so both calls go through the lit path. Equal pictures mean the
            ' Vector2 form places the pie at the same depth as a Vector3 with Z 0.
            Dim c As New Tools(200, 200) With {.UseLight = True}
            c.MakeMaterial(Vector3.One, Vector3.One, Vector3.Zero, 1)
            c.MakeLight(0, True, New Vector3(100, 100, -300), New Vector3(0, 0.2, 0), New Vector3(0, 0.2, 0), Vector3.Zero, 1, 0, 0.00001)
            draw(c)
            Dim picture(c.GetArraySize - 1) As Integer
            c.GetImageData(picture)
            pictures.Add(picture)
        Next
        ' The whole pixel arrays are compared, so any difference in shading or depth fails.
        Assert.Equal(pictures(1), pictures(0))
    End Sub

    <Fact>
    Sub WideLinesFillTheirWidth()
        ' A line five wide about y 100 should cover four to six rows near 98 to 102, with one
        ' pixel of rounding allowed at each edge.
        Dim c As New Tools(200, 200) With {.LineWidth = 5}
        c.DrawLine(New Vector2(20, 100), New Vector2(180, 100), &HFFFFFF)
        Dim rows = Drawn(c).Where(Function(p) p.X = 100).Select(Function(p) p.Y).ToList
        Assert.InRange(rows.Count, 4, 6)
        Assert.InRange(rows.Min, 97, 99)
        Assert.InRange(rows.Max, 101, 103)
    End Sub

    <Fact>
    Sub AlphaBlendsOverWhatIsThere()
        Dim c As New Tools(20, 20)
        c.DrawPixel(5, 5, c.RGB(255, 0, 0))
        c.UseAlpha = True : c.Alpha = 128
        ' DrawPixel counts y from the bottom, while GetARGB is read at ImageHeight - 5, so both
        ' name the same pixel.
        c.DrawPixel(5, 5, c.RGB(0, 0, 255))
        ' Blue + (red - blue) * 128 >> 8 per channel, and the top byte takes Alpha.
        Assert.Equal({128, 127, 0, 127, 0}, c.GetARGB(5, c.ImageHeight - 5).Select(Function(b) CInt(b)))
    End Sub

    <Fact>
    Sub FilledTriangleColoursInsideOnly()
        Dim c As New Tools(200, 200)
        Dim red As Integer = c.RGB(255, 0, 0)
        ' At y 140 the left edge, from (50, 50) to (100, 150), is at x 95, so (60, 140) lies
        ' outside, as does (20, 20) below the base. (100, 80) lies inside.
        c.DrawFilledTriangle(New Vector2(50, 50), New Vector2(150, 50), New Vector2(100, 150), red)
        Assert.Equal(red, At(c, 100, 80))
        Assert.Equal(c.BackColour, At(c, 20, 20))
        Assert.Equal(c.BackColour, At(c, 60, 140))
    End Sub

    <Fact>
    Sub ZeroLengthLineDrawsItsPoint()
        Dim c As New Tools(200, 200)
        ' Both ends are the same point, so exactly one pixel, (50, 60), must be drawn: none
        ' skipped and none extra.
        c.DrawLine(New Vector3(50, 60, 0), New Vector3(50, 60, 0), c.RGB(255, 255, 255))
        Assert.Equal({New Point(50, 60)}, Drawn(c))
    End Sub

    <Fact>
    Sub TiltedOutlineTurnsLikeTheFilledRectangle()
        ' Both rectangles turn by 0.5 about the same point, once at the origin and once at (150,
        ' 150). Their drawn pixels must centre within 3 pixels of each other.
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
        ' Stats is cleared first. Four calls through four overloads must add exactly 4 to
        ' Stats(5), so an overload that passes on to another must not count a second time.
        c.ClearStats()
        c.DrawFilledCircle(100, 100, 20, white)
        c.DrawFilledCircle(New Point(100, 100), 20, white)
        c.DrawFilledCircle(New PointF(100, 100), 20, white)
        c.DrawFilledCircle(New Vector2(100, 100), 20, white)
        Assert.Equal(4, c.Stats(5))
    End Sub
End Class
