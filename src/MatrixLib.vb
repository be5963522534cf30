Option Explicit On
Module MatrixLib


    'EIGEN computes the eigenvalues and eigenvectors of a real general matrix
    'input:
    'n-order of original matrix, 2<=n<100
    'a(i,j)-elements of n-order original matrix(dim(a,1)=dim(a,2)=n)
    'wr(i),wi(i)-arrays of dimensions n
    'zr(i,j),zi(i,j)-arrays of dimensions (n,n)
    ' work area
    'int(i)-array of dimensions n
    '     hqr2  wr(i),wi(i)-real and imaginary parts of eigenvalue no. i
    '           zr(i,j),zi(i,j)-real and imaginary parts of the j-th component of
    '             the eigenvector that corresponds to eigenvalue no. i
    '           ier-=0-normal return,=j-if the qr algorithm has not converged
    '            on the j-th eigenvalue
    '   reference-"matrix computations" by gene g. golub and charles f. van loan,
    '             pp. 304-314
    '
    Sub eigen(ByVal n As Integer, ByVal a(,) As Double, _
              ByRef wr() As Double, ByRef wi() As Double, _
              ByRef zr(,) As Double, ByRef zi(,) As Double, _
              ByRef ier As Integer)
        'scale real array of dimensions n
        Dim scale() As Double
        ' a is passed ByVal, but an array is a reference type, so balanc and elmhes overwrite the
        ' caller's matrix.
        Dim i As Integer, igh As Integer
        'int is integer array of dimensions n
        Dim int(n) As Integer
        ' Arrays in this module are 1-based with index 0 unused, so a work array for n entries is
        ' declared with upper bound n.
        scale = New Double(n) {}
        Dim j As Integer, low As Integer
        ' h first receives the accumulated similarity transformations from eltran; hqr2 then turns
        ' it into the eigenvectors of the balanced matrix.
        Dim h(n, n) As Double
        '**********
        '
        'this subroutine calls the recommended sequence of
        'subroutines from the eigensystem subroutine package (eispack)
        'to find the eigenvalues and eigenvectors of a real general
        'matrix.
        '
        '**********
        '.......... balance the matrix ..........
        balanc(n, a, low, igh, scale)
        '.......... reduce a to hessenberg form ..........
        elmhes(n, low, igh, a, int)
        ' eltran must follow elmhes: it rebuilds the transformation from the multipliers elmhes
        ' left below the subdiagonal of a and from the pivot rows in int.
        eltran(n, low, igh, a, int, h)
        '.......... find eigenvalues and eigenvectors ..........
        hqr2(n, low, igh, a, wr, wi, h, ier)
        '.....reverse balancing the vectors.....
        If (ier = 0) Then
            ' Balancing is undone only when every eigenvalue converged. With m=n, all n columns of
            ' h are back transformed.
            balbak(n, low, igh, scale, n, h)
            For j = 1 To n
                ' A real eigenvalue has a purely real eigenvector, so the imaginary part is
                ' cleared.
                If (wi(j) = 0.0) Then
                    For i = 1 To n
                        zr(i, j) = h(i, j)
                        zi(i, j) = 0.0
                    Next i
                ElseIf (wi(j) > 0) Then
                    ' wi(j)>0 marks the first eigenvalue of a conjugate pair. Its vector has its
                    ' real part in column j of h and its imaginary part in column j+1.
                    For i = 1 To n
                        zr(i, j) = h(i, j)
                        zi(i, j) = h(i, j + 1)
                    Next i
                Else
                    ' hqr2 stores a complex pair with +zz at the lower index and -zz at the higher
                    ' one, zz being a square root and so not negative. A negative wi(j) therefore
                    ' always follows its positive partner at j-1, and this vector is that
                    ' partner's conjugate.
                    For i = 1 To n
                        zr(i, j) = zr(i, j - 1)
                        zi(i, j) = -zi(i, j - 1)
                    Next i
                End If
            Next j
        End If

    End Sub
    '
    Sub balanc(ByVal n As Integer, ByRef a(,) As Double, _
               ByRef low As Integer, ByRef igh As Integer, _
               ByRef scale() As Double)
        'this subroutine is a translation of the algol procedure balance,
        'num. math. 13, 293-304(1969) by parlett and reinsch.
        'handbook for auto. comp., vol.ii-linear algebra, 315-326(1971).
        'this subroutine balances a real matrix and isolates
        'eigenvalues whenever possible.
        Dim iexc As Integer, j As Integer, m As Integer
        Dim rowiso As Boolean, coliso As Boolean
        Dim radixsq As Double, c As Double, f As Double, g As Double, finv As Double
        Dim i As Integer, jj As Integer, k As Integer, l As Integer
        Dim r As Double
        Dim radix As Double
        '
        'radix is a machine dependent parameter specifying
        'the base of the machine floating point representation.
        radix = 16.0
        '
        radixsq = radix * radix
        ' Rows and columns in k..l form the part not yet isolated. Those moved below l or left of
        ' k hold eigenvalues already isolated.
        k = 1
        l = n
        Dim s As Double
        ' started makes the first pass skip the exchange block. Later passes enter the loop to
        ' perform the exchange found on the previous pass.
        Dim started As Boolean = False
        Dim noconv As Boolean
        Do
            If (started) Then
                '.......... in-line procedure for row and
                '           column exchange ..........
                scale(m) = j
                If (j <> m) Then
                    ' Row and column j are swapped with m. The column swap covers rows 1..l and
                    ' the row swap covers columns k..n; the remaining entries belong to the
                    ' isolated part.
                    For i = 1 To l
                        f = a(i, j)
                        a(i, j) = a(i, m)
                        a(i, m) = f
                    Next i
                    For i = k To n
                        f = a(j, i)
                        a(j, i) = a(m, i)
                        a(m, i) = f
                    Next i
                End If
                Select Case (iexc)
                    Case 1
                        ' Once l reaches 1, every row has been isolated, so the matrix is already
                        ' in triangular form and no scaling is done.
                        If (l = 1) Then
                            low = k
                            igh = l
                            Exit Sub
                        End If
                    Case 2
                        rowiso = True
                        ' After a column is isolated, only the column search is repeated; the jump
                        ' skips the row search.
                        GoTo LABEL130
                End Select
                l = l - 1
            Else
                started = True
            End If
            '.......... search for rows isolating an eigenvalue
            '           and push them down ..........
            For jj = 1 To l
                ' Rows are searched from l downward. A row that is zero outside its diagonal
                ' within columns 1..l isolates an eigenvalue and is swapped to position l.
                j = l + 1 - jj
                rowiso = True
                For i = 1 To l
                    If ((i <> j) AndAlso (a(j, i) <> 0.0)) Then
                        rowiso = False
                        Exit For
                    End If
                Next i
                If (rowiso) Then
                    m = l
                    iexc = 1
                    Exit For
                End If
            Next jj
            If (rowiso) Then Continue Do
LABEL130:
            ' rowiso is True here only when the jump from case 2 was taken, so k moves past the
            ' isolated column. On the fall-through path rowiso is False.
            If (rowiso) Then k = k + 1
            '.......... search for columns isolating an eigenvalue
            '           and push them left ..........
            For j = k To l
                coliso = True
                For i = k To l
                    If ((i <> j) AndAlso (a(i, j) <> 0.0)) Then
                        coliso = False
                        Exit For
                    End If
                Next i
                If (coliso) Then
                    m = k
                    iexc = 2
                    Exit For
                End If
            Next j
            ' The loop ends when no further column can be isolated.
            If (Not coliso) Then Exit Do
        Loop
        '
        '.......... now balance the submatrix in rows k to l ..........
        For i = k To l
            scale(i) = 1.0
        Next i
        'iteration loop for norm reduction
        noconv = True
        While (noconv)
            noconv = False
            For j = k To l
                c = 0.0
                r = 0.0
                '
                For i = k To l
                    If (i <> j) Then
                        ' c is the off-diagonal norm of column j and r the off-diagonal norm of
                        ' row j, both restricted to the submatrix k..l.
                        c = c + Math.Abs(a(i, j))
                        r = r + Math.Abs(a(j, i))
                    End If
                Next i
                '.......... guard against zero c or r due to underflow ..........
                If (c <> 0.0 AndAlso r <> 0.0) Then
                    'find the number f such that the real number
                    'scale(j) * f is within a factor radix of
                    'the ratio c/r
                    g = r / radix
                    f = 1.0
                    s = c + r
LABEL175:
                    ' f is a power of radix. Scaling by it changes only the binary exponent, so
                    ' balancing adds no rounding error.
                    If (c < g) Then
                        f = f * radix
                        ' c is scaled by radix squared because the column grows by f while the row
                        ' shrinks by f. Example: c=1 and r=1000 give f=16, after which c stands
                        ' for 256.
                        c = c * radixsq '16**2
                        GoTo LABEL175
                    End If
                    g = r * radix
LABEL185:
                    If (c >= g) Then
                        f = f / radix
                        c = c / radixsq '/16**2
                        GoTo LABEL185
                    End If
                    '
                    'now scale matrix if and only if the overall
                    '   norm is decreased by the scaling
                    '
                    If ((c + r) / f < 0.95 * s) Then
                        finv = 1.0 / (f)
                        scale(j) = scale(j) * (f)
                        noconv = True
                        ' The row is scaled from column k and the column up to row l. The entries
                        ' skipped there lie in the isolated part and are zero.
                        For i = k To n
                            a(j, i) = a(j, i) * finv
                        Next i
                        For i = 1 To l
                            a(i, j) = a(i, j) * f
                        Next i
                    End If
                End If
            Next j
        End While
        '
        low = k
        igh = l
    End Sub
    Sub balbak(ByVal n As Integer, ByVal low As Integer, _
               ByVal igh As Integer, ByVal scale() As Double, _
               ByVal m As Integer, ByRef z(,) As Double)
        'this subroutine is a translation of the algol procedure balbak,
        'num. math. 13, 293-304(1969) by parlett and reinsch.
        'handbook for auto. comp., vol.ii-linear algebra, 315-326(1971).
        'this subroutine forms the eigenvectors of a real general
        'matrix by back transforming those of the corresponding
        'balanced matrix determined by  balanc.
        'arguments - n        is the order of the matrix.
        '           low,igh  are integer constants determined by  balanc.
        '           scale    contains information determining the
        '                    permutations and scaling factors used by  balanc.
        '           m        is the number of columns of z to be back transformed.
        '           z        contains the real and imaginary parts of the eigen-
        '                    vectors to be back transformed in its first m columns.
        If (m = 0) Then
            Exit Sub
        End If
        Dim i As Integer, ii As Integer, j As Integer, k As Integer
        Dim s As Double
        'back transform the eigenvectors of the balanced matrix.
        If (igh <> low) Then
            For i = low To igh
                s = scale(i)
                For j = 1 To m
                    z(i, j) = z(i, j) * s
                Next j
            Next i
        End If
        'for i=(low-1) step -1 until 1 do begin
        For ii = 1 To n
            i = ii
            If (i < low OrElse i > igh) Then
                If (i < low) Then
                    i = low - ii
                End If
                ' Fix recovers the integer row index that balanc stored in scale.
                k = Convert.ToInt32(Fix(scale(i)))
                If (k <> i) Then
                    For j = 1 To m
                        s = z(i, j)
                        z(i, j) = z(k, j)
                        z(k, j) = s
                    Next j
                End If
            End If
        Next ii
    End Sub
    '
    Sub elmhes(ByVal n As Integer, ByVal low As Integer, ByVal igh As Integer, _
               ByRef a(,) As Double, ByRef int() As Integer)
        'this subroutine is a translation of the algol procedure elmhes,
        'num. math. 12, 349-368(1968) by martin and wilkinson.
        'handbook for auto. comp., vol.ii-linear algebra, 339-358(1971).
        '
        'given a real general matrix, this subroutine
        'reduces a submatrix situated in rows and columns
        'low through igh to upper hessenberg form by
        'stabilized elementary similarity transformations.

        Dim i As Integer, j As Integer, kp1 As Integer
        ' If the window low..igh has fewer than three rows, it is already Hessenberg.
        Dim la As Integer = igh - 1
        kp1 = low + 1
        If (la < kp1) Then
            Exit Sub
        End If
        Dim m As Integer, mm1 As Integer, mp1 As Integer
        Dim x As Double, y As Double
        For m = kp1 To la
            mm1 = m - 1
            x = 0.0
            i = m
            ' Partial pivoting: the largest entry of column m-1 in rows m..igh becomes the pivot,
            ' so every multiplier below has magnitude at most one.
            For j = m To igh
                If (Math.Abs(a(j, mm1)) > Math.Abs(x)) Then
                    x = a(j, mm1)
                    i = j
                End If
            Next j
            ' The pivot row is kept so that eltran can replay the interchange.
            int(m) = i
            If (i <> m) Then
                'interchange rows and columns of a.
                For j = mm1 To n
                    y = a(i, j)
                    a(i, j) = a(m, j)
                    a(m, j) = y
                Next j
                For j = 1 To igh
                    y = a(j, i)
                    a(j, i) = a(j, m)
                    a(j, m) = y
                Next j
            End If
            If (x <> 0.0) Then
                mp1 = m + 1
                For i = mp1 To igh
                    y = a(i, mm1)
                    If (y <> 0.0) Then
                        y = y / x
                        ' The multiplier is stored in the entry it annihilates; eltran reads it
                        ' back from there.
                        a(i, mm1) = y
                        'elimination
                        For j = m To n
                            a(i, j) = a(i, j) - y * a(m, j)
                        Next j
                        For j = 1 To igh
                            a(j, m) = a(j, m) + y * a(j, i)
                        Next j
                    End If
                Next i
            End If
        Next m
    End Sub
    '
    Sub eltran(ByVal n As Integer, ByVal low As Integer, ByVal igh As Integer, _
               ByVal a(,) As Double, ByVal int() As Integer, ByRef z(,) As Double)
        'this subroutine is a translation of the algol procedure elmtrans,
        'num. math. 16, 181-204(1970) by peters and wilkinson.
        'handbook for auto. comp., vol.ii-linear algebra, 372-395(1971).
        'this subroutine accumulates the stabilized elementary
        'similarity transformations used in the reduction of a
        'real general matrix to upper hessenberg form by  elmhes.
        Dim i As Integer, j As Integer, kl As Integer, mm As Integer, mp As Integer, mp1 As Integer
        'initialize z to the identity matrix.
        For j = 1 To n
            For i = 1 To n
                z(i, j) = 0.0
            Next i
            z(j, j) = 1.0
        Next j
        ' kl is the number of elimination steps; when it is below 1, z stays the identity.
        kl = igh - low - 1
        If (kl < 1) Then
            Exit Sub
        End If
        'for mp=igh-1 step -1 until low+1 do begin
        For mm = 1 To kl
            ' mp runs from igh-1 down to low+1, so the transformations are applied in reverse
            ' order of elmhes.
            mp = igh - mm
            mp1 = mp + 1
            For i = mp1 To igh
                ' These are the multipliers elmhes left below the subdiagonal in column mp-1.
                z(i, mp) = a(i, mp - 1)
            Next i
            i = int(mp)
            If (i <> mp) Then
                For j = mp To igh
                    z(mp, j) = z(i, j)
                    z(i, j) = 0.0
                Next j
                z(i, mp) = 1.0
            End If
        Next mm
    End Sub
    Sub hqr2(ByVal n As Integer, ByVal low As Integer, ByVal igh As Integer, _
             ByRef h(,) As Double, ByRef wr() As Double, ByRef wi() As Double, _
             ByRef z(,) As Double, ByRef ierr As Integer)
        'this subroutine is a translation of the algol procedure hqr2,
        'num. math. 16, 181-204(1970) by peters and wilkinson.
        'handbook for auto. comp., vol.ii-linear algebra, 372-395(1971).
        '
        'this subroutine finds the eigenvalues and eigenvectors
        'of a real upper hessenberg matrix by the qr method.
        'the eigenvectors of a real general matrix can also be found
        'if  elmhes  and   eltran  or  orthes   and  ortran  have
        'been used to reduce this general matrix to hessenberg form
        'and to accumulate the similarity transformations.
        ierr = 0
        Dim en As Integer, enm2 As Integer, i As Integer, ii As Integer, itn As Integer, its As Integer
        Dim j As Integer, jj As Integer, k As Integer, l As Integer, ll As Integer
        Dim m As Integer, mm As Integer, mp2 As Integer, na As Integer, nn As Integer
        Dim norm As Double = 0.0
        k = 1
        Dim notlas As Boolean
        Dim p As Double, q As Double, r As Double, ra As Double
        Dim s As Double, sa As Double
        Dim oneroot As Boolean, reflect As Boolean
        Dim t As Double, tst1 As Double, tst2 As Double, vi As Double, vr As Double
        Dim w As Double, x As Double, y As Double, zz As Double
        '
        '.......... store roots isolated by balanc
        '           and compute matrix norm ..........
        For i = 1 To n
            For j = k To n
                norm = norm + Math.Abs(h(i, j))
            Next j
            k = i
            ' Rows outside low..igh were isolated by balanc, so their diagonal entries are already
            ' eigenvalues.
            If (i < low OrElse i > igh) Then
                wr(i) = h(i, i)
                wi(i) = 0.0
            End If
        Next i
        '.......... search for next eigenvalues ..........
        en = igh
        t = 0.0
        ' itn is a budget of 30*n QR iterations shared by all eigenvalues, while its counts
        ' iterations for the current one only.
        itn = 30 * n
        While (en >= low) 'for en=igh step -1 until low do begin
            its = 0
            na = en - 1
            enm2 = na - 1
            Do
                'rlabel 60
                'for l=en step -1 until low do begin
                For ll = low To en
                    ' l runs from en down to low. The search stops at the first subdiagonal entry
                    ' that is negligible next to its two diagonal neighbours, and the active block
                    ' is rows l..en.
                    l = en + low - ll
                    If (l = low) Then
                        Exit For
                    End If
                    s = Math.Abs(h(l - 1, l - 1)) + Math.Abs(h(l, l))
                    ' If both neighbouring diagonal entries are zero, the whole matrix norm is the
                    ' yardstick, so a nonzero subdiagonal is still tested.
                    If (s = 0.0) Then
                        s = norm
                    End If
                    tst1 = s
                    tst2 = tst1 + Math.Abs(h(l, l - 1))
                    ' The entry counts as negligible when adding it no longer changes tst1 in
                    ' floating point; this is a relative test with no fixed tolerance.
                    If (tst2 = tst1) Then
                        Exit For
                    End If
                Next ll
                '.......... form shift ..........
                oneroot = True
                x = h(en, en)
                If (l = en) Then
                    Exit Do
                End If
                y = h(na, na)
                w = h(en, na) * h(na, en)
                If (l = na) Then
                    oneroot = False
                    Exit Do
                End If
                If (itn = 0) Then
                    '.....set error -- no convergence to an
                    '     eigenvalue after 30*n iterations.
                    ierr = en
                    Exit Sub
                End If
                ' On the 10th and 20th iterations without convergence, the usual shift is replaced
                ' by one built from the last two subdiagonal magnitudes. The accumulated shift
                ' goes into t, and the diagonal of the active block is lowered by x.
                If (its = 10 OrElse its = 20) Then
                    '.....form exceptional shift.....
                    t = t + x
                    For i = low To en
                        h(i, i) = h(i, i) - x
                    Next i
                    s = Math.Abs(h(en, na)) + Math.Abs(h(na, enm2))
                    x = 0.75 * s
                    y = x
                    w = (-0.4375) * s * s
                End If
                'rlabel 130
                its = its + 1
                itn = itn - 1
                '.......... look for two consecutive small
                '           sub-diagonal elements
                '           for m=en-2 step -1 until l do begin
                For mm = l To enm2
                    m = enm2 + l - mm
                    zz = h(m, m)
                    r = x - zz
                    s = y - zz
                    ' p, q and r are the scaled first column of the double-shift product
                    ' (H-s1)(H-s2), computed without forming the product.
                    p = ((r * s - w) / h(m + 1, m) + h(m, m + 1))
                    q = h(m + 1, m + 1) - zz - r - s
                    r = h(m + 2, m + 1)
                    ' Dividing by s, the sum of magnitudes, keeps p, q and r of order one, which
                    ' avoids overflow in the later squares.
                    s = Math.Abs(p) + Math.Abs(q) + Math.Abs(r)
                    p = p / s
                    q = q / s
                    r = r / s
                    If (m = l) Then
                        Exit For
                    End If
                    tst1 = Math.Abs(p) * (Math.Abs(h(m - 1, m - 1)) + Math.Abs((zz)) + Math.Abs(h(m + 1, m + 1)))
                    tst2 = tst1 + Math.Abs(h(m, m - 1)) * (Math.Abs((q)) + Math.Abs((r)))
                    ' The double step may start at row m instead of l when two consecutive small
                    ' subdiagonal entries make the bulge negligible there.
                    If (tst2 = tst1) Then
                        Exit For
                    End If
                Next mm
                ' The sweep below treats entries two and three places under the diagonal as zero.
                ' They are cleared here so that the array holds the Hessenberg form being chased.
                mp2 = m + 2
                For i = mp2 To en
                    h(i, i - 2) = 0.0
                    If (i <> mp2) Then
                        h(i, i - 3) = 0.0
                    End If
                Next i
                '......double qr step involving rows l to en and
                '      columns m to en.....
                For k = m To na
                    reflect = True
                    ' The last step (k=na) has only two rows left, so it uses a 2-element
                    ' reflector instead of a 3-element one.
                    notlas = (k <> na)
                    If (k <> m) Then 'then begin
                        p = h(k, k - 1)
                        q = h(k + 1, k - 1)
                        r = 0.0
                        If (notlas) Then
                            r = h(k + 2, k - 1)
                        End If
                        x = Math.Abs(p) + Math.Abs(q) + Math.Abs(r)
                        ' A zero column segment needs no reflector, so this step is skipped.
                        If (x = 0.0) Then
                            reflect = False
                        Else
                            p = p / x
                            q = q / x
                            r = r / x
                        End If
                    End If
                    '
                    If (reflect) Then
                        ' s takes the sign of p so that p+s below does not cancel.
                        If (p >= 0.0) Then
                            s = Math.Abs(Math.Sqrt(p * p + q * q + r * r))
                        Else
                            s = -Math.Abs(Math.Sqrt(p * p + q * q + r * r))
                        End If
                        If (k = m) Then
                            ' At the start of the sweep the reflector would change the sign of the
                            ' subdiagonal entry above the block; when the block does not begin at
                            ' l, that sign is restored here.
                            If (l <> m) Then
                                h(k, k - 1) = -h(k, k - 1)
                            End If
                        Else
                            h(k, k - 1) = -s * x
                        End If
                        p = p + s
                        x = p / s
                        y = q / s
                        zz = r / s
                        q = q / p
                        r = r / p
                        If (notlas) Then 'then begin
                            '.....row modification.....
                            For j = k To n
                                p = h(k, j) + q * h(k + 1, j) + r * h(k + 2, j)
                                h(k, j) = h(k, j) - p * x
                                h(k + 1, j) = h(k + 1, j) - p * y
                                h(k + 2, j) = h(k + 2, j) - p * zz
                            Next j
                            ' Rows below k+3 are zero in these columns of a Hessenberg matrix, so
                            ' the column update stops there, or at en.
                            j = Math.Min(en, k + 3)
                            '.....column modification.....
                            For i = 1 To j
                                p = x * h(i, k) + y * h(i, k + 1) + zz * h(i, k + 2)
                                h(i, k) = h(i, k) - p
                                h(i, k + 1) = h(i, k + 1) - p * q
                                h(i, k + 2) = h(i, k + 2) - p * r
                            Next i
                            '.....accumulate transformations.....
                            For i = low To igh
                                p = x * z(i, k) + y * z(i, k + 1) + zz * z(i, k + 2)
                                z(i, k) = z(i, k) - p
                                z(i, k + 1) = z(i, k + 1) - p * q
                                z(i, k + 2) = z(i, k + 2) - p * r
                            Next i
                        Else ' begin
                            '.....row modification.....
                            For j = k To n
                                p = h(k, j) + q * h(k + 1, j)
                                h(k, j) = h(k, j) - p * x
                                h(k + 1, j) = h(k + 1, j) - p * y
                            Next j
                            j = Math.Min(en, k + 3)
                            '.....column modification.....
                            For i = 1 To j
                                p = x * h(i, k) + y * h(i, k + 1)
                                h(i, k) = h(i, k) - p
                                h(i, k + 1) = h(i, k + 1) - p * q
                            Next i
                            '.....accumulate transformations.....
                            For i = low To igh
                                p = x * z(i, k) + y * z(i, k + 1)
                                z(i, k) = z(i, k) - p
                                z(i, k + 1) = z(i, k + 1) - p * q
                            Next i
                        End If
                    End If
                Next k
            Loop
            If (oneroot) Then
                '......one root found
                h(en, en) = x + t
                wr(en) = h(en, en)
                wi(en) = 0.0
                en = na
            Else
                '......two roots found
                p = (y - x) / 2.0
                q = p * p + w
                zz = Math.Sqrt(Math.Abs(q))
                h(en, en) = x + t
                x = h(en, en)
                h(na, na) = y + t
                If (q >= 0.0) Then
                    '.....real pair.....
                    If (p < 0.0) Then
                        ' zz takes the sign of p so that x+zz adds magnitudes. The second root is
                        ' then found as x-w/zz instead of by a subtraction that could cancel.
                        ' Example: x=1, y=3, w=0 gives p=1, q=1 and zz=2, so wr(na)=3 and
                        ' wr(en)=1.
                        zz = p - Math.Abs(zz)
                    Else
                        zz = p + Math.Abs(zz)
                    End If
                    wr(na) = x + zz
                    wr(en) = wr(na)
                    ' zz=0 only when p=0 and q=0, which is a double root; wr(en) then keeps the
                    ' value already copied from wr(na).
                    If (zz <> 0.0) Then
                        wr(en) = x - w / zz
                    End If
                    wi(na) = 0.0
                    wi(en) = 0.0
                    x = h(en, na)
                    ' A plane rotation built from h(en,na) and zz makes the 2x2 block upper
                    ' triangular. It is applied to rows, to columns and to z, so the Schur form
                    ' and the transformations stay consistent.
                    s = Math.Abs(x) + Math.Abs(zz)
                    p = x / s
                    q = zz / s
                    r = Math.Sqrt(p * p + q * q)
                    p = p / r
                    q = q / r
                    '.....row modification.....
                    For j = na To n
                        zz = h(na, j)
                        h(na, j) = q * zz + p * h(en, j)
                        h(en, j) = q * h(en, j) - p * zz
                    Next j
                    '.....column modification.....
                    For i = 1 To en
                        zz = h(i, na)
                        h(i, na) = q * zz + p * h(i, en)
                        h(i, en) = q * h(i, en) - p * zz
                    Next i
                    '.....accumulate transformations.....
                    For i = low To igh
                        zz = z(i, na)
                        z(i, na) = q * zz + p * z(i, en)
                        z(i, en) = q * z(i, en) - p * zz
                    Next i
                Else
                    '.....complex pair.....
                    wr(na) = x + p
                    wr(en) = x + p
                    wi(na) = zz
                    wi(en) = -zz
                End If
                en = enm2
            End If
        End While
        '.....all roots found, backsubstitute to find
        '     vectors of upper triangular form.....
        If (norm = 0.0) Then
            Exit Sub
        End If
        'for en = n step -1 until 1 do begin
        For nn = 1 To n
            en = n + 1 - nn
            p = wr(en)
            q = wi(en)
            na = en - 1
            If (q = 0.0) Then
                '.....real vector.....
                m = en
                h(en, en) = 1.0
                If (na <> 0) Then
                    'for i=en-1 step -1 until 1 do begin
                    For ii = 1 To na
                        i = en - ii
                        w = h(i, i) - p
                        r = 0.0
                        For j = m To en
                            r = r + h(i, j) * h(j, en)
                        Next j
                        ' Going upward through the rows, the lower row of a 2x2 block is met
                        ' first. Its w and r are kept in zz and s for the next row, which solves
                        ' the 2x2 system.
                        If (wi(i) < 0.0) Then
                            zz = w
                            s = r
                        Else
                            m = i
                            If (wi(i) = 0.0) Then
                                t = w
                                ' A zero divisor is replaced by a tiny value relative to the norm.
                                ' t is shrunk until norm+t equals norm in floating point, which
                                ' keeps the division defined.
                                If (t = 0.0) Then
                                    tst1 = norm
                                    t = tst1
                                    Do
                                        t = 0.01 * t
                                        tst2 = norm + t
                                    Loop While (tst2 > tst1)
                                End If
                                h(i, en) = -r / t
                            Else
                                '.....solve real equations.....
                                x = h(i, i + 1)
                                y = h(i + 1, i)
                                q = (wr(i) - p) * (wr(i) - p) + wi(i) * wi(i)
                                t = (x * s - zz * r) / q
                                h(i, en) = t
                                If (Math.Abs(x) > Math.Abs(zz)) Then
                                    h(i + 1, en) = (-r - w * t) / x
                                Else
                                    h(i + 1, en) = (-s - y * t) / zz
                                End If
                            End If
                            '.....overflow control....
                            t = Math.Abs(h(i, en))
                            If (t <> 0.0) Then
                                tst1 = t
                                tst2 = tst1 + 1.0 / tst1
                                If (tst2 <= tst1) Then
                                    For j = i To en
                                        h(j, en) = h(j, en) / t
                                    Next j
                                End If
                            End If
                        End If
                    Next ii
                End If
            ElseIf (q < 0.0) Then
                '.....complex vector.....
                m = na
                '.....last vector component chosen imaginary so that
                '     eigenvector matrix is triangular.....
                If (Math.Abs(h(en, na)) > Math.Abs(h(na, en))) Then
                    h(na, na) = q / h(en, na)
                    h(na, en) = (-(h(en, en) - p) / h(en, na))
                Else
                    ComplexLib.cdiv(0.0, -h(na, en), h(na, na) - p, q, h(na, na), h(na, en))
                End If
                h(en, na) = 0.0
                h(en, en) = 1.0
                enm2 = na - 1
                If (enm2 <> 0) Then
                    'for i=en-2 step -1 until 1 do begin
                    For ii = 1 To enm2
                        i = na - ii
                        w = h(i, i) - p
                        ra = 0.0
                        sa = 0.0
                        For j = m To en
                            ra = ra + h(i, j) * h(j, na)
                            sa = sa + h(i, j) * h(j, en)
                        Next j
                        If (wi(i) < 0.0) Then
                            zz = w
                            r = ra
                            s = sa
                        Else
                            m = i
                            If (wi(i) = 0.0) Then
                                ComplexLib.cdiv(-ra, -sa, w, q, h(i, na), h(i, en))
                            Else
                                '.....solve complex equations.....
                                x = h(i, i + 1)
                                y = h(i + 1, i)
                                vr = (wr(i) - p) * (wr(i) - p) + wi(i) * wi(i) - q * q
                                vi = (wr(i) - p) * 2.0 * q
                                ' When both parts of the divisor vanish, vr is replaced by a value
                                ' that is tiny relative to the sizes involved, found in the same
                                ' way as above.
                                If (vr = 0.0 AndAlso vi = 0.0) Then
                                    tst1 = norm * (Math.Abs(w) + Math.Abs(q) + Math.Abs(x) + Math.Abs(y) + Math.Abs(zz))
                                    vr = tst1
                                    Do
                                        vr = 0.01 * vr
                                        tst2 = tst1 + vr
                                    Loop While (tst2 > tst1)
                                End If
                                ComplexLib.cdiv(x * r - zz * ra + q * sa, x * s - zz * sa - q * ra, vr, vi, h(i, na), h(i, en))
                                If (Math.Abs(x) > Math.Abs(zz) + Math.Abs(q)) Then
                                    h(i + 1, na) = (-ra - w * h(i, na) + q * h(i, en)) / x
                                    h(i + 1, en) = (-sa - w * h(i, en) - q * h(i, na)) / x
                                Else
                                    ComplexLib.cdiv(-r - y * h(i, na), -s - y * h(i, en), zz, q, h(i + 1, na), h(i + 1, en))
                                End If
                            End If
                            '.....overflow control.....
                            t = Math.Max(Math.Abs(h(i, na)), Math.Abs(h(i, en)))
                            If (t <> 0.0) Then
                                tst1 = t
                                tst2 = tst1 + 1.0 / tst1
                                If (tst2 <= tst1) Then
                                    For j = i To en
                                        h(j, na) = h(j, na) / t
                                        h(j, en) = h(j, en) / t
                                    Next j
                                End If
                            End If
                        End If
                    Next ii
                End If
            End If
        Next nn
        '.....end back substitution.....
        '.....vectors of isolated roots.....
        For i = 1 To n
            If (i < low OrElse i > igh) Then
                For j = i To n
                    z(i, j) = h(i, j)
                Next j
            End If
        Next i
        '.....multiply by transformation matrix to give vectors
        '     of original full matrix.
        '     for j=n step -1 until low do begin
        For jj = low To n
            j = n + low - jj
            m = Math.Min(j, igh)
            For i = low To igh
                zz = 0.0
                For k = low To m
                    zz = zz + z(i, k) * h(k, j)
                Next k
                z(i, j) = zz
            Next i
        Next jj
    End Sub
    '
    ' eigenvalues and eigenvectors of a real symmetric matrix:
    ' householder reduction to tridiagonal form, bisection with
    ' sturm sequence counts for the eigenvalues and inverse iteration
    ' for the eigenvectors
    'input parameters:
    ' a - symmetric matrix (n,n), its lower triangle is used and destroyed
    ' n - order of the matrix, n.ge.2
    ' ne - number of eigenvalues wanted, its sign selects the end
    '      of the spectrum
    ' nv - number of eigenvectors wanted, abs(nv).le.abs(ne),
    '      nv.lt.0 - the vectors are only scaled, not orthonormalized
    ' eps - relative tolerance for the eigenvalues
    'output parameters:
    ' e - eigenvalues
    ' v - eigenvectors in columns
    ' ier = 2 - wrong input
    '
    Sub eigrs(ByVal a(,) As Double, ByVal n As Integer, ByVal ne As Integer, _
              ByVal nv As Integer, ByVal eps As Double, ByRef e() As Double, _
              ByRef v(,) As Double, ByRef ier As Integer)
        Dim b As Double, c As Double, d As Double, f As Double, g As Double, h As Double, seed As Double
        Dim j As Integer, k As Integer, l As Integer, m As Integer, iflag As Integer
        Dim ip(n) As Integer
        Dim q As Integer, nev As Integer, nvec As Integer
        Dim t As Double, u As Double, w As Double, x As Double
        Dim done As Boolean, nozero As Boolean
        Dim xm As Double
        Dim wk(n, 6) As Double
        nev = Math.Abs(ne)
        nvec = Math.Abs(nv)
        ' Rejects n<2, a request for no eigenvalues or more than n of them, and more vectors than
        ' eigenvalues.
        If (nev = 0 OrElse n < nev OrElse nev < nvec OrElse n < 2) Then
            ier = 2
            Exit Sub
        End If
        If (eps < 0.0) Then eps = 0.000001
        Dim wl As Double
        ' For n=2 the eigenvalues come in closed form as xm plus or minus sqrt(d). The root of
        ' larger magnitude is t, and the other is u/t with u the determinant, which avoids
        ' cancellation. Example: a(1,1)=2, a(2,2)=4, a(2,1)=1 give xm=3, u=7 and t=4.414, so the
        ' other root is 1.586.
        If (n = 2) Then
            wk(1, 1) = a(2, 1)
            xm = 0.5 * (a(1, 1) + a(2, 2))
            u = a(1, 1) * a(2, 2) - a(2, 1) * a(2, 1)
            d = xm * xm - u
            t = Math.Abs(xm) + Math.Sqrt(d)
            If (xm < 0.0) Then t = -t
            ' Whether t is returned first depends on the sign of ne times the mean of the
            ' diagonal.
            xm = xm * ne
            If (xm >= 0.0) Then
                e(1) = t
                If (nev = 2) Then e(2) = u / t
            Else
                e(1) = u / t
                If (nev = 2) Then e(2) = t
            End If
        Else
            '.....householder reduction to tridiagonal form.....
            For m = 1 To n - 2
                w = 0.0
                For j = m + 1 To n
                    w = w + a(j, m) * a(j, m)
                Next j
                wk(m, 1) = 0.0
                If (w <> 0.0) Then
                    x = Math.Sqrt(w)
                    b = a(m + 1, m)
                    If (b < 0.0) Then x = -x
                    ' wk(:,1) collects the subdiagonal of the tridiagonal matrix.
                    wk(m, 1) = -x
                    ' u is 1/(w+b*x), the normalising factor of the reflector whose first
                    ' component has been made b+x.
                    u = 1.0 / (w + b * x)
                    a(m + 1, m) = b + x
                    For j = m + 1 To n
                        w = 0.0
                        For l = m + 1 To j
                            w = w + a(j, l) * a(l, m)
                        Next l
                        If (j <> n) Then
                            For l = j + 1 To n
                                w = w + a(l, j) * a(l, m)
                            Next l
                        End If
                        wk(j, 1) = w * u
                    Next j
                    w = 0.0
                    For j = m + 1 To n
                        w = w + a(j, m) * wk(j, 1)
                    Next j
                    ' xm=u*(v'p)/2. Subtracting xm*v from p gives the vector for the symmetric
                    ' rank-2 update below.
                    xm = 0.5 * w * u
                    For j = m + 1 To n
                        wk(j, 1) = wk(j, 1) - xm * a(j, m)
                    Next j
                    For l = m + 1 To n
                        wl = wk(l, 1)
                        c = a(l, m)
                        For j = l To n
                            a(j, l) = a(j, l) - a(j, m) * wl - wk(j, 1) * c
                        Next j
                    Next l
                End If
            Next m
            wk(n - 1, 1) = a(n, n - 1)
            For j = 1 To n
                ' wk(:,6) holds the diagonal of the tridiagonal matrix.
                wk(j, 6) = a(j, j)
            Next j
            '.....bound of the spectrum.....
            u = Math.Max(Math.Abs(wk(1, 6)) + Math.Abs(wk(1, 1)), Math.Abs(wk(n - 1, 1)) + Math.Abs(wk(n, 6)))
            For j = 2 To n - 1
                xm = Math.Abs(wk(j - 1, 1)) + Math.Abs(wk(j, 6)) + Math.Abs(wk(j, 1))
                If (xm > u) Then u = xm
            Next j
            ' f is the gap below which two eigenvalues count as close, and g is the absolute width
            ' at which bisection stops; both scale with the bound u.
            f = u * 0.000001
            g = u * eps
            For j = 1 To n - 1
                wk(j, 2) = wk(j, 1) * wk(j, 1)
            Next j
            ' For ne<0 the signs are flipped, so bisection works from the other end of the
            ' spectrum.
            If (ne < 0) Then u = -u
            h = u
            For j = 1 To nev
                e(j) = -u
            Next j
            '.....bisection.....
            For m = 1 To nev
                d = e(m)
                Do
                    ' Bisection also stops once the midpoint equals an end point, because the
                    ' interval cannot shrink further in floating point.
                    xm = 0.5 * (d + h)
                    If (Math.Abs(d - h) <= g) Then Exit Do
                    If (xm = d) Then Exit Do
                    If (xm = h) Then Exit Do
                    '.....sturm sequence count.....
                    l = 0
                    j = 1
                    done = False
                    Do
                        t = wk(j, 6) - xm
                        nozero = True
                        Do
                            If (t >= 0.0) Then l = l + 1
                            ' A zero pivot cannot be divided by, so the recurrence restarts two
                            ' rows further on.
                            If (t = 0.0) Then
                                nozero = False
                                Exit Do
                            End If
                            j = j + 1
                            If (j > n) Then
                                done = True
                                Exit Do
                            End If
                            t = wk(j, 6) - xm - wk(j - 1, 2) / t
                        Loop While (iflag <> 1)
                        If (done) Then Exit Do
                        If (nozero) Then
                            l = l + 1
                            j = j - 1
                        End If
                        j = j + 2
                    Loop While (j <= n)
                    If (ne < 0) Then l = n - l
                    ' Fewer than m eigenvalues lie above xm, so the m-th is below it and the upper
                    ' end moves down. Otherwise xm raises the lower bound of every wanted
                    ' eigenvalue from m to l, which shortens their later searches.
                    If (l < m) Then
                        h = xm
                    Else
                        d = xm
                        q = Math.Min(l, nev)
                        For j = m To q
                            e(j) = xm
                        Next j
                    End If
                Loop
                ' h is kept for the next m. Since the eigenvalues come in order, this one bounds
                ' the later ones.
                e(m) = xm
            Next m
        End If
        If (nv = 0) Then Exit Sub
        ' The closed-form path did not fill the diagonal work column that inverse iteration needs.
        If (n = 2) Then
            wk(1, 6) = a(1, 1)
            wk(2, 6) = a(2, 2)
        End If
        ' The last row has no off-diagonal element.
        wk(n, 1) = 0.0
        '.....inverse iteration.....
        seed = 584287.0
        For j = 1 To nvec
            For l = 1 To n
                ' Each vector is solved from T-e(j)I, starting from all ones.
                wk(l, 2) = wk(l, 6) - e(j)
                wk(l, 3) = wk(l, 1)
                v(l, j) = 1.0
            Next l
            k = 0
            '.....triangular decomposition with interchanges.....
            For l = 1 To n - 1
                If (Math.Abs(wk(l, 2)) >= Math.Abs(wk(l, 1))) Then
                    ' An exactly zero pivot is replaced by a tiny value. Near-singularity is what
                    ' inverse iteration exploits, so the solve must still go through.
                    If (wk(l, 2) = 0.0) Then wk(l, 2) = 1.0E-30
                    wk(l, 5) = wk(l, 1) / wk(l, 2)
                    ip(l) = 0
                    wk(l + 1, 2) = wk(l + 1, 2) - wk(l, 5) * wk(l, 3)
                    wk(l, 4) = 0.0
                Else
                    wk(l, 5) = wk(l, 2) / wk(l, 1)
                    ip(l) = 1
                    wk(l, 2) = wk(l, 1)
                    xm = wk(l, 3)
                    wk(l, 3) = wk(l + 1, 2)
                    wk(l, 4) = wk(l + 1, 3)
                    wk(l + 1, 2) = xm - wk(l, 5) * wk(l, 3)
                    wk(l + 1, 3) = -wk(l, 5) * wk(l, 4)
                End If
            Next l
            If (wk(n, 2) = 0.0) Then wk(n, 2) = 1.0E-30
            '.....new starting vector for close eigenvalues.....
            If (j <> 1 AndAlso Math.Abs(e(j) - e(j - 1)) < f) Then
                For l = 1 To n
                    seed = (CLng(seed) * 48828125L) Mod 2147483648L
                    v(l, j) = seed * 4.656613E-10
                Next l
            End If
            Do
                '.....back substitution.....
                xm = v(n, j)
                u = v(n - 1, j)
                Do
                    v(n, j) = xm / wk(n, 2)
                    v(n - 1, j) = (u - wk(n - 1, 3) * v(n, j)) / wk(n - 1, 2)
                    If (iflag <> 1) Then Exit Do
                    For l = 1 To n - 2
                        v(l, j) = v(l, j) * 0.00001
                    Next l
                    xm = xm * 0.00001
                    u = u * 0.00001
                Loop
                If (n <> 2) Then
                    m = n - 2
                    Do
                        xm = v(m, j)
                        Do
                            v(m, j) = (xm - wk(m, 3) * v(m + 1, j) - wk(m, 4) * v(m + 2, j)) / wk(m, 2)
                            If (iflag <> 1) Then Exit Do
                            For l = 1 To n
                                v(l, j) = v(l, j) * 0.00001
                            Next l
                            xm = xm * 0.00001
                        Loop
                        m = m - 1
                    Loop While (m > 0)
                End If
                If (k <> 0) Then Exit Do
                k = 1
                '.....forward substitution.....
                For l = 1 To n - 1
                    If (ip(l) = 0) Then
                        v(l + 1, j) = v(l + 1, j) - wk(l, 5) * v(l, j)
                    Else
                        xm = v(l, j)
                        v(l, j) = v(l + 1, j)
                        v(l + 1, j) = xm - wk(l, 5) * v(l + 1, j)
                    End If
                Next l
            Loop
        Next j
        '.....back transformation of the vectors.....
        If (n <> 2) Then
            For j = 1 To n - 2
                ' Each wk(j,1) becomes the factor that normalises the reflector stored in column j
                ' of a.
                wk(j, 1) = -wk(j, 1) * a(j + 1, j)
            Next j
            For j = 1 To nvec
                m = n - 2
                ' The reflectors are applied last to first, so the vectors go back to the basis of
                ' the original matrix.
                Do
                    u = wk(m, 1)
                    ' A zero factor marks a step that the reduction skipped, because its column
                    ' was already zero.
                    If (u <> 0.0) Then
                        u = 1.0 / u
                        w = 0.0
                        For l = m + 1 To n
                            w = w + a(l, m) * v(l, j)
                        Next l
                        u = u * w
                        For l = m + 1 To n
                            v(l, j) = v(l, j) - u * a(l, m)
                        Next l
                    End If
                    m = m - 1
                Loop While (m >= 1)
            Next j
        End If
        '.....scale the largest component to one.....
        For j = 1 To nvec
            xm = Math.Abs(v(1, j))
            m = 1
            For l = 2 To n
                u = Math.Abs(v(l, j))
                If (xm < u) Then
                    xm = u
                    m = l
                End If
            Next l
            ' Dividing by the component itself also fixes the sign, so the largest component
            ' becomes +1.
            xm = 1.0 / v(m, j)
            For l = 1 To n
                v(l, j) = v(l, j) * xm
            Next l
        Next j
        ' With nv<0 the vectors keep this scaling and are not orthonormalised.
        If (nv < 0) Then Exit Sub
        '.....orthogonalization for close eigenvalues and normalization.....
        q = 1
        For j = 1 To nvec
            If (j <> 1) Then
                ' Vectors of a group of close eigenvalues are orthogonalised by Gram-Schmidt
                ' against the earlier members, starting at q, the first index of the group.
                If (Math.Abs(e(j) - e(j - 1)) < f) Then
                    For l = q To j - 1
                        w = 0.0
                        For m = 1 To n
                            w = w + v(m, l) * v(m, j)
                        Next m
                        For m = 1 To n
                            v(m, j) = v(m, j) - w * v(m, l)
                        Next m
                    Next l
                Else
                    q = j
                End If
            End If
            w = 0.0
            For l = 1 To n
                w = w + v(l, j) * v(l, j)
            Next l
            xm = 0.0
            ' A zero vector stays zero instead of being divided by zero.
            If (w <> 0.0) Then xm = Math.Sqrt(1.0 / w)
            For l = 1 To n
                v(l, j) = v(l, j) * xm
            Next l
        Next j
    End Sub
    '
    ' determinant of the matrix a (n,n) by triangular decomposition
    ' with full pivoting, det=0 if the matrix is singular
    '
    Sub dmgt(ByVal a(,) As Double, ByVal n As Integer, ByRef det As Double)
        Dim c(,) As Double
        Dim d As Double
        ' The pivot tolerance is absolute, so a matrix with uniformly tiny entries is reported as
        ' singular with det=0.
        Dim eps As Double = 0.00000001
        ReDim c(n, n)
        Dim it As Integer, i As Integer
        Dim kp(n) As Integer
        Dim ns As Integer
        Dim lp(n) As Integer
        ' Inside tsrgt, c=a assigns the array reference, so the decomposition overwrites the
        ' caller's matrix.
        tsrgt(eps, n, a, it, c, kp, lp)
        If (it = 0) Then
            det = 0.0
        Else
            d = 1.0
            ' The determinant is the product of the pivots, up to sign.
            For i = 1 To n
                d = d * c(i, i)
            Next i
            'count the row and column interchanges
            ns = 0
            ' Every recorded row or column interchange flips the sign. Only steps up to n-1 are
            ' recorded, because the last pivot needs no search.
            For i = 1 To n - 1
                If (lp(i) <> i) Then ns = ns + 1
                If (kp(i) <> i) Then ns = ns + 1
            Next i
            If (ns Mod 2 <> 0) Then d = -d
            det = d
        End If
    End Sub
    '
    ' triangular decomposition of the matrix a (n,n) with full pivoting
    ' eps - pivot tolerance
    ' it = 1 - decomposition done, = 0 - matrix is singular
    ' c - decomposed matrix
    ' kp, lp - column and row interchanges
    '
    Sub tsrgt(ByVal eps As Double, ByVal n As Integer, ByVal a(,) As Double, _
              ByRef it As Integer, ByRef c(,) As Double, _
              ByRef kp() As Integer, ByRef lp() As Integer)
        it = 1
        ' Array assignment copies the reference; from here on, c and the caller's a are the same
        ' array.
        c = a
        Dim i As Integer, j As Integer
        Dim k As Integer = 1
        ' The loop eliminates through column n-1 and stops at the first pivot below eps. The last
        ' pivot is tested after the loop.
        While (it = 1 And k < n)
            Dim jpc As Integer, ipr As Integer
            Dim pivot As Double = c(k, k)
            ipr = k
            jpc = k
            Dim temp As Double
            'search for the largest element
            For i = k To n
                For j = k To n
                    ' Full pivoting: the largest entry of the whole remaining submatrix is chosen.
                    If (Math.Abs(c(i, j)) > Math.Abs(pivot)) Then
                        pivot = c(i, j)
                        ipr = i
                        jpc = j
                    End If
                Next j
            Next i
            lp(k) = ipr
            kp(k) = jpc
            If (Math.Abs(pivot) < eps) Then
                it = 0
            Else
                'interchange rows
                If (ipr <> k) Then
                    For j = k To n
                        temp = c(k, j)
                        c(k, j) = c(ipr, j)
                        c(ipr, j) = temp
                    Next j
                End If
                'interchange columns
                If (jpc <> k) Then
                    For i = 1 To n
                        temp = c(i, k)
                        c(i, k) = c(i, jpc)
                        c(i, jpc) = temp
                    Next i
                End If
                'elimination
                For i = k + 1 To n
                    ' The multipliers replace the eliminated entries, so the unit lower factor
                    ' sits below the diagonal and the upper factor on and above it.
                    c(i, k) = c(i, k) / pivot
                    For j = k + 1 To n
                        c(i, j) = c(i, j) - c(i, k) * c(k, j)
                    Next j
                Next i
                k = k + 1
            End If
        End While
        If (it = 1 And Math.Abs(c(n, n)) < eps) Then
            it = 0
        End If
    End Sub
    '
    ' BLAS (Basic Linear Algebra Subroutines)
    '
    'dgemv performs one of the matrix-vector operations
    '
    '   y := alpha*A*x + beta*y,   or   y := alpha*A'*x + beta*y,
    '
    'where alpha and beta are scalars, x and y are vectors and A is an
    'm by n matrix.
    '
    'Parameters
    'trans  char*1.
    '       On entry, trans specifies the operation to be performed as
    '       follows:
    '         trans='n' or 'N'   y := alpha*A*x + beta*y.
    '         trans='t' or 'T'   y := alpha*A'*x + beta*y.
    '         trans='c' or 'C'   y := alpha*A'*x + beta*y.
    '       unchanged on exit.
    '
    'm      integer.
    '       On entry, m specifies the number of rows of the matrix A.
    '       m must be at least zero.
    '       unchanged on exit.
    '
    'n      integer.
    '       On entry, n specifies the number of columns of the matrix A.
    '       n must be at least zero.
    '       unchanged on exit.
    '
    'alpha  double precision.
    '       On entry, alpha specifies the scalar alpha.
    '       unchanged on exit.
    '
    'a      double precision(dim(a,1),dim(a,2))
    '       Before entry,the leading m by n part of the array a must
    '       contain the matrix of coefficients.
    '       unchanged on exit.
    '
    'x      double precision(dim(x))
    '       Before entry,the array x must contain the vector x.
    '       unchanged on exit.
    '
    'incx   integer.
    '       On entry, incx specifies the increment for the elements of
    '       x. incx must not be zero.
    '       On exit,incx is unchanged.
    '
    'beta   double precision.
    '       On entry,beta specifies the scalar beta. When beta is
    '       supplied as zero then y need not be set on input.
    '       On exit,beta is unchanged.
    '
    'y      double precision(dim(y))
    '       Before entry,the array y must contain the vector y.On exit,y
    '       is overwritten by the update vector y.
    '
    'incy   integer.
    '       On entry, incy specifies the increment for the elements of
    '       y. incy must not be zero.
    '       On exit,incy is unchanged.
    '
    '     The vector and matrix arguments are not referenced when either
    '     m or n is zero, or both are zero.
    '
    Public Sub dgemv(ByVal trans As Char, ByVal m As Integer, ByVal n As Integer, _
                     ByVal alpha As Double, ByVal a(,) As Double, ByVal x() As Double, _
                     ByVal incx As Integer, ByVal beta As Double, ByRef y() As Double, _
                     ByVal incy As Integer)

        Dim lenx, ky, lda As Integer, i, j, ix, kx, leny, jx, jy, iy As Integer
        Dim temp As Double, info As Integer
        Dim one As Double = 1.0, zero As Double = 0.0
        '
        ' TEST THE INPUT PARAMETERS.
        '
        lda = UBound(a, 1)
        info = 0
        ' info carries the argument's position in the standard parameter list. xerbla ends the
        ' application, so the Exit Sub after it is never reached.
        If (Not lsame(trans, "n"c) And Not lsame(trans, "t"c) And Not lsame(trans, "c"c)) Then
            info = 1
        ElseIf (m < 0) Then
            info = 2
        ElseIf (n < 0) Then
            info = 3
        ElseIf (lda < (Math.Max(1, m))) Then
            info = 6
        ElseIf (incx = 0) Then
            info = 8
        ElseIf (incy = 0) Then
            info = 11
        End If

        If (info <> 0) Then
            xerbla("dgemv ", info)
            Exit Sub
        End If
        '
        ' QUICK RETURN IF POSSIBLE.
        '
        If ((m = 0) Or (n = 0) Or ((alpha = zero) And (beta = one))) Then Exit Sub
        '
        ' SET LENX AND LENY,THE LENGTHS OF THE VECTORS X AND Y,AND SET
        ' UP THE START POINTS IN X AND Y.
        '
        If (lsame(trans, "n"c)) Then
            lenx = n
            leny = m
        Else
            lenx = m
            leny = n
        End If

        If (incx > 0) Then
            kx = 1
        Else
            ' A negative increment starts at the far end of the vector. Example: lenx=4 and
            ' incx=-2 give kx=7, and x is read at 7, 5, 3, 1.
            kx = 1 - (lenx - 1) * incx
        End If
        If (incy > 0) Then
            ky = 1
        Else
            ky = 1 - (leny - 1) * incy
        End If
        '
        ' START THE OPERATIONS.IN THIS VERSION THE ELEMENTS OF A ARE
        ' ACCESSED SEQUENTIALLY WITH ONE PASS THROUGH A.
        '
        ' FIRST FORM Y:= BETA*Y.
        '
        If (beta <> one) Then
            If (incy = 1) Then
                If (beta = zero) Then
                    For i = 1 To leny
                        y(i) = zero
                    Next i
                Else
                    For i = 1 To leny
                        y(i) = beta * y(i)
                    Next i
                End If
            Else
                iy = ky
                If (beta = zero) Then
                    For i = 1 To leny
                        y(iy) = zero
                        iy = iy + incy
                    Next i
                Else
                    For i = 1 To leny
                        y(iy) = beta * y(iy)
                        iy = iy + incy
                    Next i
                End If
            End If
        End If
        '
        If (alpha = zero) Then
            Exit Sub
        End If
        '
        If (lsame(trans, "n"c)) Then
            '
            ' FORM Y:= ALPHA*A*X + Y.
            '
            jx = kx
            If (incy = 1) Then
                For j = 1 To n
                    ' Zero elements of x add nothing, so their columns are skipped.
                    If (x(jx) <> zero) Then
                        temp = alpha * x(jx)
                        For i = 1 To m
                            y(i) = y(i) + temp * a(i, j)
                        Next i
                    End If
                    jx = jx + incx
                Next j
            Else
                For j = 1 To n
                    If (x(jx) <> zero) Then
                        temp = alpha * x(jx)
                        iy = ky
                        For i = 1 To m
                            y(iy) = y(iy) + temp * a(i, j)
                            iy = iy + incy
                        Next i
                    End If
                    jx = jx + incx
                Next j
            End If
        Else
            '
            ' FORM Y:= ALPHA*A'*X + Y.
            '
            jy = ky
            ' In the transposed case each element of y is a dot product of a column of A with x.
            If (incx = 1) Then
                For j = 1 To n
                    temp = zero
                    For i = 1 To m
                        temp = temp + (a(i, j) * x(i))
                    Next i
                    y(jy) = y(jy) + alpha * temp
                    jy = jy + incy
                Next j
            Else
                For j = 1 To n
                    temp = zero
                    ix = kx
                    For i = 1 To m
                        temp = temp + (a(i, j) * x(ix))
                        ix = ix + incx
                    Next i
                    y(jy) = y(jy) + (alpha * temp)
                    jy = jy + incy
                Next j
            End If
        End If
    End Sub
    '   Purpose
    '
    '     DGBMV performs one of the matrix-vector operations
    '
    '      y := alpha*A*x + beta*y,   or   y := alpha*A'*x + beta*y,
    '
    '   where alpha and beta are scalars, x and y are vectors and A is an
    '     m by n band matrix, with kl sub-diagonals and ku super-diagonals.
    '
    '   The vector and matrix arguments are not referenced when either
    '     m or n is zero, or both are zero.
    '
    Sub dgbmv(ByVal trans As Char, ByVal m As Integer, ByVal n As Integer, _
                     ByVal kl As Integer, ByVal ku As Integer, ByVal alpha As Double, _
                     ByVal a(,) As Double, ByVal x() As Double, _
                     ByVal incx As Integer, ByVal beta As Double, ByVal y() As Double, _
                     ByVal incy As Integer)


        ' A is in band storage: A(i,j) is kept at a(ku+1+i-j, j). Example: with ku=1, the
        ' superdiagonal is in row 1, the diagonal in row 2 and the subdiagonal in row 3.
        Dim kup1, info As Integer, lenx, lda, ky, k, kx, leny, jx, iy, i, j, ix, jy As Integer
        Dim temp As Double, one As Double = 1.0, zero As Double = 0.0
        '
        '
        '     TEST THE INPUT PARAMETERS.
        '
        lda = UBound(a, 1)
        info = 0
        If (Not lsame(trans, "n"c) And Not lsame(trans, "t"c) And Not lsame(trans, "c"c)) Then
            info = 1
        ElseIf (m < 0) Then
            info = 2
        ElseIf (n < 0) Then
            info = 3
        ElseIf (kl < 0) Then
            info = 4
        ElseIf (ku < 0) Then
            info = 5
        ElseIf (lda < (kl + ku + 1)) Then
            info = 8
        ElseIf (incx = 0) Then
            info = 10
        ElseIf (incy = 0) Then
            info = 13
        End If
        ' y is declared ByVal, but as an array its elements are still updated in the caller's
        ' array.
        If (info <> 0) Then
            xerbla("dgbmv ", info)
            Exit Sub
        End If

        '     QUICK RETURN IF POSSIBLE.

        If ((m = 0) Or (n = 0) Or ((alpha = zero) And (beta = one))) Then Exit Sub

        '     SET LENX AND LENY,THE LENGTHS OF THE VECTORS X AND Y,AND SET
        '     UP THE START POINTS IN X AND Y.
        '
        If (lsame(trans, "n"c)) Then
            lenx = n
            leny = m
        Else
            lenx = m
            leny = n
        End If
        If (incx > 0) Then
            kx = 1
        Else
            kx = 1 - (lenx - 1) * incx
        End If
        If (incy > 0) Then
            ky = 1
        Else
            ky = 1 - (leny - 1) * incy
        End If


        '     START THE OPERATIONS.IN THIS VERSION THE ELEMENTS OF A ARE
        '     ACCESSED SEQUENTIALLY WITH ONE PASS THROUGH A.

        '     FIRST FORM  Y := BETA*Y.

        If (beta <> one) Then
            If (incy = 1) Then
                If (beta = zero) Then
                    For i = 1 To leny
                        y(i) = zero
                    Next i
                Else
                    For i = 1 To leny
                        y(i) = beta * y(i)
                    Next i
                End If
            Else
                iy = ky
                If (beta = zero) Then
                    For i = 1 To leny
                        y(iy) = zero
                        iy = iy + incy
                    Next i
                Else
                    For i = 1 To leny
                        y(iy) = beta * y(iy)
                        iy = iy + incy
                    Next i
                End If
            End If
        End If
        '
        If (alpha = zero) Then Exit Sub
        kup1 = ku + 1
        If (lsame(trans, "n"c)) Then
            '
            '        FORM  Y := ALPHA*A*X + Y.
            '
            jx = kx
            If (incy = 1) Then
                For j = 1 To n
                    If (x(jx) <> zero) Then
                        temp = alpha * x(jx)
                        k = kup1 - j
                        ' The loop limits clip the band to rows that exist in column j.
                        For i = Math.Max(1, j - ku) To Math.Min(m, j + kl)
                            y(i) = y(i) + temp * a(k + i, j)
                        Next i
                    End If
                    jx = jx + incx
                Next j
            Else
                For j = 1 To n
                    If (x(jx) <> zero) Then
                        temp = alpha * x(jx)
                        iy = ky
                        k = kup1 - j
                        For i = Math.Max(1, j - ku) To Math.Min(m, j + kl)
                            y(iy) = y(iy) + temp * a(k + i, j)
                            iy = iy + incy
                        Next i
                    End If
                    jx = jx + incx
                    ' Past column ku the band's first row moves down by one for each column, so
                    ' the start in y moves by incy.
                    If (j > ku) Then ky = ky + incy
                Next j
            End If
        Else
            '
            '        FORM  Y := ALPHA*A'*X + Y.
            '
            jy = ky
            If (incx = 1) Then
                For j = 1 To n
                    temp = zero
                    k = kup1 - j
                    For i = Math.Max(1, j - ku) To Math.Min(m, j + kl)
                        temp = temp + a(k + i, j) * x(i)
                    Next i
                    y(jy) = y(jy) + alpha * temp
                    jy = jy + incy
                Next j
            Else
                For j = 1 To n
                    temp = zero
                    ix = kx
                    k = kup1 - j
                    For i = Math.Max(1, j - ku) To Math.Min(m, j + kl)
                        temp = temp + a(k + i, j) * x(ix)
                        ix = ix + incx
                    Next i
                    y(jy) = y(jy) + alpha * temp
                    jy = jy + incy
                    ' The same shift applies to the start in x for the transposed strided case.
                    If (j > ku) Then kx = kx + incx
                Next j
            End If
        End If
    End Sub
    '    Purpose
    '
    '    dgemm  performs one of the matrix-matrix operations
    '
    '     C := alpha*op(A)*op(B) + beta*C,
    '
    '    where  op(x) is one of
    '
    '       op(x) = x   or   op(x) = x',
    '
    '    alpha and beta are scalars, and A, B and C are matrices, with op(A)
    '    an m by k matrix,  op(B)  a  k by n matrix and  C an m by n matrix.
    '
    '    Parameters
    '    ==========
    '
    '    trans  char*1.
    '           On entry, trans specifies the form of op(x) to be used in
    '           the matrix multiplication as follows:
    '              trans='n' or 'N',  op(A) = A.
    '              trans='t' or 'T',  op(A) = A'.
    '              trans='c' or 'C',  op(A) = A'.
    '           unchanged on exit.
    '    m      integer.
    '           On entry, m specifies the number of rows of the matrix op(A)
    '           and of the matrix C. m must be at least zero.
    '           unchanged on exit.
    '
    '    n      integer.
    '           On entry,  n specifies the number of columns of the matrix
    '           op(B) and the number of columns of the matrix C. n must be
    '           at least zero.
    '           unchanged on exit.
    '    k      integer.
    '           On entry, k specifies the number of columns of the matrix
    '           op(A) and the number of rows of the matrix B. K must be at
    '           least zero.
    '           unchanged on exit.
    '    alpha  double precision.
    '           On entry, alpha specifies the scalar alpha.
    '           unchanged on exit.
    '    a      double precision(dim(a,1),dim(a,2))
    '           Before entry,the matrix.
    '           unchanged on exit.
    '    b      double precision(dim(b,1),dim(b,2))
    '           Before entry,the matrix
    '           unchanged on exit.
    '    beta   double precision.
    '           On entry,  beta  specifies the scalar  beta.  When  beta is
    '           supplied as zero then  c need not be set on input.
    '           unchanged on exit.
    '    c      double precision(dim(a,1),dim(a,2))
    '           Before entry, the leading m by n part of the array c must
    '           contain the matrix c,  except when  beta  is zero, in which
    '           case c need not be set on entry.
    '           On exit, the array  c  is overwritten by the  m by n  matrix
    '           ( alpha*op( a )*op( b ) + beta*c ).
    '
    Sub dgemm(ByVal transa As Char, ByVal transb As Char, _
                ByVal m As Integer, ByVal k As Integer, ByVal n As Integer, _
                ByVal alpha As Double, ByVal a(,) As Double, ByVal b(,) As Double, _
                ByVal beta As Double, ByRef c(,) As Double)

        Dim nota, notb As Boolean, nrowa, nrowb, ncola, lda, ldb, ldc, i, j, l As Integer
        Dim temp As Double, info As Integer
        Dim one As Double = 1.0, zero As Double = 0.0

        '     SET  NOTA  AND  NOTB  AS  TRUE  IF  A  AND  B  RESPECTIVELY ARE NOT
        '     TRANSPOSED AND SET  NROWA,  NCOLA  AND  NROWB  AS THE NUMBER OF ROWS
        '     AND  COLUMNS OF  A  AND THE NUMBER OF ROWS OF  B  RESPECTIVELY.
        nota = lsame(transa, "n"c)
        notb = lsame(transb, "n"c)
        ' The leading dimensions come from UBound, so the arrays must be declared with at least
        ' the required number of rows.
        lda = UBound(a, 1)
        ldb = UBound(b, 1)
        ldc = UBound(c, 1)
        If (nota) Then
            nrowa = m
            ncola = k
        Else
            nrowa = k
            ncola = m
        End If
        If (notb) Then
            nrowb = k
        Else
            nrowb = n
        End If
        '     TEST THE INPUT PARAMETERS.
        info = 0
        ' info 3, 4 and 5 report m, n and k, in that order, although this signature takes k before
        ' n.
        If ((Not nota) And (Not lsame(transa, "c"c) And (Not lsame(transa, "t"c)))) Then
            info = 1
        ElseIf ((Not notb) And ((Not lsame(transb, "c"c)) And (Not lsame(transb, "t"c)))) Then
            info = 2
        ElseIf (m < 0) Then
            info = 3
        ElseIf (n < 0) Then
            info = 4
        ElseIf (k < 0) Then
            info = 5
        ElseIf (lda < (Math.Max(1, nrowa))) Then
            info = 8
        ElseIf (ldb < (Math.Max(1, nrowb))) Then
            info = 10
        ElseIf (ldc < (Math.Max(1, m))) Then
            info = 13
        End If
        If (info <> 0) Then
            xerbla("dgemm ", info)
            Exit Sub
        End If

        '     QUICK RETURN IF POSSIBLE.
        If ((m = 0) Or (n = 0) Or _
            (((alpha = zero) Or (k = 0)) And _
             (beta = one))) Then Exit Sub

        '     AND IF  ALPHA.EQ.ZERO.
        If (alpha = zero) Then
            If (beta = zero) Then
                For j = 1 To n
                    For i = 1 To m
                        c(i, j) = zero
                    Next i
                Next j
            Else
                For j = 1 To n
                    For i = 1 To m
                        c(i, j) = beta * c(i, j)
                    Next i
                Next j
            End If
            Exit Sub
        End If
        '     START THE OPERATIONS.
        If (notb) Then
            If (nota) Then
                '     FORM  C := ALPHA*A*B + BETA*C.
                For j = 1 To n
                    If (beta = zero) Then
                        For i = 1 To m
                            c(i, j) = zero
                        Next i
                    ElseIf (beta <> one) Then
                        For i = 1 To m
                            c(i, j) = beta * c(i, j)
                        Next i
                    End If
                    For l = 1 To k
                        ' Zero entries of B add nothing, so their columns of A are skipped.
                        If (b(l, j) <> zero) Then
                            temp = alpha * b(l, j)
                            For i = 1 To m
                                c(i, j) = c(i, j) + temp * a(i, l)
                            Next i
                        End If
                    Next l
                Next j
            Else
                '        FORM  C := ALPHA*A'*B + BETA*C
                For j = 1 To n
                    For i = 1 To m
                        temp = zero
                        For l = 1 To k
                            temp = temp + a(l, i) * b(l, j)
                        Next l
                        ' When beta=0, c is not read, so it need not be set on entry.
                        If (beta = zero) Then
                            c(i, j) = alpha * temp
                        Else
                            c(i, j) = alpha * temp + beta * c(i, j)
                        End If
                    Next i
                Next j
            End If
        Else
            If (nota) Then
                '        FORM  C := ALPHA*A*B' + BETA*C
                For j = 1 To n
                    If (beta = zero) Then
                        For i = 1 To m
                            c(i, j) = zero
                        Next i
                    ElseIf (beta <> one) Then
                        For i = 1 To m
                            c(i, j) = beta * c(i, j)
                        Next i
                    End If
                    For l = 1 To k
                        If (b(j, l) <> zero) Then
                            temp = alpha * b(j, l)
                            For i = 1 To m
                                c(i, j) = c(i, j) + temp * a(i, l)
                            Next i
                        End If
                    Next l
                Next j
            Else
                '        FORM  C := ALPHA*A'*B' + BETA*C
                For j = 1 To n
                    For i = 1 To m
                        temp = zero
                        For l = 1 To k
                            temp = temp + a(l, i) * b(j, l)
                        Next l
                        If (beta = zero) Then
                            c(i, j) = alpha * temp
                        Else
                            c(i, j) = alpha * temp + beta * c(i, j)
                        End If
                    Next i
                Next j
            End If
        End If
    End Sub

    '
    '
    Public Function lsame(ByVal ca As Char, ByVal cb As Char) As Boolean
        '
        '  If CA is the same letter as CB,LSAME is TRUE,otherwise it is FALSE.
        '
        Dim inta, intb, zcode As Integer
        '
        lsame = (ca = cb)
        ' An exact match needs no case folding.
        If (lsame) Then Exit Function
        '
        ' Now test for equivalence if both characters are alphabetic.
        '
        zcode = AscW("Z"c)
        '
        ' Test for ASCII -- ASCII is assumed if ZCODE is
        ' 90 or 122.
        '
        inta = AscW(ca)
        intb = AscW(cb)
        If (zcode = 90 Or zcode = 122) Then
            '
            ' Convert a to uppercase if it is lowercase.
            '
            If (inta >= 97 And inta <= 122) Then inta = inta - 32
            If (intb >= 97 And intb <= 122) Then intb = intb - 32
            '
            ' Test for EBCDIC -- EBCDIC is assumed if ZCODE is
            ' 233 or 169.
            '
        ElseIf (zcode = 233 Or zcode = 169) Then
            If ((inta >= 129 And inta <= 137) Or (inta >= 145 And inta <= 153) Or (inta >= 162 And inta <= 169)) Then inta = inta + 64
            If ((intb >= 129 And intb <= 137) Or (intb >= 145 And intb <= 153) Or (intb >= 162 And intb <= 169)) Then intb = intb + 64
            '
            ' Test for Prime -- Prime is assumed if ZCODE is
            ' 218 or 250.
            '
        ElseIf ((zcode = 218 Or zcode = 250)) Then
            '
            ' Convert a to uppercase if it is lowercase.
            '
            If (inta >= 225 And inta <= 250) Then inta = inta - 32
            If (intb >= 225 And intb <= 250) Then intb = intb - 32
        End If
        lsame = inta = intb
        Exit Function
        '
        '   End of   LSAME
        '
    End Function
    '
    '------------------------------------------------------------------------------------
    '
    Sub xerbla(ByVal srname As String, ByVal info As Integer)
        '
        '  xerbla  is an error handler for the level 2 and LEVEL 3 BLAS routines.
        '
        '  It is called by the level 2 and LEVEL 3 BLAS routines if an input
        '  parameter is invalid.
        '
        MsgBox("** On entry to " + srname + " parameter number " + CType(info, String) + " had an illegal value **")
        End ' Stop
        '
        '      End of  xerbla
        '
    End Sub
    '
    'subroutines:
    '            luinv-inverts an unsymmetric square matrix
    '                  using Gauss elimination method with partial pivoting
    '            ldinv-inverts a symmetric square matrix
    '                  by Crout method(for symmetric matrix)
    'empirical note: Crout method routine ldinv is several times
    'faster than the luinv and seems to be stable. No check has been
    'done for round-off error or for other stability problems with
    'luinv

    '
    '
    Sub luinv(ByRef a(,) As Double, ByVal n As Integer, _
              ByVal eps As Double, ByRef ier As Integer)

        ' calculates the inverse of the matrix A,leaving the result in A.
        'input parameters:
        ' a - matrix (n,n)to be inverted
        ' n - dimension of matrix a,n.gt.1
        ' eps - tolerance value used to test all pivot elements.
        '       if small pivot element ocures prior to
        '       elimination of h- th variable,matrix is considered singular
        ' ier = 0 (normal return)
        '     = 1 ( error return ) singular matrix
        '     = 2 ( error return ) wrong input
        If (n <= 1) OrElse (n > UBound(a, 1)) OrElse (n > UBound(a, 2)) Then
            ier = 2
            Exit Sub '
        End If
        Dim biga As Double, save As Double, temp As Double
        Dim k, j As Integer
        Dim ik As Integer() = New Integer(n) {}
        Dim iq As Integer, i As Integer, ir As Integer
        Dim scale As Double() = New Double(n) {}
        Dim w As Double() = New Double(n) {}
        '
        ' save initial row of dimensions for implicit pivoting.
        '
        ier = 0
        ' scale is first set to the largest magnitude in each row, then inverted, for implicitly
        ' scaled pivoting.
        For k = 1 To n
            scale(k) = 0
        Next k
        For iq = 1 To n
            For ir = 1 To n
                If (System.Math.Abs(a(ir, iq)) > scale(ir)) Then scale(ir) = System.Math.Abs(a(ir, iq))
            Next ir
        Next iq
        For k = 1 To n
            ' A zero row keeps a scale of 0, so its scaled pivot is 0, it fails the eps test and
            ' ier=1 is returned.
            If (scale(k) <> 0.0) Then scale(k) = 1.0 / scale(k)
        Next k
        '
        '***** search for pivot element *****
        '
        For i = 1 To n ' each pass defines one i
            j = i
            k = j
            ' Pivots are compared by their size relative to their own row, so the result does not
            ' depend on how rows were multiplied.
            biga = System.Math.Abs(a(j, i)) * scale(j)
            If (j <> n) Then
                For ir = (i + 1) To n
                    save = System.Math.Abs(a(ir, i)) * scale(ir)
                    If (save > biga) Then
                        k = ir
                        biga = save
                    End If
                Next ir
            End If
            ' eps is compared with the scaled pivot, so the test is relative to each row's largest
            ' entry.
            If (biga <= eps) Then
                ier = 1
                Exit Sub         ' pivot cannot be found
            End If
            ik(i) = k
            '
            '***** interchange rows if required *****
            '
            If (k <> j) Then
                ' The scale factors move with their rows.
                temp = scale(k)
                scale(k) = scale(j)
                scale(j) = temp
                For ir = 1 To n
                    temp = a(k, ir)
                    a(k, ir) = a(j, ir)
                    a(j, ir) = temp
                Next ir
            End If
            '
            '***** divide current row by pivot element *****
            '
            a(j, i) = 1.0 / a(j, i)
            If (j <> n) Then
                temp = a(j, i)
                For iq = (i + 1) To n
                    a(iq, i) = a(iq, i) * temp
                Next iq
                '
                '***** reduce unpivoted rows *****
                '
                If (i <> n) Then
                    For ir = (i + 1) To n
                        save = (-a(j, ir))
                        For iq = (i + 1) To n
                            a(iq, ir) = a(iq, ir) + save * a(iq, i)
                        Next iq
                    Next ir
                End If
            End If
        Next i ' end of main i loop
        '
        '***** rearrange rows *****
        '
        For i = (n - 1) To 1 Step (-1)
            For j = (i + 1) To n ' zero r vector
                scale(j) = 0.0
            Next j
            For ir = (i + 1) To n
                For iq = (i + 1) To n
                    scale(iq) = scale(iq) - a(ir, i) * a(iq, ir)
                Next iq
                w(ir) = a(i, ir)
            Next ir
            For iq = (i + 1) To n
                a(iq, i) = scale(iq)
            Next iq
            '
            'form lower right submatrix elements
            '
            temp = 0
            For j = (i + 1) To n
                temp = temp + scale(j) * w(j)
            Next j
            save = a(i, i)
            a(i, i) = (1.0 - temp) * save
            For ir = (i + 1) To n
                temp = 0.0
                For iq = (i + 1) To n
                    temp = temp + w(iq) * a(iq, ir)
                Next iq
                a(i, ir) = (-temp) * save
            Next ir
        Next i
        '
        'compare k with i
        For i = (n - 1) To 1 Step (-1)
            k = ik(i)
            If (k <> i) Then
                For j = 1 To n
                    scale(j) = a(j, k)
                Next j
                For j = 1 To n
                    a(j, k) = a(j, i)
                    a(j, i) = scale(j)
                Next j
            End If
        Next i
    End Sub
    Sub ldinv(ByRef a(,) As Double, ByVal n As Integer, _
              ByVal eps As Double, ByRef ier As Integer)

        ' calculates the inverse of the n-th order symmetric
        'positive definite matrix A using the Choleski technique.
        '  the result is kept in A.
        'input parameters:
        'a - matrix (n,n)to be inverted( symmetric )
        'n - dimension of the matrix a,n.ge.1
        'eps-input constant which is used as relative tolerance for test
        '   on loss of significance
        'ier - resulting error parameter coded as follows-
        ' ier = 0-matric is positive definite and inverse is perfomed
        '     = 1-terminal error, matrix is not positive definite,
        '         probably due to fixed point overflow.
        '     = 2-terminal error, wrong input
        Dim sum As Double, t As Double, t1 As Double
        Dim v() As Double ' dim(v,n)
        Dim i, j, k As Integer

        If (n < 1) OrElse (n > UBound(a, 1)) OrElse (n > UBound(a, 2)) Then
            ier = 2
            Exit Sub '
        End If
        ' v(i) will hold the reciprocal of the i-th pivot.
        ReDim v(n)
        '
        'cholesky decomposition of a, matrix u is formed and
        'kept in matrix a
        'control of loss of significance is included after
        ' calculation of each element of u
        'u(i,j)-i.le.j-is computed from a(i,j), sum of products with
        'minus sign is accumulated in variable sum.
        'in case i.eq.j, control of magnitude of pivotal element
        'with respect to original matrix is additionally performed
        'reciprocal of diagonal element is kept in v(i).
        '
        v(1) = 1 / a(1, 1)
        For j = 2 To n 'start of main do-loop that goes thru whole procedure
            '
            'calculate elements u(i,j)
            '
            If (j <> 2) Then 'the first column of u has already been determined
                For i = 2 To (j - 1) 'calculate u(i,j) here
                    sum = 0.0
                    For k = 1 To (i - 1)
                        sum = sum + a(k, i) * a(k, j)
                    Next k
                    a(i, j) = a(i, j) - sum
                Next i
            End If
            '
            'calculate u(j,j) element
            '
            sum = 0.0
            For k = 1 To (j - 1)
                t = a(k, j)
                ' Each off-diagonal entry of the column is divided by its pivot in place. sum
                ' collects pivot times the square of the entry.
                t1 = v(k) * t
                a(k, j) = t1
                sum = sum + t * t1
            Next k
            t = a(j, j) - sum
            '
            'if pivotal element is less than or equal small number, indication
            'of loss of significance or incorrectness of method for
            'that matrix will be presented
            '
            If (Math.Abs(t) <= eps) Then
                ier = 1
                Exit Sub '
            End If
            v(j) = 1 / t
            a(j, j) = t
        Next j 'end of main do-loop that goes thru whole procedure
        '
        'calculate elements of inverse matrix
        '
        For k = n To 1 Step (-1)
            sum = 0.0
            If (k <> n) Then
                For i = (k + 1) To n
                    v(i) = a(k, i)
                Next i
                For j = (k + 1) To n
                    sum = 0.0
                    For i = (k + 1) To j
                        sum = sum + v(i) * a(j, i)
                    Next i
                    If (j <> n) Then
                        For i = (j + 1) To n
                            sum = sum + v(i) * a(i, j)
                        Next i
                    End If
                    a(j, k) = (-sum)
                    a(k, j) = a(j, k)
                Next j
                sum = 0.0
                For i = (k + 1) To n
                    sum = sum + a(i, k) * v(i)
                Next i
            End If
            a(k, k) = v(k) - sum
        Next k
        '
        ' to form lower triangular matrix for symmetry
        '
        For i = 1 To (n - 1)
            For j = (i + 1) To n
                a(i, j) = a(j, i)
            Next j
        Next i
        ier = 0
        '
    End Sub
    Sub ginv(ByVal a(,) As Double, ByVal m As Integer, ByVal n As Integer, _
        ByVal d() As Double, ByVal v(,) As Double, ByVal nrank As Integer, _
        ByRef g(,) As Double, ByRef ier As Integer)

        'ginv calculates the generalized inverse of any real matrix A.
        '  the singular value decomposition of A is used.
        'input parameters:
        ' a - matrix (m,n) as decomposed by svdec
        ' m - no. of rows, m.ge.1
        ' n - no. of columns, n.ge.1
        ' d,v - svd of original matrix as computed by svdec
        ' nrank - number specifying the rank of the matrix A when
        '         nrank.lt.min0(m,n),or the effective rank when used
        '  for least squares solution of overdetermined equations
        ' ier - error return parameter(should be zero on entry)
        ' g - array receiving the generalized inverse (n,m)
        If (ier <> 0) Then Exit Sub
        'error return if incorrect input parameter is found
        If (m <= 0) Or (m > UBound(a, 1)) Then
            ier = 9000
            Exit Sub
        End If
        If (n <= 0) Or (n > UBound(g, 1)) Or (n > UBound(v, 1)) Then
            ier = 9000
            Exit Sub
        End If
        ier = 0
        '
        'calculate the g-inverse
        'if numerical rank specified is larger than the computed rank,
        'set nrank=computed rank.
        '
        Dim i, j, js As Integer
        Dim s As Double
        nrank = MathLib.MinI(n, m, nrank)
        ' ReDim without Preserve gives a new zero-filled array, which the sums below depend on.
        ' The caller receives this new array.
        ReDim g(n, m)
        For js = 1 To nrank
            ' The generalized inverse is V times the inverse of the nonzero singular values times
            ' U'. Zero values are skipped instead of inverted.
            If (d(js) <> 0) Then
                For i = 1 To n
                    s = v(i, js) / d(js)
                    For j = 1 To m
                        ' After svdec, a holds U.
                        g(i, j) = g(i, j) + s * a(j, js)
                    Next j
                Next i
            End If
        Next js
        '
    End Sub
    '
    '
    Sub svdec(ByRef a(,) As Double, ByVal m As Integer, ByVal n As Integer, _
              ByVal eps As Double, ByVal lmat As Integer, ByRef d() As Double, _
              ByRef v(,) As Double, ByRef nrank As Integer, ByRef ier As Integer)

        ' singular value decomposition of a real m*n(m.ge.n) matrix a is
        '   calculated using the householder-golub procedure
        'procedure is based on the 'svd' procedure developed by forsythe,
        'modified by lawson and hanson, for processing m*n ( m.ge.n ) matrix a,
        'matrices u and v which consist of eigenvectors of aat(u) and ata(v)
        'have to be of m*m and n*n dimensions respectively; if arrays used
        'in calling have different size the program will
        'use submatrices (u-a lefttop m*m corner)
        'for compactnes reasons index dimension is the first parameter and
        'the second is object dimension.so matrices u,v are transposed
        '
        'matrix a is replaced by the matrix u, v receives the matrix v.
        '   vector d contains the singular values of matrix a
        'input parameters:
        ' a - matrix (m,n) to be decomposed in leading m*n subarray
        ' m - number of rows in matrix a, m.ge.1
        ' n - number of columns in matrix a, n.ge.1
        ' eps - relative tolerance for the rank check, eps.lt.0 - machine epsilon
        ' v - matrix (n,n)
        ' nrank - numerical rank of the matrix a
        ' lmat=0 - only the singular values are calculated
        ' lmat<>0 - singular value decomposition with matrices u and v
        ' ier = 9000,9001 - wrong array dimensions
        '     = k - qr iteration failed for the k-th singular value
        If (eps < 0) Then eps = 2.0 ^ (-52)
        'error condition if a is not declared of proper dimension:
        If (m < 1) OrElse (m > UBound(a, 1)) Then
            ier = 9000 'wrong 1st dims.
            Exit Sub
        End If
        If (n < 1) OrElse (n > UBound(a, 2)) OrElse (n > UBound(v, 1)) OrElse (n > UBound(v, 2)) Then
            ier = 9001 'wrong array dimensions.
            Exit Sub
        End If
        Dim c, h, i, j, k, l, m1, m11, its, icnt As Integer
        Dim f, fg, s, x, y, z, z1, zzz, xl, yk, zk, hh As Double
        Dim noconv As Boolean
        Dim e1() As Double ' dim(e1,n)
        ReDim e1(n)

        '  householder's reduction of matrix a to bidiagonal form begin
        nrank = n
        ier = 0
        For l = 1 To n
            m11 = l + 1
            z = 0
            For i = l To m
                z = z + (a(i, l) ^ 2.0)
            Next i
            y = a(l, l)
            zzz = System.Math.Sqrt(z)
            ' zzz takes the sign opposite to y, so y-zzz adds magnitudes and does not cancel.
            zzz = -zzz * If(y < 0, -1, 1)
            fg = y * zzz - z
            a(l, l) = y - zzz

            For i = m11 To n
                z = 0.0
                For j = l To m
                    z = z + (a(j, l) * a(j, i))
                Next j
                If (fg <> 0) Then z = z / fg
                For j = l To m
                    a(j, i) = a(j, i) + (z * a(j, l))
                Next j
            Next i
            ' d collects the diagonal of the bidiagonal matrix, and e1 its superdiagonal.
            d(l) = zzz
            s = 0.0
            ' The row is divided by s, the sum of its magnitudes, before the squares are summed,
            ' which guards against overflow and underflow.
            For i = (l + 1) To n
                s = (s) + Math.Abs(a(l, i))
            Next i
            If (s <> 0) Then
                If (l <= m) Then
                    z = 0.0
                    For i = (l + 1) To n
                        a(l, i) = a(l, i) / s
                        z = z + (a(l, i) ^ 2.0)
                    Next i
                    y = a(l, (l + 1))
                    zzz = System.Math.Sqrt(z)
                    zzz = -zzz * If(y < 0, -1, 1)
                    fg = y * zzz - z
                    a(l, l + 1) = y - zzz
                    For i = (l + 1) To n
                        e1(i) = a(l, i) / fg
                    Next i
                    For j = (l + 1) To m
                        z = 0.0
                        For i = (l + 1) To n
                            z = z + (a(j, i) * a(l, i))
                        Next i
                        For i = (l + 1) To n
                            a(j, i) = a(j, i) + (e1(i) * z)
                        Next i
                    Next j
                    For i = (l + 1) To n
                        a(l, i) = (s * a(l, i))
                    Next i
                End If
            End If
            If (l <> n) Then e1(l + 1) = (s * zzz)
        Next l
        'end of the householder's reduction, begin backward accumulation
        'of tranformations to the v matrix
        If (lmat <> 0) Then
            ' V is accumulated backward from the last reflector, so each step works on the
            ' trailing block only.
            v(n, n) = 1.0
            For i = (n - 1) To 1 Step (-1)
                m11 = i + 1
                f = e1(m11)
                If (f <> 0) Then
                    For j = m11 To n
                        v(j, i) = (a(i, j) / a(i, m11) / f)
                    Next j
                    For j = m11 To n
                        z = 0.0
                        For k = m11 To n
                            z = z + (a(i, k) * v(k, j))
                        Next k
                        For k = m11 To n
                            v(k, j) = v(k, j) + (z * v(k, i))
                        Next k
                    Next j
                End If
                For j = m11 To n
                    v(i, j) = 0.0
                    v(j, i) = 0.0
                Next j
                v(i, i) = 1.0
            Next i
        End If
        'end of the backward accumulation begin backward accumulation
        'to u matrix
        If (lmat <> 0) Then
            ' U is built in place of a, which is why a is returned holding U.
            For i = System.Math.Min(m, n) To 1 Step (-1)
                m11 = i + 1
                f = d(i)
                For j = m11 To n
                    a(i, j) = 0.0
                Next j
                If (f = 0) Then
                    For j = i To m
                        a(j, i) = 0.0
                    Next j
                Else
                    For j = m11 To n
                        z = 0.0
                        For k = m11 To m
                            z = z + (a(k, i) * a(k, j))
                        Next k
                        y = (z / a(i, i) / f)
                        For k = i To m
                            a(k, j) = a(k, j) + (y * a(k, i))
                        Next k
                    Next j
                    For j = i To m
                        a(j, i) = (a(j, i) / f)
                    Next j
                End If
                a(i, i) = a(i, i) + 1.0
            Next i
        End If
        ' end of the backward accumulation begin qr - algorithm
        e1(1) = 0
        x = 0
        ' x is a norm of the bidiagonal matrix. A value v counts as negligible when x+v equals x.
        For k = 1 To n
            x = System.Math.Max(x, Math.Abs(d(k)) + Math.Abs(e1(k)))
        Next k
        For k = n To 1 Step (-1)
            noconv = True
            its = 1
            Do
                ' A negligible d(k) is handled by rotations that remove the superdiagonal coupling
                ' above it.
                If (k > 1 And x + d(k) = x) Then
                    z = 0
                    z1 = (-1)
                    For i = (k - 1) To 1 Step (-1)
                        y = (-z1 * e1(i + 1))
                        e1(i + 1) = (z * e1(i + 1))
                        givens(d(i), y, z, z1, d(i))
                        If (lmat <> 0) Then
                            For j = 1 To n
                                zzz = (z * v(j, i) + z1 * v(j, k))
                                v(j, k) = -z1 * v(j, i) + z * v(j, k)
                                v(j, i) = zzz
                            Next j
                        End If
                    Next i
                End If
                'test for splitting
                c = 1
                l = 1
                For i = 2 To k
                    If ((Math.Abs(e1(i)) + x) = x) Then c = i
                    If (Math.Abs(d(i - 1) + x) = x) Then l = i
                Next i
                ' A negligible diagonal entry inside the block is removed by rotations that zero
                ' the superdiagonal entries below it.
                If (l > c) Then
                    'cancellation
                    i = l
                    z = 0.0
                    z1 = (-1)
                    For m1 = i To k
                        y = (-z1 * e1(m1))
                        e1(m1) = (z * e1(m1))
                        If ((x + y) = x) Then Exit For
                        givens(d(m1), y, z, z1, d(m1))
                        If (lmat <> 0) Then
                            For j = 1 To m
                                zzz = (z * a(j, i - 1) - z1 * a(j, m1))
                                a(j, m1) = (z1 * a(j, i - 1) + z * a(j, m1))
                                a(j, i - 1) = zzz
                            Next j
                        End If
                    Next m1
                Else
                    i = c
                End If
                'test for convergence
                zk = d(k)
                ' The value has converged once the block shrinks to one element. A negative value
                ' is made positive by flipping the matching column of V.
                If (i = k) Then
                    If (zk < 0) Then
                        d(k) = (-zk)
                        If (lmat <> 0) Then
                            For j = 1 To n
                                v(j, k) = -v(j, k)
                            Next j
                        End If
                    End If
                    noconv = False
                    Exit Do
                End If
                'shift from bottom 2*2 minor
                xl = d(i)
                yk = d(k - 1)
                f = e1(k - 1)
                hh = e1(k)
                y = (((yk - zk) * (yk + zk) + (f - hh) * (f + hh)) / (2.0 * hh * yk))
                f = System.Math.Sqrt(1.0 + y * y)
                ' s takes the sign of y so that the sum does not cancel.
                If (y >= 0) Then s = y + f Else s = y - f
                y = (((xl - zk) * (xl + zk) + hh * (yk / s - hh)) / xl)
                'next qr transformation
                z = 1.0
                z1 = 1.0
                For j = (i + 1) To k
                    f = e1(j)
                    yk = d(j)
                    hh = z1 * f
                    f = z * f
                    givens(y, hh, z, z1, e1(j - 1))
                    y = (z * xl + z1 * f)
                    f = (-z1 * xl + z * f)
                    hh = z1 * yk
                    yk = z * yk
                    If (lmat <> 0) Then
                        For h = 1 To n
                            zzz = z * v(h, j - 1) + z1 * v(h, j)
                            v(h, j) = -z1 * v(h, j - 1) + z * v(h, j)
                            v(h, j - 1) = zzz
                        Next h
                    End If
                    givens(y, hh, z, z1, d(j - 1))
                    y = (z * f + z1 * yk)
                    xl = (-z1 * f + z * yk)
                    If (lmat <> 0) Then
                        For h = 1 To m
                            zzz = z * a(h, j - 1) + z1 * a(h, j)
                            a(h, j) = -z1 * a(h, j - 1) + z * a(h, j)
                            a(h, j - 1) = zzz
                        Next h
                    End If
                Next j
                e1(i) = 0
                e1(k) = y
                d(k) = xl
                its = its + 1
            Loop While (its <= 30)
            If (noconv) Then
                ier = k 'linear algebraic svd fails.
                Exit Sub
            End If
        Next k 'the main loop for k
        'rank check: singular values are sorted and the numerical rank
        'is the number of values larger than eps*d(1)
        '
        If (n = 1) Then
            nrank = 1
            Exit Sub
        End If
        ' Sorting runs only when some value is larger than the one before it. Columns of V and U
        ' are swapped with their values so the decomposition stays consistent.
        i = 1
        For icnt = 2 To n
            If (d(icnt) > d(icnt - 1)) Then i = 0
        Next icnt
        If (i = 0) Then
            For j = 2 To n
                z = d(j - 1)
                k = j - 1
                For h = j To n '
                    If (z < d(h)) Then '
                        z = d(h) 'change singular values
                        k = h
                    End If
                Next h
                If (k <> (j - 1)) Then
                    d(k) = d(j - 1)
                    d(j - 1) = z
                    If (lmat <> 0) Then
                        For h = 1 To n
                            zzz = v(h, (j - 1))
                            v(h, j - 1) = v(h, k)
                            v(h, k) = zzz
                        Next h
                        For h = 1 To m
                            zzz = a(h, j - 1)
                            a(h, j - 1) = a(h, k)
                            a(h, k) = zzz
                        Next h
                    End If
                End If
            Next j
        End If
        For icnt = 1 To n
            ' nrank ends as the last index whose value exceeds eps*d(1).
            If (d(icnt) > (eps * d(1))) Then nrank = icnt
        Next icnt

    End Sub

    ' subroutine givens(a,b,cs,sn,sig)
    '  purpose-construction the givens transformation
    '  input parameters:
    '  a,b-arguments specifying matrix elements in defferent sub-
    '    scripted variables
    '  cs,sn-coefficients in the givens transformation
    '  output parameters: cs,sn,sig according to the following formula
    '  cs*a+sn*b=sig
    '  -sn*a+cs*b=0
    Private Sub givens(ByVal a As Double, ByVal b As Double, _
                       ByRef cs As Double, ByRef sn As Double, _
                       ByRef sig As Double)

        ' a and b are ByVal copies, so callers may pass the same variable for a and sig.
        Dim xr, d As Double

        ' Dividing by the larger magnitude keeps xr at most 1 in size, so the square root cannot
        ' overflow. Example: a=3, b=4 give xr=0.75, d=1.25, sn=0.8, cs=0.6 and sig=5.
        If (Math.Abs(a) > Math.Abs(b)) Then
            xr = b / a
            d = Math.Sqrt(1.0 + xr * xr)
            cs = (1.0 / d) * System.Math.Sign(a)
            sn = cs * xr
            sig = (Math.Abs(a)) * d
        ElseIf (b <> 0.0) Then
            xr = a / b
            d = Math.Sqrt(1.0 + xr * xr)
            sn = (1.0 / d) * System.Math.Sign(b)
            cs = sn * xr
            sig = Math.Abs(b) * d
        Else
            sig = 0.0
            cs = 0.0
            sn = 1.0
        End If


        Return
    End Sub
End Module
