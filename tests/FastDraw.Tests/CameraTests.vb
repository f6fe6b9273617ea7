''' <summary>
''' Checks World2Screen with a camera 800 units in front of a 200 x 200 canvas: points ahead land on
''' screen, hidden points come back as Vector3.Zero with the clip flag set, and each camera setter
''' moves a fixed target the way the view should move. Seen is the shared helper: it projects one
''' point and fails the test if that point was clipped. Each setter case builds its own Tools, so no
''' move carries over to the next case.
''' </summary>
Public Class CameraTests
    Private Shared Function Seen(c As Tools, p As Vector3) As Vector3
        ' The flag starts False, so the assertion only sees a True that World2Screen itself set.
        Dim clip As Boolean = False
        Dim s = c.World2Screen(p, clip)
        Assert.False(clip, p.ToString & " was clipped")
        Return s
    End Function

    <Fact>
    Sub CameraSeesWhatIsInFrontOfItAndClipsTheRest()
        ' ClipDistFar is raised to 2000. The point at z 1150 is then 1950 from the camera and
        ' stays visible, while z 1250 is 2050 away and is clipped.
        Dim c As New Tools(200, 200) With {.ClipDistFar = 2000}
        ' The camera sits over the canvas middle, so a point straight ahead must project to (100,
        ' 100), checked to two decimal places.
        c.SetCamPosition(100, 100, -800)
        Dim s = Seen(c, New Vector3(100, 100, 50))
        Assert.Equal(100, s.X, 2)
        Assert.Equal(100, s.Y, 2)
        Seen(c, New Vector3(100, 100, 1150))
        ' Behind the camera, nearer than ClipDistNear, and past ClipDistFar.
        For Each hidden In {New Vector3(100, 100, -1000), New Vector3(100, 100, -750), New Vector3(100, 100, 1250)}
            Dim clip As Boolean = False
            Assert.Equal(Vector3.Zero, c.World2Screen(hidden, clip))
            Assert.True(clip, hidden.ToString & " was not clipped")
        Next
        ' The array form converts each point in place.
        Dim pts = {New Vector3(100, 100, 50), New Vector3(120, 100, 50)}
        ' The array form must give the same result as the single-point call. A point 20 units
        ' further right must land right of centre, so X is not mirrored.
        c.World2Screen(pts, False)
        Assert.Equal(s, pts(0))
        Assert.True(pts(1).X > 100)
    End Sub

    <Fact>
    Sub EachCameraSetterMovesTheView()
        Dim target As New Vector3(120, 120, 50)
        ' Each case has a name, a camera move and a test on (before, after). Moving the camera
        ' right shifts the target left on screen. Coming nearer pushes the off-centre X = 120
        ' further out. A wider field of view pulls it toward the centre. For the rotations only
        ' the size of the shift is checked, not its direction.
        Dim moves As (Name As String, Move As Action(Of Tools), Shift As Func(Of Vector3, Vector3, Boolean))() = {
            ("x right", Sub(c) c.SetCamX(150), Function(a, b) b.X < a.X),
            ("x right, Single", Sub(c) c.SetCamX(150.0!), Function(a, b) b.X < a.X),
            ("y", Sub(c) c.SetCamY(150), Function(a, b) b.Y < a.Y),
            ("y, Single", Sub(c) c.SetCamY(150.0!), Function(a, b) b.Y < a.Y),
            ("z nearer", Sub(c) c.SetCamZ(-650), Function(a, b) b.X > a.X),
            ("z nearer, Single", Sub(c) c.SetCamZ(-650.0!), Function(a, b) b.X > a.X),
            ("position", Sub(c) c.SetCamPosition(New Vector3(150, 100, -800)), Function(a, b) b.X < a.X),
            ("position, Single", Sub(c) c.SetCamPosition(150.0!, 100.0!, -800.0!), Function(a, b) b.X < a.X),
            ("yaw", Sub(c) c.SetCamYaw(0.1!), Function(a, b) Math.Abs(b.X - a.X) > 10),
            ("pitch", Sub(c) c.SetCamPitch(0.1!), Function(a, b) Math.Abs(b.Y - a.Y) > 10),
            ("roll", Sub(c) c.SetCamRoll(0.5!), Function(a, b) Vector2.Distance(New Vector2(a.X, a.Y), New Vector2(b.X, b.Y)) > 2),
            ("wider view", Sub(c) c.SetCamFov(1.2!), Function(a, b) b.X < a.X)}
        For Each m In moves
            Dim c As New Tools(200, 200)
            c.SetCamPosition(100, 100, -800)
            Dim before = Seen(c, target)
            m.Move.Invoke(c)
            ' The case name is the failure message, so a failing setter names itself.
            Assert.True(m.Shift.Invoke(before, Seen(c, target)), m.Name)
        Next
    End Sub
End Class
