''' <summary>
''' Checks the curve helpers. GetCurve and GetBezier sample evenly from start to end and hit the
''' midpoints that the quadratic and cubic formulas give, and DrawCurve and DrawBezier light those
''' same points. Every GetSpline and DrawSpline overload is fed four control points on a horizontal
''' line and must keep its output on that line. The overloads take Vector2, Point or PointF arrays,
''' or separate Integer or Single coordinate arrays with or without Z, so the same control points
''' are built once in each form and the results are checked by one loop.
''' </summary>
Public Class CurveTests
    <Fact>
    Sub CurveAndBezierRunFromStartToEndThroughTheirControlPoints()
        Dim c As New Tools(200, 200)
        Dim curve(4) As Vector2, bezier(4) As Vector3
        ' Four steps fill five slots at t = 0, 0.25, 0.5, 0.75 and 1, so index 2 is the midpoint.
        ' For the quadratic it is (20 + 200 + 180) / 4 = 100 in X and (20 + 360 + 20) / 4 = 100 in
        ' Y.
        c.GetCurve(4, New Vector2(20, 20), New Vector2(100, 180), New Vector2(180, 20), curve)
        c.GetBezier(4, New Vector3(20, 20, 0), New Vector3(20, 180, 0), New Vector3(180, 180, 0), New Vector3(180, 20, 8), bezier)
        ' Quadratic at t = 0.5: (S + 2C + E) / 4. Cubic: (S + 3C1 + 3C2 + E) / 8.
        Assert.Equal({New Vector2(20, 20), New Vector2(100, 100), New Vector2(180, 20)}, {curve(0), curve(2), curve(4)})
        ' Cubic midpoint: X (20 + 60 + 540 + 180) / 8 = 100, Y (20 + 540 + 540 + 20) / 8 = 140, Z
        ' (0 + 0 + 0 + 8) / 8 = 1.
        Assert.Equal({New Vector3(20, 20, 0), New Vector3(100, 140, 1), New Vector3(180, 20, 8)}, {bezier(0), bezier(2), bezier(4)})
        Dim drawnCurve As New Tools(200, 200), drawnBezier As New Tools(200, 200)
        ' The drawn forms use eight steps, so t = 0.5 is still a sample and its pixel must be lit.
        drawnCurve.DrawCurve(8, 20, 20, 100, 180, 180, 20, &HFFFFFF)
        drawnBezier.DrawBezier(8, 20, 20, 20, 180, 180, 180, 180, 20, &HFFFFFF)
        For Each p In {New Point(20, 20), New Point(100, 100), New Point(180, 20)}
            Assert.Contains(p, Drawn(drawnCurve))
        Next
        For Each p In {New Point(20, 20), New Point(100, 140), New Point(180, 20)}
            Assert.Contains(p, Drawn(drawnBezier))
        Next
    End Sub

    ''' <summary>Four control points on a line: the curve through them stays on it.</summary>
    Private Shared ReadOnly Xs As Integer() = {20, 73, 126, 180}

    <Fact>
    Sub GetSplineStaysOnTheControlLine()
        ' Integer forms place the line at Y 10 and Single forms at 10.5. Integer results are
        ' shifted by 0.5 before comparing, so one check at 10.5 holds for all seven overloads.
        Dim ys = Xs.Select(Function(x) 10).ToArray, zs = Xs.Select(Function(x) 1).ToArray
        Dim xf = Xs.Select(Function(x) CSng(x)).ToArray, yf = Xs.Select(Function(x) 10.5!).ToArray, zf = Xs.Select(Function(x) 1.0!).ToArray
        Dim v2 = Xs.Select(Function(x) New Vector2(x, 10.5)).ToArray
        Dim pts = Xs.Select(Function(x) New Point(x, 10)).ToArray
        Dim ptf = Xs.Select(Function(x) New PointF(x, 10.5)).ToArray
        Dim results As New List(Of Vector2())
        results.Add(New Tools(10, 10).GetSpline(v2, 4))
        results.Add(New Tools(10, 10).GetSpline(pts, 4).Select(Function(p) New Vector2(p.X, p.Y + 0.5!)).ToArray)
        results.Add(New Tools(10, 10).GetSpline(ptf, 4).Select(Function(p) New Vector2(p.X, p.Y)).ToArray)
        results.Add(New Tools(10, 10).GetSpline(Xs, ys, 4).Select(Function(p) New Vector2(p.X, p.Y + 0.5!)).ToArray)
        results.Add(New Tools(10, 10).GetSpline(xf, yf, 4).Select(Function(p) New Vector2(p.X, p.Y)).ToArray)
        results.Add(New Tools(10, 10).GetSpline(Xs, ys, zs, 4).Select(Function(p) New Vector2(p.X, p.Y + 0.5!)).ToArray)
        results.Add(New Tools(10, 10).GetSpline(xf, yf, zf, 4).Select(Function(p) New Vector2(p.X, p.Y)).ToArray)
        For Each r In results
            ' Three spans of four samples each, from the first control point on.
            Assert.Equal(12, r.Length)
            ' The first sample must be the first control point, X 20 to three places.
            Assert.Equal(20, r(0).X, 3)
            Assert.All(r, Sub(p) Assert.Equal(10.5, p.Y, 3))
        Next
    End Sub

    <Fact>
    Sub DrawSplineDrawsEverySpanOnTheControlLine()
        ' Here the control line is Y 100, and the Z arrays of 1 must not move the drawing off it.
        Dim ys = Xs.Select(Function(x) 100).ToArray, zs = Xs.Select(Function(x) 1).ToArray
        Dim xf = Xs.Select(Function(x) CSng(x)).ToArray, yf = Xs.Select(Function(x) 100.0!).ToArray, zf = Xs.Select(Function(x) 1.0!).ToArray
        Dim draws As New List(Of Action(Of Tools)) From {
            Sub(c) c.DrawSpline(Xs.Select(Function(x) New Vector2(x, 100)).ToArray, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(Xs.Select(Function(x) New PointF(x, 100)).ToArray, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(Xs.Select(Function(x) New Point(x, 100)).ToArray, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(Xs, ys, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(xf, yf, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(Xs, ys, zs, 10, &HFFFFFF),
            Sub(c) c.DrawSpline(xf, yf, zf, 10, &HFFFFFF)}
        ' Each overload draws on a fresh canvas, so one overload's pixels cannot satisfy another's
        ' check.
        For Each draw In draws
            Dim c As New Tools(200, 200)
            draw(c)
            Dim pts = Drawn(c)
            ' Allowing 99 to 101 lets each drawn pixel round one row either way, but no further
            ' off the line.
            Assert.All(pts, Sub(p) Assert.InRange(p.Y, 99, 101))
            ' The last span ends one step short of x = 180.
            Assert.Contains(pts, Function(p) p.X = 20)
            Assert.Contains(pts, Function(p) p.X = 170)
        Next
    End Sub
End Class
