Imports Xunit

' Distributions. References from scipy.stats / scipy.special unless noted.
Public Class DistributionTests

    ' Power of the one-sided 5% t test, scipy nct.sf(t.isf(0.05, n), n, 2) for n = 1, 2, 10;
    ' ntl / ntlx solve nct.sf(t.isf(alpha / 2, n), n, lambda) = q with brentq; for n = 200 and
    ' q = 0.2, 1.1237337.
    <Fact>
    Public Sub NoncentralT()
        Dim q, lambda As Double
        StatLib.ntq(0.05, 1, 2.0, 0.000000000001, q)
        Assert.Equal(0.24668989, q, 0.0000005)
        StatLib.ntq(0.05, 2, 2.0, 0.000000000001, q)
        Assert.Equal(0.38388882, q, 0.0000005)
        StatLib.ntq(0.05, 10, 2.0, 0.000000000001, q)
        Assert.Equal(0.58610926, q, 0.0000005)
        StatLib.ntqx(0.05, 10, 2.0, q)
        Assert.Equal(0.58610926, q, 0.0002)
        Assert.Equal(0, StatLib.ntl(0.05, 0.5, 2, 0.0000000001, lambda))
        Assert.Equal(3.6285354, lambda, 0.000001)
        Assert.Equal(0, StatLib.ntl(0.05, 0.2, 200, 0.000001, lambda))
        Assert.Equal(1.1237337, lambda, 0.000001)
        StatLib.ntlx(0.05, 0.8, 10, 0.000000000001, lambda)
        Assert.Equal(3.109971, lambda, 0.001)
    End Sub

    ' hypergeom.cdf / sf; lpfact(10, 3) = log(10 * 9 * 8). hgpx / hgqx are approximations
    ' of hypergeom.cdf(5, 50, 20, 15) = 0.379819 and hypergeom.sf(8, 50, 20, 15) = 0.058293;
    ' at x = min(n, mm) the upper tail is P(X = 15) = 6.9e-9. The score intervals are the
    ' formulas evaluated by hand with z = 1.959964 and z^2 (nn - n) / (nn - 1).
    <Fact>
    Public Sub Hypergeometric()
        Dim p, q, pl, pu As Double
        StatLib.hgp(10, 4, 3, 1, p)
        Assert.Equal(2.0 / 3.0, p, 0.000000001)
        StatLib.hgp(10, 7, 6, 4, p)
        Assert.Equal(2.0 / 3.0, p, 0.000000001)
        StatLib.hgp(10, 7, 6, 2, p)
        Assert.Equal(0.0, p, 0.000000001)
        StatLib.hgq(10, 3, 6, 1, q)
        Assert.Equal(29.0 / 30.0, q, 0.000000001)
        Assert.Equal(Math.Log(720.0), StatLib.lpfact(10, 3), 0.000000001)
        StatLib.hgpx(50, 20, 15, 5, p)
        Assert.Equal(0.379819, p, 0.002)
        StatLib.hgqx(50, 20, 15, 9, q)
        Assert.Equal(0.058293, q, 0.002)
        StatLib.hgqx(50, 20, 15, 15, q)
        Assert.Equal(0.0, q, 0.000001)
        StatLib.hgcix(0.025, 100, 20, 5, p, pl, pu)
        Assert.Equal(0.1213544, pl, 0.000001)
        Assert.Equal(0.4458241, pu, 0.000001)
        StatLib.hgcix2(0.025, 100, 20, 5, p, pl, pu)
        Assert.Equal(0.1387933, pl, 0.000001)
        Assert.Equal(0.4716673, pu, 0.000001)
    End Sub

    ' Brute force over m = 0..nn: pu = least m / nn with hypergeom.cdf(x, nn, m, n) <= 0.025,
    ' pl = greatest m / nn with hypergeom.sf(x - 1, nn, m, n) <= 0.025.
    <Theory>
    <InlineData(150, 12, 10, 0.52666667, 0.98)>
    <InlineData(30, 5, 4, 0.3, 1.0)>
    Public Sub HypergeometricInterval(nn As Integer, n As Integer, x As Integer, lower As Double, upper As Double)
        Dim p, pl, pu As Double
        StatLib.hgci(0.025, nn, n, x, p, pl, pu)
        Assert.Equal(x / n, p, 0.000000001)
        Assert.Equal(lower, pl, 0.0000001)
        Assert.Equal(upper, pu, 0.0000001)
    End Sub

    ' Checks: nn <= n or nn <= mm give return 1 and 0; n < 1 or nn < 1 give zero limits; an
    ' empty partial factorial is 0.
    <Fact>
    Public Sub HypergeometricChecks()
        Dim p As Double = -1, q As Double = -1, pl As Double = -1, pu As Double = -1
        Assert.Equal(1, StatLib.hgp(10, 3, 10, 1, p))
        Assert.Equal(0.0, p)
        Assert.Equal(1, StatLib.hgqx(10, 10, 3, 1, q))
        Assert.Equal(0.0, q)
        Assert.Equal(1, StatLib.hgpx(5, 2, 5, 1, p))
        StatLib.hgcix(0.025, 100, 0, 0, p, pl, pu)
        Assert.Equal(0.0, pu)
        pu = -1
        StatLib.hgcix2(0.025, 0, 5, 1, p, pl, pu)
        Assert.Equal(0.0, pu)
        Assert.Equal(0.0, StatLib.lpfact(0, 3))
    End Sub

    ' binom.sf(2, 10, 0.3); exact limits beta.ppf(0.025, 3, 8) and beta.isf(0.025, 4, 7);
    ' bicix: Paulson's cube-root F point ((c1 c2 + z sqrt(c1^2 a2 + c2^2 a1 - a1 a2 z^2)) /
    ' (c2^2 - a2 z^2))^3, a = 2 / (9 df), c = 1 - a, evaluated by hand.
    <Fact>
    Public Sub Binomial()
        Dim q, p, pl, pu As Double
        StatLib.biq(3, 10, 0.3, q)
        Assert.Equal(0.6172172, q, 0.0000001)
        StatLib.bici(0.025, 10, 3, p, pl, pu)
        Assert.Equal(0.0667395, pl, 0.0000001)
        Assert.Equal(0.6524529, pu, 0.0000001)
        StatLib.bicix(0.025, 10, 3, p, pl, pu)
        Assert.Equal(0.0653494, pl, 0.0000001)
        Assert.Equal(0.6528046, pu, 0.0000001)
        ' x = 0 and x = n: the limit on that side is 0 or 1; beta.ppf(0.95, 1, 10) = 0.2588656.
        StatLib.bici(0.05, 10, 0, p, pl, pu)
        Assert.Equal(0.0, pl)
        Assert.Equal(0.2588656, pu, 0.0000001)
        StatLib.bicix(0.05, 10, 10, p, pl, pu)
        Assert.Equal(1.0, pu)
    End Sub

    ' Checks: n < 1 leaves both intervals at zero.
    <Fact>
    Public Sub BinomialChecks()
        Dim p As Double = -1, pl As Double = -1, pu As Double = -1
        StatLib.bici(0.025, 0, 0, p, pl, pu)
        Assert.Equal(0.0, pu)
        pu = -1
        StatLib.bicix(0.025, 0, 0, p, pl, pu)
        Assert.Equal(0.0, pu)
    End Sub

    ' multivariate_normal(cov [[1, .3], [.3, 1]]).cdf of the negated limits; special.owens_t.
    <Fact>
    Public Sub BivariateNormal()
        Dim q, p As Double
        StatLib.lq(-1.2, -0.4, 0.3, q)
        Assert.Equal(0.6029235, q, 0.0000001)
        StatLib.lq(1.2, -0.4, 0.3, q)
        Assert.Equal(0.0951456, q, 0.0000001)
        StatLib.lp(-1.2, -0.4, 0.3, p)
        Assert.Equal(0.0625714, p, 0.0000001)
        Assert.Equal(0.1415806, StatLib.tfunc(0.5, 2.0), 0.0000001)
        Assert.Equal(-0.1415806, StatLib.tfunc2(0.5, -2.0), 0.0000001)
    End Sub

    ' t.sf(2, 10), t.sf(2, 4) (real df), t.isf(0.05, 10) and t.isf(0.95, 10).
    <Fact>
    Public Sub StudentT()
        Dim q, t As Double
        StatLib.tq(10, 2.0, q)
        Assert.Equal(0.036694017, q, 0.000000001)
        StatLib.tq(10, -2.0, q)
        Assert.Equal(0.963305983, q, 0.000000001)
        StatLib.tq2(4.0, 2.0, q)
        Assert.Equal(0.058058262, q, 0.000000001)
        StatLib.tpnt(10, 0.05, 0.000000000001, t)
        Assert.Equal(1.812461123, t, 0.000000001)
        StatLib.tpnt(10, 0.95, 0.000000000001, t)
        Assert.Equal(-1.812461123, t, 0.000000001)
        StatLib.tpntx(10, 0.05, t)
        Assert.Equal(1.812461, t, 0.001)
    End Sub

    ' chi2.sf, chi2.pdf and chi2.isf; x2q2 / x2pnt2 take real df. Checks: x2qx with n = 0
    ' gives 0, x2q at x2 = 0 gives 1.
    <Fact>
    Public Sub ChiSquareDistribution()
        Dim q, dens, x2 As Double
        StatLib.x2q(10, 18.3, q, dens)
        Assert.Equal(0.0501090614, q, 0.000000001)
        Assert.Equal(0.0155113154, dens, 0.000000001)
        StatLib.x2q(1, 3.841, q, dens)
        Assert.Equal(0.0500136838, q, 0.000000001)
        StatLib.x2qx(10, 18.3, q)
        Assert.Equal(0.050109, q, 0.0005)
        StatLib.x2q2(40.0, 55.8, q)
        Assert.Equal(0.0496169617, q, 0.000000001)
        StatLib.x2pnt(10, 0.05, 0.000000000001, x2)
        Assert.Equal(18.30703805, x2, 0.0000001)
        StatLib.x2pnt(1, 0.05, 0.000000000001, x2)
        Assert.Equal(3.84145882, x2, 0.0000001)
        StatLib.x2pntx(10, 0.05, x2)
        Assert.Equal(18.307038, x2, 0.05)
        StatLib.x2pnt2(40.0, 0.05, 0.0000000001, x2)
        Assert.Equal(55.75847928, x2, 0.000001)
        StatLib.x2qx(0, 5.0, q)
        Assert.Equal(0.0, q)
        StatLib.x2q(3, 0.0, q, dens)
        Assert.Equal(1.0, q)
    End Sub

    ' f.sf(3, 4, 10) and f.isf(0.05, 4, 10).
    <Fact>
    Public Sub FDistribution()
        Dim q, f As Double
        StatLib.fq(4, 10, 3.0, q)
        Assert.Equal(0.0723232223, q, 0.000000001)
        StatLib.fpnt(4, 10, 0.05, 0.000000000001, f)
        Assert.Equal(3.478049691, f, 0.0000001)
    End Sub

    ' special.betainc; bp(na, nb) is beta(na / 2, nb / 2): beta.cdf / pdf / ppf at (1.5, 2).
    ' Check: bpnt with na < 1 gives 0.
    <Fact>
    Public Sub BetaDistribution()
        Dim p, d, x As Double
        StatLib.ibeta(3.0, 4.0, 0.5, p, d)
        Assert.Equal(0.65625, p, 0.000000001)
        StatLib.ibeta(2.5, 1.5, 0.3, p, d)
        Assert.Equal(0.0889437232, p, 0.000000001)
        StatLib.bp(3, 4, 0.3, p, d)
        Assert.Equal(0.3368493729, p, 0.000000001)
        Assert.Equal(1.4377717135, d, 0.000000001)
        StatLib.bpnt(3, 4, 0.4, 0.000000000001, x)
        Assert.Equal(0.3437960744, x, 0.000000001)
        StatLib.bpnt(0, 4, 0.4, 0.000000000001, x)
        Assert.Equal(0.0, x)
    End Sub

    ' special.gamma, gammaln, gammaincc and stats.gamma.pdf. Check: igamm returns 1 when
    ' 500 terms are not enough (x = 400).
    <Fact>
    Public Sub GammaFunctions()
        Dim q, d As Double
        Assert.Equal(3.32335097, StatLib.gamma(3.5), 0.00000001)
        Assert.Equal(2.04855564, StatLib.lgamm(4.2), 0.00000001)
        Assert.Equal(18.73434751, StatLib.lgamm(12.5), 0.00000001)
        Assert.Equal(0, StatLib.igamm(2.5, 3.0, q, d))
        Assert.Equal(0.3062189184, q, 0.000000001)
        Assert.Equal(0.1946086933, d, 0.000000001)
        Assert.Equal(1, StatLib.igamm(1.0, 400.0, q, d))
    End Sub

    ' norm.sf and norm.isf.
    <Fact>
    Public Sub NormalDistribution()
        Dim q, u As Double
        StatLib.nq(1.5, q)
        Assert.Equal(0.0668072013, q, 0.000000001)
        StatLib.nq(-0.7, q)
        Assert.Equal(0.7580363478, q, 0.000000001)
        StatLib.nq(3.5, q)
        Assert.Equal(0.000232629079, q, 0.000000000001)
        StatLib.nqx(1.5, q)
        Assert.Equal(0.0668072, q, 0.000001)
        StatLib.npnt(0.025, 0.000000000001, u)
        Assert.Equal(1.959963985, u, 0.000000001)
        StatLib.npnt(0.9, 0.000000000001, u)
        Assert.Equal(-1.281551566, u, 0.000000001)
        StatLib.npntx(0.025, u)
        Assert.Equal(1.959964, u, 0.000001)
    End Sub

End Class
