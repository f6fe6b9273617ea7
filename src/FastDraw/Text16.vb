' Keeps a table that maps each character code from 0 to 255 to a 16-bit pattern built from OR-ed
' single bits, and answers lookups in both directions. The constructor fills the table once
' through MakeTable. GetCharacterBitMask and GetMultipleBitMasks read it for one character or a
' whole string, Bitmask2Ascii and Bitmask2Character scan it from a pattern back to a code, and
' ModifyCharacter overwrites entries. All of them share the one CharArray field, so a change made
' through ModifyCharacter is seen by every later lookup on the same object.
Imports System.Runtime.InteropServices
Imports System.Drawing.Imaging

Public Class Text16
    ''' <summary>
    ''' Indexed by character code, each entry holds a pattern in bits 0 to 15. The array has 257
    ''' slots, but the methods read and write only indices 0 to 255.
    ''' </summary>
    Dim CharArray As Int32() = New Int32(256) {}
    ''' <summary>
    ''' The table must be filled here, because every lookup reads CharArray directly and would
    ''' otherwise see only zeros.
    ''' </summary>
    Public Sub New()
        MakeTable()
    End Sub
    ''' <summary>
    ''' Returns one mask per character, in string order, or Nothing for an empty string. For "A1" it
    ''' returns {975, 18432}: 'A' sets bits 0 to 3 and 6 to 9, and '1' sets bits 11 and 14.
    ''' </summary>
    Public Function GetMultipleBitMasks(ByVal TxtString As String) As Int32()
        If TxtString.Length > 0 Then
            ' New array elements start at 0, so a character skipped by the AscW test below keeps
            ' the value 0.
            Dim TarArray As Int32() = New Int32(TxtString.Length - 1) {}
            For i As Int32 = 1 To TxtString.Length
                ' AscW gives the Unicode value, so characters from U+0100 upward are skipped here
                ' and not passed to Asc.
                If (AscW(Mid(TxtString, i, 1)) < 256) Then
                    ' Asc converts through the current ANSI code page, so for characters 128 to
                    ' 255 the index used can differ from the AscW value tested above.
                    Dim Aschi As Int32 = Asc(Mid(TxtString, i, 1))
                    If Aschi >= 0 And Aschi < 256 Then
                        TarArray(i - 1) = CharArray(Aschi)
                    Else
                        TarArray(i - 1) = 0
                    End If
                End If
            Next
            Return TarArray
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Gives the stored mask for a code from 0 to 255, and 0 for anything else, so callers get no
    ''' exception on bad input.
    ''' </summary>
    Public Function GetCharacterBitMask(ByVal Ascii As Int32) As Int32
        If Ascii < 256 And Ascii >= 0 Then
            Return CharArray(Ascii)
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Only the first character is looked up. An empty string gives 0, while Nothing throws when
    ''' Length is read.
    ''' </summary>
    Public Function GetCharacterBitMask(ByVal Character As String) As Int32
        If Character.Length > 0 Then
            Dim Ascii As Int32 = Asc(Mid(Character, 1, 1))
            If Ascii < 256 And Ascii >= 0 Then
                Return CharArray(Ascii)
            Else
                Return 0
            End If
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Linear scan in which each match overwrites ReturnVal, so the highest matching code wins. For
    ''' example, 46080 matches both 'X' (88) and 'x' (120) and returns 120. A pattern that matches
    ''' nothing also returns 0, so that result can't be told apart from a match at code 0.
    ''' </summary>
    Public Function Bitmask2Ascii(ByVal Bitmask As Int32) As Int32
        Dim ReturnVal As Int32 = 0
        For i As Int32 = 0 To 255
            If CharArray(i) = Bitmask Then
                ReturnVal = i
            End If
        Next
        ' A pattern of 0 matches codes 59, 94 and 123, which MakeTable never sets, so it returns
        ' 123. A pattern of 65535 returns 255.
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Same backward scan as Bitmask2Ascii, so the last match wins, but the result is converted
    ''' with Chr.
    ''' </summary>
    Public Function Bitmask2Character(ByVal Bitmask As Int32) As String
        ' This text is returned only when no entry holds the given pattern.
        Dim ReturnVal As String = "Unused"
        For i As Int32 = 0 To 255
            If CharArray(i) = Bitmask Then
                ReturnVal = Chr(i)
            End If
        Next
        Return ReturnVal
    End Function
    ''' <summary>
    ''' Index 0 is excluded by the lower bound, so its entry can't be replaced. The mask is checked
    ''' only against 65536, which keeps the upper 16 bits clear.
    ''' </summary>
    Public Sub ModifyCharacter(ByVal AsciiVal As Int32, ByVal BitMask As Int32)
        If AsciiVal < 256 And AsciiVal > 0 AndAlso BitMask < 65536 Then
            CharArray(AsciiVal) = BitMask
        End If
    End Sub
    Public Sub ModifyCharacter(ByVal character As String, ByVal BitMask As Int32)
        ' Only the first character is used. An empty string makes Asc throw before the range check
        ' runs.
        Dim AsciiVal As Int32 = Asc(Mid(character, 1, 1))
        If AsciiVal < 256 And AsciiVal > 0 AndAlso BitMask < 65536 Then
            CharArray(AsciiVal) = BitMask
        End If
    End Sub
    ''' <summary>
    ''' Builds each entry by OR-ing single-bit values chosen from powers. Codes 0 to 32 and 125 to
    ''' 255 get all 16 bits (65535), and codes 59, 94, 123 and 256 are never written, so they stay
    ''' 0.
    ''' </summary>
    Private Sub MakeTable()
        ' Only indices 0 to 15 are filled, one per bit of the 16-bit pattern.
        Dim powers(16) As Int32
        For i As Int32 = 0 To 15
            ' powers(i) = 2^i, so powers(15) = 32768 is the highest value used and no entry
            ' exceeds 65535.
            powers(i) = 1 << i
        Next i
        'nil all
        For i As Int32 = 0 To 32
            ' OR-ing all 16 powers gives 65535, the same value written for codes 125 to 255 at the
            ' end.
            For j As Int32 = 0 To 15
                CharArray(i) = CharArray(i) Or powers(j)
            Next j
        Next i
        'now we need to put the characters in
        'first 32
        CharArray(33) = powers(11) Or powers(14) Or powers(5)
        ' From here each entry is an explicit set of bits. Several characters share a pattern,
        ' which matters to the backward lookups.
        CharArray(34) = powers(7) Or powers(11)
        CharArray(35) = powers(11) Or powers(2) Or powers(8) Or powers(9) Or powers(4) Or powers(5)
        CharArray(36) = powers(0) Or powers(1) Or powers(8) Or powers(9) Or powers(4) Or powers(5) _
            Or powers(7) Or powers(3) Or powers(11) Or powers(14)
        CharArray(37) = powers(7) Or powers(10) Or powers(12) Or powers(8) Or powers(9) Or powers(3) _
            Or powers(13) Or powers(15)
        CharArray(38) = powers(0) Or powers(8) Or powers(7) Or powers(9) Or powers(10) Or powers(3) _
            Or powers(5) Or powers(13) Or powers(4) Or powers(6)
        CharArray(39) = powers(12)
        CharArray(40) = powers(12) Or powers(13)
        CharArray(41) = powers(10) Or powers(15)
        CharArray(42) = powers(10) Or powers(11) Or powers(12) Or powers(13) Or powers(14) _
            Or powers(15) Or powers(8) Or powers(9)
        CharArray(43) = powers(8) Or powers(9) Or powers(11) Or powers(14)
        CharArray(44) = powers(15)
        CharArray(45) = powers(8) Or powers(9)
        CharArray(46) = powers(14)
        CharArray(47) = powers(12) Or powers(15)
        ' '0' sets bits 0 to 7 plus 12 and 15: 255 + 4096 + 32768 = 37119.
        CharArray(48) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(4) Or powers(5) Or powers(6) Or powers(7) Or powers(12) Or powers(15)
        CharArray(49) = powers(11) Or powers(14)
        CharArray(50) = powers(0) Or powers(1) Or powers(2) Or powers(9) Or powers(8) Or powers(6) Or powers(4) Or powers(5)
        CharArray(51) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(5) Or powers(9) Or powers(4)
        CharArray(52) = powers(7) Or powers(3) Or powers(8) Or powers(9) Or powers(2)
        CharArray(53) = powers(0) Or powers(1) Or powers(7) Or powers(8) Or powers(9) Or powers(3) Or powers(4) Or powers(5)
        CharArray(54) = powers(0) Or powers(1) Or powers(7) Or powers(6) Or powers(4) Or powers(5) _
            Or powers(3) Or powers(9) Or powers(8)
        CharArray(55) = powers(0) Or powers(1) Or powers(2) Or powers(3)
        ' '8' sets bits 0 to 9, giving 1023.
        CharArray(56) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(5) Or powers(4) _
            Or powers(6) Or powers(7) Or powers(8) Or powers(9)
        CharArray(57) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(5) Or powers(4) _
            Or powers(8) Or powers(9) Or powers(7)
        CharArray(58) = powers(9) Or powers(5)
        ' Code 59 is skipped, so it keeps 0.
        CharArray(60) = powers(9) Or powers(13)
        CharArray(61) = powers(8) Or powers(9) Or powers(4) Or powers(5)
        CharArray(62) = powers(8) Or powers(15)
        CharArray(63) = powers(0) Or powers(1) Or powers(2) Or powers(9) Or powers(14)
        CharArray(64) = powers(0) Or powers(1) Or powers(2) Or powers(9) Or powers(11) Or powers(7) Or _
            powers(6) Or powers(4) Or powers(5)
        CharArray(65) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(8) Or powers(9) Or _
            powers(6) Or powers(7)
        CharArray(66) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(5) Or powers(4) Or _
            powers(9) Or powers(11) Or powers(14)
        CharArray(67) = powers(0) Or powers(1) Or powers(7) Or powers(6) Or powers(4) Or powers(5)
        CharArray(68) = powers(0) Or powers(1) Or powers(2) Or powers(3) Or powers(5) Or powers(4) Or _
            powers(11) Or powers(14)
        CharArray(69) = powers(0) Or powers(1) Or powers(7) Or powers(6) Or powers(8) Or powers(4) Or powers(5)
        CharArray(70) = powers(0) Or powers(1) Or powers(7) Or powers(6) Or powers(8)
        CharArray(71) = powers(0) Or powers(1) Or powers(7) Or powers(6) Or powers(4) Or powers(5) _
            Or powers(3) Or powers(9)
        CharArray(72) = powers(7) Or powers(6) Or powers(8) Or powers(9) Or powers(2) Or powers(3)
        CharArray(73) = powers(11) Or powers(14) Or powers(0) Or powers(1) Or powers(4) Or powers(5)
        CharArray(74) = powers(2) Or powers(3) Or powers(4) Or powers(5) Or powers(6)
        CharArray(75) = powers(7) Or powers(6) Or powers(8) Or powers(12) Or powers(13)
        CharArray(76) = powers(7) Or powers(6) Or powers(4) Or powers(5)
        CharArray(77) = powers(7) Or powers(6) Or powers(10) Or powers(12) Or powers(2) Or powers(3)
        CharArray(78) = powers(7) Or powers(6) Or powers(10) Or powers(13) Or powers(2) Or powers(3)
        CharArray(79) = powers(7) Or powers(6) Or powers(4) Or powers(5) _
            Or powers(3) Or powers(2) Or powers(1) Or powers(0)
        CharArray(80) = powers(7) Or powers(6) Or powers(0) Or powers(1) Or powers(2) Or powers(8) Or powers(9)
        CharArray(81) = powers(7) Or powers(6) Or powers(4) Or powers(5) Or _
            powers(3) Or powers(2) Or powers(1) Or powers(0) Or powers(13)
        CharArray(82) = powers(0) Or powers(1) Or powers(2) Or powers(9) Or powers(8) Or powers(13) Or _
            powers(6) Or powers(7)
        CharArray(83) = powers(0) Or powers(1) Or powers(8) Or powers(9) Or powers(4) Or powers(5) _
            Or powers(7) Or powers(3) Or powers(10) Or powers(13)
        CharArray(84) = powers(0) Or powers(1) Or powers(11) Or powers(14)
        CharArray(85) = powers(7) Or powers(6) Or powers(4) Or powers(5) Or powers(3) Or powers(2)
        CharArray(86) = powers(7) Or powers(6) Or powers(15) Or powers(12)
        CharArray(87) = powers(7) Or powers(6) Or powers(15) Or powers(13) Or powers(3) Or powers(2)
        ' This pattern (46080) is also stored for 'x' at code 120.
        CharArray(88) = powers(10) Or powers(12) Or powers(13) Or powers(15)
        CharArray(89) = powers(10) Or powers(12) Or powers(14)
        CharArray(90) = powers(0) Or powers(1) Or powers(12) Or powers(15) Or powers(4) Or powers(5)
        CharArray(91) = powers(0) Or powers(7) Or powers(6) Or powers(4)
        CharArray(92) = powers(10) Or powers(13)
        CharArray(93) = powers(1) Or powers(2) Or powers(3) Or powers(5)
        ' Code 94 is skipped, so it keeps 0.
        CharArray(95) = powers(4) Or powers(5)
        CharArray(96) = powers(10)
        ' Codes 97 to 122 get their own patterns, separate from the uppercase entries at 65 to 90.
        CharArray(97) = powers(8) Or powers(6) Or powers(4) Or powers(5) Or powers(14)
        CharArray(98) = powers(8) Or powers(6) Or powers(4) Or powers(14) Or powers(7)
        CharArray(99) = powers(8) Or powers(6) Or powers(4)
        CharArray(100) = powers(8) Or powers(6) Or powers(4) Or powers(14) Or powers(11)
        CharArray(101) = powers(8) Or powers(6) Or powers(4) Or powers(15)
        CharArray(102) = powers(14) Or powers(11) Or powers(8) Or powers(9) Or powers(1)
        CharArray(103) = powers(0) Or powers(7) Or powers(8) Or powers(11) Or powers(14) Or powers(4)
        CharArray(104) = powers(7) Or powers(6) Or powers(8) Or powers(14)
        CharArray(105) = powers(14) Or powers(0)
        CharArray(106) = powers(11) Or powers(14) Or powers(4)
        CharArray(107) = powers(7) Or powers(6) Or powers(8) Or powers(9) Or powers(13)
        CharArray(108) = powers(7) Or powers(6) Or powers(4)
        CharArray(109) = powers(8) Or powers(9) Or powers(14) Or powers(6) Or powers(3)
        CharArray(110) = powers(6) Or powers(8) Or powers(14)
        CharArray(111) = powers(8) Or powers(6) Or powers(4) Or powers(14)
        CharArray(112) = powers(7) Or powers(6) Or powers(0) Or powers(11) Or powers(8)
        CharArray(113) = powers(7) Or powers(0) Or powers(11) Or powers(14) Or powers(8)
        CharArray(114) = powers(6) Or powers(8)
        CharArray(115) = powers(9) Or powers(13) Or powers(5) Or powers(4)
        CharArray(116) = powers(7) Or powers(6) Or powers(8) Or powers(4)
        CharArray(117) = powers(6) Or powers(4) Or powers(14)
        CharArray(118) = powers(6) Or powers(15)
        CharArray(119) = powers(6) Or powers(15) Or powers(14) Or powers(13) Or powers(3)
        CharArray(120) = powers(10) Or powers(12) Or powers(13) Or powers(15)
        CharArray(121) = powers(7) Or powers(11) Or powers(8) Or powers(14) Or powers(4)
        CharArray(122) = powers(8) Or powers(15) Or powers(4)
        ' Code 123 is skipped, so it keeps 0.
        CharArray(124) = powers(7) Or powers(6)
        ' Fills the upper codes with 65535. Because Bitmask2Ascii keeps the last match, it returns
        ' 255 for that pattern, not a code from 0 to 32.
        For i As Int32 = 125 To 255
            For j As Int32 = 0 To 15
                CharArray(i) = CharArray(i) Or powers(j)
            Next j
        Next i
    End Sub
End Class
