Imports System.Math

Module MathLib

#Region "Divisor Reconstruction"
   ''' <summary>
   ''' Returns indexes of input vector elements whose product is closest
   ''' to the product of the remaining elements.
   ''' </summary>
   ''' <param name="ia">Input vector of positive integers</param>
   ''' <param name="n">Vector length</param>
   ''' <param name="ix1">Vector for resulting indexes
   ''' (should dimensioned for n, at least as n/2+1)</param>
   ''' <param name="n1">Length of resulting partial index vector - zero, if no partial index vector found</param>
   ''' <param name="ix2">Vector for indexes that are not included in resulting partial index vector
   ''' (should dimensioned for n, at least as n/3)</param>
   ''' <param name="n2">Length of resulting partial index vector - zero, if all n elements included
   ''' into resulting partial index vector</param>
   ''' <remarks>
   ''' Does not change initial vector ia.
   ''' 
   ''' Vector length is not limited. However, when ia elements are integer,
   ''' the product of ia elements HAVE TO BE LESS than Int64.MaxValue
   ''' in order to procure proper function run.
   ''' </remarks>
   Sub MinPComb(ByVal ia() As Integer, ByVal n As Integer,
                ByRef ix1() As Integer, ByRef n1 As Integer,
                ByRef ix2() As Integer, ByRef n2 As Integer)

      Const epsilon As Double = 0.000000000000001
      Dim a(), pr(), b, c, e, x As Double
      Dim j, k, l As Integer
      Dim pv() As Integer

      n1 = 0
      n2 = 0
      If (n < 2) Then Exit Sub

      Dim iao(n) As Integer

      'Sort values to ascending order
      SortIntIX(ia, iao, 1, n)

      'Define array for values
      ReDim a(n)
      e = 1
      For j = 1 To n
         a(j) = ia(iao(j))
         e *= a(j)
      Next

      ' A zero factor, or a negative product, leaves n1 and n2 at 0.
      If (e < 1) Then Exit Sub

      ' The largest element is in every candidate set. For positive elements every gap is below e,
      ' so x = e is beaten by the first candidate.
      n1 = 1 : ix1(1) = iao(n)
      b = a(n) : x = e
      l = 0
      Do
         ' b is the chosen product (the largest element times the l smallest) and e / b is the
         ' product of the rest, so c is their difference. Example ia = {2, 3, 4, 5}, e = 120: b =
         ' 5 gives c = 19, b = 10 gives c = 2 (the best), and b = 30 gives c = -26 and stops.
         c = (e / b) - b
         If (Abs(c) < x) Then
            ' Stores the largest element plus the l smallest ones, as original indexes taken
            ' through iao.
            n1 = l + 1
            For j = 2 To n1
               ix1(j) = iao(j - 1)
            Next j
            x = Abs(c)
         End If
         ' Once the chosen product reaches the rest, more factors only widen the gap. By l = n - 1
         ' b equals e, so c = 1 - e and the loop always ends.
         If (c <= epsilon) Then Exit Do
         l = l + 1
         b *= a(l)
      Loop

      ' When l = 0 the greedy set was the largest element alone. Otherwise a depth-first search
      ' tries the other sets that keep a(n). pv holds sorted positions in strictly decreasing
      ' order, so each element is used at most once and each set is visited once.
      If (l > 0) Then

         'Get partial index vector
         ReDim pv(n) 'For vector of partial index
         ReDim pr(n) 'For partial products

         'Get initial partial index vector
         pv(1) = n : pv(2) = l

         'Get other partial index vectors
         pr(1) = a(n)

         k = 2
         Do
            ' pr(k - 1) is still valid, because only pv(k) has changed since it was computed.
            pr(k) = pr(k - 1) * a(pv(k))
            c = (e / pr(k)) - pr(k)
            If (Abs(c) < x) Then
               n1 = k
               For j = 2 To n1
                  ix1(j) = iao(pv(j))
               Next j
               x = Abs(c)
            End If

            ' The product is still below the rest, so go one level deeper with the smallest
            ' element. If position 1 is already used at this level, advance the deepest slot that
            ' still has room below its left neighbour.
            If (c > 0) Then
               If (pv(k) > 1) Then
                  k += 1 : pv(k) = 1
               Else
                  Do While (k >= 2)
                     If (pv(k) + 1 < pv(k - 1)) Then
                        pv(k) += 1
                        Exit Do
                     End If
                     k -= 1
                  Loop
               End If

               If (k < 2) Then Exit Do

            Else
               ' The product is already at or above the rest, so a larger element in this slot or
               ' more factors could only widen the gap. Back up a level and advance that slot
               ' instead.
               Do
                  k -= 1
                  If (k < 2) Then Exit Do
                  If (pv(k) + 1 < pv(k - 1)) Then
                     pv(k) += 1
                     Exit Do
                  End If
               Loop
            End If
            ' k below 2 means every choice for the second slot is used up; pv(1) = n never
            ' changes.
            If (k < 2) Then Exit Do
         Loop
      End If

      n2 = 0
      ' ix2 gets every index from n down to 1 that is not in ix1, so ix2 is in descending order.
      For j = n To 1 Step -1
         k = 0
         For l = 1 To n1
            If (ix1(l) = j) Then
               k = 1 : Exit For
            End If
         Next l
         If (k = 0) Then
            n2 += 1 : ix2(n2) = j
         End If
      Next j

   End Sub

#End Region

#Region "Intergral Partitions"
   ''' <summary>
   ''' Restricted Partitions of Positive Integers 'n' into L non-zero parts.
   ''' Returns coefficients array and array of positive integers,
   ''' considering all possible sets of L nonzero elements
   ''' having a sum equal to a fixed scalar value 'n'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested partitions of 'n'</param>
   ''' <param name="l">Number of terms in set to be partitioned</param>
   ''' <param name="f">Vector of coefficients functions values, f(t(i)),
   ''' dimensioned as at least (n+1)</param>
   ''' <param name="c">Array of coefficient corresponding to partitions of 'n'.
   ''' Length = number of elements in each vector of partitions(np)+1</param>
   ''' <param name="p">Array of arrays of partitions of 'n' to L terms</param>
   ''' <param name="np">Number of partitions found (L-dimensioned) for summary of integer number 'n';
   ''' 'np' = 0 if no partitions are available.</param>
   ''' <remarks></remarks>
   Sub PartIntRC(ByVal n As Integer, ByVal l As Integer, ByVal f() As Double,
                 ByRef c() As Double, ByRef p(,) As Integer, ByRef np As Integer)

      Dim a() As Integer
      Dim co As Double
      Dim e, i, j, k As Integer
      Dim mp As Integer

      np = 0 : If (n < 1 Or l < 1) Then Exit Sub
      np = GetNPartR(n, l) 'Get number of partitions
      ReDim c(np)
      ReDim p(np, l) 'Get arrays for partitions
      ' There cannot be more than n positive parts. a has one extra slot for the sentinel.
      mp = Min(n, l)
      ReDim a(mp + 1)

      'Initial partition
      c(1) = 0 : p(1, 0) = 1 : p(1, 1) = n
      ' Column 0 of each row holds the part count. The one-part row has coefficient f(n) - f(n) =
      ' 0.
      np = 1

      'Other partitions
      For k = 2 To mp

         'Get initial coefficient
         a(1) = n - k + 1
         ' Each k starts from (n - k + 1, 1, ..., 1), and parts stay non-increasing from a(1).
         ' Example n = 6, k = 3: 4+1+1, 3+2+1, 2+2+2.
         For i = 2 To k : a(i) = 1 : Next i
         ' The sentinel -1 lies below any part. For k = 2 the scan at i = 3 stops on it at once,
         ' which ends this part count.
         a(k + 1) = -1

         Do
            'Accumulated partition
            np += 1 : p(np, 0) = k
            co = 0
            For i = 1 To k
               co += f(a(i))
               p(np, i) = a(i)
            Next i
            ' f is indexed by part value, so it needs entries up to n.
            c(np) = f(n) - co
            'Led up the following partition, get min - 1 preceded
            'Shift from tail
            If (a(2) < a(1) - 1) Then
               a(1) -= 1 : a(2) += 1
            Else
               'Shift to next from tail
               i = 3 : j = a(1) + a(2) - 1
               ' The scan finds the first i from 3 whose part can still grow while staying below
               ' a(1). j collects the sum to spread back over the earlier parts.
               Do
                  If (a(i) < a(1) - 1) Then Exit Do
                  j += a(i) : i += 1
               Loop While (i <= k)
               'All partitions was found?
               If (i > k) Then Exit Do

               ' Every part between 2 and i - 1 takes the new a(i), and a(1) takes the rest.
               e = a(i) + 1 : a(i) = e
               For i = i - 1 To 2 Step -1
                  a(i) = e : j -= e
               Next i
               a(1) = j
            End If
         Loop
      Next k

   End Sub

   ''' <summary>
   ''' Restricted Partitions of Positive Integers 'n' into L non-zero parts.
   ''' Returns coefficients array and array of positive integers,
   ''' considering all possible sets of L nonzero elements
   ''' having a sum equal to a fixed scalar value 'n'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested partitions of 'n'</param>
   ''' <param name="l">Number of terms in set to be partitioned</param>
   ''' <param name="f">Vector of coefficients functions values, f(t(i)),
   ''' dimensioned as at least (n+1)</param>
   ''' <param name="c">Array of coefficient corresponding to partitions of 'n'.
   ''' Length = number of elements in each vector of partitions(np)+1</param>
   ''' <param name="p">Array of arrays of partitions of 'n' to L terms</param>
   ''' <param name="np">Number of partitions found (L-dimensioned) for summary of integer number 'n';
   ''' 'np' = 0 if no partitions are available.</param>
   ''' <remarks></remarks>
   Sub PartIntRC2(ByVal n As Integer, ByVal l As Integer, ByVal f() As Double,
                  ByRef c() As Double, ByRef p(,) As Integer, ByRef np As Integer)

      Dim co As Double
      Dim d, i, k, v As Integer

      np = 0 : If (n < 1 OrElse l < 1) Then Exit Sub 'Get out on incorrect input
      ' With l = 1 the first pass would reach the ElseIf with v and k never set. For l of 2 or
      ' more the first pass always takes the h < l branch, which sets them.
      If (l = 1) Then
         'For special case l = 1
         np = 1 : ReDim c(1) : ReDim p(1, 1)
         c(1) = 0 : p(1, 0) = 1 : p(1, 1) = n
         Exit Sub
      End If
      np = GetNPartR(n, l) 'Get number of partitions
      ReDim c(np) : ReDim p(np, l) 'Get arrays for partitions
      Dim a(l) As Integer 'Array for generating partitions

      'Initial partitions
      Dim u As Integer = n : Dim h As Integer = 1 : np = 0

      ' Partitions come in reverse lexicographic order starting from (n); a(1..h-1) is fixed and u
      ' is the remainder placed in slot h. Example n = 5, l = 3: 5, 4+1, 3+2, 3+1+1, 2+2+1.
      Do
         a(h) = u : np += 1 : p(np, 0) = h
         co = 0
         For i = 1 To h : co += f(a(i)) : p(np, i) = a(i) : Next i
         c(np) = f(n) - co
         If (h < l) Then
            ' A trailing 1 cannot be split, so the last part above 1 is at h - 1.
            If (u = 1) Then
               d = h - 1
            Else
               d = h
            End If
            'Shift on tail
            Do While (a(d) = 2)
               ' Splitting a 2 into 1 + 1 adds one part and gives the next partition directly.
               a(d) = 1 : d -= 1 : h += 1 : a(h) = 1
               np += 1 : p(np, 0) = h
               co = 0
               For i = 1 To h : co += f(a(i)) : p(np, i) = a(i) : Next i
               c(np) = f(n) - co
               If (h = l) Then
                  ' The row is full. The remaining 2s are skipped and each adds one to h, so h - d
                  ' still equals the sum of the parts after d.
                  While (a(d) = 2) : d -= 1 : h += 1 : End While
                  Exit Do
               End If
            Loop
            ' d = 0 means every part is 1, which is the last partition.
            If (d = 0) Then Exit Sub
            ' k is the sum of the parts after d plus the unit that a(d) gives up below.
            k = h - d + 1
         ElseIf (v - u < 2) Then
            ' All l slots are used and the part before the last (v) exceeds the last (u) by less
            ' than 2, so it cannot give a unit. The loop moves left to the first part at least 2
            ' above u, adding each part it passes to k.
            k += 1
            Do
               k += a(d) : d -= 1 : If (d = 0) Then Exit Sub
            Loop While (a(d) - u < 2)
         Else
            ' Here a(h - 1) = v is at least u + 2, so it can give one unit to the last part and
            ' still be no smaller than it.
            d = h - 1 : k = u + 1
         End If

         ' a(d) drops by one. The freed sum u refills the slots from d + 1 with copies of v, and
         ' the remainder goes to the last slot on the next pass.
         u = k : v = a(d) - 1 : a(d) = v : h = d + 1

         While (u > v)
            a(h) = v : u -= v : h += 1
         End While

      Loop

   End Sub

   ''' <summary>
   ''' Restricted Partitions of Positive Integers 'n' into m non-zero parts.
   ''' Returns array of positive integers,
   ''' considering all possible sets of m nonzero elements
   ''' having a sum equal to a fixed scalar value 'n'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested partitions of 'n'</param>
   ''' <param name="m">Number of terms in set to be partitioned</param>
   ''' <param name="p">Array of arrays of partitions of 'n' to L terms</param>
   ''' <param name="np">Number of partitions found (L-dimensioned) for summary of integer number 'n';
   ''' 'np' = 0 if no partitions are available.</param>
   ''' <remarks></remarks>
   Sub PartIntR(ByVal n As Integer, ByVal m As Integer,
                ByRef p(,) As Integer, ByRef np As Integer)

      Dim a() As Integer
      Dim e, i, j, k As Integer
      Dim mp As Integer

      np = 0 : If (n < 1 Or m < 1) Then Exit Sub
      mp = Min(n, m) : ReDim a(mp + 1)
      np = GetNPartR(n, m) 'Get number of partitions
      ReDim p(np, m) 'Get arrays for partitions

      'Initial partition
      p(1, 0) = 1 : p(1, 1) = n : np = 1

      'Other partitions
      For i = 2 To mp

         'Get initial coefficient
         a(1) = n - i + 1
         For j = 2 To i : a(j) = 1 : Next j
         ' Same stepping as in PartIntRC, without coefficients, and -1 is the sentinel that ends
         ' the two-part case.
         a(i + 1) = -1

         Do
            'Accumulated partition
            np += 1 : p(np, 0) = i
            For j = 1 To i : p(np, j) = a(j) : Next j
            'Led up the following partition, get min - 1 preceded
            'Shift from tail
            If (a(2) < a(1) - 1) Then
               a(1) -= 1 : a(2) += 1
            Else
               'Shift to next from tail
               j = 3 : k = a(1) + a(2) - 1
               Do
                  If (a(j) < a(1) - 1) Then Exit Do
                  k += a(j) : j += 1
               Loop While (j <= i)
               'All partitions was found?
               If (j > i) Then Exit Do

               e = a(j) + 1 : a(j) = e
               For j = j - 1 To 2 Step -1
                  a(j) = e : k -= e
               Next j
               a(1) = k
            End If
         Loop
      Next i

   End Sub

   ''' <summary>
   ''' Restricted Partitions of Positive Integers 'n' into L non-zero parts.
   ''' Returns array of positive integers,
   ''' considering all possible sets of L nonzero elements
   ''' having a sum equal to a fixed scalar value 'n'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested partitions of 'n'</param>
   ''' <param name="l">Number of terms in set to be partitioned</param>
   ''' <param name="p">Array of arrays of partitions of 'n' to L terms</param>
   ''' <param name="np">Number of partitions found (L-dimensioned) for summary of integer number 'n';
   ''' 'np' = 0 if no partitions are available.</param>
   ''' <remarks></remarks>
   Sub PartIntR2(ByVal n As Integer, ByVal l As Integer,
                ByRef p(,) As Integer, ByRef np As Integer)

      Dim d, i, k, v As Integer

      np = 0 : If (n < 1 OrElse l < 1) Then Exit Sub 'Get out on incorrect input
      ' Same reason as in PartIntRC2: l = 1 would reach the ElseIf with v unset.
      If (l = 1) Then
         'For special case l = 1
         np = 1 : ReDim p(1, 1)
         p(1, 0) = 1 : p(1, 1) = n
         Exit Sub
      End If
      np = GetNPartR(n, l) 'Get number of partitions
      ReDim p(np, l) 'Get arrays for partitions
      Dim a(l) As Integer 'Array for generating partitions

      'Initial partitions
      Dim u As Integer = n : Dim h As Integer = 1 : np = 0

      ' Same generation as PartIntRC2, storing rows only.
      Do
         a(h) = u : np += 1 : p(np, 0) = h
         For i = 1 To h : p(np, i) = a(i) : Next i
         If (h < l) Then
            If (u = 1) Then
               d = h - 1
            Else
               d = h
            End If
            'Shift on tail
            Do While (a(d) = 2)
               a(d) = 1 : d -= 1 : h += 1 : a(h) = 1
               np += 1 : p(np, 0) = h
               For i = 1 To h : p(np, i) = a(i) : Next i
               If (h = l) Then
                  While (a(d) = 2) : d -= 1 : h += 1 : End While
                  Exit Do
               End If
            Loop
            If (d = 0) Then Exit Sub
            k = h - d + 1
         ElseIf (v - u < 2) Then
            k += 1
            Do
               k += a(d) : d -= 1 : If (d = 0) Then Exit Sub
            Loop While (a(d) - u < 2)
         Else
            d = h - 1 : k = u + 1
         End If

         u = k : v = a(d) - 1 : a(d) = v : h = d + 1

         While (u > v)
            a(h) = v : u -= v : h += 1
         End While

      Loop

   End Sub

   ''' <summary>
   ''' Partitions of Positive Integers 'n'.
   ''' Returns array of positive integers,
   ''' considering all possible sets of n nonzero elements
   ''' having a sum equal to a fixed scalar value 'n'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested partitions of 'n'</param>
   ''' <param name="p">Array with the partitions of 'n'</param>
   ''' <param name="np">Number of partitions generated for summary of integer number 'n';
   ''' 'np' = 0 if no partitions are available.</param>
   ''' <remarks></remarks>
   Sub PartInt(ByVal n As Integer, ByRef p()() As Integer, ByRef np As Integer)

      Dim a() As Integer
      Dim i, j, k, u As Integer

      np = 0 : If (n < 1) Then Exit Sub
      np = GetNPart(n) 'Get number of partitions
      ReDim p(np) : ReDim a(n)

      'Get initial partition
      np = 0 : u = n : k = 1

      'Get other partitions of n into parts at most k
      Do
         ' Each row is re-dimensioned to k + 1, so the upper bound of a row is its part count;
         ' element 0 is unused.
         a(k) = u : np += 1 : ReDim p(np)(k) 'Get and load were found partition
         For i = 1 To k : p(np)(i) = a(i) : Next i
         If (u = 1) Then
            j = k - 1
         Else
            j = k
         End If
         'Shift on tail
         While (a(j) = 2)
            a(j) = 1 : j -= 1 : k += 1 : a(k) = 1
            np += 1 : ReDim p(np)(k) 'Get and load were new partition
            For i = 1 To k : p(np)(i) = a(i) : Next i
         End While
         ' j = 0 means all parts are 1, the last partition in this reverse lexicographic order.
         If (j = 0) Then Exit Sub
         i = a(j) - 1 : a(j) = i 'Standard shift
         ' u is the k - j trailing ones plus the unit taken from a(j). It is refilled with parts
         ' no larger than the new a(j).
         u = k - j + 1 : k = j + 1
         While (u > i)
            a(k) = i : u -= i : k += 1
         End While
      Loop

   End Sub

   ''' <summary>
   ''' Get number of integer partitions of n
   ''' </summary>
   ''' <param name="n">Integer number for which get number of partitions</param>
   ''' <remarks></remarks>
   Function GetNPart(ByVal n As Integer) As Long

      Dim x() As Long
      Dim epk() As Integer
      Dim ekpk() As Integer
      Dim j, k, m As Integer

      If (n < 1) Then Return 0

      'Get maximum index of finite series
      m = Ceiling((5 * Sqrt(n) + 1) / 6)

      'Define index arrays for recurrent sequence
      ReDim epk(m) : ReDim ekpk(m)

      ' These are the generalized pentagonal numbers. Their products are always even, so Floor
      ' loses nothing. Example n = 10: m = 3, epk = 1, 5, 12 and ekpk = 2, 7, 15.
      For j = 1 To m
         epk(j) = Floor((j * (3 * j - 1)) / 2)
         ekpk(j) = Floor((j * (3 * j + 1)) / 2)
      Next j

      'Calculate partitions
      ReDim x(n) : x(0) = 1 : x(1) = 1

      For j = 2 To n
         k = 1 : x(j) = 0
         ' Terms come in pairs with alternating sign, + for odd k and - for even k, and stop at
         ' the first pentagonal number above j. Example j = 10: 30 + 22 - 7 - 3 = 42.
         Do
            If (epk(k) > j) Then Exit Do
            x(j) += x(j - epk(k))
            If (ekpk(k) > j) Then Exit Do
            x(j) += x(j - ekpk(k))
            k += 1
            If (epk(k) > j) Then Exit Do
            x(j) -= x(j - epk(k))
            If (ekpk(k) > j) Then Exit Do
            x(j) -= x(j - ekpk(k))
            k += 1
         Loop
      Next j

      Return x(n)

   End Function

   ''' <summary>
   ''' Get number of integer partitions of n into at most m parts
   ''' </summary>
   ''' <param name="n">Integer number for which get number of partitions</param>
   ''' <param name="m">Number of summarized parts of partition</param>
   ''' <remarks></remarks>
   Function GetNPartR(ByVal n As Integer, ByVal m As Integer) As Integer

      If (n < 0 OrElse m < 0) Then Return 0
      ' No part can exceed n, so m of n or more is the unrestricted count.
      If (m >= n) Then Return GetNPart(n)

      Dim i, j As Integer
      Dim x() As Integer

      ' x(j) counts partitions of j into parts no larger than i. By conjugation this equals the
      ' count into at most m parts once i reaches m. Example n = 5, m = 2: x(5) = 3 (5, 4+1, 3+2).
      ReDim x(n) : x(0) = 1 'Initial 'empty' set

      'First step - one-part
      For i = 1 To m
         For j = i To n
            x(j) += x(j - i)
         Next j
      Next i

      Return x(n)

   End Function

#End Region

#Region "Generate Permutation"

   ''' <summary>
   ''' Generate all permutations of multiset M with repeated integers
   ''' in lexicographical order.
   ''' </summary>
   ''' <param name="d">Base vector of integer elements</param>
   ''' <param name="n">Vector length</param>
   ''' <param name="p">Array containing generated multiset permutations,
   ''' each permutation is a row p(i, 1 to n)</param>
   ''' <param name="np">If successful - the number of generated permutations.
   ''' Otherwise, np = 0</param>
   Sub GenPermGS(ByVal d() As Integer, ByVal n As Integer,
                 ByRef p(,) As Integer, ByRef np As Integer)

      Dim e As Double 'For number of permutations
      Dim h As Integer
      Dim l, m As Integer
      Dim j, k As Integer 'Integer loop indexes
      Dim a(), l1(), k1(), idx() As Integer 'Internal vectors

      np = 0 : If (n < 1) Then Exit Sub

      'Define internal arrays
      ReDim a(n) 'For sequential generated permutation
      ReDim l1(n) 'For clustered permutation
      ReDim k1(n) 'For repeated elements of clustered permutation
      ReDim idx(n) 'For sorted vector indexes

      'Sorting elements to ascending order 
      SortIntIX(d, idx, 1, n)

      For j = 1 To n
         a(j) = d(idx(j)) : l1(j) = 0 : k1(j) = 0
      Next j

      m = 0

      'Clustering all multiset into vector
      For j = 1 To n
         UniqInt(l1, m, a(j), l)
         k1(l) += 1
      Next j

      'Get size of output array
      e = 1
      ' The count is n! divided by each multiplicity factorial, built in Double and rounded.
      ' Example d = {1, 1, 2}: 6 / 2 = 3.
      For j = 2 To n : e *= j : Next j

      For j = 1 To m
         For k = 2 To k1(j)
            e /= k
         Next k
      Next j

      np = Floor(e + 0.5)
      If (np < 1) Then Exit Sub

      'Dimension output array
      ReDim p(np, n)
      np = 0

      'Generation permutation process
      Do

         np += 1
         For j = 1 To n : p(np, j) = a(j) : Next j

         'Generation permutation process
         j = n - 1 : While (j > 0 AndAlso a(j) >= a(j + 1)) : j -= 1 : End While
         If (j = 0) Then Exit Sub
         ' The suffix after j is non-increasing, so this stops at or after j + 1.
         k = n : While (a(j) >= a(k)) : k -= 1 : End While
         'Swap elements
         h = a(k) : a(k) = a(j) : a(j) = h
         ' Reversing the suffix makes it ascending, the smallest order for that prefix.
         l = j + 1 : k = n
         While (l < k)
            h = a(k) : a(k) = a(l) : a(l) = h : l += 1 : k -= 1
         End While

      Loop

   End Sub

   ''' <summary>
   ''' Generate all permutations of multiset M with different number of repeated integers
   ''' in lexicographical order.
   ''' Return element set of all multiset permutation,
   ''' each permutation is a row of integers stored with 1-based index
   ''' </summary>
   ''' <param name="nx">Array representing amount (multiplicity) of different repeated integers,
   ''' 1-based known integer base vector</param>
   ''' <param name="n">Dimension of nx(.)</param>
   ''' <param name="ap">Array for resulting permutations</param>
   ''' <param name="np">Number of permutations in the set of all multiset M permutations.
   ''' If all parameters are correct np>1, otherwise np = 0</param>
   ''' <param name="mp">Length of permutation (vector of resulting array ap(.)). mp = 0 if np = 0</param>
   Sub GenPermG(ByVal nx() As Integer, ByVal n As Integer,
                ByRef ap(,) As Integer, ByRef np As Integer, ByRef mp As Integer)

      Dim h(), l0, l1 As Integer 'For permutations
      Dim i, j, k, mx As Integer 'For array indexes
      Dim c As Double 'For number of permutations

      np = 0 : mp = 0 : If (n < 1) Then Exit Sub
      mx = 0
      'Get maximum length of permutations
      For i = 1 To n
         ' This exits before mp is set, so np and mp both stay 0.
         If (nx(i) < 1) Then Exit Sub
         mx += nx(i)
      Next i
      mp = mx

      'Define number of permutations
      c = 1 : For i = 2 To mx : c *= i : Next i
      ' mx! divided by each nx(i)!. Example nx = {2, 1}: 3 rows, 1 1 2, 1 2 1 and 2 1 1.
      For i = 1 To n : For j = 2 To nx(i) : c /= j : Next j : Next i
      np = CInt(Floor(c + 0.5)) : If (np < 1) Then Exit Sub
      ReDim ap(np, mp) 'Dimension result of the permutation
      ReDim h(mx) 'For permutation length mx
      'Generate the initial permutation
      mx = 0
      For i = 1 To n
         For j = 1 To nx(i) : mx += 1 : h(mx) = i : Next j
      Next i
      np = 0 'Initial loop index
      Do
         np += 1 'Put currently generated permutation into fixed(2D) array
         For i = 1 To mx : ap(np, i) = h(i) : Next i
         'Generate next permutation in lexicographical order
         i = mx - 1 : While (h(i) >= h(i + 1)) : i -= 1 : End While
         If (i = 0) Then Exit Sub
         j = mx : While (h(i) >= h(j)) : j -= 1 : End While
         'Swap h(i) and h(j)
         k = h(j) : h(j) = h(i) : h(i) = k
         l0 = i + 1 : l1 = mx
         While (l0 < l1)
            'Swap with increment for h(l0) and decrement for h(l1)
            k = h(l1) : h(l1) = h(l0) : h(l0) = k : l0 += 1 : l1 -= 1
         End While
      Loop

   End Sub

   ''' <summary>
   ''' Generate all n! permutations of the set 1,2,...,n by adjacent transpositions.
   ''' </summary>
   ''' <param name="n">Upper integer bound, (1,2,...,n)</param>
   ''' <param name="ap">Array for generated permutation (n!)-dimensioned</param>
   ''' <param name="np">Number of generated permutations,
   ''' np = 0 if n &lt; 1</param>
   Sub GenPerm2(ByVal n As Integer, ByRef ap(,) As Integer, ByRef np As Integer)

      Dim a(), b() As Integer
      Dim i, j, m, n1 As Integer
      Dim swapped As Boolean
      Dim t As Integer
      Dim k, r As Integer

      np = 0 : If (n < 1) Then Exit Sub
      ' 13! does not fit in Integer, so n is limited to 12.
      m = 1 : For i = 2 To n : m *= i : Next i
      ReDim ap(m, n) : ReDim a(n) : ReDim b(n)
      'Initial arrangement
      For i = 1 To n : a(i) = i : Next i

      np = 0
      Do

         np += 1
         For i = 1 To n : ap(np, i) = a(i) : Next i
         t = 0
         ' Each pass finds the single adjacent swap that leads to the next permutation. b is a
         ' working copy from which larger elements are removed in turn.
         For i = 1 To n : b(i) = a(i) : Next i
         swapped = False : n1 = n
         While ((n1 > 1) And (Not swapped))
            i = 1 : While (b(i) <> n1) : i += 1 : End While
            For j = i To n1 - 1
               b(j) = b(j + 1)
            Next j

            ' The direction of n1 follows the parity of the smaller elements' arrangement: odd
            ' moves it right, even moves it left. b(1..n1-1) is a permutation of 1..n1-1 here,
            ' because only larger values were removed, as PermParity requires.
            k = PermParity(n1 - 1, b)
            If (k = 1) Then
               If (i = n1) Then
                  ' n1 is parked at the right end, so the next smaller element is tried.
                  n1 -= 1
               Else
                  r = a(t + i) : a(t + i) = a(t + i + 1) : a(t + i + 1) = r
                  swapped = True
               End If
            Else
               If (i = 1) Then
                  ' n1 is parked at the left end, so the block of smaller elements starts one slot
                  ' later in a. t counts these parked elements and maps position i in b to a(t +
                  ' i).
                  n1 -= 1 : t += 1
               Else
                  r = a(t + i) : a(t + i) = a(t + i - 1) : a(t + i - 1) = r
                  swapped = True
               End If
            End If
         End While
      Loop While (n1 <> 1)

   End Sub

   ''' <summary>
   ''' Returns the parity of the permutation. A parity of 1 indicates
   ''' an odd permutation and a parity of 0 is an even permutation
   ''' </summary>
   ''' <param name="n">Number of elements in number sequential set</param>
   ''' <param name="a">Permutation array dimensioned as n</param>
   Private Function PermParity(ByVal n As Integer, ByRef a() As Integer) As Integer

      Dim i, j, k As Integer
      Dim b() As Integer

      ReDim b(n)
      For i = 1 To n : b(i) = 0 : Next i
      ' Counts the cycles k, and the parity is (n - k) mod 2. Example a = {2, 1, 3}: cycles (1
      ' 2)(3), k = 2, parity 1. a must be a permutation of 1..n, or the walk never returns to i.
      k = 0

      For i = 1 To n
         If (b(i) = 0) Then
            k += 1 : b(i) = 1 : j = i
            While (a(j) <> i)
               j = a(j) : b(j) = 1
            End While
         End If
      Next i

      Return ((n - k) Mod 2)

   End Function

   ''' <summary>
   ''' Generate all permutations of 1,2,...,n in lexicographical order
   ''' </summary>
   ''' <param name="n">Upper integer bound, (1,2,...,n)</param>
   ''' <param name="ap">Array for generated permutations (n!)-dimensioned</param>
   ''' <param name="np">Number of permutations,
   '''  np>1 if number of permutations possible to generate n! > 1, otherwise - np = 0</param>
   Sub GenPerm(ByVal n As Integer, ByRef ap(,) As Integer, ByRef np As Integer)

      Dim a(), b() As Integer
      Dim i, j, k, m As Integer

      np = 0 : If (n < 1) Then Exit Sub
      ' 13! does not fit in Integer, so n is limited to 12.
      m = 1 : For i = 2 To n : m *= i : Next i
      ReDim ap(m, n) : ReDim a(n) : ReDim b(n)
      For i = 1 To n : a(i) = i : Next i

      Do
         np += 1
         For i = 1 To n : ap(np, i) = a(i) : Next i
         ' The values are distinct, so strict comparisons suffice. a(0) = 0 stops the scan at i =
         ' 0 after the row n..1.
         i = n - 1 : While (a(i + 1) < a(i)) : i -= 1 : End While
         If (i = 0) Then Exit Sub
         j = n : While (a(j) < a(i)) : j -= 1 : End While
         k = a(j) : a(j) = a(i) : a(i) = k
         ' The suffix is copied to b and written back reversed, which makes it ascending.
         For j = i + 1 To n : b(j) = a(j) : Next j
         For j = i + 1 To n : a(j) = b(n + i + 1 - j) : Next j
      Loop

   End Sub

   ''' <summary>
   ''' Generate all combinations of m from n elements in Gray code order
   ''' </summary>
   ''' <param name="n">Upper integer bound, (1,2,...,n)</param>
   ''' <param name="m">Lower positive slot integer bound</param>
   ''' <param name="ap">Array for generated combinations</param>
   ''' <param name="np">Number of combinations
   ''' If np>1 number of combinations exist otherwise np = 0</param>
   Sub GenCombGray(ByVal n As Integer, ByVal m As Integer,
                   ByRef ap(,) As Integer, ByRef np As Integer)

      Dim a() As Integer
      Dim b() As Boolean
      Dim t As Double
      Dim i, j, k As Integer

      np = 0 : If (n < 1 OrElse m < 1) Then Exit Sub
      If (n < m) Then Exit Sub
      k = Min(m, n - m) : j = n : t = n
      ' Dividing before multiplying keeps the size down, and after step i t equals C(n, i).
      ' Example n = 5, m = 2: 5 / 2 * 4 = 10.
      For i = 2 To k : j -= 1 : t = t / i * j : Next i
      np = CInt(t + 0.5)
      ReDim ap(np, m) : ReDim a(m) : ReDim b(m)
      ' b(i) is the direction of slot i: True rises and False falls.
      For j = 1 To m : a(j) = j : b(j) = True : Next j

      'Generate combinations
      np = 0
      Do
         np += 1
         For j = 1 To m : ap(np, j) = a(j) : Next j
         i = m
         Do
            If (b(i)) Then
               t = a(i) + 1
               ' n - m + i is the largest value slot i can hold while leaving room for the m - i
               ' slots after it.
               If (t <= n - m + i) Then
                  Exit Do
               Else
                  b(i) = False
               End If
            Else
               t = a(i) - 1
               ' A falling slot must stay above its left neighbour. For i = 1, a(0) = 0 makes the
               ' floor 1.
               If (t >= a(i - 1) + 1) Then
                  Exit Do
               Else
                  b(i) = True
               End If
            End If
            ' No slot can move in its direction, so all combinations are done.
            i -= 1 : If (i < 1) Then Exit Sub
         Loop

         a(i) = t
         ' The slots right of i restart at the extreme for their direction: rising slots at the
         ' lowest allowed value, falling slots at the highest.
         For j = i + 1 To m
            If (b(j)) Then
               a(j) = a(j - 1) + 1
            Else
               a(j) = (n - m) + j
            End If
         Next j
      Loop
   End Sub

   ''' <summary>
   ''' Generate all combinations of m from n elements in Gray code order. Algorithm 2.
   ''' </summary>
   ''' <param name="n">Upper integer bound, (1,2,...,n)</param>
   ''' <param name="m">Lower positive slot integer bound</param>
   ''' <param name="ap">Array for generated combinations</param>
   ''' <param name="np">Number of combinations
   ''' If np>1 number of combinations exist otherwise np = 0</param>
   Sub GenCombGray2(ByVal n As Integer, ByVal m As Integer,
                    ByRef ap(,) As Integer, ByRef np As Integer)

      Dim a(), b(), c(), d() As Integer
      Dim e(), g() As Integer
      Dim l() As Integer
      Dim h() As Boolean
      Dim t As Double
      Dim i, j, k As Integer

      np = 0 : If (n < 1 OrElse m < 1) Then Exit Sub
      If (n < m) Then Exit Sub
      k = Min(m, n - m) : i = n : t = n
      For j = 2 To k : i -= 1 : t = t / j * i : Next j
      np = CInt(t + 0.5)

      'Get dimensions of internal arrays
      ReDim ap(np, m) : ReDim a(m) : ReDim b(m + 1) : ReDim c(m)
      ReDim d(m) : ReDim l(m) : ReDim e(n) : ReDim g(m) : ReDim h(m)

      For j = 1 To m
         a(j) = j : b(j) = 1 : c(j) = j : d(j) = j : l(j) = j : e(j) = j : g(j) = j
      Next j
      ' b(m + 1) = -1 is read as the right neighbour of slot m in the tests below.
      b(m + 1) = -1

      j = m : np = 0
      Do

         np += 1
         ' Rows come from g, where each step changes a single slot. e maps a value to its slot in
         ' g, so a slot keeps its place when its value changes. The row is written before the j =
         ' 0 check, so the last combination is included.
         For k = 1 To m : ap(np, k) = g(k) : Next : If (j = 0) Then Exit Sub
         If (h(j)) Then h(j) = False : a(j - 1) = a(j) - 1
         If (b(j + 1) < 0) Then
            g(e(a(j))) = a(j) + b(j) : e(a(j) + b(j)) = e(a(j))
         ElseIf (b(j) > 0) Then
            g(e(a(j))) = a(c(j)) + b(j) : e(a(c(j)) + b(j)) = e(a(j))
         Else
            g(e(a(c(j)))) = a(j) + b(j) : e(a(j) + b(j)) = e(a(c(j)))
         End If
         a(j) = a(j) + b(j)

         If (b(j + 1) > 0) Then
            a(c(j)) = a(c(j)) + b(j)
         End If
         l(j) = j
         If (b(j) > 0 And a(j) = n - m + j Or b(j) < 0 And a(j) = a(j - 1) + 1) Then
            l(j) = l(j - 1) : l(j - 1) = j - 1 : d(l(j)) = j
            If (b(j) < 0) Then c(l(j)) = j : h(j) = True
            b(j) = -b(j) : If (b(j) < 0 Or j = m) Then j = l(j) Else j = d(j)
         Else
            j = d(j)
         End If

      Loop

   End Sub

   ''' <summary>
   ''' Generate sets of repeated integers combination. 'Select n from m'
   ''' (Combinations with Repetitions) Not sequentional
   ''' </summary>
   ''' <param name="n">Upper integer bound, (1,2,...,n)</param>
   ''' <param name="m">Lower positive slot integer bound</param>
   ''' <param name="mx">Limit specified by user
   ''' for number of iterations of some integer from base set (1,2,...,n)</param>
   ''' <param name="cr">Array for generated combinations</param>
   ''' <param name="nr">Number of combinations
   ''' If nr>1 number of combination exist otherwise nr = 0</param>
   Sub GenCombRM(ByVal n As Integer, ByVal m As Integer, ByVal mx() As Integer,
                 ByRef cr(,) As Integer, ByRef nr As Integer)

      Dim l As Boolean
      Dim d, j, k, nz As Integer
      Dim i() As Integer 'Internal vector of indexes
      Dim s() As Integer 'Search vector of limits

      nr = nCombRM(n, m, mx)
      If (nr < 1) Then Exit Sub

      ' i(1..m) is a non-decreasing list of chosen values. Each row of cr holds the count of each
      ' value 1..n, and those counts sum to m.
      ReDim cr(nr, n) : ReDim i(m) : For j = 1 To m : i(j) = 0 : Next j
      ReDim s(n) : For j = 1 To n : s(j) = Min(m, mx(j)) : Next j

      nr = 0 : j = 1
      Do
         k = i(j) + 1
         If (k > n) Then
            l = False
         Else
            l = True : nz = 0
            ' k exceeds every value before position j, so the copy count for k starts at zero.
            ' Positions j..m take the smallest values the limits s allow.
            For d = j To m
               nz += 1
               Do While (nz > s(k))
                  k += 1 : If (k > n) Then l = False : Exit For
                  nz = 1
               Loop
               i(d) = k
            Next d

         End If

         If (l) Then
            ' cr is freshly dimensioned, so += counts from zero. After a success only the last
            ' position advances.
            nr += 1 : For d = 1 To m : cr(nr, i(d)) += 1 : Next d : j = m
         Else
            ' No fill fits from position j, so back up and advance the position before it.
            j -= 1 : If (j < 1) Then Exit Sub
         End If

      Loop

   End Sub

   ''' <summary>
   ''' Generate Combinations with Repetitions. 'Select n from m'
   ''' </summary>
   ''' <param name="n">Positive integer number, specifing requested combinations of n</param>
   ''' <param name="m">Number of repeat to be partitioned</param>
   ''' <param name="cr">Array of combinations with nr index rows, containing n columns for each row</param>
   ''' <param name="nr">Number of combinations generated 'select m from n' with repetition</param>
   Sub GenCombR(ByVal n As Integer, ByVal m As Integer,
                 ByRef cr(,) As Integer, ByRef nr As Integer)

      Dim a() As Integer 'Current cobination
      Dim b As Double
      Dim i, j, k As Integer

      nr = 0 : If (n < 1 Or m < 1) Then Exit Sub
      ' This counts C(n + m - 1, m - 1) non-decreasing rows of length n over the values 1..m.
      ' Example n = 2, m = 3: 4 * 3 / 2 = 6.
      k = n + m - 1 : b = k : For i = 2 To m - 1
         k -= 1 : b *= k / i
      Next i
      nr = CInt(b + 0.5)
      ReDim cr(nr, n) : ReDim a(n)
      For i = 1 To n : a(i) = 1 : Next i

      nr = 0
      Do
         nr += 1 : For i = 1 To n : cr(nr, i) = a(i) : Next i
         k = n
         Do
            ' The rightmost position below m is bumped, and every later position takes the same
            ' value, the smallest that keeps the row non-decreasing.
            j = a(k) + 1
            If (j <= m) Then
               For i = k To n : a(i) = j : Next i
               Exit Do
            Else
               k -= 1 : If (k < 1) Then Exit Sub
            End If
         Loop
      Loop

   End Sub

   ''' <summary>
   ''' Calculates all the combinations (m are taken from n elements) of elements
   ''' in lexicographical order.
   ''' </summary>
   ''' <param name="n">Total number of different elements</param>
   ''' <param name="m">Number of elements to be included in the combination</param>
   ''' <param name="ap">Two dimensional matrix in which returned array of integers
   ''' represented elements in the combinations.</param>
   ''' <param name="np">If method succedded returns number of possible combinations
   ''' else np=0</param>
   Sub GenComb(ByVal n As Integer, ByVal m As Integer,
                 ByRef ap(,) As Integer, ByRef np As Integer)

      Dim a() As Integer 'Current combination
      Dim b As Double 'Number of combinations
      Dim i, j, k As Integer

      np = 0 : If (n < 1 OrElse m < 1) Then Exit Sub
      If (n < m) Then Exit Sub
      k = Min(m, n - m) : j = n : b = n
      ' b equals C(n, i) after step i, and the + 0.5 absorbs Double rounding. Example n = 4, m =
      ' 2: 4 / 2 * 3 = 6.
      For i = 2 To k : j -= 1 : b = (b / i) * j : Next i
      np = CInt(b + 0.5)
      ReDim ap(np, m) : ReDim a(m)

      'Initial step
      'Fill the combination with smallest values
      For j = 1 To m : a(j) = j : Next j

      np = 0 'Initial loop index
      'Loop must generate the next combination
      'in right order, while combination still exists
      Do
         np += 1 'Put currently generated xombination into fixed(2D) array
         For j = 1 To m : ap(np, j) = a(j) : Next j
         k = m 'Combination index to exam
         Do
            j = a(k) + 1
            ' n - m + k is the largest value position k can hold with m - k larger values after
            ' it.
            If (j <= n - m + k) Then
               ' Later positions follow as consecutive values. Example n = 4, m = 2: 12, 13, 14,
               ' 23, 24, 34.
               For i = k To m : a(i) = j : j += 1 : Next i
               Exit Do
            Else
               k -= 1 : If (k < 1) Then Exit Sub
            End If
         Loop
      Loop

   End Sub

   ''' <summary>
   ''' Compute n!/(n-m)! (permutation)
   ''' </summary>
   ''' <param name="n">First selected positive integer number</param>
   ''' <param name="m">Second selected positive integer number</param>
   Function nPerm(ByVal n As Integer, ByVal m As Integer) As Integer

      If (n < 1 Or m < 1) Then Return 0
      If (n < m) Then Return 0
      Dim k As Double = n : Dim i As Integer
      ' Example nPerm(5, 2) = 5 * 4 = 20; the result must fit in Integer.
      For i = 2 To m : k *= n - i + 1 : Next i

      Return Fix(k + 0.5)

   End Function

   ''' <summary>
   ''' Computes number of combinations of M repeated objects from the set
   ''' of N different objects (combination with replacement). This function
   ''' calculates M sets 'Select N from M' with Repetitions when each element
   ''' k can be shown not more than user defined Mx(k) times.
   ''' </summary>
   ''' <param name="n">Number of different objects (total number of different elements)</param>
   ''' <param name="m">Number of repeated objects (count of positions)</param>
   ''' <param name="mx"> Limitation array for number of elements in combination</param>
   Function nCombRM(ByVal n As Integer, ByVal m As Integer, ByVal mx() As Integer) As Integer

      Dim a(), b(), s() As Integer 'Internal vectors
      Dim i, j, k, mn As Integer 'Local indexes

      If (n < 1) Then Return 0
      ' With m = 0 the empty selection is the one combination.
      If (m < 1) Then Return 1

      'Define limits for current combination
      ReDim s(n) : For i = 1 To n : s(i) = Min(m, mx(i)) : Next i

      'Initial step
      ReDim a(m) : ReDim b(m) : mn = s(1)
      If (mn > m) Then mn = m
      ' a(k) counts selections of k items from the elements seen so far, each value i used at most
      ' s(i) times. Each further element multiplies this by 1 + x + ... + x^s(i). Example n = 3, m
      ' = 2, mx = {1, 2, 1}: a(2) goes 0, 2, 4, matching {1,2}, {1,3}, {2,2} and {2,3}.
      For j = 0 To mn : a(j) = 1 : Next j
      For j = mn + 1 To m : a(j) = 0 : Next j

      'n step: Select n from m with repetition
      For i = 2 To n
         For j = 0 To mn : b(j) = a(j) : Next j
         For j = 1 To s(i)
            mn += j : If (mn > m) Then mn = m
            For k = j To mn : a(k) += b(k - j) : Next k
         Next j
      Next i

      Return a(m)

   End Function

   ''' <summary>
   ''' Computes number of combinations of M repeated objects from the set
   ''' of N different objects (combination with replacement). This function
   ''' calculates M sets 'Select N from M' with Repetitions.
   ''' </summary>
   ''' <param name="n">Number of different objects (total number of different elements)</param>
   ''' <param name="m">Number of repeated objects (count of positions)</param>
   Function nCombR(ByVal n As Integer, ByVal m As Integer) As Integer

      Dim a As Double
      Dim d, i, k As Integer

      ' This is C(n + m - 1, m), looping over the smaller of m and n - 1. Example n = 3, m = 2: 4
      ' / 2 * 3 = 6.
      d = n + m - 1 : k = Min(m, d - m)
      ' m = 0 or n = 1 leaves one multiset.
      If (k < 1) Then Return 1 Else If (k < 2) Then Return d
      a = d : For i = 2 To k : d -= 1 : a = a / i * d : Next i

      Return Fix(a + 0.5)

   End Function

   ''' <summary>
   ''' Compute n!/m!(n-m)! (Number of combinations n from m)
   ''' </summary>
   ''' <param name="n">First selected positive integer number</param>
   ''' <param name="m">Second selected positive integer number</param>
   Function nComb(ByVal n As Integer, ByVal m As Integer) As Integer

      Dim i, k As Integer
      Dim a As Double

      k = Min(m, n - m)
      ' m = 0 and m = n give k = 0 and return 1.
      If (k < 1) Then Return 1 Else If (k < 2) Then Return n
      a = n
      ' n is ByVal, so decrementing it does not reach the caller. Example nComb(5, 2) = 10.
      For i = 2 To k : n -= 1 : a = a / i * n : Next

      Return Fix(a + 0.5)

   End Function

   ''' <summary>
   ''' Compute binomal coefficients(in double) in row of the
   ''' triangle in Tartaglia of pascal.
   ''' </summary>
   ''' <param name="n">Integer numer - index of triangle row equal to n+1 binomal coefficients</param>
   ''' <param name="c">Array of calculated binomal coefficients</param>
   Sub BiSerD(ByVal n As Integer, ByRef c() As Double)

      Dim e, h, i, j, k As Integer
      If (n < 1) Then
         ' n below 1 gives the single entry 1 of row 0.
         ReDim c(1) : c(1) = 1 : Exit Sub
      End If

      ReDim c(n + 1) : c(1) = 1 : c(2) = n
      ' (n + 2) / 2 is a Double rounded to even on assignment, so n = 3 gives h = 2 and n = 5
      ' gives h = 4. The mirror loop uses the same h, so either rounding fills the row.
      i = 1 : j = n : h = (n + 2) / 2
      For k = 3 To h
         i += 1 : j -= 1 : c(k) = (c(k - 1) / i * j)
      Next k

      e = n + 2 - h
      ' The rest of the row is mirrored as c(i) = c(n + 2 - i). Example n = 5: 1, 5, 10, 10, 5, 1.
      For i = h + 1 To n + 1 : e -= 1 : c(i) = c(e) : Next i

   End Sub

   ''' <summary>
   ''' Compute n!/(n-m)! (permutation)
   ''' </summary>
   ''' <param name="n">First selected positive integer number</param>
   ''' <param name="m">Second selected positive integer number</param>
   Function PermD(ByVal n As Integer, ByVal m As Integer) As Double

      If (n < 1 Or m < 1) Then Return 0
      If (n < m) Then Return 0
      Dim k As Double = n : Dim i As Integer
      For i = 2 To m : k *= n - i + 1 : Next i

      Return k

   End Function

   ''' <summary>
   ''' Compute n!/m!(n-m)! (combination n from m)
   ''' </summary>
   ''' <param name="n">First selected positive integer number</param>
   ''' <param name="m">Second selected positive integer number</param>
   Function CombD(ByVal n As Integer, ByVal m As Integer) As Double

      Dim i, k As Integer
      Dim a As Double

      k = Min(m, n - m)
      If (k < 1) Then Return 1
      a = n : If (k < 2) Then Return a
      For i = 2 To k : n -= 1 : a = a / i * n : Next i

      Return a

   End Function

#End Region

#Region "Math Functions"

   ''' <summary>
   ''' Calculates the greatest common divisor for two
   ''' positive integer numbers returning 0 if numbers are not valid
   ''' </summary>
   ''' <param name="n1">first positive integer number</param>
   ''' <param name="n2">second positive integer number</param>
   Function gcd(ByVal n1 As Integer, ByVal n2 As Integer) As Integer

      'Check for input errors
      If (n1 < 1 OrElse n2 < 1) Then Return 0

      Dim a, b, r As Integer

      'Initialize numbers
      If (n1 >= n2) Then
         a = Abs(n1) : b = Abs(n2)
      Else
         a = Abs(n2) : b = Abs(n1)
      End If

      'Algorithm loop
      Do
         ' b is at least 1 and the loop returns as soon as a remainder is 0, so Mod never divides
         ' by zero. Example 18 and 12: 6, then 0, returns 6.
         r = a Mod b : If (r = 0) Then Return b
         a = b : b = r
      Loop

   End Function

   ''' <summary>
   ''' Calculates the SUM OF all divisors of integer number n
   ''' </summary>
   ''' <param name="n">integer number</param>
   Function sod(ByVal n As Integer) As Integer

      Dim i, s As Integer

      ' s starts at 1 for the divisor 1, and the loop includes n itself. Example n = 6: 12. n
      ' below 2 returns 1.
      s = 1
      For i = 2 To n : If (n Mod i = 0) Then s += i
      Next i

      Return s

   End Function

   ''' <summary>
   ''' Min function returning integer value
   ''' </summary>
   ''' <param name="ArgD">ParametersArray</param>
   Function MinI(ByVal ParamArray ArgD() As Object) As Integer

      Dim d As Object : Dim k, m As Integer
      ' With no arguments the result is Int32.MaxValue. CInt rounds fractions to even.
      k = Int32.MaxValue
      For Each d In ArgD
         m = CInt(d) : If (m < k) Then k = m
      Next

      Return k

   End Function

   ''' <summary>
   ''' Max function returning integer value
   ''' </summary>
   ''' <param name="ArgD">ParametersArray</param>
   Function MaxI(ByVal ParamArray ArgD() As Object) As Integer

      Dim d As Object : Dim k, m As Integer
      k = Int32.MinValue
      For Each d In ArgD
         m = CInt(d) : If (m > k) Then k = m
      Next

      Return k

   End Function

   ''' <summary>
   ''' Min function returning double value
   ''' </summary>
   ''' <param name="ArgD">ParametersArray</param>
   Function MinD(ByVal ParamArray ArgD() As Object) As Double

      Dim d As Object : Dim k, m As Double
      k = Double.MaxValue
      For Each d In ArgD
         m = CDbl(d) : If (m < k) Then k = m
      Next

      Return k

   End Function

   ''' <summary>
   ''' Max function returning double value
   ''' </summary>
   ''' <param name="ArgD">ParametersArray</param>
   Function MaxD(ByVal ParamArray ArgD() As Object) As Double

      Dim d As Object : Dim k, m As Double
      ' Double.MinValue is the most negative finite Double, so any argument replaces it.
      k = Double.MinValue
      For Each d In ArgD
         m = CDbl(d) : If (m > k) Then k = m
      Next

      Return k

   End Function

#End Region

End Module
