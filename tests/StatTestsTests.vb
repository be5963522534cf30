Imports Xunit

' Statistical tests. Reference values from scipy.stats, from brute-force enumeration of all arrangements
' (Python, itertools) or by hand; arrays are 1-based with element 0 unused.
Public Class StatTestsTests

    ' scipy linregress: slope 0.6, intercept 2.2, r^2 0.6.
    <Fact>
    Public Sub RegFitsLeastSquaresLine()
        Dim a, b, rr As Double
        StatLib.reg({0, 1, 2, 3, 4, 5}, {0, 2, 4, 5, 4, 5}, 5, a, b, rr)
        Assert.Equal(0.6, a, 0.0000001)
        Assert.Equal(2.2, b, 0.0000001)
        Assert.Equal(0.6, rr, 0.0000001)
    End Sub

    ' Ranks regressed in scipy (slope 0.9, intercept 0.5); with one stratum and the residuals as
    ' scores the mean-score statistic is (N - 1) * SS(between groups) / SS(total) = 1.773099,
    ' chi-square 2 df p = 0.412075.
    <Fact>
    Public Sub RacovWithThreeGroups()
        Dim a, b, x2, p As Double, ii, jj As Integer, d As String = ""
        Dim nx(,) As Integer = Nothing, gs() As String = Nothing, rs() As Double = Nothing
        StatLib.racov({0, 1, 2, 3, 4, 5, 6, 7, 8, 9}, {0, 2, 1, 4, 3, 7, 5, 6, 9, 8},
                      {"", "a", "a", "b", "c", "b", "c", "a", "c", "b"}, 9, 0.000000001,
                      a, b, nx, ii, jj, gs, rs, x2, p, d)
        Assert.Equal(0.9, a, 0.0000001)
        Assert.Equal(0.5, b, 0.0000001)
        Assert.Equal(3, ii)
        Assert.Equal(1.773099, x2, 0.000001)
        Assert.Equal(0.412075, p, 0.000001)
        Assert.Equal("NS", d)
    End Sub

    ' 3 x 3 x 2 table, midrank scores (isc = 1): G' V^-1 G from the textbook formula in numpy,
    ' V = sum n^2 / (n - 1) * v * (diag(p) - p p'), which reproduces scipy's kruskal on one stratum.
    <Fact>
    Public Sub CMH2testThreeRowsTwoStrata()
        Dim t = {{{3, 2, 1}, {1, 3, 2}, {0, 2, 4}}, {{4, 1, 1}, {2, 2, 2}, {1, 2, 3}}}
        Dim nx(3, 3, 2) As Integer
        For l = 1 To 2
            For i = 1 To 3
                For j = 1 To 3
                    nx(i, j, l) = t(l - 1, i - 1, j - 1)
                Next j
            Next i
        Next l
        Dim x2, p As Double, g As String = ""
        StatLib.CMH2test(nx, 3, 3, 2, 1, Nothing, x2, p, g)
        Assert.Equal(7.360020, x2, 0.000001)
        Assert.Equal(0.025223, p, 0.000001)
        Assert.Equal("*", g)
        ' An empty third row makes the covariance singular: x2 = 0, p = 0 and no judge.
        Dim e(3, 2, 1) As Integer
        e(1, 1, 1) = 3 : e(1, 2, 1) = 1 : e(2, 1, 1) = 1 : e(2, 2, 1) = 4
        StatLib.CMH2test(e, 3, 2, 1, 0, Nothing, x2, p, g)
        Assert.Equal(0.0, x2)
        Assert.Equal(0.0, p)
        Assert.Equal("", g)
    End Sub

    ' kwtest: scipy kruskal H = 7.118644, p = 0.028458. kwtestc: the counts expanded, scipy
    ' kruskal H = 2.774989, p = 0.249700. kwexact: 12 of the 560 arrangements reach the observed
    ' sum of R^2 / n (brute force).
    <Fact>
    Public Sub KruskalWallis()
        Dim h, p As Double, g As String = ""
        Dim d()() As Double = {Nothing, New Double() {0, 1, 2, 2}, New Double() {0, 3, 4, 5, 5}, New Double() {0, 6, 7}}
        StatLib.kwtest(d, 3, {0, 3, 4, 2}, 0.000000001, h, p, g)
        Assert.Equal(7.118644, h, 0.000001)
        Assert.Equal(0.028458, p, 0.000001)
        Assert.Equal("*", g)

        StatLib.kwtestc({{0, 0, 0, 0}, {0, 3, 5, 2}, {0, 1, 4, 6}, {0, 2, 2, 3}}, 3, 3, h, p, g)
        Assert.Equal(2.774989, h, 0.000001)
        Assert.Equal(0.2497, p, 0.000001)

        Dim e()() As Double = {Nothing, New Double() {0, 1, 2, 4}, New Double() {0, 3, 5}, New Double() {0, 6, 6, 8}}
        StatLib.kwexact(e, 3, {0, 3, 2, 3}, 0.00000001, p)
        Assert.Equal(12.0 / 560.0, p, 0.0000001)
    End Sub

    ' Each check returns h = 0 and p = 0: fewer than 2 groups, an empty group, fewer than 3
    ' values (kwtest); fewer than 2 rows or columns, an empty row or column (kwtestc); fewer than 2
    ' groups or an empty group (kwexact).
    <Fact>
    Public Sub KruskalWallisChecksReturnZero()
        Dim h, p As Double, g As String = ""
        Dim d()() As Double = {Nothing, New Double() {0, 1, 2}, New Double() {0, 3}}
        StatLib.kwtest(d, 1, {0, 2}, 0.000000001, h, p, g) : Assert.Equal(0.0, p)
        StatLib.kwtest(d, 2, {0, 2, 0}, 0.000000001, h, p, g) : Assert.Equal(0.0, p)
        StatLib.kwtest(d, 2, {0, 1, 1}, 0.000000001, h, p, g) : Assert.Equal(0.0, p)
        Dim c = {{0, 0, 0}, {0, 1, 2}, {0, 3, 4}}
        StatLib.kwtestc(c, 1, 2, h, p, g) : Assert.Equal(0.0, p)
        StatLib.kwtestc(c, 2, 1, h, p, g) : Assert.Equal(0.0, p)
        StatLib.kwtestc({{0, 0, 0}, {0, 0, 0}, {0, 3, 4}}, 2, 2, h, p, g) : Assert.Equal(0.0, p)
        StatLib.kwtestc({{0, 0, 0}, {0, 1, 0}, {0, 3, 0}}, 2, 2, h, p, g) : Assert.Equal(0.0, p)
        Assert.Equal(0.0, h)
        StatLib.kwexact(d, 1, {0, 2}, 0.00000001, p) : Assert.Equal(0.0, p)
        StatLib.kwexact(d, 2, {0, 2, 0}, 0.00000001, p) : Assert.Equal(0.0, p)
    End Sub

    ' wexact: only 1 of C(8, 2) = 28 splits puts ranks 7, 8 together, p1 = 1/28, either order.
    ' wexactc: 1491 of C(17, 10) = 19448 placements of the lower row (mean rank 7.35) have rank
    ' sum <= 73.5 (brute force). wtest: scipy mannwhitneyu (asymptotic), z = 1.515306 p = 0.129695,
    ' with continuity z = 1.420599 p = 0.155433.
    <Fact>
    Public Sub WilcoxonRankSum()
        Dim p1, p2 As Double
        StatLib.wexact({0, 7, 8}, 2, {0, 1, 2, 3, 4, 5, 6}, 6, 0.000000001, p1, p2)
        Assert.Equal(1.0 / 28.0, p1, 0.0000001)
        Assert.Equal(2.0 / 28.0, p2, 0.0000001)
        StatLib.wexact({0, 1, 2, 3, 4, 5, 6}, 6, {0, 7, 8}, 2, 0.000000001, p1, p2)
        Assert.Equal(1.0 / 28.0, p1, 0.0000001)

        StatLib.wexactc({{0, 0, 0, 0}, {0, 5, 3, 2}, {0, 1, 2, 4}}, 2, 3, p1, p2)
        Assert.Equal(1491.0 / 19448.0, p1, 0.0000001)
        Assert.Equal(2982.0 / 19448.0, p2, 0.0000001)

        Dim wa, wb, w, p, wc, pc As Double, g As String = "", gc As String = ""
        StatLib.wtest({0, 1, 3, 5, 7}, 4, {0, 2, 4, 6, 8, 9, 10, 10}, 7, 0.000000001, wa, wb, w, p, g, wc, pc, gc)
        Assert.Equal(16.0, wa, 0.0000001)
        Assert.Equal(50.0, wb, 0.0000001)
        Assert.Equal(1.515306, w, 0.000001)
        Assert.Equal(0.129695, p, 0.000001)
        Assert.Equal(1.420599, wc, 0.000001)
        Assert.Equal(0.155433, pc, 0.000001)
        ' 1 .. 700 against 101.5 .. 800.5: scipy mannwhitneyu (asymptotic) p = 5.950469e-18.
        Dim a(700), b(700) As Double
        For i = 1 To 700
            a(i) = i
            b(i) = i + 100.5
        Next
        StatLib.wtest(a, 700, b, 700, 0.000000001, wa, wb, w, p, g, wc, pc, gc)
        Assert.Equal(5.950469E-18, p, 1.0E-24)
    End Sub

    ' Each check leaves the probabilities 0: an empty sample (wexact, wtest), not 2 rows or fewer
    ' than 2 columns (wexactc), every value tied (wtest).
    <Fact>
    Public Sub WilcoxonChecksReturnZero()
        Dim p1, p2 As Double
        StatLib.wexact({0, 1.0}, 1, {0.0}, 0, 0.000000001, p1, p2) : Assert.Equal(0.0, p2)
        StatLib.wexactc({{0, 0, 0}, {0, 1, 2}, {0, 3, 4}, {0, 5, 6}}, 3, 2, p1, p2) : Assert.Equal(0.0, p2)
        StatLib.wexactc({{0, 0}, {0, 1}, {0, 3}}, 2, 1, p1, p2) : Assert.Equal(0.0, p2)
        Dim wa, wb, w, p, wc, pc As Double, g As String = "", gc As String = ""
        StatLib.wtest({0, 1.0}, 1, {0.0}, 0, 0.000000001, wa, wb, w, p, g, wc, pc, gc) : Assert.Equal(0.0, pc)
        StatLib.wtest({0, 2.0, 2.0}, 2, {0, 2.0}, 1, 0.000000001, wa, wb, w, p, g, wc, pc, gc)
        Assert.Equal(0.0, pc)
        Assert.Equal(2.0, wb)
    End Sub

    ' Differences 2, -1, 3, 4, 2, 1 (one zero dropped), ranks of |d| 3.5 1.5 5 6 3.5 1.5: the
    ' smaller signed-rank sum is 1.5, and 3 of the 2^6 sign patterns give at most that (brute
    ' force). All differences of one sign: only the extreme pattern, 1/2^3. No difference: 0.
    <Fact>
    Public Sub WilcoxonSignedRankExact()
        Dim p1, p2 As Double
        StatLib.wpexact({0, 1, 2, 3, 4, 5, 6, 7}, {0, 3, 1, 6, 4, 9, 8, 8}, 7, 0.000000001, p1, p2)
        Assert.Equal(3.0 / 64.0, p1, 0.0000001)
        Assert.Equal(6.0 / 64.0, p2, 0.0000001)
        StatLib.wpexact({0, 1, 2, 3}, {0, 2, 4, 7}, 3, 0.000000001, p1, p2)
        Assert.Equal(1.0 / 8.0, p1, 0.0000001)
        StatLib.wpexact({0, 1, 2}, {0, 1, 2}, 2, 0.000000001, p1, p2)
        Assert.Equal(0.0, p2)
        StatLib.wpexact({0.0}, {0.0}, 0, 0.000000001, p1, p2)
        Assert.Equal(0.0, p2)
    End Sub

    ' scipy: ttest_ind t = 1.225218, two-sided p = 0.255339; F = var(b) / var(a) = 7.578947 on
    ' (5, 3) df, p = 0.063067, so ttesta / ttestw take Student's t with one-sided p = 0.127670.
    ' {1..5} / {10, 20, 30, 45, 60, 5}: F p = 8.65e-5, so ttesta takes Welch (scipy t = 2.926325,
    ' two-sided p = 0.032253) and ttestw the rank test (scipy mannwhitneyu with continuity,
    ' p = 0.010411, z = 2.561868).
    <Fact>
    Public Sub TwoSampleTests()
        Dim a = {0, 2.0, 4, 4, 5}, b = {0, 1.0, 3, 6, 7, 9, 10}
        Dim t, p, f, pf, z, pz As Double, g As String = "", gf As String = "", gz As String = ""
        StatLib.ttest(a, 4, b, 6, t, p, g)
        Assert.Equal(1.225218, t, 0.000001)
        Assert.Equal(0.255339, p, 0.000001)
        StatLib.ftest(a, 4, b, 6, f, p, g)
        Assert.Equal(7.578947, f, 0.000001)
        Assert.Equal(0.063067, p, 0.000001)
        StatLib.ttesta(a, 4, b, 6, f, pf, gf, z, pz, gz)
        Assert.Equal(1.225218, z, 0.000001)
        Assert.Equal(0.12767, pz, 0.000001)
        StatLib.ttestw(a, 4, b, 6, f, pf, gf, z, pz, gz)
        Assert.Equal(1.225218, z, 0.000001)
        Assert.Equal(0.12767, pz, 0.000001)

        Dim c = {0, 1.0, 2, 3, 4, 5}, d = {0, 10.0, 20, 30, 45, 60, 5}
        StatLib.ttesta(c, 5, d, 6, f, pf, gf, z, pz, gz)
        Assert.Equal(0.0000865, pf, 0.0000001)
        Assert.Equal("***", gf)
        Assert.Equal(2.926325, z, 0.000001)
        Assert.Equal(0.016126, pz, 0.000001)
        StatLib.ttestw(c, 5, d, 6, f, pf, gf, z, pz, gz)
        Assert.Equal(2.561868, z, 0.000001)
        Assert.Equal(0.010411, pz, 0.000001)
        Assert.Equal("*", gz)
    End Sub

    ' Fewer than two values in a sample: every output stays 0.
    <Fact>
    Public Sub TooFewValuesGiveZeros()
        Dim a = {0, 1.0}, b = {0, 1.0, 2, 3}
        Dim t, p, f, pf, z, pz As Double, g As String = "", gf As String = "", gz As String = ""
        StatLib.ttest(a, 1, b, 3, t, p, g) : Assert.Equal(0.0, p)
        StatLib.ftest(b, 3, a, 1, f, p, g) : Assert.Equal(0.0, p)
        StatLib.ttesta(a, 1, b, 3, f, pf, gf, z, pz, gz) : Assert.Equal(0.0, pz)
        StatLib.ttestw(b, 3, a, 1, f, pf, gf, z, pz, gz) : Assert.Equal(0.0, pz)
    End Sub

    ' scipy chi2_contingency: 2 x 3 without correction X2 = 4.438658, p = 0.108682; 2 x 2 X2 =
    ' 6.149020, p = 0.013148, Yates X2 = 4.517647, p = 0.033547. One row: outputs stay 0.
    <Fact>
    Public Sub ChiSquareIndependence()
        Dim x2, p, x2c, pc As Double
        StatLib.x2test({{0, 0, 0, 0}, {0, 10, 5, 8}, {0, 4, 9, 12}}, 2, 3, x2, p)
        Assert.Equal(4.438658, x2, 0.000001)
        Assert.Equal(0.108682, p, 0.000001)
        StatLib.x2test2({{0, 0, 0}, {0, 12, 5}, {0, 4, 11}}, 2, 2, x2, x2c, p, pc)
        Assert.Equal(6.14902, x2, 0.000001)
        Assert.Equal(0.013148, p, 0.000001)
        Assert.Equal(4.517647, x2c, 0.000001)
        Assert.Equal(0.033547, pc, 0.000001)
        StatLib.x2test({{0, 0, 0}, {0, 1, 2}}, 1, 2, x2, p) : Assert.Equal(0.0, p)
        StatLib.x2test2({{0, 0, 0}, {0, 1, 2}}, 2, 1, x2, x2c, p, pc) : Assert.Equal(0.0, pc)
    End Sub

    ' scipy rankdata {5, 3, 9, 5} = 2.5, 1, 4, 2.5; {2, 4, 4, 4, 5, 5, 7, 9}: mean 5, sd sqrt(32/7),
    ' se sd / sqrt(8); one value: sd = se = 0.
    <Fact>
    Public Sub RankAndMeanSD()
        Dim r(4) As Double
        StatLib.rank({0, 5, 3, 9, 5}, 4, 0.000000001, r)
        Assert.Equal({0, 2.5, 1, 4, 2.5}, r)
        Dim xm, sd, se As Double
        StatLib.MeanSD({0, 2, 4, 4, 4, 5, 5, 7, 9}, 8, xm, sd, se)
        Assert.Equal(5.0, xm, 0.0000001)
        Assert.Equal(2.13809, sd, 0.000001)
        Assert.Equal(0.755929, se, 0.000001)
        StatLib.MeanSD({0, 3.0}, 1, xm, sd, se)
        Assert.Equal(3.0, xm)
        Assert.Equal(0.0, sd)
    End Sub

    <Theory>
    <InlineData(0.001, "***")>
    <InlineData(0.01, "**")>
    <InlineData(0.05, "*")>
    <InlineData(0.0500001, "NS")>
    Public Sub JudgeqThresholds(q As Double, expected As String)
        Dim g As String = ""
        StatLib.judgeq(q, g)
        Assert.Equal(expected, g)
    End Sub

    ' na = 8, nb = 10, means 5 and 7.5, sd 2 and 3.5. scipy: F = 3.0625 on (9, 7) df, p = 0.077060;
    ' ttest_ind_from_stats t = 1.792983 (16 df), p / 2 = 0.045950; Welch t = 1.903467, df =
    ' 14.698045, p / 2 = 0.038374. A zero sd gives f = 0 and p = 0.
    <Fact>
    Public Sub TestsFromSummaryStatistics()
        Dim n1, n2, n As Integer, f, p, h, d As Double
        StatLib.fcp(8, 10, 2.0, 3.5, n1, n2, f, p)
        Assert.Equal(9, n1)
        Assert.Equal(3.0625, f, 0.0000001)
        Assert.Equal(0.07706, p, 0.000001)
        StatLib.tcp(8, 10, 5.0, 7.5, 2.0, 3.5, n, h, p)
        Assert.Equal(16, n)
        Assert.Equal(1.792983, h, 0.000001)
        Assert.Equal(0.04595, p, 0.000001)
        StatLib.awcp(8, 10, 5.0, 7.5, 2.0, 3.5, d, h, p)
        Assert.Equal(14.698045, d, 0.000001)
        Assert.Equal(1.903467, h, 0.000001)
        Assert.Equal(0.038374, p, 0.000001)
        StatLib.fcp(8, 10, 0.0, 3.5, n1, n2, f, p)
        Assert.Equal(0.0, p)
    End Sub

End Class
