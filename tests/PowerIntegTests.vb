Imports Xunit

Public Class PowerIntegTests

    Public Sub New()
        IntegLib.laupw()
        IntegLib.fiab()
        IntegLib.hiab()
    End Sub

    ' Groups {1,3}, {4,6}, {9,11}, ss = 1. k = 3: split 2 has t = 6.5 / sqrt(3/4) = 7.506 >=
    ' ta(3) = 5; k = 2: split 1 has t = |2 - 5| / sqrt(1/2 + 1/2) = 3 < ta(2) = 4, so the walk
    ' stops there (hand sums).
    <Fact>
    Public Sub StepDownReturnsItsOutputs()
        Dim dt(,) As Double = {{0, 0, 0}, {0, 1, 3}, {0, 4, 6}, {0, 9, 11}}
        Dim tmax As Double = -1, imax As Integer = -1, mstep As Integer = -1
        StatLib.maxtctp2s(dt, {0, 2, 2, 2}, 3, 6, 1.0, {0, 0, 4.0, 5.0}, tmax, imax, mstep)
        Assert.Equal(3.0, tmax, 0.000000001)
        Assert.Equal(1, imax)
        Assert.Equal(3, mstep)
    End Sub

    ' Checks: fewer than 2 groups or n < 1 leave every output at 0.
    <Theory>
    <InlineData(1, 6)>
    <InlineData(3, 0)>
    Public Sub StepDownChecks(m As Integer, n As Integer)
        Dim dt(,) As Double = {{0, 0, 0}, {0, 1, 3}, {0, 4, 6}, {0, 9, 11}}
        Dim tmax As Double = -1, imax As Integer = -1, mstep As Integer = -1
        StatLib.maxtctp2s(dt, {0, 2, 2, 2}, m, n, 1.0, {0, 0, 4.0, 5.0}, tmax, imax, mstep)
        Assert.Equal(0.0, tmax)
        Assert.Equal(0, imax)
        Assert.Equal(0, mstep)
    End Sub

    ' Groups 2, 6, 4 with means 10, 12, 15, sigma 2, alpha 0.05. Sigma known: bivariate normal
    ' of the two split z's (rho = sqrt(r1 / r2)), critical value 1.937097, power 0.886434 (scipy;
    ' Monte Carlo 0.88653). Sigma estimated on 9 df: the same integrated over s / sigma, critical
    ' value 2.211723, power 0.799679 (scipy; Monte Carlo 0.79966).
    <Fact>
    Public Sub PowerOfMaxtWithUnequalGroups()
        Dim pwr As Double
        StatLib.maxtpwr2(0.05, 3, {0, 2, 6, 4}, {0, 10.0, 12.0, 15.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.886434, pwr, 0.0001)
        StatLib.maxtpwr(0.05, 3, {0, 2, 6, 4}, {0, 10.0, 12.0, 15.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.799679, pwr, 0.0001)
    End Sub

    ' Checks: fewer than 2 groups give power 0.
    <Fact>
    Public Sub PowerChecks()
        Dim pwr As Double = -1
        StatLib.maxtpwr2(0.05, 1, {0, 4}, {0, 10.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.0, pwr)
        pwr = -1
        StatLib.maxtpwr(0.05, 1, {0, 4}, {0, 10.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.0, pwr)
    End Sub

    ' Integral of x^2 over [1,3] = 26/3 and over [0,1] = 1/3, of x^(-1/2) over [0,1] = 2
    ' (column 2, singular end); l outside 1..2 is taken as 1 (iform = 1).
    <Theory>
    <InlineData(1, 1.0, 3.0, 2, 26.0 / 3.0, 1)>
    <InlineData(2, 0.0, 1.0, -0.5, 2.0, 2)>
    <InlineData(3, 0.0, 1.0, 2, 1.0 / 3.0, 1)>
    Public Sub FiniteInterval(l As Integer, a As Double, b As Double, p As Double, expected As Double, form As Integer)
        Dim v As Double
        IntegLib.defint(Function(x) x ^ p, a, b, 0.0000000001, l, v)
        Assert.Equal(expected, v, 0.000001)
        Assert.Equal(form, IntegLib.iform)
    End Sub

    ' Integral of e^-x over [0, inf) = 1.
    <Fact>
    Public Sub HalfInfiniteInterval()
        Dim v As Double
        IntegLib.dehint(Function(x) Math.Exp(-x), 0.0, 0.0000000001, v)
        Assert.Equal(1.0, v, 0.000001)
    End Sub

    ' Double integral of e^(-x1-x2) = 1; triple integral of x1 x2 e^(-x1-2x2-3x3) = 1 x 1/4 x
    ' 1/3 = 1/12 (hand sums).
    <Fact>
    Public Sub DoubleAndTripleIntegrals()
        Dim v As Double
        IntegLib.deh2int(Function(x) Math.Exp(-IntegLib.h2x1 - x), 0.0, 0.0, 0.00000001, v)
        Assert.Equal(1.0, v, 0.000001)
        IntegLib.deh3int(Function(x) IntegLib.h3x1 * IntegLib.h3x2 * Math.Exp(-IntegLib.h3x1 - 2 * IntegLib.h3x2 - 3 * x), 0.0, 0.0, 0.0, 0.00000001, v)
        Assert.Equal(1.0 / 12.0, v, 0.000001)
    End Sub

    ' Integral of sin over [0, pi] = 2.
    <Fact>
    Public Sub TransformedRuleOn257Points()
        Dim v As Double
        IntegLib.lauint(Function(x) Math.Sin(x), 0.0, Math.PI, 0.0000000001, v)
        Assert.Equal(2.0, v, 0.000001)
    End Sub

End Class
