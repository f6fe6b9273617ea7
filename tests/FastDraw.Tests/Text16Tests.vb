Public Class Text16Tests
    ''' <summary>"A" lights segments 0 to 3 and 6 to 9: 15 + 64 + 128 + 256 + 512.</summary>
    Const MaskA As Integer = 975

    <Fact>
    Sub MasksGoBothWays()
        Dim t As New Text16
        Assert.Equal({MaskA, MaskA}, {t.GetCharacterBitMask(65), t.GetCharacterBitMask("A")})
        Assert.Equal({MaskA, t.GetCharacterBitMask("B"), 0}, t.GetMultipleBitMasks("AB" & ChrW(300)))
        Assert.Null(t.GetMultipleBitMasks(""))
        Assert.Equal({0, 0}, {t.GetCharacterBitMask(256), t.GetCharacterBitMask(-1)})
        Assert.Equal(65, t.Bitmask2Ascii(MaskA))
        Assert.Equal("A", t.Bitmask2Character(MaskA))
        ' X and x share a mask; the highest code wins. No match gives 0 or "Unused".
        Assert.Equal(120, t.Bitmask2Ascii(t.GetCharacterBitMask("X")))
        Assert.Equal({"0", "Unused"}, {CStr(t.Bitmask2Ascii(12345)), t.Bitmask2Character(12345)})
    End Sub

    <Fact>
    Sub ModifyCharacterChangesOneMaskWithinRange()
        Dim t As New Text16
        t.ModifyCharacter(65, 5)
        t.ModifyCharacter("B", 6)
        Assert.Equal({5, 6}, t.GetMultipleBitMasks("AB"))
        Assert.Equal(65, t.Bitmask2Ascii(5))
        ' Code 0 and masks of 16 bits or more are ignored.
        t.ModifyCharacter("C", 65536)
        t.ModifyCharacter(0, 7)
        Assert.Equal(New Text16().GetCharacterBitMask("C"), t.GetCharacterBitMask("C"))
        Assert.Equal(65535, t.GetCharacterBitMask(0))
    End Sub
End Class
