Public Class SolidTests
    <Fact>
    Sub WireFramesDrawTheirEdges()
        Dim draws As New List(Of Action(Of Tools)) From {
            Sub(c) c.DrawSphere(New Vector3(100, 100, 0), 8, 8, 60, &HFFFFFF),
            Sub(c) c.DrawTorus(New Vector3(100, 100, 0), 100, 20, 6, 8, &HFFFFFF),
            Sub(c) c.DrawMesh(New Vector3(40, 40, 0), 120, 120, &HFFFFFF, 4, 4),
            Sub(c) c.DrawTube(New Vector3(100, 100, 0), 90, 30, 8, 3, &HFFFFFF, New Vector3(0, 0.8, 0)),
            Sub(c) c.DrawSplineTube({New Vector3(20, 100, 0), New Vector3(70, 120, 0), New Vector3(130, 80, 0), New Vector3(180, 100, 0)}, 6, 4, 10, &HFFFFFF)}
        For Each draw In draws
            Dim c As New Tools(200, 200) With {.UseWireFrame = True}
            draw(c)
            Assert.NotEmpty(Drawn(c))
        Next
    End Sub

    <Fact>
    Sub MeshAndTubesDrawOnlyTheirTriangles()
        Dim c As New Tools(200, 200)
        c.ClearStats()
        c.DrawMesh(New Vector3(40, 40, 0), 120, 60, &HFFFFFF, 2, 1)
        Assert.Equal(4, c.Stats(3))
        c.ClearStats()
        ' Four control points and 4 segments give 12 curve points, so 11 rings of 6 sides.
        c.DrawSplineTube({New Vector3(20, 100, 0), New Vector3(70, 120, 0), New Vector3(130, 80, 0), New Vector3(180, 100, 0)}, 6, 4, 10, &HFFFFFF)
        Assert.Equal(6 * 11 * 2, c.Stats(3))
    End Sub

    <Fact>
    Sub TorusAtADepthIsDrawnThere()
        Dim draws As New List(Of Action(Of Tools)) From {
            Sub(c) c.DrawTorus(100.0!, 100.0!, 500.0R, 100, 20, 6, 8, &HFFFFFF),
            Sub(c) c.DrawTorus(100, 100, 500, 100, 20, 6, 8, &HFFFFFF)}
        For Each draw In draws
            Dim c As New Tools(200, 200)
            draw(c)
            Dim depth(c.GetArraySize - 1) As Integer
            c.GetZbufferData(depth)
            Dim drawnDepths = depth.Where(Function(d) d < 268435455).ToList
            Assert.NotEmpty(drawnDepths)
            Assert.All(drawnDepths, Sub(d) Assert.InRange(d, 400, 600))
        Next
    End Sub
End Class
