''' <summary>
''' Draws each solid, and triangles directly, on fresh 200 by 200 canvases, then inspects the result
''' through the Drawn and Centre helpers. The tests cover orthographic and perspective placement,
''' depth hiding, back-face culling and wire frames. They also check the triangle counts read from
''' Stats(3) and the depths a torus leaves in the Z buffer. The Stats counters are shared, so
''' ClearStats runs just before each count.
''' </summary>
Public Class SolidTests
    ''' <summary>Each solid placed at (100, 100, z), with a tilt where it would be seen end-on.</summary>
    Private Shared Function Solids(z As Single) As Action(Of Tools)()
        ' The turn of 0.4 and 0.6 radians goes to the box, torus, tube and cone.
        Dim at As New Vector3(100, 100, z), turn As New Vector3(0.4, 0.6, 0)
        ' The four path points run from x 40 to 160, with y alternating between 80 and 120, so
        ' they straddle (100, 100).
        Dim path = {at + New Vector3(-60, -20, 0), at + New Vector3(-20, 20, 0), at + New Vector3(20, -20, 0), at + New Vector3(60, 20, 0)}
        ' A solid's index in this array is the number given in the failure messages.
        Return {Sub(c) c.DrawBox(at, 60, 50, 40, &HFFFFFF, turn),
                Sub(c) c.DrawSphere(at, 10, 10, 40, &HFFFFFF),
                Sub(c) c.DrawTorus(at, 100, 20, 8, 10, &HFFFFFF, turn),
                Sub(c) c.DrawTube(at, 80, 30, 8, 3, &HFFFFFF, turn),
                Sub(c) c.DrawCone(at, 8, 30, 60, &HFFFFFF, turn),
                Sub(c) c.DrawMesh(at - New Vector3(40, 40, 0), 80, 80, &HFFFFFF, 4, 4),
                Sub(c) c.DrawSplineTube(path, 6, 4, 10, &HFFFFFF),
                Sub(c) c.DrawBezierTube(path(0), path(3), path(1), path(2), 6, 8, 10, &HFFFFFF),
                Sub(c) c.DrawCurvedTube(path(0), path(3), path(1), 6, 8, 10, &HFFFFFF),
                Sub(c) c.DrawPathTube(path, 6, 10, &HFFFFFF)}
    End Function

    ''' <summary>
    ''' least is the pixel count a solid must exceed, and the mean of its drawn pixels must lie
    ''' within 35 of (100, 100).
    ''' </summary>
    Private Shared Sub AssertDrawnRoundTheMiddle(c As Tools, solid As Integer, least As Integer)
        Dim pts = Drawn(c)
        Assert.True(pts.Count > least, "solid " & solid & " drew " & pts.Count & " pixels")
        ' A torus lies beside its place: its tube, not its hole, passes through it.
        Assert.True(Vector2.Distance(Centre(pts), New Vector2(100, 100)) < 35, "solid " & solid & " centred at " & Centre(pts).ToString)
    End Sub

    <Fact>
    Sub SolidsDrawRoundTheirPlace()
        Dim solid = Solids(0)
        For i = 0 To solid.Length - 1
            Dim c As New Tools(200, 200)
            solid(i)(c)
            AssertDrawnRoundTheMiddle(c, i, 300)
        Next
    End Sub

    <Fact>
    Sub PerspectiveShowsSolidsInFrontOfTheCamera()
        ' The solids sit at z 50, and the camera at z -800 is 850 in front of them.
        Dim solid = Solids(50)
        For i = 0 To solid.Length - 1
            Dim c As New Tools(200, 200) With {.UsePerspective = True}
            c.SetCamPosition(100, 100, -800)
            solid(i)(c)
            ' Under perspective, only more than 100 pixels are required, against 300 without it.
            AssertDrawnRoundTheMiddle(c, i, 100)
            ' Moved past the solids, the camera sees none of them.
            c.ClearImage()
            ' At z 200 the camera is past the solids at z 50, so nothing may be drawn.
            c.SetCamZ(200)
            solid(i)(c)
            Assert.Empty(Drawn(c))
        Next
    End Sub

    <Fact>
    Sub DepthHidesWhatIsFartherUnlessTurnedOff()
        For Each useDepth In {True, False}
            Dim c As New Tools(200, 200) With {.UseZBuffer = useDepth}
            Dim near = {New Vector3(50, 50, 100), New Vector3(150, 50, 100), New Vector3(100, 150, 100)}
            Dim far = {New Vector3(50, 50, 200), New Vector3(150, 50, 200), New Vector3(100, 150, 200)}
            c.DrawFilledTriangle(near, c.RGB(255, 0, 0))
            c.DrawFilledTriangle(far, c.RGB(0, 0, 255))
            ' With depth on, the red triangle at z 100 survives the blue one drawn later at z 200;
            ' with depth off, the later blue one overwrites it.
            Assert.Equal(If(useDepth, c.RGB(255, 0, 0), c.RGB(0, 0, 255)), At(c, 100, 80))
        Next
    End Sub

    <Fact>
    Sub BackFaceCullDropsTrianglesWoundTheOtherWay()
        For Each cull In {True, False}
            Dim c As New Tools(200, 200) With {.UseBackFaceCull = cull}
            ' These corners run clockwise in drawing coordinates, the opposite order to the
            ' triangle drawn next.
            c.DrawFilledTriangle({New Vector3(50, 50, 0), New Vector3(100, 150, 0), New Vector3(150, 50, 0)}, &HFFFFFF)
            Assert.Equal(Not cull, At(c, 100, 80) = &HFFFFFF)
            c.DrawFilledTriangle({New Vector3(50, 50, 0), New Vector3(150, 50, 0), New Vector3(100, 150, 0)}, &HFFFFFF)
            ' The anticlockwise triangle is drawn whether culling is on or off.
            Assert.Equal(&HFFFFFF, At(c, 100, 80))
        Next
    End Sub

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
        ' A 2 by 1 mesh counts 4 triangles, two per cell.
        Assert.Equal(4, c.Stats(3))
        c.ClearStats()
        ' Four control points and 4 segments give 12 curve points, so 11 rings of 6 sides.
        c.DrawSplineTube({New Vector3(20, 100, 0), New Vector3(70, 120, 0), New Vector3(130, 80, 0), New Vector3(180, 100, 0)}, 6, 4, 10, &HFFFFFF)
        ' 6 sides times 11 rings times 2 triangles per face gives 132.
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
            ' Entries at or above 268435455 are taken as never drawn.
            Dim drawnDepths = depth.Where(Function(d) d < 268435455).ToList
            Assert.NotEmpty(drawnDepths)
            ' Every drawn depth lies within 100 of the torus's z of 500.
            Assert.All(drawnDepths, Sub(d) Assert.InRange(d, 400, 600))
        Next
    End Sub
End Class
