Imports Xunit

Public Class MatrixTests

    ' "1 2; 3 4" -> 1-based matrix, row 0 and column 0 unused.
    Private Shared Function Mat(s As String) As Double(,)
        Dim rows = s.Split(";"c)
        Dim n = rows(0).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Length
        Dim a(rows.Length, n) As Double
        For i = 1 To rows.Length
            Dim r = rows(i - 1).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For j = 1 To n
                a(i, j) = Double.Parse(r(j - 1), Globalization.CultureInfo.InvariantCulture)
            Next
        Next
        Return a
    End Function

    ' numpy.linalg.eig gives 4.8100302961 +- 2.8719477168i and 8.3799394077; A z = w z checked.
    <Fact>
    Public Sub EigenGeneralMatrix()
        Dim a = Mat("4 -2 1; 3 6 -4; 2 1 8")
        Dim wr(3), wi(3), zr(3, 3), zi(3, 3) As Double, ier As Integer = -1
        MatrixLib.eigen(3, CType(a.Clone(), Double(,)), wr, wi, zr, zi, ier)
        Assert.Equal(0, ier)
        For j = 1 To 3
            If wi(j) = 0 Then
                Assert.Equal(8.3799394077, wr(j), 0.000000001)
            Else
                Assert.Equal(4.8100302961, wr(j), 0.000000001)
                Assert.Equal(2.8719477168, Math.Abs(wi(j)), 0.000000001)
            End If
            Dim nrm = 0.0
            For i = 1 To 3
                Dim sr = -(wr(j) * zr(i, j) - wi(j) * zi(i, j)), si = -(wr(j) * zi(i, j) + wi(j) * zr(i, j))
                For k = 1 To 3
                    sr += a(i, k) * zr(k, j)
                    si += a(i, k) * zi(k, j)
                Next
                Assert.Equal(0, sr, 0.000000001)
                Assert.Equal(0, si, 0.000000001)
                nrm += zr(i, j) ^ 2 + zi(i, j) ^ 2
            Next
            Assert.True(nrm > 0.01)
        Next
    End Sub

    ' Eigenvalues of I + J (n + 1, then 1s) and of diag(1, 1, 5) by hand; A v = e v and
    ' V'V = I from the definition. Close eigenvalues need a fresh start vector and Gram-Schmidt.
    <Theory>
    <InlineData("2 1 1 1 1 1; 1 2 1 1 1 1; 1 1 2 1 1 1; 1 1 1 2 1 1; 1 1 1 1 2 1; 1 1 1 1 1 2", 6, "7 1 1 1 1 1")>
    <InlineData("1 0 0; 0 1 0; 0 0 5", -3, "1 1 5")>
    Public Sub EigrsSymmetric(s As String, ne As Integer, ev As String)
        Dim a = Mat(s), n = UBound(a, 1), ier As Integer
        Dim e(n), v(n, n) As Double
        MatrixLib.eigrs(CType(a.Clone(), Double(,)), n, ne, n, 0.000000000001, e, v, ier)
        Dim want = Mat(ev)
        For j = 1 To n
            Assert.Equal(want(1, j), e(j), 0.00000001)
            For i = 1 To n
                Dim r = -e(j) * v(i, j), dot = 0.0
                For k = 1 To n
                    r += a(i, k) * v(k, j)
                    dot += v(k, i) * v(k, j)
                Next
                Assert.Equal(0, r, 0.00000001)
                Assert.Equal(If(i = j, 1.0, 0.0), dot, 0.00000001)
            Next
        Next
    End Sub

    ' With eps = 1e-4 the eigenvalues are rough, and the second inverse-iteration step still
    ' brings the vectors of tridiagonal [4 1; 1 3 1; 1 2 1; 1 1] to numpy.linalg.eigh's.
    <Fact>
    Public Sub EigrsVectorsFromRoughEigenvalues()
        Dim a = Mat("4 1 0 0; 1 3 1 0; 0 1 2 1; 0 0 1 1"), ier As Integer
        Dim e(4), v(4, 4) As Double
        MatrixLib.eigrs(a, 4, 4, 4, 0.0001, e, v, ier)
        Dim want = Mat("0.77795055 0.57979195 0.23394946 0.06246513; 0.55327108 -0.45518556 -0.63396770 -0.29117378; " &
                       "0.29117378 -0.63396770 0.45518556 0.55327108; 0.06246513 -0.23394946 0.57979195 -0.77795055")
        For j = 1 To 4
            Dim sign = Math.Sign(want(j, 1) * v(1, j))
            For i = 1 To 4
                Assert.Equal(want(j, i), sign * v(i, j), 0.000001)
            Next
        Next
    End Sub

    ' Det by cofactors 2 (12 - 2) + 1 (4 - 0) = 24; rows 1, 2 of the second are dependent.
    <Fact>
    Public Sub DeterminantFullPivoting()
        Dim det As Double
        MatrixLib.dmgt(Mat("2 -1 0; 1 3 2; 0 1 4"), 3, det)
        Assert.Equal(24.0, det, 0.000000001)
        MatrixLib.dmgt(Mat("1 2 3; 2 4 6; 1 0 1"), 3, det)
        Assert.Equal(0.0, det)
    End Sub

    ' y = 2 A x + 3 y and A'(1, 1, 1) by hand; band matrix diag 2, super 1, sub 4 times (1, 2, 3).
    <Fact>
    Public Sub MatrixVectorGeneralAndBand()
        Dim a = Mat("1 2; 3 4; 5 6")
        Dim y() As Double = {0, 1, 1, 1}
        MatrixLib.dgemv("N"c, 3, 2, 2.0, a, {0, 2.0, 1.0}, 1, 3.0, y, 1)
        Assert.Equal({0, 11.0, 23.0, 35.0}, y)
        Dim yt(2) As Double
        MatrixLib.dgemv("t"c, 3, 2, 1.0, a, {0, 1.0, 1.0, 1.0}, 1, 0.0, yt, 1)
        Assert.Equal({0, 9.0, 12.0}, yt)
        ' band storage ab(ku + 1 + i - j, j) = a(i, j), kl = ku = 1
        Dim yb(3) As Double
        MatrixLib.dgbmv("n"c, 3, 3, 1, 1, 1.0, Mat("0 1 1; 2 2 2; 4 4 0"), {0, 1.0, 2.0, 3.0}, 1, 0.0, yb, 1)
        Assert.Equal({0, 4.0, 11.0, 14.0}, yb)
    End Sub

    ' C = A B + C with A 2x3, B 3x2 (m, k, n = 2, 3, 2) and A' B', by hand.
    <Fact>
    Public Sub MatrixMatrix()
        Dim c = Mat("1 1; 1 1")
        MatrixLib.dgemm("n"c, "n"c, 2, 3, 2, 1.0, Mat("1 2 3; 4 5 6"), Mat("1 0; 0 1; 1 1"), 1.0, c)
        Assert.Equal(Mat("5 6; 11 12"), c)
        MatrixLib.dgemm("t"c, "t"c, 2, 3, 2, 2.0, Mat("1 4; 2 5; 3 6"), Mat("1 0 1; 0 1 1"), 0.0, c)
        Assert.Equal(Mat("8 10; 20 22"), c)
    End Sub

    ' Inverses from the adjugate: det -7 for the general matrix, det 67 for the symmetric one.
    <Fact>
    Public Sub Inverses()
        Dim ier As Integer = -1
        Dim g = Mat("0 2 1; 1 1 0; 3 0 2"), gi = Mat("-2 4 1; 2 3 -1; 3 -6 2")
        MatrixLib.luinv(g, 3, 0.000000001, ier)
        Assert.Equal(0, ier)
        Dim s = Mat("4 2 1; 2 5 3; 1 3 6"), si = Mat("21 -9 1; -9 23 -10; 1 -10 16")
        MatrixLib.ldinv(s, 3, 0.000000001, ier)
        Assert.Equal(0, ier)
        For i = 1 To 3
            For j = 1 To 3
                Assert.Equal(gi(i, j) / 7, g(i, j), 0.000000001)
                Assert.Equal(si(i, j) / 67, s(i, j), 0.000000001)
            Next
        Next
    End Sub

    ' Singular values, rank and pinv from numpy.linalg (svd, matrix_rank, pinv); U S V' = A.
    <Theory>
    <InlineData("1 2; 3 4; 5 6", "9.5255180916 0.5143005807", 2, "-1.333333333333 -0.333333333333 0.666666666667; 1.083333333333 0.333333333333 -0.416666666667")>
    <InlineData("0 1; 1 0", "1 1", 2, "0 1; 1 0")>
    <InlineData("0 1; 0 1", "1.4142135624 0", 1, "0 0; 0.5 0.5")>
    <InlineData("1 1 0; 0 1e-20 1; 0 0 1", "1.4142135624 1.4142135624 5e-21", 2, "0.5 0 0; 0.5 0 0; 0 0.5 0.5")>
    <InlineData("1e-17 0; 0 3", "3 1e-17", 1, "0 0; 0 0.333333333333")>
    Public Sub SvdAndGeneralizedInverse(s As String, sv As String, rank As Integer, pinv As String)
        Dim a = Mat(s), u = Mat(s), m = UBound(a, 1), n = UBound(a, 2)
        Dim d(n), v(n, n), g(n, m) As Double, nrank, ier As Integer
        MatrixLib.svdec(u, m, n, -1.0, 1, d, v, nrank, ier)
        Assert.Equal(0, ier)
        Assert.Equal(rank, nrank)
        Dim want = Mat(sv)
        For k = 1 To n
            Assert.Equal(want(1, k), d(k), 0.000000001)
        Next
        For i = 1 To m
            For j = 1 To n
                Dim usv = 0.0
                For k = 1 To n
                    usv += u(i, k) * d(k) * v(j, k)
                Next
                Assert.Equal(a(i, j), usv, 0.000000000001)
            Next
        Next
        MatrixLib.ginv(u, m, n, d, v, nrank, g, ier)
        Assert.Equal(0, ier)
        Dim p = Mat(pinv)
        For i = 1 To n
            For j = 1 To m
                Assert.Equal(p(i, j), g(i, j), 0.000000001)
            Next
        Next
    End Sub

    ' Error returns: wrong sizes and singular input, one case per check.
    <Theory>
    <InlineData("eigrs ne > n", 2)>
    <InlineData("luinv singular", 1)>
    <InlineData("luinv n = 1", 2)>
    <InlineData("ldinv singular", 1)>
    <InlineData("ldinv n = 0", 2)>
    <InlineData("svdec m", 9000)>
    <InlineData("svdec n", 9001)>
    <InlineData("ginv m", 9000)>
    <InlineData("ginv n", 9000)>
    Public Sub ErrorReturns(which As String, expected As Integer)
        Dim a = Mat("1 2; 2 4"), ier As Integer = 0, nrank As Integer
        Dim d(2), v(2, 2), g(2, 2), e(2) As Double
        Select Case which
            Case "eigrs ne > n" : MatrixLib.eigrs(a, 2, 3, 0, -1.0, e, v, ier)
            Case "luinv singular" : MatrixLib.luinv(a, 2, 0.000000001, ier)
            Case "luinv n = 1" : MatrixLib.luinv(a, 1, 0.000000001, ier)
            Case "ldinv singular" : MatrixLib.ldinv(a, 2, 0.000000001, ier)
            Case "ldinv n = 0" : MatrixLib.ldinv(a, 0, 0.000000001, ier)
            Case "svdec m" : MatrixLib.svdec(a, 3, 2, -1.0, 1, d, v, nrank, ier)
            Case "svdec n" : MatrixLib.svdec(a, 2, 2, -1.0, 1, d, New Double(1, 1) {}, nrank, ier)
            Case "ginv m" : MatrixLib.ginv(a, 0, 2, d, v, 2, g, ier)
            Case "ginv n" : MatrixLib.ginv(a, 2, 2, d, v, 2, New Double(1, 2) {}, ier)
        End Select
        Assert.Equal(expected, ier)
    End Sub

End Class
