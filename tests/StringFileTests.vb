Imports Xunit

Public Class StringFileTests

    ' T1: Shift_JIS bytes of "日本語abc" by Python's shift_jis codec: 9 bytes, kanji 2 each.
    <Fact>
    Public Sub T1_ShiftJisByteLengthAndCuts()
        Assert.Equal(9, StringLib.LenB("日本語abc"))
        Assert.Equal("日本", StringLib.LeftB("日本語abc", 4))
        Assert.Equal("語abc", StringLib.RightB("日本語abc", 5))
        Assert.Equal("本語", StringLib.MidB("日本語abc", 3, 4))
    End Sub

    ' T2: hand counts, ANK (incl. half-width kana, 1 byte in Shift_JIS by Python) 1, others 2;
    ' MidA's Start counts bytes from zero.
    <Fact>
    Public Sub T2_AnkWidthCutsAndPadding()
        Assert.Equal(1, StringLib.LenC("ｱ"c))
        Assert.Equal(2, StringLib.LenC("日"c))
        Assert.Equal(3, StringLib.LenA("ｱｲｳ"))
        Assert.Equal(9, StringLib.LenA("日本語abc"))
        Assert.Equal("日本", StringLib.LeftA("日本語abc", 5))
        Assert.Equal("abc", StringLib.RightA("日本語abc", 4))
        Assert.Equal("abc", StringLib.MidA("abcdef", 0, 3))
        Assert.Equal("語a", StringLib.MidA("日本語abc", 4, 3))
        ' bytes 3-5 are LF, c, d; the LF after a CR is skipped
        Assert.Equal("cd", StringLib.MidA2("ab" & vbCrLf & "cd", 3, 3))
        Assert.Equal("ｱｲｳ  ", StringLib.PaddStr("ｱｲｳ", 5, 0))
        Assert.Equal("  日本", StringLib.PaddStr("日本", 6, 1))
    End Sub

    <Fact>
    Public Sub T2_ByteLenBelowOneGivesEmpty()
        Assert.Equal("", StringLib.LeftA("abc", 0))
        Assert.Equal("", StringLib.RightA("abc", 0))
        Assert.Equal("", StringLib.MidA("abc", 0, 0))
        Assert.Equal("", StringLib.MidA2("abc", 0, 0))
    End Sub

    ' T3: hand values; full-width digits read as ASCII ones, NumberStr drops the fraction.
    <Fact>
    Public Sub T3_ParseNumbers()
        Assert.Equal(1234, StringLib.atoi("１,２３４"))
        Assert.Equal(12L, StringLib.atol("12.7"))
        Assert.Equal(150.0F, StringLib.atof("1.5e2"))
        Assert.Equal(0.002, StringLib.atod("2D-3"), 1.0E-15)
        Assert.Equal("-5", StringLib.NumberStr("5-"))
        Assert.Equal("0", StringLib.NumberStr("1x"))
        Assert.Equal("1.5e3", StringLib.NumberStr2("１．５Ｅ＋３"))
    End Sub

    ' T4: hand-padded texts; too wide gives Leng asterisks.
    <Fact>
    Public Sub T4_FixedWidthNumberText()
        Assert.Equal("   42", StringLib.itoa(42, 5))
        Assert.Equal("*****", StringLib.ltoa(123456789012L, 5))
        Assert.Equal("   ", StringLib.itob(0, 3))
        Assert.Equal(" -7", StringLib.ltob(-7L, 3))
        Assert.Equal("007", StringLib.itoz(7, 3))
        Assert.Equal("***", StringLib.ltoz(-5L, 3))
        Assert.Equal("  3.14", StringLib.ftoa(3.14159F, 6, 2))
        Assert.Equal("***", StringLib.dtoa(2.5, 3, 3))
    End Sub

    ' T5: 5 = binary 101, lowest bit first over 4 bits.
    <Fact>
    Public Sub T5_LongToBit()
        Assert.Equal("1010", StringLib.LongToBit(5, 4))
    End Sub

    <Fact>
    Public Sub T6_SplitAndClean()
        Dim dat() As String = Nothing
        StringLib.vbSplit("a,,b,", ",", dat)
        Assert.Equal(New String() {"a", "", "b", ""}, dat)
        Assert.Equal("a,b", StringLib.PreSplit("a,,,b", ","c))
        Assert.Equal("a,b" & vbTab & "c", StringLib.CsvToTab("""a,b"",c"))
        Assert.Equal("ab", StringLib.TrimNulls("ab" & ChrW(0) & "cd"))
        Assert.True(StringLib.IsBlank(" 　"))
        Assert.False(StringLib.IsBlank(" x"))
    End Sub

    ' T7: hand counts; WordSimilar("ab", "b") matches 1 of 2 cells.
    <Fact>
    Public Sub T7_CountLocateCompare()
        Assert.Equal(2, StringLib.CountStr("aaa", "aa"))
        Dim pos() As Integer = Nothing, n As Integer
        StringLib.CountStrEx("abcabc", "bc", pos, n)
        Assert.Equal(2, n)
        Assert.Equal(New Integer() {0, 2, 5}, pos)
        Assert.Equal(3, StringLib.StrDiff("abc", "abd"))
        Assert.Equal(3, StringLib.StrDiff("ab", "abc"))
        Assert.Equal(0, StringLib.StrDiff("abc", "abc"))
        Assert.Equal(100.0, StringLib.WordSimilar("abc", "ABC"), 1.0E-12)
        Assert.Equal(50.0, StringLib.WordSimilar("ab", "b"), 1.0E-12)
    End Sub

    <Fact>
    Public Sub T8_DeleteAndExtract()
        Assert.Equal("abc", StringLib.DelStr("a-b-c", "-"))
        Assert.Equal("ab", StringLib.DelStrLast("abab", "ab"))
        Assert.Equal("w", StringLib.DelStrLast2("w12kg", "kg"))
        Assert.Equal("Xcd", StringLib.DelStrLeft("abXcd", "X"))
        Assert.Equal("ab", StringLib.DelStrRight("abXcd", "X"))
        Assert.Equal("ad", StringLib.DelStrRange("a(bc)d", "(", ")"))
        Assert.Equal("ab", StringLib.DelStrRange("a<!--x-->b", "<!--", "-->"))
        Assert.Equal("bc", StringLib.GetStrRange("a(bc)d", "(", ")"))
        Assert.Equal("abc", StringLib.GetStrRange("x<<abc>>y", "<<", ">>"))
        Assert.Equal("", StringLib.GetStrRange("abc", "(", ")"))
    End Sub

End Class
