Public Class GeometryTests
    <Fact>
    Sub MeshHasTwoTrianglesPerCellAndNoEmptyOnes()
        Dim c As New Tools(10, 10)
        Dim pts() As Vector3, p1(), p2(), p3() As Integer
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
        Assert.Equal(vx.Select(Function(v) v.VLocation), v3)
        Assert.Equal(6, p1.Length)
        For t = 0 To 5
            Dim corners = {v3(p1(t)), v3(p2(t)), v3(p3(t))}
            Assert.Equal(3, {p1(t), p2(t), p3(t)}.Distinct.Count)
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
        c.GetTube(6, 3, 90, 10, v3, p1, p2, p3, tilt)
        c.GetTube(6, 3, 90, 10.0!, vx, p1, p2, p3, tilt)
        Assert.Equal(vx.Select(Function(v) v.VLocation), v3)
        c.GetTube(6, 3, 90, 10, vx, p1, p2, p3)
        Assert.NotEqual(vx.Select(Function(v) v.VLocation), v3)
    End Sub
End Class
