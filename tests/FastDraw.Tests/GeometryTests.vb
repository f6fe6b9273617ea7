''' <summary>
''' Checks the solid and path generators: point counts, radii, index ranges and triangle counts for
''' the box, sphere, tube, torus, cone and 2D shape, then tubes built along a path, a curve, a
''' Bezier and a spline. It also checks the mesh's exact triangle order, the filled-shape fan, and
''' that the Vertex and Vector3 overloads agree. AllIndexesIn checks that each index array has one
''' entry per triangle and stays below the point count. RingCentres rebuilds each ring's middle, so
''' tubes and tori can be tested against the points they go round.
''' </summary>
Public Class GeometryTests
    Private Shared Sub AllIndexesIn(count As Integer, triangles As Integer, ParamArray indexes As Integer()())
        For Each p In indexes
            Assert.Equal(triangles, p.Length)
            ' An index equal to count or above would point past the last vertex, so the range
            ' stops at count - 1.
            Assert.All(p, Sub(i) Assert.InRange(i, 0, count - 1))
        Next
    End Sub

    ''' <summary>The mean of the first Sides points of each ring of Sides + 1; the last repeats the first.</summary>
    Private Shared Function RingCentres(v As Vector3(), sides As Integer) As Vector3()
        ' For eight sides a ring is 9 points and Take(8) drops the repeat. Integer division
        ' ignores any points after the last full ring, and a throwaway 4 x 4 Tools supplies
        ' GetApproxCenter.
        Return Enumerable.Range(0, v.Length \ (sides + 1)).Select(Function(r) New Tools(4, 4).GetApproxCenter(v.Skip(r * (sides + 1)).Take(sides).ToArray)).ToArray
    End Function

    <Fact>
    Sub SolidsHaveTheirShape()
        Dim c As New Tools(10, 10)
        Dim v(7) As Vector3, p1(11), p2(11), p3(11) As Integer
        ' A 10 x 20 x 30 box centred on the origin puts every corner at ±5, ±10, ±15. That gives 8
        ' distinct corners and 12 triangles, two per face.
        c.GetBox(10, 20, 30, v, p1, p2, p3)
        Assert.All(v, Sub(x) Assert.Equal(New Vector3(5, 10, 15), Vector3.Abs(x)))
        Assert.Equal(8, v.Distinct.Count)
        AllIndexesIn(8, 12, p1, p2, p3)

        ' Eight by six gives (8 + 1) * (6 + 1) = 63 points, each 50 from the origin, and 8 * 6 * 2
        ' = 96 triangles.
        c.GetSphere(8, 6, 50, v, p1, p2, p3)
        Assert.Equal(9 * 7, v.Length)
        Assert.All(v, Sub(x) Assert.Equal(50, x.Length, 3))
        AllIndexesIn(v.Length, 8 * 6 * 2, p1, p2, p3)

        ' Six sides by three segments gives 7 * 4 = 28 points, each at radius 10 about the Z axis,
        ' and 6 * 3 * 2 = 36 triangles.
        c.GetTube(6, 3, 90, 10, v, p1, p2, p3)
        Assert.Equal(7 * 4, v.Length)
        Assert.All(v, Sub(x) Assert.Equal(10, New Vector2(x.X, x.Y).Length, 3))
        ' Rings step Length \ Segments + 1 along Z.
        Assert.Equal({0.0!, 31, 62, 93}, v.Select(Function(x) x.Z).Distinct)
        AllIndexesIn(v.Length, 6 * 3 * 2, p1, p2, p3)

        ' The rings of a torus have the given radius, round points on a circle about its middle.
        c.GetTorus(8, 6, 60, 10, v, p1, p2, p3)
        Assert.Equal(9 * 7, v.Length)
        AllIndexesIn(v.Length, 8 * 6 * 2, p1, p2, p3)
        ' Ring centres must lie at one distance, within 1, from their common middle, and each
        ' ring's points must lie 10 from its centre, to two places.
        Dim rings = RingCentres(v, 8).Take(6).ToArray
        Dim middle = c.GetApproxCenter(rings)
        For r = 0 To 5
            Assert.All(v.Skip(r * 9).Take(9), Sub(x) Assert.Equal(10, Vector3.Distance(x, rings(r)), 2))
            Assert.Equal(Vector3.Distance(rings(0), middle), Vector3.Distance(rings(r), middle), 1)
        Next

        ' The base centre comes first, then the rim (its first point again at the end), then the apex.
        Dim cone(10) As Vector3
        ' Eight sides fill 11 slots: the base centre, 9 rim points and the apex, so cone(10) is
        ' the apex, 30 above the base along Y.
        c.GetCone(8, 10, 30, cone, p1, p2, p3)
        Assert.Equal(New Vector3(0, 30, 0), cone(10) - cone(0))
        ' Centred on its place across the base.
        Assert.Equal(0, cone.Min(Function(x) x.X) + cone.Max(Function(x) x.X), 3)
        Assert.Equal(0, cone.Min(Function(x) x.Z) + cone.Max(Function(x) x.Z), 3)
        Assert.All(cone.Skip(1).Take(9), Sub(x) Assert.Equal(10, Vector3.Distance(x, cone(0)), 3))
        ' The cone's triangle count is taken from p1 itself, so only the range of its indexes is
        ' checked.
        AllIndexesIn(11, p1.Length, p1, p2, p3)

        Dim shape() As Vector2
        ' Four sides give five points, the first repeated at the end, all at radius 10.
        c.GetShape(4, 10, shape)
        Assert.Equal(5, shape.Length)
        Assert.All(shape, Sub(x) Assert.Equal(10, x.Length, 3))
    End Sub

    <Fact>
    Sub CurvedTubesHaveARingRoundEachCurvePoint()
        Dim c As New Tools(10, 10)
        Dim path = {New Vector3(0, 0, 0), New Vector3(40, 40, 0), New Vector3(80, 0, 0), New Vector3(120, 40, 0)}
        Dim curve(8) As Vector3, bezier(8) As Vector3
        ' The curve uses path(1) as its control and path(3) as its end. GetCurvedTube takes start,
        ' end and control in that order, so its arguments are reordered to build the same curve.
        c.GetCurve(8, path(0), path(1), path(3), curve)
        c.GetBezier(8, path(0), path(1), path(2), path(3), bezier)
        Dim spline = c.GetSpline(path.ToArray, 4)
        Dim v() As Vector3, p1(), p2(), p3() As Integer
        Dim tubes As New List(Of (Centres As Vector3(), Points As Vector3()))
        c.GetPathTube(path, 6, 5, v, p1, p2, p3) : tubes.Add((path, v.ToArray))
        c.GetCurvedTube(path(0), path(3), path(1), 6, 8, 5, v, p1, p2, p3) : tubes.Add((curve, v.ToArray))
        c.GetBezierTube(path(0), path(3), path(1), path(2), 6, 8, 5, v, p1, p2, p3) : tubes.Add((bezier, v.ToArray))
        ' Spline: four samples per span. Every tube has six sides and radius 5.
        c.GetSplineTube(path, 6, 4, 5, v, p1, p2, p3) : tubes.Add((spline, v.ToArray))
        For Each t In tubes
            ' Each ring lies in a plane of its own depth, a few units past its point's, so X and Y
            ' follow the curve exactly and Z nearly.
            Dim rings = RingCentres(t.Points, 6)
            ' There must be exactly one ring per curve point, in the same order.
            Assert.Equal(t.Centres.Length, rings.Length)
            For k = 0 To rings.Length - 1
                Assert.True(Vector2.Distance(New Vector2(t.Centres(k).X, t.Centres(k).Y), New Vector2(rings(k).X, rings(k).Y)) < 0.01)
                Assert.InRange(rings(k).Z - t.Centres(k).Z, 0, 20)
            Next
        Next
    End Sub

    <Fact>
    Sub MeshHasTwoTrianglesPerCellAndNoEmptyOnes()
        Dim c As New Tools(10, 10)
        Dim pts() As Vector3, p1(), p2(), p3() As Integer
        ' Two by one cells gives 3 x 2 = 6 points and four triangles: (0, 3, 1), (3, 4, 1), (1, 4,
        ' 2) and (4, 5, 2), two per cell.
        c.GetMesh(2, 1, 10, 10, pts, p1, p2, p3)
        Assert.Equal(6, pts.Length)
        Assert.Equal({0, 3, 1, 4}, p1)
        Assert.Equal({3, 4, 4, 5}, p2)
        Assert.Equal({1, 1, 2, 2}, p3)
    End Sub

    <Fact>
    Sub FilledShapeIsAFanOfSidesTrianglesAboutTheOrigin()
        Dim c As New Tools(10, 10)
        Dim v3() As Vector3, vx() As Tools.Vertex, p1(), p2(), p3() As Integer
        c.GetFilledShape(6, 10, v3, p1, p2, p3)
        c.GetFilledShape(6, 10, vx, p1, p2, p3)
        ' The Vertex and Vector3 overloads must give the same points in the same order.
        Assert.Equal(vx.Select(Function(v) v.VLocation), v3)
        Assert.Equal(6, p1.Length)
        For t = 0 To 5
            Dim corners = {v3(p1(t)), v3(p2(t)), v3(p3(t))}
            Assert.Equal(3, {p1(t), p2(t), p3(t)}.Distinct.Count)
            ' Three distinct indexes rule out a flat triangle. Each fan triangle has exactly one
            ' corner at the origin and two on the rim at radius 10.
            Assert.Single(corners, Function(v) v = Vector3.Zero)
            Assert.Equal(2, corners.Count(Function(v) Math.Abs(v.Length - 10) < 0.01))
        Next
        ' Together the rim points go once round the circle.
        Assert.Equal(6, v3.Where(Function(v) v <> Vector3.Zero).Select(Function(v) Math.Round(Math.Atan2(v.Y, v.X), 2)).Distinct.Count)
    End Sub

    <Fact>
    Sub TubeOfVectorsTakesItsTilt()
        Dim c As New Tools(10, 10)
        Dim tilt As New Vector3(0.3, 0.4, 0)
        Dim v3() As Vector3, vx() As Tools.Vertex, p1(), p2(), p3() As Integer
        ' The tilt goes to both overloads, the Vertex one with the Single radius 10.0!, and they
        ' must agree.
        c.GetTube(6, 3, 90, 10, v3, p1, p2, p3, tilt)
        c.GetTube(6, 3, 90, 10.0!, vx, p1, p2, p3, tilt)
        Assert.Equal(vx.Select(Function(v) v.VLocation), v3)
        ' The same tube without the tilt must differ, so the tilt really changes the points.
        c.GetTube(6, 3, 90, 10, vx, p1, p2, p3)
        Assert.NotEqual(vx.Select(Function(v) v.VLocation), v3)
    End Sub
End Class
