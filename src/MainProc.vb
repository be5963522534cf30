''' <summary>
''' Lists the .dat files in the folder above the application's folder, lets the user pick one, and
''' reads a group count followed by one tab-separated line of values per group. It keeps each
''' group's mean and SD and prints the values in a table, with groups as columns, to both the
''' console and a .TXT report. It then fills the lauint point and weight tables, passes the groups
''' to StatLib.maxttestSLB, and writes the SLB values, the statistic and the one-sided p. The report
''' is closed before it is opened in Notepad.
''' </summary>
module MainProc

    Sub Main()

        ' calculate maximal accuracy t-test

        Dim i, j, MNT, MXN, ItoJ() As Integer
        Dim tmax, mean, sd, aux As Double
        Dim Sdata(,), Vdata() As Double
        Dim mess, infn, outfn, mystring, dline, dataFolder, strN, strMean, strSD As String
        Dim Datas() As String
        Dim Fields() As String
        Dim infile, outfile As Integer

        mystring = StringLib.DelStrLast(FileLib.AppPath, IO.Path.DirectorySeparatorChar)
        ' Keeps the path up to and including its last separator, so dataFolder ends in one.
        dataFolder = Left(mystring, InStrRev(mystring, IO.Path.DirectorySeparatorChar))
        ReDim Datas(1)
        ' Datas comes back 1-based with MNT names, so the list shown to the user is numbered from
        ' 1.
        FileLib.GetFileListWC(dataFolder, "*.dat", Datas, MNT)
        Console.WriteLine(" DATA List:")
        Console.WriteLine("")
        For i = 1 To MNT
            Console.WriteLine(" " & CStr(i) & ".  " & FileLib.GetFileName(Datas(i)))

        Next

        Console.WriteLine("")
        Console.Write(" Enter DATA No. > ")
        i = StringLib.atoi(Console.ReadLine())
        ' Any choice outside 1..MNT ends the run before any file is opened.
        If i < 1 Or i > MNT Then
            Exit Sub
        End If

        ' The ".DAT" replace ignores case, so it matches whatever the file's case. The report goes
        ' beside the input with a .TXT extension.
        infn = Datas(i)
        outfn = Replace(infn, ".DAT", ".TXT", Compare:=CompareMethod.Text)
        ' Each FreeFile call is followed by its FileOpen, so the output file gets a different
        ' number from the input file.
        infile = FreeFile()
        FileOpen(infile, infn, OpenMode.Input)
        outfile = FreeFile()
        FileOpen(outfile, outfn, OpenMode.Output)

        IntegLib.laupw()

        PrintLine(outfile, "max acc. t Test")
        Console.WriteLine("")
        Console.WriteLine("max acc. t Test")
        ' The first value in the file is the number of groups, MXN; zero or less ends the run.
        Input(infile, MXN)
        If MXN < 1 Then
            Exit Sub
        End If

        mess = "-----"
        mystring = "  No."
        strN = "    N"
        strMean = " Mean"
        strSD = " S.D."
        ReDim ItoJ(MXN)
        ReDim Sdata(MXN, 1)
        For i = 1 To MXN
            dline = LineInput(infile)
            ' A blank line stops reading early, and each later group keeps size 0 in ItoJ.
            If StringLib.IsBlank(dline) Then Exit For
            Fields = Split(dline, vbTab)
            ReDim Vdata(1)
            ' MNT is reused as this line's value count, so after the loop it holds the last
            ' group's size, and that value goes to maxttestSLB.
            MNT = 0
            For j = LBound(Fields) To UBound(Fields)
                MNT = MNT + 1
                ReDim Preserve Vdata(MNT)
                Vdata(MNT) = StringLib.atod(Fields(j))
            Next
            StatLib.MeanSD(Vdata, MNT, mean, sd, aux)
            ItoJ(i) = MNT
            ' ReDim Preserve can only widen the last dimension, so the columns grow to the longest
            ' group: sizes 5, 8 and 6 give Sdata(MXN, 8).
            If MNT > UBound(Sdata, 2) Then ReDim Preserve Sdata(MXN, MNT)
            For j = 1 To MNT
                Sdata(i, j) = Vdata(j)
            Next
            ' Each group adds one 10-character column to every header line, so the dashed rule is
            ' 5 + 10 per group + 2 long.
            mess = mess + "----------"
            mystring = mystring + StringLib.ltoa(i, 10)
            strN = strN + StringLib.ltoa(MNT, 10)
            strMean = strMean + StringLib.dtoa(mean, 10, 3)
            strSD = strSD + StringLib.dtoa(sd, 10, 3)
        Next


        mess = mess + "--"
        Console.WriteLine("")
        Console.WriteLine(mess)
        Console.WriteLine(mystring)
        Console.WriteLine(mess)

        PrintLine(outfile, "")
        PrintLine(outfile, mess)
        PrintLine(outfile, mystring)
        PrintLine(outfile, mess)

        ' Rows are observation numbers; a group shorter than j prints 10 spaces so later columns
        ' stay aligned.
        For j = 1 To UBound(Sdata, 2)
            mystring = StringLib.ltoa(j, 5)
            For i = 1 To MXN
                If j > ItoJ(i) Then
                    mystring = mystring + Space(10)
                Else
                    mystring = mystring + StringLib.dtoa(Sdata(i, j), 10, 2)
                End If
            Next

            Console.WriteLine(mystring)
            PrintLine(outfile, mystring)
        Next

        Console.WriteLine(mess)
        Console.WriteLine(strN)
        Console.WriteLine(strMean)
        Console.WriteLine(strSD)
        Console.WriteLine(mess)
        Console.WriteLine("")
        Console.WriteLine("calculating ...")

        PrintLine(outfile, mess)
        PrintLine(outfile, strN)
        PrintLine(outfile, strMean)
        PrintLine(outfile, strSD)
        PrintLine(outfile, mess)

        Dim SLB(), p As Double
        Dim imax As Integer
        Dim msg As String
        msg = ""
        ' Entries 1..MXN-1 are printed as SLB(i,i) and entry MXN as the linear one.
        ReDim SLB(MXN)
        StatLib.maxttestSLB(Sdata, ItoJ, MXN, MNT, tmax, imax, SLB, p, msg)

        Console.WriteLine("")

        For i = 1 To MXN - 1
            Console.WriteLine(" SLB(" & i & "," & i & ")    = " & StringLib.dtoa(SLB(i), 10, 3))
        Next
        Console.WriteLine(" SLB(Linear) = " & StringLib.dtoa(SLB(MXN), 10, 3))
        Console.WriteLine(" max acc. t Test = " & StringLib.dtoa(tmax, 10, 5))
        Console.WriteLine("")
        Console.WriteLine(" p (one-sided) = " & p & " " & msg)

        PrintLine(outfile, "")

        For i = 1 To MXN - 1
            PrintLine(outfile, " SLB(" & i & "," & i & ") =    " & StringLib.dtoa(SLB(i), 10, 3))
        Next
        PrintLine(outfile, " SLB(Linear) = " & StringLib.dtoa(SLB(MXN), 10, 3))
        PrintLine(outfile, "")
        PrintLine(outfile, " max acc. t Test = " & StringLib.dtoa(tmax, 10, 5))
        PrintLine(outfile, "")
        PrintLine(outfile, " p (one-sided) = " & p & " " & msg)

        FileClose(infile)
        FileClose(outfile)

        ' The one-second pause runs after both files are closed and before Notepad opens the
        ' report.
        System.Threading.Thread.Sleep(1000)
        Shell("notepad.exe """ & outfn & """", AppWinStyle.NormalFocus)


    End Sub

End Module
