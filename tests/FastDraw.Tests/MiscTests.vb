Public Class MiscTests
    <Fact>
    Sub ScalePointsScalesAboutTheCentroid()
        Dim m As New Misc
        Dim v3 = {New Vector3(0, 0, 0), New Vector3(2, 0, 4)}
        m.ScalePoints(v3, 1)
        Assert.Equal({New Vector3(0, 0, 0), New Vector3(2, 0, 4)}, v3)
        m.ScalePoints(v3, 2)
        Assert.Equal({New Vector3(-1, 0, -2), New Vector3(3, 0, 6)}, v3)
        Dim vx(1) As Tools.Vertex
        vx(1).VLocation = New Vector3(2, 0, 4)
        m.ScalePoints(vx, 2)
        Assert.Equal({New Vector3(-1, 0, -2), New Vector3(3, 0, 6)}, vx.Select(Function(v) v.VLocation))
    End Sub

    <Fact>
    Sub LerpOfLongsGoesPastIntegerRange()
        Assert.Equal(5000000000L, New Misc().Lerp(0L, 10000000000L, 0.5!))
    End Sub
End Class
