''' <summary>
''' Exercises the lighting and material lists kept on a Tools canvas. The first test draws a filled
''' triangle under different lights and reads back the shaded colour through At. The second adds two
''' lights and checks that the Phong helpers sum them. The last checks that the setters, getters,
''' delete and clear calls agree. Lights and materials are held by index from 0, so each check
''' depends on the order of the Make and Delete calls before it.
''' </summary>
Public Class LightTests
    <Fact>
    Sub LightColoursAFilledTriangle()
        ' The asserted grey shows that, with UseLight on, the blue passed to DrawFilledTriangle
        ' does not show through.
        Dim c As New Tools(200, 200) With {.UseLight = True}
        c.MakeMaterial(New Vector3(0.2, 0.2, 0.2), New Vector3(0.5, 0.5, 0.5), Vector3.Zero, 10)
        ' Straight above the first corner, so the light falls along the normal.
        c.MakeLight(1, True, New Vector3(50, 50, 1000), Vector3.One, Vector3.One, Vector3.Zero)
        ' Each call to triangle() builds a new array of the same three corners, and the point
        ' (100, 80) lies inside them.
        Dim triangle = Function() {New Vector3(50, 50, 0), New Vector3(150, 50, 0), New Vector3(100, 150, 0)}
        c.DrawFilledTriangle(triangle(), c.RGB(0, 0, 255))
        ' Ambient 0.2 + diffuse 0.5 = 0.7 of 255.
        Assert.Equal(c.RGB(178, 178, 178), At(c, 100, 80))
        ' Type 0 divides by the attenuation: 2 halves it.
        c.ClearImage()
        ' 0.7 of 255 is 178.5, read as 178, and halving it gives 89.25, read as 89.
        c.SetLightType(0, 0)
        c.SetLightAttenuation(0, 2, 0, 0)
        c.DrawFilledTriangle(triangle(), c.RGB(0, 0, 255))
        Assert.Equal(c.RGB(89, 89, 89), At(c, 100, 80))
        ' A light turned off gives nothing, so only a second, red one shows.
        c.ClearImage()
        c.SetLightOn(0, False)
        ' Only ambient is set, and the material's ambient of 0.2 times 255 gives the 51 in red.
        c.MakeLightRGB(1, True, New Vector3(50, 50, 1000), New Vector3(255, 0, 0), Vector3.Zero, Vector3.Zero)
        c.DrawFilledTriangle(triangle(), c.RGB(0, 0, 255))
        Assert.Equal(c.RGB(51, 0, 0), At(c, 100, 80))
    End Sub

    <Fact>
    Sub UnattenuatedLightsAddUp()
        Dim c As New Tools(10, 10)
        c.MakeMaterial(Vector3.One, Vector3.Zero, Vector3.Zero, 1)
        c.MakeLight(1, True, New Vector3(0, 0, 100), New Vector3(1, 0, 0), Vector3.Zero, Vector3.Zero)
        c.MakeLight(1, True, New Vector3(0, 0, 100), New Vector3(0, 1, 0), Vector3.Zero, Vector3.Zero)
        ' Material ambient 1 times the red light plus the green light gives full red and green.
        Assert.Equal(c.RGB(255, 255, 0), c.PhongLight(Vector3.Zero, Vector3.UnitZ, c.MaterialList(0)))
        Assert.Equal(c.RGB(255, 255, 0), c.PhongDirectionallight(Vector3.Zero, Vector3.UnitZ, c.MaterialList(0)))
    End Sub

    <Fact>
    Sub LightAndMaterialSettersAndGettersAgree()
        Dim c As New Tools(10, 10)
        c.MakeLightRGB(1, True, New Vector3(1, 2, 3), New Vector3(255, 0, 0), New Vector3(0, 255, 0), New Vector3(0, 0, 255))
        Assert.Equal({&HFF0000, &HFF00, &HFF}, {c.GetLightAmbient(0), c.GetLightDiffuse(0), c.GetLightSpecular(0)})
        c.SetLightAmbientRGB(0, 128, 0, 0)
        ' The alpha byte &HFF is dropped when read back.
        c.SetLightDiffuseInt32(0, &HFF102030)
        ' 0.499 times 255 is 127.245, and the packed form reads 127.
        c.SetLightSpecular(0, New Vector3(0, 0, 0.499))
        Assert.Equal({&H800000, &H102030, 127}, {c.GetLightAmbient(0), c.GetLightDiffuse(0), c.GetLightSpecular(0)})
        ' The byte forms round up.
        Assert.Equal(New Byte() {0, 0, 0, 128, 0}, c.GetLightSpecularRGB(0))
        c.SetlightRGB(0, New Vector3(4, 5, 6), New Vector3(51, 51, 51), Vector3.Zero, Vector3.Zero, 1, 2, 3)
        Assert.Equal(New Vector3(4, 5, 6), c.GetLightPosition(0))
        Assert.Equal(&H333333, c.GetLightAmbient(0))
        Assert.Equal({1.0!, 2, 3}, {c.GetLightConstAttenuation(0), c.GetLightLinearAttenuation(0), c.GetLightQuadAttenuation(0)})
        c.SetLightType(0, -7)
        ' The type -7 reads back as 1.
        Assert.Equal(1, c.GetLightType(0))
        ' An index past the end is ignored, and reads give the zero value.
        c.SetLightOn(3, False)
        Assert.Equal(Vector3.Zero, c.GetLightPosition(3))
        c.MakeLight()
        Assert.Equal(2, c.GetLightCount)
        c.DeleteLight(0)
        ' Deleting light 0 moves the default light from MakeLight() down to index 0, and its
        ' ambient reads &H808080.
        Assert.Equal(&H808080, c.GetLightAmbient(0))
        c.ClearAllLights()
        Assert.Equal(0, c.GetLightCount)

        c.MakeMaterialRGB(New Vector3(255, 0, 0), New Vector3(0, 255, 0), New Vector3(0, 0, 255), 7)
        c.MakeMaterial()
        ' MakeMaterial() adds at index 1, so material 0 keeps the RGB colours.
        Assert.Equal({&HFF0000, &HFF00, &HFF}, {c.GetMaterialAmbient(0), c.GetMaterialDiffuse(0), c.GetMaterialSpecular(0)})
        c.SetMaterialInt32(1, &H10, &H2000, &H300000, 9)
        Assert.Equal({&H10, &H2000, &H300000}, {c.GetMaterialAmbient(1), c.GetMaterialDiffuse(1), c.GetMaterialSpecular(1)})
        Assert.Equal(9, c.GetMaterialShiny(1))
        c.DeleteMaterial(0)
        Assert.Equal(1, c.GetMaterialsCount)
        c.ClearAllMaterials()
        Assert.Equal(0, c.GetMaterialsCount)
    End Sub
End Class
