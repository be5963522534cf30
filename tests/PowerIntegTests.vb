Imports Xunit

Public Class PowerIntegTests

    Public Sub New()
        IntegLib.laupw()
    End Sub

    ' S3: groups {1,3}, {4,6}, {9,11}, ss = 1. k = 3: split 2 has t = 6.5 / sqrt(3/4) = 7.506 >=
    ' ta(3) = 5; k = 2: split 1 has t = |2 - 5| / sqrt(1/2 + 1/2) = 3 < ta(2) = 4, so the walk
    ' stops there (hand sums).
    <Fact>
    Public Sub S3_StepDownReturnsItsOutputs()
        Dim dt(,) As Double = {{0, 0, 0}, {0, 1, 3}, {0, 4, 6}, {0, 9, 11}}
        Dim tmax As Double = -1, imax As Integer = -1, mstep As Integer = -1
        StatLib.maxtctp2s(dt, {0, 2, 2, 2}, 3, 6, 1.0, {0, 0, 4.0, 5.0}, tmax, imax, mstep)
        Assert.Equal(3.0, tmax, 0.000000001)
        Assert.Equal(1, imax)
        Assert.Equal(3, mstep)
    End Sub

    ' S3 checks: fewer than 2 groups or n < 1 leave every output at 0.
    <Theory>
    <InlineData(1, 6)>
    <InlineData(3, 0)>
    Public Sub S3_StepDownChecks(m As Integer, n As Integer)
        Dim dt(,) As Double = {{0, 0, 0}, {0, 1, 3}, {0, 4, 6}, {0, 9, 11}}
        Dim tmax As Double = -1, imax As Integer = -1, mstep As Integer = -1
        StatLib.maxtctp2s(dt, {0, 2, 2, 2}, m, n, 1.0, {0, 0, 4.0, 5.0}, tmax, imax, mstep)
        Assert.Equal(0.0, tmax)
        Assert.Equal(0, imax)
        Assert.Equal(0, mstep)
    End Sub

    ' S6: groups 2, 6, 4 with means 10, 12, 15, sigma 2, alpha 0.05. Sigma known: bivariate normal
    ' of the two split z's (rho = sqrt(r1 / r2)), critical value 1.937097, power 0.886434 (scipy;
    ' Monte Carlo 0.88653). Sigma estimated on 9 df: the same integrated over s / sigma, critical
    ' value 2.211723, power 0.799679 (scipy; Monte Carlo 0.79966).
    <Fact>
    Public Sub S6_PowerOfMaxtWithUnequalGroups()
        Dim pwr As Double
        StatLib.maxtpwr2(0.05, 3, {0, 2, 6, 4}, {0, 10.0, 12.0, 15.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.886434, pwr, 0.0001)
        StatLib.maxtpwr(0.05, 3, {0, 2, 6, 4}, {0, 10.0, 12.0, 15.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.799679, pwr, 0.0001)
    End Sub

    ' S6 checks: fewer than 2 groups give power 0.
    <Fact>
    Public Sub S6_PowerChecks()
        Dim pwr As Double = -1
        StatLib.maxtpwr2(0.05, 1, {0, 4}, {0, 10.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.0, pwr)
        pwr = -1
        StatLib.maxtpwr(0.05, 1, {0, 4}, {0, 10.0}, 2.0, 0.00001, pwr)
        Assert.Equal(0.0, pwr)
    End Sub

End Class
