Imports Xunit

Public Class MaxtTests

    ' The program's sample: three ordered groups of four values, rows are groups (1-based).
    Private Shared ReadOnly Groups(,) As Double = {
        {0, 0, 0, 0, 0},
        {0, 10.1, 11.2, 9.8, 10.5},
        {0, 11.0, 12.1, 11.5, 12.0},
        {0, 13.2, 12.8, 13.9, 14.1}}
    Private Shared ReadOnly Fours() As Integer = {0, 4, 4, 4}

    Public Sub New()
        IntegLib.laupw()
    End Sub

    ' Reference from the bivariate t (rho = 0.5, 9 df) integrated in scipy.
    <Fact>
    Public Sub MaxtTestFindsLargestSplit()
        Dim tmax, p As Double, imax As Integer, g As String = ""
        StatLib.maxttest(Groups, Fours, 3, 4, tmax, imax, p, g)
        Assert.Equal(7.035624, tmax, 0.000001)
        Assert.Equal(2, imax)
        Assert.Equal(0.0000572, p, 0.0000005)
        Assert.Equal("***", g)
    End Sub

    ' slb(i) = difference - se * 2.179834 (scipy's 5% point); slb(3) = (2 slb1 + 2 slb2) / 3.
    <Fact>
    Public Sub SimultaneousLowerBounds()
        Dim tmax, p As Double, imax As Integer, g As String = ""
        Dim slb(3) As Double
        StatLib.maxttestSLB(Groups, Fours, 3, 4, tmax, imax, slb, p, g)
        Assert.Equal(1.408175, slb(1), 0.00005)
        Assert.Equal(1.708175, slb(2), 0.00005)
        Assert.Equal(2.077567, slb(3), 0.00005)
        Assert.Equal(7.035624, tmax, 0.000001)
    End Sub

    ' With two groups maxtq is Student's one-sided tail on sum(mx) - 2 df.
    <Fact>
    Public Sub MaxtDistributionSigmaEstimated()
        Dim q, t As Double
        StatLib.maxtq(1.0, 2, {0, 5, 7}, 0.00001, q)
        Assert.Equal(0.1704466, q, 0.000005)
        StatLib.maxtpnt(0.05, 3, Fours, 0.00001, t)
        Assert.Equal(2.179834, t, 0.0001)
    End Sub

    ' maxtq2 is the bivariate normal tail (rho = 0.5); with two groups maxtpnt2 is z(0.95).
    <Fact>
    Public Sub MaxtDistributionSigmaKnown()
        Dim q, u As Double
        StatLib.maxtq2(2.0, 3, Fours, q)
        Assert.Equal(0.04144732, q, 0.000005)
        StatLib.maxtpnt2(0.05, 2, {0, 5, 7}, 0.00001, u)
        Assert.Equal(1.644854, u, 0.0001)
    End Sub

End Class
