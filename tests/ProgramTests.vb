Imports Xunit

' The max-t routines share StatLib's module variables, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ProgramTests

    ' Runs MainProc.Main as a user would: NAME.dat in the folder above the program's folder, the
    ' entry typed at the prompt, stubs/ on PATH for the Notepad stand-in. Returns the report path.
    Private Shared Function RunMain(entry As String) As String
        Dim dataDir = IO.Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar))
        For Each f In IO.Directory.GetFiles(dataDir)
            IO.File.Delete(f)
        Next
        IO.File.WriteAllText(IO.Path.Combine(dataDir, "groups.dat"),
            "3" & vbLf & "10.1" & vbTab & "11.2" & vbTab & "9.8" & vbTab & "10.5" & vbLf &
            "11.0" & vbTab & "12.1" & vbTab & "11.5" & vbTab & "12.0" & vbLf &
            "13.2" & vbTab & "12.8" & vbTab & "13.9" & vbTab & "14.1" & vbLf)
        Dim stubs = dataDir
        Do Until IO.Directory.Exists(IO.Path.Combine(stubs, "stubs"))
            stubs = IO.Path.GetDirectoryName(stubs)
        Loop
        Environment.SetEnvironmentVariable("PATH", IO.Path.Combine(stubs, "stubs") & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim oldIn = Console.In, oldOut = Console.Out
        Console.SetIn(New IO.StringReader(entry & vbLf))
        Console.SetOut(New IO.StringWriter())
        Try
            MainProc.Main()
        Finally
            Console.SetIn(oldIn)
            Console.SetOut(oldOut)
        End Try
        Return IO.Path.Combine(dataDir, "groups.TXT")
    End Function

    <Fact>
    Public Sub ReportOfMaxAccTTest()
        Dim report = IO.File.ReadAllText(RunMain("1"))
        Assert.Contains(" Mean    10.400    11.650    13.500", report)
        Assert.Contains(" S.D.     0.606     0.507     0.606", report)
        Assert.Contains(" SLB(1,1) =         1.408", report)
        Assert.Contains(" SLB(2,2) =         1.708", report)
        Assert.Contains(" SLB(Linear) =      2.078", report)
        Assert.Contains(" max acc. t Test =    7.03562", report)
        Assert.Matches("p \(one-sided\) = \S+ \*\*\*", report)
    End Sub

    <Theory>
    <InlineData("a")>
    <InlineData("2")>
    Public Sub WrongEntryWritesNoReport(entry As String)
        Assert.False(IO.File.Exists(RunMain(entry)))
    End Sub

End Class
