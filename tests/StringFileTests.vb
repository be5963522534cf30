Imports Xunit

''' <summary>
''' Each xUnit test runs on a new instance of this class, so every test gets its own empty folder
''' from the constructor, and Dispose removes that folder with everything the test left in it.
''' </summary>
Public Class StringFileTests
    Implements IDisposable

    ' File jobs work in a fresh temporary folder, removed afterwards.
    Private ReadOnly Tmp As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    ''' <summary>
    ''' The folder is created before any test body runs, so MakeFile and the FileLib calls can
    ''' assume Tmp exists.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(Tmp)
    End Sub

    ''' <summary>
    ''' The recursive flag is needed because tests leave files and nested folders behind, such as
    ''' sub/ and x/y.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Tmp, True)
    End Sub

    ''' <summary>
    ''' Writes the text (a single "x" by default) to a file in Tmp and returns its full path, so
    ''' tests can compare FileLib results with exact paths.
    ''' </summary>
    Private Function MakeFile(name As String, Optional text As String = "x") As String
        Dim path = IO.Path.Combine(Tmp, name)
        IO.File.WriteAllText(path, text)
        Return path
    End Function

    ' Shift_JIS bytes of "日本語abc" by Python's shift_jis codec: 9 bytes, kanji 2 each.
    <Fact>
    Public Sub ShiftJisByteLengthAndCuts()
        ' Three kanji at 2 bytes each plus three ASCII bytes give 6 + 3 = 9.
        Assert.Equal(9, StringLib.LenB("日本語abc"))
        Assert.Equal("日本", StringLib.LeftB("日本語abc", 4))
        ' The last 5 bytes are 語 (2) plus "abc" (3).
        Assert.Equal("語abc", StringLib.RightB("日本語abc", 5))
        ' MidB's start is 1-based by byte: 本 is bytes 3-4 and 語 is bytes 5-6, so 4 bytes give
        ' "本語".
        Assert.Equal("本語", StringLib.MidB("日本語abc", 3, 4))
    End Sub

    ' Hand counts, ANK (incl. half-width kana, 1 byte in Shift_JIS by Python) 1, others 2;
    ' MidA's Start counts bytes from zero.
    <Fact>
    Public Sub AnkWidthCutsAndPadding()
        Assert.Equal(1, StringLib.LenC("ｱ"c))
        Assert.Equal(2, StringLib.LenC("日"c))
        Assert.Equal(3, StringLib.LenA("ｱｲｳ"))
        Assert.Equal(9, StringLib.LenA("日本語abc"))
        ' 日本 uses 4 bytes, and 語 would need bytes 5-6, so a character that would be split is left
        ' out rather than cut.
        Assert.Equal("日本", StringLib.LeftA("日本語abc", 5))
        ' "abc" fills 3 of the 4 bytes, and 語 would straddle the cut, so only "abc" comes back.
        Assert.Equal("abc", StringLib.RightA("日本語abc", 4))
        Assert.Equal("abc", StringLib.MidA("abcdef", 0, 3))
        ' Start 4, counted from zero, falls on 語 (bytes 4-5), and one more byte adds "a", for 3
        ' bytes in all.
        Assert.Equal("語a", StringLib.MidA("日本語abc", 4, 3))
        ' bytes 3-5 are LF, c, d; the LF after a CR is skipped
        Assert.Equal("cd", StringLib.MidA2("ab" & vbCrLf & "cd", 3, 3))
        ' A start at or past the byte length gives an empty string instead of an error, in both
        ' MidA and MidA2.
        Assert.Equal("", StringLib.MidA("abc", 3, 1))
        Assert.Equal("", StringLib.MidA2("abc", 5, 2))
        ' The width is counted in bytes. ｱｲｳ takes 3, so two spaces follow with mode 0. 日本 takes
        ' 4, so two spaces go before it with mode 1.
        Assert.Equal("ｱｲｳ  ", StringLib.PaddStr("ｱｲｳ", 5, 0))
        Assert.Equal("  日本", StringLib.PaddStr("日本", 6, 1))
    End Sub

    <Fact>
    Public Sub ByteLenBelowOneGivesEmpty()
        ' A byte length of 0 gives "" from every cutter.
        Assert.Equal("", StringLib.LeftA("abc", 0))
        Assert.Equal("", StringLib.RightA("abc", 0))
        Assert.Equal("", StringLib.MidA("abc", 0, 0))
        Assert.Equal("", StringLib.MidA2("abc", 0, 0))
    End Sub

    ' Hand values; full-width digits read as ASCII ones, NumberStr drops the fraction.
    <Fact>
    Public Sub ParseNumbers()
        ' Full-width digits and the thousands comma are accepted, so "１,２３４" reads as 1234.
        Assert.Equal(1234, StringLib.atoi("１,２３４"))
        ' atol truncates 12.7 to 12; it does not round.
        Assert.Equal(12L, StringLib.atol("12.7"))
        Assert.Equal(150.0F, StringLib.atof("1.5e2"))
        ' A D exponent marker is read like E: 2 × 10^-3 = 0.002.
        Assert.Equal(0.002, StringLib.atod("2D-3"), 1.0E-15)
        ' A trailing minus sign moves to the front. "1x" is not a number, so the result is "0".
        Assert.Equal("-5", StringLib.NumberStr("5-"))
        Assert.Equal("0", StringLib.NumberStr("1x"))
        ' Full-width digits, point, E and plus map to ASCII, the plus before the exponent is
        ' dropped, and the fraction is kept.
        Assert.Equal("1.5e3", StringLib.NumberStr2("１．５Ｅ＋３"))
    End Sub

    ' Hand-padded texts; too wide gives Leng asterisks.
    <Fact>
    Public Sub FixedWidthNumberText()
        ' The number is right-aligned in the given width, with spaces on the left.
        Assert.Equal("   42", StringLib.itoa(42, 5))
        ' Twelve digits cannot fit in 5 places, so the result is five asterisks.
        Assert.Equal("*****", StringLib.ltoa(123456789012L, 5))
        ' itob shows zero as blanks of the full width. ltob right-aligns -7 in 3 places.
        Assert.Equal("   ", StringLib.itob(0, 3))
        Assert.Equal(" -7", StringLib.ltob(-7L, 3))
        ' itoz pads with zeros. For -5 in width 3, ltoz is expected to give asterisks, not zero
        ' padding.
        Assert.Equal("007", StringLib.itoz(7, 3))
        Assert.Equal("***", StringLib.ltoz(-5L, 3))
        ' 3.14159 at 2 decimals is "3.14", 4 characters right-aligned in 6. For dtoa, 2.5 at 3
        ' decimals needs "2.500", 5 characters, which is more than width 3, so the result is
        ' asterisks.
        Assert.Equal("  3.14", StringLib.ftoa(3.14159F, 6, 2))
        Assert.Equal("***", StringLib.dtoa(2.5, 3, 3))
    End Sub

    ' 5 = binary 101, lowest bit first over 4 bits.
    <Fact>
    Public Sub BitString()
        ' 5 = 1·1 + 0·2 + 1·4 + 0·8, and writing bit 0 first gives "1010".
        Assert.Equal("1010", StringLib.LongToBit(5, 4))
    End Sub

    <Fact>
    Public Sub SplitAndClean()
        Dim dat() As String = Nothing
        ' Empty fields are kept, the trailing one too, so "a,,b," splits into 4 fields.
        StringLib.vbSplit("a,,b,", ",", dat)
        Assert.Equal(New String() {"a", "", "b", ""}, dat)
        ' PreSplit collapses a run of delimiters into one.
        Assert.Equal("a,b", StringLib.PreSplit("a,,,b", ","c))
        ' The comma inside the quoted field stays and the quotes go; only the separating comma
        ' becomes a tab.
        Assert.Equal("a,b" & vbTab & "c", StringLib.CsvToTab("""a,b"",c"))
        ' The string is cut at the first null character, so "cd" is lost.
        Assert.Equal("ab", StringLib.TrimNulls("ab" & ChrW(0) & "cd"))
        ' Ordinary and full-width spaces both count as blank.
        Assert.True(StringLib.IsBlank(" 　"))
        Assert.False(StringLib.IsBlank(" x"))
    End Sub

    ' Hand counts; WordSimilar("ab", "b") matches 1 of 2 cells.
    <Fact>
    Public Sub CountLocateCompare()
        ' Overlapping matches count: "aa" is found at offsets 0 and 1 of "aaa", giving 2.
        Assert.Equal(2, StringLib.CountStr("aaa", "aa"))
        Dim pos() As Integer = Nothing, n As Integer
        ' Positions come back 1-based with element 0 unused: "bc" starts at characters 2 and 5 of
        ' "abcabc".
        StringLib.CountStrEx("abcabc", "bc", pos, n)
        Assert.Equal(2, n)
        Assert.Equal(New Integer() {0, 2, 5}, pos)
        ' The result is the 1-based position of the first difference. For "ab" against "abc", that
        ' is the position just past the shorter string. Equal strings give 0.
        Assert.Equal(3, StringLib.StrDiff("abc", "abd"))
        Assert.Equal(3, StringLib.StrDiff("ab", "abc"))
        Assert.Equal(0, StringLib.StrDiff("abc", "abc"))
        ' Case is ignored, so "abc" against "ABC" scores 100 percent.
        Assert.Equal(100.0, StringLib.WordSimilar("abc", "ABC"), 1.0E-12)
        Assert.Equal(50.0, StringLib.WordSimilar("ab", "b"), 1.0E-12)
    End Sub

    <Fact>
    Public Sub DeleteAndExtract()
        Assert.Equal("abc", StringLib.DelStr("a-b-c", "-"))
        ' Only the last occurrence of "ab" is removed.
        Assert.Equal("ab", StringLib.DelStrLast("abab", "ab"))
        ' The test expects "w", so the digits before "kg" are removed along with it.
        Assert.Equal("w", StringLib.DelStrLast2("w12kg", "kg"))
        ' DelStrLeft drops the text before the marker and keeps the marker. DelStrRight drops the
        ' marker and everything after it.
        Assert.Equal("Xcd", StringLib.DelStrLeft("abXcd", "X"))
        Assert.Equal("ab", StringLib.DelStrRight("abXcd", "X"))
        ' Both delimiters and the text between them are removed, and multi-character delimiters
        ' work the same way.
        Assert.Equal("ad", StringLib.DelStrRange("a(bc)d", "(", ")"))
        Assert.Equal("ab", StringLib.DelStrRange("a<!--x-->b", "<!--", "-->"))
        ' Only the text between the delimiters is returned, and "" comes back when they are
        ' absent.
        Assert.Equal("bc", StringLib.GetStrRange("a(bc)d", "(", ")"))
        Assert.Equal("abc", StringLib.GetStrRange("x<<abc>>y", "<<", ">>"))
        Assert.Equal("", StringLib.GetStrRange("abc", "(", ")"))
    End Sub

    ' The program folder holds the running assemblies.
    <Fact>
    Public Sub ProgramFolder()
        Assert.True(IO.File.Exists(IO.Path.Combine(FileLib.AppPath(), "maxacct.exe")))
    End Sub

    ' Codes from the doc comments; a file held open elsewhere gives 2, a ready fixed drive 0.
    <Fact>
    Public Sub StatusChecks()
        Dim f = MakeFile("a.txt"), missing = IO.Path.Combine(Tmp, "none")
        ' The codes used here are 0 for present, 1 for missing and 2 for in use.
        Assert.Equal(0, FileLib.CheckDrive(Tmp))
        Assert.Equal(0, FileLib.CheckFolder(Tmp))
        Assert.Equal(1, FileLib.CheckFolder(missing))
        Assert.True(FileLib.FileExist(f))
        Assert.False(FileLib.FileExist(missing))
        Assert.Equal(0, FileLib.CheckFile(f))
        Assert.Equal(1, FileLib.CheckFile(missing))
        Assert.Equal(0, FileLib.CheckPath(f))
        ' A file under a missing folder gives 1 from CheckPath.
        Assert.Equal(1, FileLib.CheckPath(IO.Path.Combine(missing, "a.txt")))
        ' FileShare.None blocks other opens while the Using block is open, which makes both checks
        ' report the file as in use.
        Using IO.File.Open(f, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None)
            Assert.Equal(2, FileLib.CheckFile(f))
            Assert.Equal(2, FileLib.CheckPath(f))
        End Using
    End Sub

    ' No short names here, so the long name is the path itself; "*.txt" matches two files.
    <Fact>
    Public Sub LongFileName()
        Dim f = MakeFile("a.txt")
        MakeFile("b.txt")
        Assert.Equal(f, FileLib.GetLongFileName(f))
        ' A wildcard that matches more than one file does not resolve to a single name, so the
        ' result is "".
        Assert.Equal("", FileLib.GetLongFileName(IO.Path.Combine(Tmp, "*.txt")))
    End Sub

    ' _0000001.tmp is taken, so the next free name is _0000002.tmp.
    <Fact>
    Public Sub TempFileName()
        MakeFile("_0000001.tmp")
        ' Numbering starts at _0000001.tmp and skips names already taken.
        Assert.Equal(IO.Path.Combine(Tmp, "_0000002.tmp"), FileLib.GetTempFileName(Tmp))
    End Sub

    ' Folder with sub/, a.txt, b.csv, c.txt; lists are 1-based, *.txt before *.csv.
    <Fact>
    Public Sub Listing()
        Dim a = MakeFile("a.txt"), b = MakeFile("b.csv"), c = MakeFile("c.txt")
        IO.Directory.CreateDirectory(IO.Path.Combine(Tmp, "sub"))
        Dim list() As String = Nothing, n As Integer
        ' GetFolderList returns only subfolders, 1-based with element 0 Nothing. The order of file
        ' lists is not fixed, so the tests sort them, and Nothing sorts first.
        Assert.Equal(0, FileLib.GetFolderList(Tmp, list, n))
        Assert.Equal(New String() {Nothing, IO.Path.Combine(Tmp, "sub")}, list)
        Assert.Equal(0, FileLib.GetFileList(Tmp, list, n))
        Assert.Equal(3, n)
        Array.Sort(list)
        Assert.Equal(New String() {Nothing, a, b, c}, list)
        Assert.Equal(0, FileLib.GetFileListWC(Tmp, "*.txt", list, n))
        Assert.Equal(2, n)
        Array.Sort(list)
        Assert.Equal(New String() {Nothing, a, c}, list)
        ' Extensions separated by "|" are listed in the order given: the two .txt files come
        ' first, then b.csv at position 3.
        Assert.Equal(0, FileLib.GetFileListExt(Tmp, "txt|csv", list, n))
        Assert.Equal(3, n)
        Assert.Equal(b, list(3))
    End Sub

    <Fact>
    Public Sub CreateAndDelete()
        Dim d = IO.Path.Combine(Tmp, "x", "y"), f = MakeFile("a.txt")
        ' MakeFolder creates the missing parent x along the way, and DeleteFolder then removes x
        ' together with y.
        Assert.Equal(0, FileLib.MakeFolder(d))
        Assert.True(IO.Directory.Exists(d))
        Assert.Equal(0, FileLib.DeleteFolder(IO.Path.Combine(Tmp, "x")))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(Tmp, "x")))
        Assert.Equal(0, FileLib.DeleteFile(f))
        Assert.False(IO.File.Exists(f))
    End Sub

    <Fact>
    Public Sub CopyRenameSwap()
        Dim a = MakeFile("a.txt", "A"), b = IO.Path.Combine(Tmp, "b.txt"), c = IO.Path.Combine(Tmp, "c.txt")
        Assert.Equal(0, FileLib.CopyFile(a, b))
        Assert.Equal("A", IO.File.ReadAllText(b))
        ' A copy into a missing folder fails and leaves a read-only source read-only.
        IO.File.SetAttributes(b, IO.FileAttributes.ReadOnly)
        ' A copy into a missing folder returns -1, and the source's attributes are unchanged
        ' afterwards.
        Assert.Equal(-1, FileLib.CopyFile(b, IO.Path.Combine(Tmp, "none", "d.txt")))
        Assert.Equal(IO.FileAttributes.ReadOnly, IO.File.GetAttributes(b))
        IO.File.SetAttributes(b, IO.FileAttributes.Normal)
        Assert.Equal(0, FileLib.RenameFile(b, c))
        Assert.False(IO.File.Exists(b))
        IO.File.WriteAllText(c, "C")
        ' SwapPathName exchanges the two files, so each name now holds the other's contents.
        Assert.Equal(0, FileLib.SwapPathName(a, c))
        Assert.Equal("C", IO.File.ReadAllText(a))
        Assert.Equal("A", IO.File.ReadAllText(c))
    End Sub

    ' By hand on "/" paths.
    <Fact>
    Public Sub BuildAndSplitPaths()
        Dim folder As String = Nothing, name As String = Nothing, ext As String = Nothing
        Assert.Equal("/d/a.txt", FileLib.MakePathName("/d", "a.txt"))
        ' The extension is accepted with or without its leading dot.
        Assert.Equal("/d/a.txt", FileLib.MakePathNameExt("/d", "a", "txt"))
        Assert.Equal("/d/a.txt", FileLib.MakePathNameExt("/d", "a", ".txt"))
        Assert.Equal("/d", FileLib.GetFolderName("/d/a.txt"))
        Assert.Equal("a.txt", FileLib.GetFileName("/d/a.txt"))
        Assert.Equal(0, FileLib.SepPathName("/d/a.txt", folder, name))
        Assert.Equal({"/d", "a.txt"}, {folder, name})
        ' Name and extension are split at the last dot. A name without a dot returns -1, and
        ' SepFileNameExt then gives the whole name with an empty extension.
        Assert.Equal(0, FileLib.SepPathNameExt("/d/a.b.txt", folder, name, ext))
        Assert.Equal({"/d", "a.b", "txt"}, {folder, name, ext})
        Assert.Equal(-1, FileLib.SepPathNameExt("/d/a", folder, name, ext))
        Assert.Equal(0, FileLib.SepFileNameExt("a.txt", name, ext))
        Assert.Equal({"a", "txt"}, {name, ext})
        Assert.Equal(-1, FileLib.SepFileNameExt("a", name, ext))
        Assert.Equal({"a", ""}, {name, ext})
    End Sub

    ' The first ready drive's own label names it; a label no drive has gives "".
    <Fact>
    Public Sub DriveByName()
        Dim d = Array.Find(IO.DriveInfo.GetDrives(), Function(x) x.IsReady)
        ' GetDriveByName maps a volume label to the drive's root name, as DriveInfo reports it.
        Assert.Equal(d.Name, FileLib.GetDriveByName(d.VolumeLabel))
        Assert.Equal("", FileLib.GetDriveByName("no such label " & IO.Path.GetRandomFileName()))
    End Sub

    ' Five bytes written, the write time set by hand.
    <Fact>
    Public Sub FileSizeAndTime()
        Dim f = MakeFile("a.txt", "12345"), t = New Date(2020, 1, 2, 3, 4, 5)
        IO.File.SetLastWriteTime(f, t)
        Assert.Equal(5L, FileLib.GetFileSize(f))
        ' The last write time comes back exactly as it was set. A missing file gives -1 for the
        ' size and Date.MinValue for the time.
        Assert.Equal(t, FileLib.GetFileTime(f))
        Assert.Equal(-1L, FileLib.GetFileSize(IO.Path.Combine(Tmp, "none")))
        Assert.Equal(Date.MinValue, FileLib.GetFileTime(IO.Path.Combine(Tmp, "none")))
    End Sub

    ' Checks the file routines make: blank names, missing folders and the like, with their codes.
    <Fact>
    Public Sub BlankNamesAndMissingFolders()
        Dim a = MakeFile("a.txt"), b = MakeFile("b.txt"), missing = IO.Path.Combine(Tmp, "none")
        Dim list() As String = Nothing, n As Integer
        ' A blank name is treated as missing; it is not an error.
        Assert.False(FileLib.FileExist(" "))
        Assert.Equal("", FileLib.GetLongFileName(" "))
        Assert.Equal("", FileLib.GetTempFileName(" "))
        Assert.Equal("", FileLib.GetTempFileName(missing))
        Assert.Equal(1, FileLib.GetFolderList(missing, list, n))
        Assert.Equal(1, FileLib.GetFileList(missing, list, n))
        Assert.Equal(1, FileLib.GetFileListWC(missing, "*", list, n))
        ' A blank pattern or extension list returns 2, while a missing folder returns 1.
        Assert.Equal(2, FileLib.GetFileListWC(Tmp, " ", list, n))
        Assert.Equal(1, FileLib.GetFileListExt(missing, "txt", list, n))
        Assert.Equal(2, FileLib.GetFileListExt(Tmp, " ", list, n))
        Assert.Equal(1, FileLib.MakeFolder(" "))
        Assert.Equal(1, FileLib.DeleteFolder(" "))
        ' Deleting a folder or file that is already gone returns 0.
        Assert.Equal(0, FileLib.DeleteFolder(missing))
        Assert.Equal(1, FileLib.DeleteFile(" "))
        Assert.Equal(0, FileLib.DeleteFile(missing))
        ' CopyFile codes: 1 for a blank source, 2 for a target that differs only by a trailing
        ' blank, 3 for a missing source, 4 for an existing target.
        Assert.Equal(1, FileLib.CopyFile(" ", b))
        Assert.Equal(2, FileLib.CopyFile(a, a & " "))
        Assert.Equal(3, FileLib.CopyFile(missing, b))
        Assert.Equal(4, FileLib.CopyFile(a, b))
        ' RenameFile codes: 1 for a blank new name, 2 for the same name, 3 for a missing source, 4
        ' for an existing target.
        Assert.Equal(1, FileLib.RenameFile(a, " "))
        Assert.Equal(2, FileLib.RenameFile(a, a))
        Assert.Equal(3, FileLib.RenameFile(missing, b))
        Assert.Equal(4, FileLib.RenameFile(a, b))
    End Sub

End Class
