''' <summary>
''' Checks the Misc helpers against small inputs whose answers can be worked by hand: normals, dot
''' and cross products, angle conversion, range mapping, lerp and slerp, line angles and colour
''' unpacking. The rotation and scaling helpers change the points or arrays passed to them. For
''' those, each test reads the same variables back after the call and compares them within a small
''' tolerance.
''' </summary>
Public Class MiscTests
    <Fact>
    Sub VectorAngleAndColourHelpers()
        Dim m As New Misc
        Dim tri = {Vector3.Zero, Vector3.UnitX, Vector3.UnitY}
        Dim verts = tri.Select(Function(v) New Tools.Vertex With {.VLocation = v}).ToArray
        ' The corners run anticlockwise in the xy plane, so all three overloads give +Z.
        Assert.Equal({Vector3.UnitZ, Vector3.UnitZ, Vector3.UnitZ}, {m.MakeNormal(tri(0), tri(1), tri(2)), m.MakeNormal(tri), m.MakeNormal(verts)})
        ' A triangle with no area has no normal, rather than NaN.
        Assert.Equal(Vector3.Zero, m.MakeNormal(Vector3.Zero, Vector3.UnitX, 2 * Vector3.UnitX))
        Assert.Equal(-Vector3.UnitZ, m.FlipNormal(Vector3.UnitZ))
        ' 1 times 3 plus 2 times 4 is 11.
        Assert.Equal({11.0!, 11, 11}, {m.DotProduct(1, 2, 3, 4), m.DotProduct(1.0!, 2, 3, 4), m.DotProduct(New Point(1, 2), New Point(3, 4))})
        ' X cross Y is Z.
        Assert.Equal(Vector3.UnitZ, m.Crossproduct(1, 0, 0, 0, 1, 0))
        Assert.Equal(Math.PI, m.ConvDeg2Rad(180.0R), 6)
        Assert.Equal(180, m.ConvRad2Deg(CSng(Math.PI)), 3)
        ' 5 is halfway through 0 to 10, and halfway through 0 to 100 is 50.
        Assert.Equal(50.0, m.Shift2Range(0.0, 10, 0, 100, 5))
        ' 15 is halfway between 10 and 20.
        Assert.Equal(0.5!, m.Normalise(10.0!, 20, 15))
        Assert.Equal(15.0!, m.Lerp(10.0!, 20.0!, 0.5!))
        ' Integer Lerp rounds halves to even.
        Assert.Equal(2, m.Lerp(0, 5, 0.5!))
        Assert.Equal(New Vector3(1, 2, 3), m.Slerp(New Vector3(1, 2, 3), New Vector3(4, 5, 6), 0))
        Assert.Equal(New Vector3(4, 5, 6), m.Slerp(New Vector3(1, 2, 3), New Vector3(4, 5, 6), 1))
        ' Points either side of the origin meet halfway, not back at the start.
        Assert.Equal({0.0!, 0.0!}, {m.Slerp(-5.0!, 5.0!, 0.5!), m.Slerp(New Vector3(-5, 1, 0), New Vector3(5, -1, 0), 0.5!).Length})
        ' Clockwise from +Y: +X is a quarter turn, -Y half, +Y a whole one.
        Assert.Equal({1.5708, 3.14159, 6.28319}, {New Vector2(1, 0), New Vector2(0, -1), New Vector2(0, 1)}.Select(Function(e) Math.Round(m.LineAngle_XY(Vector2.Zero, e), 5)))
        ' LineAngles gives the same angle in the xy, yz and xz planes.
        Assert.True(Vector3.Distance(New Vector3(CSng(Math.PI / 2), CSng(2 * Math.PI), CSng(Math.PI / 4)), m.LineAngles(Vector3.Zero, New Vector3(1, 0, 1))) < 0.0001)
        ' The bytes come out as alpha, red, green, blue, then a trailing zero.
        Assert.Equal(New Byte() {&H80, &H10, &H20, &H30, 0}, m.ConvInt2Argb(&H80102030))
        Assert.Equal(New Byte() {&H80, &H10, &H20, &H30}, {m.AlphaFromInt(&H80102030), m.RedFromInt(&H80102030), m.GreenFromInt(&H80102030), m.BlueFromInt(&H80102030)})
    End Sub

    <Fact>
    Sub RotationsTurnAboutTheirCentre()
        Dim m As New Misc
        ' Only the third component is set: a quarter turn about Z.
        Dim quarter As New Vector3(0, 0, CSng(Math.PI / 2))
        Dim v3 As New Vector3(2, 1, 0), v2 As New Vector2(2, 1), pt As New Point(2, 1), ptf As New PointF(2, 1)
        ' The offset (1, 0) from the centre (1, 1), turned a quarter anticlockwise, becomes (0,
        ' 1), so the point lands on (1, 2).
        m.RotatePointYPR(v3, New Vector3(1, 1, 0), quarter)
        m.RotatePointYPR(v2, New Vector2(1, 1), quarter)
        m.RotatePointYPR(pt, New Point(1, 1), quarter)
        m.RotatePointYPR(ptf, New PointF(1, 1), quarter)
        Assert.True(Vector3.Distance(New Vector3(1, 2, 0), v3) < 0.0001)
        Assert.True(Vector2.Distance(New Vector2(1, 2), v2) < 0.0001)
        Assert.Equal(New Point(1, 2), pt)
        Assert.True(Math.Abs(ptf.X - 1) + Math.Abs(ptf.Y - 2) < 0.0001)
        Dim axis As New Vector3(1, 0, 0)
        ' Turning X a quarter about the Z axis through the origin gives Y.
        m.RotatePointAxis(axis, Vector3.Zero, Vector3.UnitZ, CSng(Math.PI / 2))
        Assert.True(Vector3.Distance(Vector3.UnitY, axis) < 0.0001)
        ' A half turn about the middle swaps the ends; the centre stays where it was.
        Dim line = {New Vector3(0, 0, 0), New Vector3(4, 2, 0)}
        ' Twice a quarter is a half turn about the midpoint (2, 1), which sends (0, 0) to (4, 2).
        m.RotateAroundCenter(line, 2 * quarter)
        Assert.True(Vector3.Distance(New Vector3(4, 2, 0), line(0)) < 0.0001)
        Assert.True(Vector3.Distance(New Vector3(2, 1, 0), New Tools(4, 4).GetApproxCenter(line)) < 0.0001)
        Dim tri = {Vector3.UnitX, Vector3.UnitY, -Vector3.UnitX}
        m.RotateTriangle(tri, Vector3.Zero, quarter)
        ' Two quarter turns in a row make a half turn, so +X goes to -X and -X to +X.
        m.RotatePoints(tri, Vector3.Zero, quarter)
        Assert.True(Vector3.Distance(-Vector3.UnitX, tri(0)) < 0.0001)
        Assert.True(Vector3.Distance(Vector3.UnitX, tri(2)) < 0.0001)
    End Sub

    <Fact>
    Sub ScalePointsScalesAboutTheCentroid()
        Dim m As New Misc
        Dim v3 = {New Vector3(0, 0, 0), New Vector3(2, 0, 4)}
        m.ScalePoints(v3, 1)
        Assert.Equal({New Vector3(0, 0, 0), New Vector3(2, 0, 4)}, v3)
        m.ScalePoints(v3, 2)
        ' The centroid is (1, 0, 2), the offsets (-1, 0, -2) and (1, 0, 2) double, and the points
        ' land on (-1, 0, -2) and (3, 0, 6).
        Assert.Equal({New Vector3(-1, 0, -2), New Vector3(3, 0, 6)}, v3)
        ' vx(0) keeps its default location of zero, so the two vertices match the Vector3 case.
        Dim vx(1) As Tools.Vertex
        vx(1).VLocation = New Vector3(2, 0, 4)
        m.ScalePoints(vx, 2)
        Assert.Equal({New Vector3(-1, 0, -2), New Vector3(3, 0, 6)}, vx.Select(Function(v) v.VLocation))
    End Sub

    <Fact>
    Sub LerpOfLongsGoesPastIntegerRange()
        ' 10000000000 is past Integer range, and half of it is 5000000000.
        Assert.Equal(5000000000L, New Misc().Lerp(0L, 10000000000L, 0.5!))
    End Sub
End Class
