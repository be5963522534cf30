''' <summary>
''' Sorting, de-duplication, search and run-grouping helpers for arrays. Most use positions from 1
''' or from a start position the caller gives, and element 0 goes unused. Each sort comes in two
''' forms: an in-place form that reorders Data, and an IX form that only reads Data and fills Indx
''' with positions so that Data(Indx(k)) runs in order. Among the sorts, a 2 suffix gives descending
''' order; in the two-key sorts only the second key descends. Shell sorts use the gap series 1, 3,
''' 7, 16, 37, ... from h = floor(2.25h) + 1, and the quicksorts split around the last element of
''' each range using a fixed stack of bounds. The UniMap routines record where each run of equal
''' adjacent values ends, and QFindDbl expects ascending data.
''' </summary>
Module SortLib


    '/////////////////////////// Shell Sorts

    Public Sub SortStrDblIX(ByVal StrData As String(), _
                            ByVal DblData As Double(), _
                            ByVal Count As Integer, _
                            ByRef Indx() As Integer)

        ' Sorts positions 1..Count of the two parallel arrays by StrData ascending, and by DblData
        ' ascending where the strings are equal. Only Indx is written, so afterwards
        ' StrData(Indx(1)), StrData(Indx(2)), ... run in order. Indx needs room up to index Count.
        Dim i As Integer, j As Integer, s As Integer, h As Integer, hd As Integer, m As Integer
        Dim gaps(32) As Integer

        ' Builds the gap series h(k+1) = floor(2.25 h(k)) + 1 until the next gap would exceed
        ' Count; m counts the gaps kept. For Count = 10 the gaps are 1, 3, 7, because the next
        ' one, 16, is too big. So m = 3 and the passes use 7, then 3, then 1. The final pass with
        ' gap 1 is what leaves the whole range ordered.
        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        ' Each position starts as its own index; the passes below move index values and never the
        ' data.
        For i = 1 To Count
            Indx(i) = i
        Next i

        For s = m To 1 Step -1
            h = gaps(s)
            'insertion sort
            For i = h + 1 To Count
                ' j is the index being inserted and hd the slot it may take. Earlier entries h
                ' apart are shifted up one gap until one is found that should stay before j.
                j = Indx(i)
                hd = i
                ' The test sits at the bottom because the first comparison is always in range: i
                ' starts at h + 1, so hd - h is at least 1 on entry.
                Do
                    ' A smaller string ends the scan. An equal string ends it only when its double
                    ' is also smaller. A larger string, or an equal string with an equal or larger
                    ' double, falls through to the shift, so entries equal on both keys are moved
                    ' past each other. String ordering follows Option Compare.
                    Select Case StrData(Indx(hd - h))
                        Case Is < StrData(j)
                            Exit Do
                        Case StrData(j) ' equal
                            If (DblData(Indx(hd - h)) < DblData(j)) Then
                                Exit Do
                            End If
                    End Select

                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                Loop While (hd - h >= 1)
                ' hd is the lowest slot reached; the loop condition stops before hd - h falls
                ' below 1, so Indx(0) is never read.
                Indx(hd) = j
            Next i
        Next s


    End Sub

    ''' <summary>
    ''' Works like SortStrDblIX except for the tie rule, which gives DblData descending within each
    ''' string. For example, items ("b",1), ("a",5), ("a",9) come out in index order 3, 2, 1.
    ''' </summary>
    Public Sub SortStrDblIX2(ByVal StrData As String(), _
                            ByVal DblData As Double(), _
                            ByVal Count As Integer, _
                            ByRef Indx() As Integer)

        Dim i As Integer, j As Integer, s As Integer, h As Integer, hd As Integer, m As Integer
        Dim gaps(32) As Integer

        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = 1 To Count
            Indx(i) = i
        Next i

        For s = m To 1 Step -1
            h = gaps(s)
            'insertion sort
            For i = h + 1 To Count
                j = Indx(i)
                hd = i
                Do
                    Select Case StrData(Indx(hd - h))
                        Case Is < StrData(j)
                            Exit Do
                        Case StrData(j) ' equal
                            ' Here the earlier entry stays when its double is at least j's, which
                            ' orders doubles from high to low; entries equal on both keys now stay
                            ' in place.
                            If (DblData(Indx(hd - h)) >= DblData(j)) Then
                                Exit Do
                            End If
                    End Select

                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                Loop While (hd - h >= 1)
                Indx(hd) = j
            Next i
        Next s


    End Sub

    ''' <summary>
    ''' Orders positions 1..Count by LngData ascending, then by DblData ascending for equal longs,
    ''' writing only Indx.
    ''' </summary>
    Public Sub SortLngDblIX(ByVal LngData As Long(), _
                               ByVal DblData As Double(), _
                               ByVal Count As Integer, _
                               ByRef Indx() As Integer)

        Dim i As Integer, j As Integer, s As Integer, h As Integer, hd As Integer, m As Integer
        Dim gaps(32) As Integer

        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = 1 To Count
            Indx(i) = i
        Next i

        For s = m To 1 Step -1
            h = gaps(s)
            'insertion sort
            For i = h + 1 To Count
                j = Indx(i)
                hd = i
                Do
                    ' The first case covers both a larger and an equal long. Only an equal long
                    ' with a smaller double ends the scan there. A larger long, or an equal long
                    ' whose double is not smaller, leaves the Select and shifts. A smaller long
                    ' reaches Case Else and ends the scan.
                    Select Case LngData(Indx(hd - h))
                        Case Is >= LngData(j)
                            If LngData(Indx(hd - h)) = LngData(j) Then
                                If (DblData(Indx(hd - h)) < DblData(j)) Then
                                    Exit Do
                                End If
                            End If
                        Case Else
                            Exit Do
                    End Select


                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                Loop While (hd - h >= 1)
                Indx(hd) = j
            Next i
        Next s

    End Sub

    ''' <summary>
    ''' Works like SortLngDblIX but with DblData descending within equal longs.
    ''' </summary>
    Public Sub SortLngDblIX2(ByVal LngData As Long(), _
                               ByVal DblData As Double(), _
                               ByVal Count As Integer, _
                               ByRef Indx() As Integer)

        Dim i As Integer, j As Integer, s As Integer, h As Integer, hd As Integer, m As Integer
        Dim gaps(32) As Integer

        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = 1 To Count
            Indx(i) = i
        Next i

        For s = m To 1 Step -1
            h = gaps(s)
            'insertion sort
            For i = h + 1 To Count
                j = Indx(i)
                hd = i
                Do
                    Select Case LngData(Indx(hd - h))
                        Case Is >= LngData(j)
                            If LngData(Indx(hd - h)) = LngData(j) Then
                                ' Keeping the earlier entry when its double is greater or equal
                                ' gives the descending second key, and pairs equal on both keys
                                ' are not moved past each other.
                                If (DblData(Indx(hd - h)) >= DblData(j)) Then
                                    Exit Do
                                End If
                            End If
                        Case Else
                            Exit Do
                    End Select


                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                Loop While (hd - h >= 1)
                Indx(hd) = j
            Next i
        Next s

    End Sub

    ''' <summary>
    ''' Sorts Data(Start .. Start + Count - 1) ascending through Indx, which receives absolute
    ''' positions in that range, so Data(Indx(Start)) ends up smallest. Data is only read. With
    ''' Count below 2 or a negative Start it returns before touching Indx, which then holds whatever
    ''' the caller left there.
    ''' </summary>
    Public Sub SortLngIX(ByVal Data() As Long, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub
        Dim s As Integer, j As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer
        Dim gaps(32) As Integer
        l = Start
        ' l and u are inclusive bounds; with Start = 1 and Count = 5 they are 1 and 5.
        u = Start + Count - 1
        m = 32
        h = 1
        ' The gap series is limited by Count rather than by u, so Start has no effect on which
        ' gaps are used.
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s

        For s = l To u
            Indx(s) = s
        Next s

        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                ' Starting s at l + h keeps the first comparison at hd - h >= l, inside the range.
                j = Indx(s)
                hd = s
                ' The strict > leaves an earlier entry with an equal value where it is. The check
                ' after each shift ends the walk once the next slot down would fall below l.
                Do While (Data(Indx(hd - h)) > Data(j))
                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Indx(hd) = j
            Next s
        Next s1

    End Sub

    ''' <summary>
    ''' Sorts Data(Start .. Start + Count - 1) ascending in place with the same shell passes;
    ''' positions outside that range are never read or written.
    ''' </summary>
    Public Sub SortInt(ByRef Data() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub
        Dim s As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer, d As Integer
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                ' d keeps the value being inserted, because its own slot is overwritten by the
                ' first shift.
                d = Data(s)
                hd = s
                Do While (Data(hd - h) > d)
                    Data(hd) = Data(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Data(hd) = d
            Next s
        Next s1
    End Sub


    ''' <summary>
    ''' Descending form of SortInt: the only change is the &lt; in the shift test, so larger values
    ''' move toward Start.
    ''' </summary>
    Public Sub SortInt2(ByRef Data() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub
        Dim s As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer, d As Integer
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                d = Data(s)
                hd = s
                Do While (Data(hd - h) < d)
                    Data(hd) = Data(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Data(hd) = d
            Next s
        Next s1
    End Sub

    ''' <summary>
    ''' Index form of SortInt: ascending over Start..Start + Count - 1, with Indx holding absolute
    ''' positions in that range and Data left unchanged. The early return again leaves Indx
    ''' unfilled.
    ''' </summary>
    Public Sub SortIntIX(ByVal Data() As Integer, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer, j As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = l To u
            Indx(i) = i
        Next i
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For i = l + h To u
                j = Indx(i)
                hd = i
                ' Comparing Data(Indx(...)) with Data(j) sorts the indices by the values they
                ' point to; j is an index, not a value.
                Do While (Data(Indx(hd - h)) > Data(j))
                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Indx(hd) = j
            Next i
        Next s1


    End Sub

    ''' <summary>
    ''' Double form of SortInt: ascending and in place over Data(Start .. Start + Count - 1).
    ''' </summary>
    Public Sub SortDbl(ByRef Data() As Double, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim s As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer, d As Double
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                d = Data(s)
                hd = s
                Do While (Data(hd - h) > d)
                    Data(hd) = Data(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Data(hd) = d
            Next s
        Next s1
    End Sub

    ''' <summary>
    ''' Descending double sort in place; the largest values end nearest Start.
    ''' </summary>
    Public Sub SortDbl2(ByRef Data() As Double, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim s As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer, d As Double
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                d = Data(s)
                hd = s
                Do While (Data(hd - h) < d)
                    Data(hd) = Data(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Data(hd) = d
            Next s
        Next s1
    End Sub


    ''' <summary>
    ''' Index form of SortDbl, ascending. Data is only read, and Indx(Start .. Start + Count - 1)
    ''' receives the order.
    ''' </summary>
    Public Sub SortDblIX(ByVal Data() As Double, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer, j As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = l To u
            Indx(i) = i
        Next i
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For i = l + h To u
                j = Indx(i)
                hd = i
                Do While (Data(Indx(hd - h)) > Data(j))
                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Indx(hd) = j
            Next i
        Next s1


    End Sub

    ''' <summary>
    ''' Index form of SortDbl2: Data(Indx(Start)) ends as the largest value.
    ''' </summary>
    Public Sub SortDblIX2(ByVal Data() As Double, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer, j As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i

        For i = l To u
            Indx(i) = i
        Next i
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For i = l + h To u
                j = Indx(i)
                hd = i
                Do While (Data(Indx(hd - h)) < Data(j))
                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Indx(hd) = j
            Next i
        Next s1


    End Sub

    ''' <summary>
    ''' Ascending in-place string sort over Data(Start .. Start + Count - 1). The &gt; on strings
    ''' follows the project's Option Compare setting, which is binary by default; under binary
    ''' compare "B" sorts before "a".
    ''' </summary>
    Public Sub SortStr(ByRef Data() As String, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim s As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer, d As String
        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For s = 1 To 32
            gaps(s) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = s
                Exit For
            End If
        Next s
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For s = l + h To u
                d = Data(s)
                hd = s
                Do While (Data(hd - h) > d)
                    Data(hd) = Data(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Data(hd) = d
            Next s
        Next s1

    End Sub


    ''' <summary>
    ''' Index form of SortStr: the strings stay in place, and Indx(Start .. Start + Count - 1) is
    ''' permuted so that Data(Indx(k)) ascends.
    ''' </summary>
    Public Sub SortStrIX(ByVal Data() As String, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer, j As Integer, s1 As Integer, h As Integer, hd As Integer, m As Integer
        Dim l As Integer, u As Integer

        Dim gaps(32) As Integer
        l = Start
        u = Start + Count - 1
        m = 32
        h = 1
        For i = 1 To 32
            gaps(i) = h
            h = Convert.ToInt32(Math.Floor(h * 2.25)) + 1
            If (h > Count) Then
                m = i
                Exit For
            End If
        Next i
        For i = l To u
            Indx(i) = i
        Next i
        For s1 = m To 1 Step -1
            h = gaps(s1)
            'insertion sort
            For i = l + h To u
                j = Indx(i)
                hd = i
                Do While (Data(Indx(hd - h)) > Data(j))
                    Indx(hd) = Indx(hd - h)
                    hd = hd - h
                    If (hd - h < l) Then
                        Exit Do
                    End If
                Loop
                Indx(hd) = j
            Next i
        Next s1


    End Sub


    '/////////////////////////// Quick Sorts

    Public Sub QSortInt(ByRef Data() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        ' Sorts Data(Start .. Start + Count - 1) ascending in place with a quicksort that does not
        ' recurse. Each pass splits the live range l..u around its last element, then works on one
        ' side and defers the other on the stacks below.
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, x As Integer, j As Integer
        Dim d As Integer
        ' lstack and ustack hold the bounds of each deferred range. The larger side of
        ' every split is pushed and the smaller one is worked on next, so each push at least
        ' halves the live range; for any Integer count that is at most 31 pushes above the base
        ' entry, which fits the 32 slots.
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        ' Slot 1 holds the full range as a base entry. It is only popped to end the loop, because
        ' popping it sets s to 0.
        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                ' The pivot is the last element of the range. It stays at u during the scan
                ' because j is decremented before each use and so never reaches u.
                d = Data(u)

                ' i scans up from l and j down from u. i stops at u at the latest, since Data(u)
                ' equals d and satisfies >=.
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    ' i stops on an element at least as large as the pivot. j then moves down to
                    ' one no larger than the pivot, or to l, and the two are swapped. Elements
                    ' equal to the pivot stop both scans.
                    If (Data(i) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(j) <= d

                        x = Data(i)
                        Data(i) = Data(j)
                        Data(j) = x
                        ' When j <= i the scans have crossed, and the swap just made went one step
                        ' too far; the rotation below undoes it.
                        If (j <= i) Then Exit While

                    End If

                End While
                ' The rotation restores Data(j) from that extra swap, puts the pivot at i and
                ' moves the old Data(i) to u. Afterwards Data(l .. i-1) <= pivot <= Data(i+1 ..
                ' u), and position i holds its final value. For example, {3, 8, 1, 5} with pivot 5
                ' becomes {3, 1, 5, 8} with i = 3.
                x = Data(j)
                Data(j) = Data(i)
                Data(i) = Data(u)
                Data(u) = x

                s = s + 1
                ' i - l and u - i are the sizes of the left and right parts. For l = 1, u = 10, i
                ' = 3 the left part has 2 items and the right part 7, so 4..10 is pushed and work
                ' continues on 1..2.
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                ' An empty or one-element range needs no work, so the top deferred range is
                ' popped. Popping the base entry drops s to 0 and ends the sort.
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' Index form of QSortInt. Indx(Start .. Start + Count - 1) is filled with its own positions
    ''' and then split by the values it points to, so Data is only read. With Count &lt; 2 or Start
    ''' &lt; 0 it returns without filling Indx.
    ''' </summary>
    Public Sub QSortIntIX(ByVal Data() As Integer, _
                    ByRef Indx() As Integer, _
                    ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, x As Integer, j As Integer
        Dim d As Integer
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1

        For i = l To u
            Indx(i) = i
        Next i


        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                ' The pivot value is read once through Indx(u); x swaps index entries, never data.
                d = Data(Indx(u))
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(Indx(i)) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(Indx(j)) <= d

                        x = Indx(i)
                        Indx(i) = Indx(j)
                        Indx(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                ' Same three-way rotation as in QSortInt, applied to index entries, leaving the
                ' pivot's index at position i.
                x = Indx(j)
                Indx(j) = Indx(i)
                Indx(i) = Indx(u)
                Indx(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' Long form of QSortInt; only d and x change type, and the stack still holds Integer
    ''' positions.
    ''' </summary>
    Public Sub QSortLng(ByRef Data() As Long, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Long, x As Long
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(u)

                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(i) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(j) <= d

                        x = Data(i)
                        Data(i) = Data(j)
                        Data(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Data(j)
                Data(j) = Data(i)
                Data(i) = Data(u)
                Data(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' Index form for Long data: d holds a Long pivot value, while x is Integer because it carries
    ''' index entries.
    ''' </summary>
    Public Sub QSortLngIX(ByVal Data() As Long, _
                    ByRef Indx() As Integer, _
                    ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Long, x As Integer
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        For i = l To u
            Indx(i) = i
        Next i

        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(Indx(u))
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(Indx(i)) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(Indx(j)) <= d

                        x = Indx(i)
                        Indx(i) = Indx(j)
                        Indx(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Indx(j)
                Indx(j) = Indx(i)
                Indx(i) = Indx(u)
                Indx(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' Double form of QSortInt, ascending and in place.
    ''' </summary>
    Public Sub QSortDbl(ByRef Data() As Double, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Double, x As Double
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(u)

                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(i) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(j) <= d

                        x = Data(i)
                        Data(i) = Data(j)
                        Data(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Data(j)
                Data(j) = Data(i)
                Data(i) = Data(u)
                Data(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ' descending order
    Public Sub QSortDbl2(ByRef Data() As Double, ByVal Start As Integer, ByVal Count As Integer)
        ' Mirror of QSortDbl: i stops at values no greater than the pivot and j at values no
        ' smaller. So after each split the left part holds the larger values: {3, 8, 1, 5} with
        ' pivot 5 becomes {8, 5, 1, 3} with i = 2.
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Double, x As Double
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(u)

                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(i) <= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(j) >= d

                        x = Data(i)
                        Data(i) = Data(j)
                        Data(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Data(j)
                Data(j) = Data(i)
                Data(i) = Data(u)
                Data(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' Index form of QSortDbl, ascending; Data is only read.
    ''' </summary>
    Public Sub QSortDblIX(ByVal Data() As Double, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Double, x As Integer
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        For i = l To u
            Indx(i) = i
        Next i

        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(Indx(u))
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(Indx(i)) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(Indx(j)) <= d

                        x = Indx(i)
                        Indx(i) = Indx(j)
                        Indx(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Indx(j)
                Indx(j) = Indx(i)
                Indx(i) = Indx(u)
                Indx(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ' DBLIX descending order
    Public Sub QSortDblIX2(ByVal Data() As Double, ByRef Indx() As Integer, ByVal Start As Integer, ByVal Count As Integer)
        ' Unlike the other sorts, this early return writes Indx(1) = 1 whatever Start is, so Indx
        ' must have an element 1 even here.
        If ((Start < 0) Or (Count < 2)) Then
            Indx(1) = 1
            Exit Sub
        End If

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As Double, x As Integer
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        ' From here on the code is QSortDblIX with the comparisons reversed, so Data(Indx(Start))
        ' ends as the largest value.
        For i = l To u
            Indx(i) = i
        Next i

        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(Indx(u))
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(Indx(i)) <= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(Indx(j)) >= d

                        x = Indx(i)
                        Indx(i) = Indx(j)
                        Indx(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Indx(j)
                Indx(j) = Indx(i)
                Indx(i) = Indx(u)
                Indx(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While

    End Sub

    ''' <summary>
    ''' String form of QSortInt; &gt;= and &lt;= follow Option Compare, as in SortStr.
    ''' </summary>
    Public Sub QSortStr(ByRef Data() As String, ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer
        Dim d As String, x As String
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1
        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(u)

                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(i) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(j) <= d

                        x = Data(i)
                        Data(i) = Data(j)
                        Data(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Data(j)
                Data(j) = Data(i)
                Data(i) = Data(u)
                Data(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While


    End Sub

    ''' <summary>
    ''' Index form of QSortStr: only Indx is permuted, and the strings are only read.
    ''' </summary>
    Public Sub QSortStrIX(ByVal Data() As String, _
                    ByRef Indx() As Integer, _
                    ByVal Start As Integer, ByVal Count As Integer)
        If (Start < 0) Then Exit Sub
        If (Count < 2) Then Exit Sub

        Dim i As Integer
        Dim u As Integer, l As Integer, j As Integer, x As Integer
        Dim d As String
        Dim lstack(32) As Integer, ustack(32) As Integer
        Dim s As Integer

        l = Start
        u = Start + Count - 1

        For i = l To u
            Indx(i) = i
        Next i


        s = 1
        lstack(s) = l
        ustack(s) = u
        While (True)
            If (u > l) Then

                d = Data(Indx(u))
                i = l - 1
                j = u
                While (True)


                    i = i + 1
                    If (Data(Indx(i)) >= d) Then
                        Do
                            j = j - 1
                        Loop Until j = l Or Data(Indx(j)) <= d

                        x = Indx(i)
                        Indx(i) = Indx(j)
                        Indx(j) = x
                        If (j <= i) Then Exit While

                    End If

                End While
                x = Indx(j)
                Indx(j) = Indx(i)
                Indx(i) = Indx(u)
                Indx(u) = x

                s = s + 1
                If (i - l > u - i) Then
                    lstack(s) = l
                    ustack(s) = i - 1
                    l = i + 1
                Else
                    lstack(s) = i + 1
                    ustack(s) = u
                    u = i - 1
                End If

            Else
                l = lstack(s)
                u = ustack(s)
                s = s - 1
                If (s = 0) Then Exit While
            End If

        End While


    End Sub

    ''' <summary>
    ''' Adds IntV to the list Data(1..Count) unless it is already there, and returns its position in
    ''' ipos. A value already present gives its first position and leaves Count unchanged. Otherwise
    ''' it goes into slot Count + 1 and Count grows by one. If Count has already reached Data's
    ''' upper bound, nothing is added and ipos stays 0: with Data(0..5) full at Count = 5, a new
    ''' value returns ipos = 0.
    ''' </summary>
    Public Sub UniqInt(ByRef Data() As Integer, ByRef Count As Integer, ByVal IntV As Integer, ByRef ipos As Integer)
        Dim i As Integer
        ipos = 0
        For i = 1 To Count
            If (Data(i) = IntV) Then
                ipos = i
                Exit Sub
            End If
        Next i
        ' This test keeps the write at Count + 1 inside the array; a caller can tell the full case
        ' by ipos = 0.
        If (Count >= Data.GetUpperBound(0)) Then Exit Sub
        Count = Count + 1
        Data(Count) = IntV
        ipos = Count
    End Sub

    ''' <summary>
    ''' Works like UniqInt, but a stored value matches when it lies within eps of DblV, and the
    ''' first such value wins even if a later one is closer. With Data = {1.0, 1.05}, DblV = 1.04
    ''' and eps = 0.05 the result is 1. An eps of 0 requires exact equality.
    ''' </summary>
    Public Sub UniqDbl(ByRef Data() As Double, ByRef Count As Integer, ByVal DblV As Double, ByVal eps As Double, ByRef ipos As Integer)
        Dim i As Integer
        ipos = 0
        For i = 1 To Count
            If (Math.Abs(Data(i) - DblV) <= eps) Then
                ipos = i
                Exit Sub
            End If
        Next i
        If (Count >= Data.GetUpperBound(0)) Then Exit Sub
        Count = Count + 1
        Data(Count) = DblV
        ipos = Count
    End Sub

    ''' <summary>
    ''' String form of UniqInt; matching uses the = operator and so follows Option Compare.
    ''' </summary>
    Public Sub UniqStr(ByRef Data() As String, ByRef Count As Integer, ByVal Str As String, ByRef ipos As Integer)
        Dim i As Integer
        ipos = 0
        For i = 1 To Count
            If (Data(i) = Str) Then
                ipos = i
                Exit Sub
            End If
        Next i
        If (Count >= Data.GetUpperBound(0)) Then Exit Sub
        Count = Count + 1
        Data(Count) = Str
        ipos = Count
    End Sub


    ''' <summary>
    ''' Binary search for DblV in Data(1..Count), which must be ascending; any stored value within
    ''' eps of DblV counts as found, and its position is returned. Data(1) and Data(Count) are read
    ''' before anything else, so Count must be at least 1.
    ''' </summary>
    Public Function QFindDbl(ByVal Data() As Double, ByVal Count As Integer, ByVal DblV As Double, ByVal eps As Double) As Integer
        Dim l As Integer, u As Integer, m As Integer

        ' l and u bracket the search; checking both ends first lets the loop assume that any match
        ' lies strictly between them.
        l = 1 : u = Count
        If Math.Abs(DblV - Data(l)) <= eps Then Return l
        If Math.Abs(DblV - Data(u)) <= eps Then Return u

        ' When nothing is found the function returns -l, the lower bracket. For Data = {1, 3, 5,
        ' 7, 9} and DblV = 6, the loop takes m = 3 (l = 3), then m = 4 (u = 4), and returns -3
        ' because 6 lies between Data(3) and Data(4). A value below Data(1) also gives -1, a value
        ' above Data(Count) gives -(Count - 1), and Count = 1 with no match gives -1 at once.
        Do While ((u - l) > 1)

            ' Fix truncates, so m is the lower midpoint; for l = 3 and u = 6 it is 4.
            m = Convert.ToInt32(Fix((u + l) / 2#))
            If (Math.Abs(DblV - Data(m)) <= eps) Then Return m
            ' Moving u or l onto m, not past it, keeps Data(l) < DblV < Data(u) for values inside
            ' the range, and the loop ends when l and u are adjacent.
            If (DblV < Data(m)) Then
                u = m
            Else
                l = m
            End If
        Loop

        ' Not found
        Return -l

    End Function

    ''' <summary>
    ''' Linear search of Data(1..Count) that returns the first matching position. It returns 0 when
    ''' there is no match, which cannot be a match position because the scan starts at 1.
    ''' </summary>
    Public Function FindInt(ByVal Data() As Integer, ByVal Count As Integer, ByVal IntV As Integer) As Integer
        Dim i As Integer
        For i = 1 To Count
            If (Data(i) = IntV) Then
                Return (i)
            End If
        Next i
        Return (0)
    End Function

    ''' <summary>
    ''' Same scan for doubles with exact equality; UniqDbl and QFindDbl match within eps instead.
    ''' </summary>
    Public Function FindDbl(ByVal Data() As Double, ByVal Count As Integer, ByVal DblV As Double) As Integer
        Dim i As Integer
        For i = 1 To Count
            If (Data(i) = DblV) Then
                Return (i)
            End If
        Next i
        Return (0)
    End Function


    ''' <summary>
    ''' Same scan for strings; = follows Option Compare.
    ''' </summary>
    Public Function FindStr(ByVal Data() As String, ByVal Count As Integer, ByVal Str As String) As Integer
        Dim i As Integer
        For i = 1 To Count
            If (Data(i) = Str) Then
                Return (i)
            End If
        Next i
        Return (0)
    End Function


    ''' <summary>
    ''' Splits Data(1..Count) into runs of equal adjacent values. Map(k) is the last position of run
    ''' k and Map(0) = 0, so run k covers Map(k-1) + 1 .. Map(k), and nMap is the number of runs.
    ''' Data = {2, 2, 5, 7, 7, 7} gives Map = {0, 2, 3, 6} and nMap = 3. Equal values that are not
    ''' adjacent form separate runs. Map needs element 0 plus one element per run.
    ''' </summary>
    Public Sub UniMapInt(ByVal Data() As Integer, ByVal Count As Integer, ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(i) <> Data(i + 1)) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        ' The last run always closes at Count; Count = 0 still gives nMap = 1 and Map(1) = 0, an
        ' empty run.
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' String form of UniMapInt; &lt;&gt; follows Option Compare.
    ''' </summary>
    Public Sub UniMapStr(ByVal Data() As String, ByVal Count As Integer, ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(i) <> Data(i + 1)) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub


    ''' <summary>
    ''' Like UniMapInt, but it compares Data(Indx(i)) with Data(Indx(i + 1)), so Map holds positions
    ''' in Indx, not in Data. Run k is Data(Indx(Map(k-1) + 1)) .. Data(Indx(Map(k))). With Indx
    ''' ordered as the IX sorts above leave it, each distinct value forms one run.
    ''' </summary>
    Public Sub UniMapLngIX(ByVal Data() As Long, ByVal Indx() As Integer, _
                           ByVal Count As Integer, _
                           ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(Indx(i)) <> Data(Indx(i + 1))) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' Integer form of UniMapLngIX.
    ''' </summary>
    Public Sub UniMapIntIX(ByVal Data() As Integer, ByVal Indx() As Integer, _
                            ByVal Count As Integer, _
                            ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(Indx(i)) <> Data(Indx(i + 1))) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' UniMapIntIX over Indx(Start .. Start + Count - 1) instead of from 1. Setting Map(0) = Start
    ''' - 1 keeps the rule that run k starts at Map(k-1) + 1. With Start = 5, Count = 3 and values
    ''' {4, 4, 9} through Indx, Map = {4, 6, 7} and nMap = 2.
    ''' </summary>
    Public Sub UniMapIntIX2(ByVal Data() As Integer, ByVal Indx() As Integer, _
                           ByVal Start As Integer, ByVal Count As Integer, _
                           ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = Start - 1
        For i = Start To Start + Count - 2
            If (Data(Indx(i)) <> Data(Indx(i + 1))) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Start + Count - 1
    End Sub

    ''' <summary>
    ''' Double form of UniMapIntIX with exact comparison.
    ''' </summary>
    Public Sub UniMapDblIX(ByVal Data() As Double, ByVal Indx() As Integer, _
                                ByVal Count As Integer, _
                                ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(Indx(i)) <> Data(Indx(i + 1))) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' Like UniMapDblIX, but neighbours within eps belong to one run. Only adjacent pairs are
    ''' compared, so a run can span more than eps overall: with eps = 0.1, the values 1.0, 1.08,
    ''' 1.16 form one run.
    ''' </summary>
    Public Sub UniMapDblIX2(ByVal Data() As Double, ByVal Indx() As Integer, _
                            ByVal Count As Integer, ByVal eps As Double, _
                            ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Math.Abs(Data(Indx(i)) - Data(Indx(i + 1))) > eps) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' String form of UniMapIntIX; &lt;&gt; follows Option Compare.
    ''' </summary>
    Public Sub UniMapStrIX(ByVal Data() As String, ByVal Indx() As Integer, _
                            ByVal Count As Integer, _
                            ByRef Map() As Integer, ByRef nMap As Integer)
        Dim i As Integer
        nMap = 0
        Map(0) = 0
        For i = 1 To Count - 1
            If (Data(Indx(i)) <> Data(Indx(i + 1))) Then
                nMap = nMap + 1
                Map(nMap) = i
            End If
        Next i
        nMap = nMap + 1
        Map(nMap) = Count
    End Sub

    ''' <summary>
    ''' Smallest value in Data(Start .. Start + Count - 1). Both v and i are Integer, since Dim v, i
    ''' As Integer gives every name in the list that type. With Count of 0 or less the loop does
    ''' nothing and Integer.MaxValue is returned.
    ''' </summary>
    Public Function MinInt(ByVal Data() As Integer, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v, i As Integer, l As Integer, u As Integer
        v = Integer.MaxValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) < v Then
                v = Data(i)
            End If
        Next i
        Return (v)
    End Function

    ''' <summary>
    ''' Returns the position, not the value, of the smallest entry. The strict &lt; keeps the first
    ''' of equal minima, so {5, 2, 8, 2} from Start = 1 gives 2. m stays 0 if no entry is below
    ''' Integer.MaxValue, including when the range is empty.
    ''' </summary>
    Public Function MinIntIX(ByVal Data() As Integer, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v, i As Integer, l As Integer, u As Integer, m As Integer
        v = Integer.MaxValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) < v Then
                m = i
                v = Data(i)
            End If
        Next i
        Return (m)
    End Function

    ''' <summary>
    ''' Largest value in the range; an empty range returns Integer.MinValue.
    ''' </summary>
    Public Function MaxInt(ByVal Data() As Integer, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v, i As Integer, l As Integer, u As Integer
        v = Integer.MinValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) > v Then
                v = Data(i)
            End If
        Next i
        Return (v)
    End Function

    ''' <summary>
    ''' Position of the first largest entry, or 0 if no entry exceeds Integer.MinValue.
    ''' </summary>
    Public Function MaxIntIX(ByVal Data() As Integer, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v, i As Integer, l As Integer, u As Integer, m As Integer
        v = Integer.MinValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) > v Then
                m = i
                v = Data(i)
            End If
        Next i
        Return (m)
    End Function


    ''' <summary>
    ''' Smallest double in the range; an empty range returns Double.MaxValue.
    ''' </summary>
    Public Function MinDbl(ByVal Data() As Double, ByVal Start As Integer, ByVal Count As Integer) As Double
        Dim v As Double, i As Integer, l As Integer, u As Integer
        v = Double.MaxValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) < v Then
                v = Data(i)
            End If
        Next i
        Return (v)
    End Function

    ''' <summary>
    ''' Position of the first smallest double, or 0 if no entry is below Double.MaxValue.
    ''' </summary>
    Public Function MinDblIX(ByVal Data() As Double, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v As Double, i As Integer, l As Integer, u As Integer, m As Integer
        v = Double.MaxValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) < v Then
                m = i
                v = Data(i)
            End If
        Next i
        Return (m)
    End Function

    ''' <summary>
    ''' Largest double, starting from Double.MinValue, the most negative finite double; an empty
    ''' range returns that value unchanged.
    ''' </summary>
    Public Function MaxDbl(ByVal Data() As Double, ByVal Start As Integer, ByVal Count As Integer) As Double
        Dim v As Double, i As Integer, l As Integer, u As Integer
        v = Double.MinValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) > v Then
                v = Data(i)
            End If
        Next i
        Return (v)
    End Function

    ''' <summary>
    ''' Position of the first largest double, or 0 if no entry exceeds Double.MinValue.
    ''' </summary>
    Public Function MaxDblIX(ByVal Data() As Double, ByVal Start As Integer, ByVal Count As Integer) As Integer
        Dim v As Double, i As Integer, l As Integer, u As Integer, m As Integer
        v = Double.MinValue
        l = Start
        u = Start + Count - 1
        For i = l To u
            If Data(i) > v Then
                m = i
                v = Data(i)
            End If
        Next i
        Return (m)
    End Function

End Module
