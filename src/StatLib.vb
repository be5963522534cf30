' Computes small-sample statistics: exact and approximate tail probabilities and percentage points
' for the normal, t, chi-square, F, beta, binomial and hypergeometric distributions, rank tests,
' contingency-table tests, and a maximum t-test that compares pooled means on either side of each
' cut in an ordered list of groups. Arrays are indexed from 1 in the loops. Tests rank data with
' rank, summarise it with MeanSD, call the distribution routines, and turn probabilities into a
' mark with judgeq. The maximum t routines share the module variables mtn, mtt, mtv, mte, mtr and
' mtl. maxtq, maxtq2, maxtpwr and maxtpwr2 fill them and maxtFk, maxtGk and maxtXd read them, so
' the fill must come right before the read, and any percentage-point search run in between
' overwrites them.
#Region "Imports"

Imports System.Math
#End Region

Module StatLib

#Region "Common Variables"
    'Common Variables
    '(used in MAXTPWR)
    Dim mtn As Integer
    ''' <summary>
    ''' mtt holds the point being tested (a trial t or a critical value), mtv the degrees of freedom
    ''' sum(mx) - n, and mte the log constant that maxtXd adds; mtn, declared above, is the group
    ''' count.
    ''' </summary>
    Dim mtt, mtv, mte As Double
    ''' <summary>
    ''' mtr(i) is the size of groups 1..i over the size of groups i+1..n, and mtl(i) the
    ''' standardized mean shift across cut i; both are used over 1..n-1 and read by maxtFk and
    ''' maxtGk.
    ''' </summary>
    Dim mtr(), mtl() As Double
#End Region

#Region "Multiple Comparison"

    ''' <summary>
    ''' Step-down ordering test. For k = m down to 2 it looks only at groups 1..k, finds the cut i
    ''' with the largest t between the pooled mean of groups 1..i and that of groups i+1..k, and
    ''' goes on while that maximum reaches ta(k). ss enters each standard error as Sqrt(ss / sn(i) +
    ''' ss / smi(i)). ta must be indexable to m, and dt(i, j) to mx(i).
    ''' </summary>
    Public Sub maxtctp2s(ByRef dt(,) As Double, ByRef mx() As Integer, _
                         ByRef m As Integer, ByRef n As Integer, _
                         ByRef ss As Double, ByRef ta() As Double, _
                         ByRef tmax As Double, ByRef imax As Integer, _
                         ByRef mstep As Integer)
        'Critical Value for Multiple Group Variance Ratio t-test
        'Order Test
        ' Input
        '   dt(,)     : Data
        '   mx()      : Data Number
        '   m         : Group Number
        '   n         : Data Number
        '   ss        : Error Sum of Square
        '   ta()      : Critical Value for Two Group Variance Ratio t-test
        ' Output
        '   tmax      : Maximum t Value
        '   imax      : imax vs imax+1 (Group)
        '   mstep     : Step Number
        Dim t As Double
        Dim i, j, k As Integer
        Dim sn(), smi() As Integer
        Dim xm(), sxmi(), sxmmi() As Double

        'Initialization
        imax = 0                'Group Number
        tmax = 0.0              't Value
        mstep = 0                'Order Number

        ' With fewer than two groups there is no cut to test, so imax, tmax and mstep stay at
        ' zero.
        If m < 2 Or n < 1 Then
            Exit Sub
        End If

        ' sxmi(i) is the sum of group i, not its mean; every pooled mean below divides a sum of
        ' these by a pooled count.
        ReDim sxmi(m)
        For i = 1 To m
            sxmi(i) = 0.0
            For j = 1 To mx(i)
                sxmi(i) = sxmi(i) + dt(i, j)
            Next j
        Next i
        ReDim sn(m)
        ReDim smi(m)
        ReDim xm(m)
        ReDim sxmmi(m)
        ' xm(i) is the pooled mean of groups 1..i, which does not depend on k, so it is built once
        ' for all cuts before the step-down loop. Sums 10 and 20 over 2 and 4 items give xm(2) =
        ' 30 / 6 = 5.
        For i = 1 To m - 1
            sn(i) = 0
            xm(i) = 0.0
            For j = 1 To i
                xm(i) = xm(i) + sxmi(j)
                sn(i) = sn(i) + mx(j)
            Next j
            xm(i) = xm(i) / sn(i)
        Next i

        ' mstep ends as the smallest k whose maximum met ta(k). It is preset to m, which is also
        ' its value if the k = m comparison falls short.
        mstep = m
        ' The right-hand pool depends on k, so sxmmi and smi are rebuilt for each k. With k = 3,
        ' cut 1 pools groups 2 and 3 and cut 2 uses group 3 alone.
        For k = m To 2 Step -1
            For i = 1 To k - 1
                smi(i) = 0
                sxmmi(i) = 0.0
                For j = i + 1 To k
                    sxmmi(i) = sxmmi(i) + sxmi(j)
                    smi(i) = smi(i) + mx(j)
                Next j
                sxmmi(i) = sxmmi(i) / smi(i)
            Next i

            ' imax and tmax are reset for each k, so on exit they describe the last k examined,
            ' including a k whose maximum fell below ta(k).
            imax = 0
            tmax = 0.0
            For i = 1 To k - 1
                t = Abs(xm(i) - sxmmi(i)) / Sqrt(ss / sn(i) + ss / smi(i))

                If t > tmax Then
                    imax = i
                    tmax = t
                End If
            Next i

            ' The first k whose largest t is below its critical value ends the search; smaller k
            ' are not examined.
            If tmax < ta(k) Then
                Exit Sub
            End If

            mstep = k
        Next k
    End Sub

    ''' <summary>
    ''' Finds the cut with the largest t between the pooled means on either side, as maxttest does.
    ''' It then fills slb(1..m-1) with lower bounds for the right-minus-left mean differences and
    ''' slb(m) with a weighted combination of them. slb is not resized here, so the caller must
    ''' supply it indexable to m. p and g come from maxtq and judgeq applied to tmax.
    ''' </summary>
    Public Sub maxttestSLB(ByVal dt(,) As Double, ByVal mx() As Integer, _
                           ByVal m As Integer, ByVal n As Integer, _
                           ByRef tmax As Double, ByRef imax As Integer, _
                           ByRef slb() As Double, _
                           ByRef p As Double, ByRef g As String)
        'Hochberg SLB Multiple Comparison by Variance Ratio t-test
        ' Input
        '   dt(,)     : data
        '   mx()      : data number
        '   m         : group number
        '   n         : data number
        ' Output
        '   slb()     : SLB
        '   p         : probability
        '   g         : judge

        Dim t, ss, sq, cval As Double
        Dim nm, i, j As Integer
        Dim sn(), sm() As Integer
        Dim xm(), sxm(), sxmi(), sxmj() As Double

        'Initialization
        p = 0.0
        g = ""
        tmax = 0.0              't Value

        'Error Check
        If m < 2 Or n < 1 Then
            Exit Sub
        End If

        ' sxmi holds group sums and sxmj group means; the means feed the within-group sum of
        ' squares below.
        ReDim sxmi(m)
        ReDim sxmj(m)
        For i = 1 To m
            sxmi(i) = 0.0
            sxmj(i) = 0.0
            For j = 1 To mx(i)
                sxmi(i) = sxmi(i) + dt(i, j)
            Next j
            sxmj(i) = sxmi(i) / mx(i)
        Next i
        ReDim sn(m)
        ReDim sm(m)
        ReDim xm(m)
        ReDim sxm(m)
        ' For each cut i, xm(i) and sn(i) are the mean and count of groups 1..i, and sxm(i) and
        ' sm(i) those of groups i+1..m. With counts 3, 3, 4, cut 1 pools 3 against 7 and cut 2
        ' pools 6 against 4.
        For i = 1 To m - 1
            sn(i) = 0
            sm(i) = 0
            xm(i) = 0.0
            sxm(i) = 0.0
            For j = 1 To i
                xm(i) = xm(i) + sxmi(j)
                sn(i) = sn(i) + mx(j)
            Next j
            xm(i) = xm(i) / sn(i)
            For j = i + 1 To m
                sxm(i) = sxm(i) + sxmi(j)
                sm(i) = sm(i) + mx(j)
            Next j
            sxm(i) = sxm(i) / sm(i)
        Next i

        'Error Sum of Square
        sq = 0.0
        ' sq becomes the pooled within-group variance: the squared deviations from each group's
        ' own mean, divided by nm - m, where nm is the total count.
        nm = 0
        For i = 1 To m
            For j = 1 To mx(i)
                sq = sq + (dt(i, j) - sxmj(i)) ^ 2.0
            Next j
            nm = nm + mx(i)
        Next i
        sq = sq / (nm - m)

        'Comparison of Anveg
        imax = 0                'Group Number
        tmax = 0.0              't Value
        ' The t for cut i uses the two pooled means and sq. Only a strictly larger t replaces the
        ' kept one, so a tie keeps the earlier cut.
        For i = 1 To m - 1
            t = Abs(xm(i) - sxm(i)) / Sqrt(sq / sn(i) + sq / sm(i))
            If t > tmax Then
                imax = i
                tmax = t
            End If
        Next i

        'Single Ascending SLB
        Call maxtpnt(0.05, m, mx, 1.0E-05, cval)
        ' cval is the 5% critical value for these group sizes; computing it rewrites the shared mt*
        ' variables, which maxtq overwrites again below.
        For i = 1 To m - 1
            ' Each bound is the observed difference minus cval times its standard error.
            slb(i) = (sxm(i) - xm(i)) - Sqrt((1.0 / sn(i) + 1.0 / sm(i)) * sq) * cval
        Next i

        'Step Up
        ss = 0.0
        ' Cut i is weighted by i (m - i); the weights sum to m (m - 1)(m + 1) / 6, and the divisor
        ' is m^2 (m + 1) / 12. With m = 3 the weights are 2 and 2 and the divisor is 3, so slb(3)
        ' = (2 slb(1) + 2 slb(2)) / 3.
        For i = 1 To m - 1
            ss = ss + CDbl(i * (m - i)) * slb(i)
        Next i
        slb(m) = ss / (m * m * (m + 1) / 12.0)

        ' p is the upper probability of tmax under the maximum t distribution for these group
        ' sizes, with sigma estimated from the data.
        Call maxtq(tmax, m, mx, 1.0E-05, p)
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Same cut search as maxttestSLB without the bounds. It returns the largest pooled-mean t over
    ''' all m - 1 cuts, its cut imax (groups 1..imax against the rest), and the upper probability of
    ''' that t from maxtq.
    ''' </summary>
    Public Sub maxttest(ByVal dt(,) As Double, ByVal mx() As Integer, _
                        ByVal m As Integer, ByVal n As Integer, _
                        ByRef tmax As Double, ByRef imax As Integer, _
                        ByRef p As Double, ByRef g As String)
        'Multiple Comparison by Variance Ratio t-test
        ' Input
        '   dt(,)     : Data
        '   mx()      : Data Number
        '   m         : Group Number
        '   n         : Data Number
        ' Output
        '   tmax      : Maximum t Value
        '   imax      : imax vs imax+1 (Group)
        '   p         : probability
        '   g         : judge

        Dim t, sq As Double
        Dim i, j, nm As Integer
        Dim sn(), sm() As Integer
        Dim xm(), sxm(), sxmi(), sxmj() As Double

        'Initialization
        p = 0.0
        g = ""
        tmax = 0.0              't Value

        'Error Check
        If m < 2 Or n < 1 Then
            Exit Sub
        End If

        ReDim sxmi(m)
        ReDim sxmj(m)

        For i = 1 To m
            sxmi(i) = 0.0
            sxmj(i) = 0.0

            For j = 1 To mx(i)
                sxmi(i) = sxmi(i) + dt(i, j)
            Next j

            ' Dividing by mx(i) needs every group to be non-empty; the sums stay in sxmi for the
            ' pooled means.
            sxmj(i) = sxmi(i) / mx(i)
        Next i

        ReDim sn(m)
        ReDim sm(m)
        ReDim xm(m)
        ReDim sxm(m)
        For i = 1 To m - 1
            sn(i) = 0
            sm(i) = 0
            xm(i) = 0.0
            sxm(i) = 0.0
            For j = 1 To i
                xm(i) = xm(i) + sxmi(j)
                sn(i) = sn(i) + mx(j)
            Next j
            xm(i) = xm(i) / sn(i)
            For j = i + 1 To m
                sxm(i) = sxm(i) + sxmi(j)
                sm(i) = sm(i) + mx(j)
            Next j
            sxm(i) = sxm(i) / sm(i)
        Next i

        'Error Sum of Square
        sq = 0.0
        nm = 0
        For i = 1 To m
            For j = 1 To mx(i)
                sq = sq + (dt(i, j) - sxmj(i)) ^ 2.0
            Next j
            nm = nm + mx(i)
        Next i
        ' There are nm - m degrees of freedom; three groups of four give 12 - 3 = 9.
        sq = sq / (nm - m)

        'Comparison of Anveg
        imax = 0                'Group Number
        tmax = 0.0              't Value
        ' imax = 0 and tmax = 0 remain only if every t is 0, as when all group means are equal.
        For i = 1 To m - 1
            t = Abs(xm(i) - sxm(i)) / Sqrt(sq / sn(i) + sq / sm(i))

            If t > tmax Then
                imax = i
                tmax = t
            End If
        Next i

        ' The eps of 1e-5 is passed on to maxtq, which hands it to the integration as its
        ' convergence limit.
        Call maxtq(tmax, m, mx, 1.0E-05, p)
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Power of the maximum t-test with sigma treated as known. The critical value comes from
    ''' maxtpnt2; the size ratios and mean shifts are then loaded into the shared variables. maxtGk
    ''' gives the probability that no cut exceeds the critical value under the shifted means, and
    ''' power is its complement. The shared variables must be set after maxtpnt2 returns, since each
    ''' of its trials rewrites mtn, mtt and mtr.
    ''' </summary>
    Public Sub maxtpwr2(ByVal alpha As Double, ByVal n As Integer, ByVal mx() As Integer, _
                        ByVal sm() As Double, ByVal sigma As Double, ByVal eps As Double, _
                        ByRef pwr As Double)
        ' Power Function of Maximum t-test
        '   (Under the Alternative: Sigma > 0)
        ' Input
        '   alpha : Significance Level
        '   n     : Group Number
        '   mx    : Data Number
        '   sm    : Population Mean
        '   sigma : Popilation Standard Deviation
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   pwr   : Power
        Dim i, j As Integer
        Dim sn1, sn2, cval, ss1, xn1, xn2 As Double
        Dim a(), b() As Double
        Dim f1 As Double

        'Initialization
        pwr = 0.0

        'Error Check
        If n < 2 Then
            Exit Sub
        End If

        'Critical Value
        Call maxtpnt2(alpha, n, mx, eps, cval)

        'Common Variables
        mtn = n
        mtt = cval

        ' mtr(i) is the size of groups 1..i over the size of groups i+1..n; for mx = 4, 4, 4 it is
        ' 4 / 8 = 0.5 and 8 / 4 = 2.
        ReDim mtr(n - 1)
        For i = 1 To n - 1
            sn1 = 0.0
            sn2 = 0.0
            For j = 1 To i
                sn1 = sn1 + mx(j)
            Next j
            For j = i + 1 To n
                sn2 = sn2 + mx(j)
            Next j
            mtr(i) = sn1 / sn2
        Next i

        'Number Caluculation Alpha
        ReDim a(n - 1)
        ReDim b(n)
        ' If sigma is not positive, a stays all zero, so every b and mtl is zero. maxtGk then
        ' gives the same value as maxtFk, and the power is the upper probability at cval.
        If sigma > 0.0 Then
            '   Normalization Difference
            For j = 1 To n - 1
                a(j) = (sm(j + 1) - sm(j)) / sigma
            Next j
        End If
        '   Since Alpha Value
        b(1) = 0.0
        ' b(j) is the shift of group j's mean from group 1 in sigma units: the sum of a(1) to a(j
        ' - 1). Means 0, 1, 2.5 with sigma 1 give b = 0, 1, 2.5.
        For j = 2 To n
            ss1 = 0.0
            For i = 1 To j - 1
                ss1 = ss1 + a(i)
            Next i
            b(j) = ss1
        Next j

        'Number Caluculation Beta
        ReDim mtl(n - 1)
        For i = 1 To n - 1
            sn1 = 0.0
            sn2 = 0.0
            xn1 = 0.0
            xn2 = 0.0
            For j = 1 To i
                sn1 = sn1 + mx(j)
                xn1 = xn1 + mx(j) * b(j)
            Next j
            For j = i + 1 To n
                sn2 = sn2 + mx(j)
                xn2 = xn2 + mx(j) * b(j)
            Next j
            ' mtl(i) is the count-weighted mean of b over the right groups minus that over the
            ' left, divided by the standard error factor, as maxttest compares them. With b = 0,
            ' 1, 2.5 and mx = 4, 4, 4: mtl(1) = 1.75 / sqrt(1/4 + 1/8) = 2.858.
            mtl(i) = (1.0 / Sqrt(1.0 / sn1 + 1.0 / sn2)) * (xn2 / sn2 - xn1 / sn1)
        Next i

        'Fk(Gk)
        f1 = maxtGk(1.0)

        'Power Value
        If f1 > 1.0 Then
            ' f1 can come out slightly above 1 through rounding in the quadrature; power is then
            ' reported as 0 rather than a negative value.
            pwr = 0.0
        Else
            pwr = 1.0 - f1
        End If
    End Sub

    ''' <summary>
    ''' Finds u with maxtq2(u) = q by secant steps starting from u = 2. Each round evaluates at u
    ''' and at u + 1e-8, takes the slope from the two, and moves from the second point by d2 /
    ''' slope. It stops when either value is within eps of q, when the step is within eps, or after
    ''' 100 rounds; on an early stop u may still include the 1e-8 offset.
    ''' </summary>
    Public Sub maxtpnt2(ByVal q As Double, ByVal n As Integer, _
                        ByVal mx() As Integer, ByVal eps As Double, _
                        ByRef u As Double)
        'Critical Value of Maximum t-test
        '   (if sigma > 0)
        ' Input
        '   q     : Probability Point
        '   n     : Group Number
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   u     : Critical Value

        Dim del, stp As Double
        Dim i As Integer
        Dim h2, d1, f, d2 As Double

        'Initialization
        u = 0.0

        If n < 2 Then
            Exit Sub
        End If

        'Step
        u = 2.0
        h2 = 0.00000001
        For i = 1 To 100
            'Func
            Call maxtq2(u, n, mx, f)
            d1 = f - q

            If Abs(d1) <= eps Then
                Exit Sub
            End If

            'Derivative
            u = u + h2
            Call maxtq2(u, n, mx, f)
            d2 = f - q

            If Abs(d2) <= eps Then
                Exit Sub
            End If

            del = (d2 - d1) / h2
            'Step
            stp = d2 / del

            If Abs(stp) <= eps Then
                Exit Sub
            End If

            u = u - stp
        Next i
    End Sub

    ''' <summary>
    ''' Upper probability of the maximum cut statistic when sigma is known. It loads mtn, mtt and
    ''' mtr and evaluates maxtFk at 1, so no integration over the variance is needed. q = 1 -
    ''' maxtFk(1), floored at 0.
    ''' </summary>
    Public Sub maxtq2(ByVal t As Double, ByVal n As Integer, ByVal mx() As Integer, _
                      ByRef q As Double)
        'Probability of Maximum t-test (Only Different)
        ' Input
        '   t     : Critrical Value
        '   n     : Group Number
        '   mx    : Data Number
        ' Output
        '   q     : Probabilty Point

        Dim i, j As Integer
        Dim sn1, sn2, f1 As Double

        'Initialization
        q = 0.0

        'Error Check
        If n < 2 Then
            Exit Sub
        End If

        'Common Variables
        mtn = n
        mtt = t
        ReDim mtr(n - 1)

        ' For mx = 3, 5, 2, mtr(1) = 3 / 7 and mtr(2) = 8 / 2 = 4. With positive counts mtr rises
        ' with i, which keeps mtr(j - 1) / mtr(j) below 1 in maxtFk.
        For i = 1 To n - 1
            sn1 = 0.0
            sn2 = 0.0
            For j = 1 To i
                sn1 = sn1 + mx(j)
            Next j
            For j = i + 1 To n
                sn2 = sn2 + mx(j)
            Next j
            mtr(i) = sn1 / sn2
        Next i

        'Probability Caluculation
        f1 = maxtFk(1.0)

        'Probabilty Point
        If f1 > 1.0 Then
            q = 0.0
        Else
            q = 1.0 - f1
        End If
    End Sub

    ''' <summary>
    ''' Power of the maximum t-test with sigma estimated on sum(mx) - n degrees of freedom; the
    ''' result comes from integrating maxtpwr_func over [lim1, lim2]. Requires sum(mx) &gt; n so that
    ''' Log(nv) and Sqrt(nv) are defined.
    ''' </summary>
    Public Sub maxtpwr(ByVal alpha As Double, ByVal n As Integer, ByVal mx() As Integer, _
                       ByVal sm() As Double, ByVal sigma As Double, ByVal eps As Double, _
                       ByRef pwr As Double)
        ' Power Function of Maximum t-test
        '   (Under the Alternative: Sigma > 0)
        ' Input
        '   alpha : Significance Level
        '   n     : Group Number
        '   mx    : Data Number
        '   sm    : Population Mean
        '   sigma : Popilation Standard Deviation
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   pwr   : Power

        Dim i, j As Integer
        Dim lim1, lim2 As Double
        Dim integrand As maxtFunc
        Dim sn1, sn2, xn1, xn2, cval, nv, avv As Double
        Dim a(), b() As Double
        Dim f1 As Double

        'Initialization
        pwr = 0.0

        'Error Check
        If n < 2 Then
            Exit Sub
        End If

        'Critical Value
        Call maxtpnt(alpha, n, mx, eps, cval)

        'Common Variables
        mtn = n
        ' These assignments must follow maxtpnt, whose trials through maxtq leave the shared
        ' variables at the last trial t.
        mtt = cval

        'Coefficient Caluculation V
        nv = 0.0
        For j = 1 To n
            nv = nv + mx(j)
        Next j
        ' nv = sum(mx) - n, the degrees of freedom of the pooled variance; three groups of five
        ' give 12.
        nv = nv - n
        mtv = nv

        'Coefficient Caluculation D, E
        avv = 0.5 * nv
        ' mte is the log of 2 (v / 2)^(v / 2) / Gamma(v / 2), written as (v / 2) ln v - ln Gamma(v
        ' / 2) - (v / 2 - 1) ln 2. That is the constant maxtXd needs to be a density in x.
        mte = avv * Log(nv) - lgamm(avv) - (avv - 1.0) * Log(2.0)

        'Number data Caluculation
        ReDim mtr(n - 1)
        For i = 1 To n - 1
            sn1 = 0.0
            sn2 = 0.0
            For j = 1 To i
                sn1 = sn1 + mx(j)
            Next j
            For j = i + 1 To n
                sn2 = sn2 + mx(j)
            Next j
            mtr(i) = sn1 / sn2
        Next i

        'Number Caluculation Alpha
        ReDim a(n - 1)
        ReDim b(n)
        ' mtl is sized to n, but only 1..n-1 are filled; maxtGk reads no index above mtn - 1.
        ReDim mtl(n)
        If sigma > 0.0 Then
            '   Normalization Difference
            For j = 1 To n - 1
                a(j) = (sm(j + 1) - sm(j)) / sigma
            Next j
        End If
        '   Since Alpha Value
        ' b(j) is a(1) + ... + a(j-1), as in maxtpwr2; mtl is filled from it below.
        b(1) = 0.0
        For j = 2 To n
            b(j) = 0.0
            For i = 1 To j - 1
                b(j) = b(j) + a(i)
            Next i
        Next j

        'Number Caluculation Beta
        For i = 1 To n - 1
            sn1 = 0.0
            xn1 = 0.0
            For j = 1 To i
                sn1 = sn1 + mx(j)
                xn1 = xn1 + mx(j) * b(j)
            Next j
            sn2 = 0.0
            xn2 = 0.0
            For j = i + 1 To n
                sn2 = sn2 + mx(j)
                xn2 = xn2 + mx(j) * b(j)
            Next j
            mtl(i) = (1.0 / Sqrt(1.0 / sn1 + 1.0 / sn2)) * (xn2 / sn2 - xn1 / sn1)
        Next i

        'Numerical Integration
        lim1 = 1.0 - 10.0 / Sqrt(nv)
        If lim1 <= 0.0 Then
            lim1 = 0.00000001
        End If
        lim2 = 1.0 + 10 / Sqrt(nv)
        integrand = New maxtFunc
        Call lauint(AddressOf integrand.maxtpwr_func, lim1, lim2, eps, f1)
        'Power Value
        If f1 > 1.0 Then
            pwr = 0.0
        Else
            pwr = 1.0 - f1
        End If
    End Sub

    ''' <summary>
    ''' Same secant search as maxtpnt2, but on maxtq, which integrates over the estimated sigma.
    ''' Each of the up to 200 maxtq calls rewrites the shared variables, so a caller that needs them
    ''' afterwards must set them again.
    ''' </summary>
    Public Sub maxtpnt(ByVal q As Double, ByVal n As Integer, _
                       ByVal mx() As Integer, ByVal eps As Double, _
                       ByRef t As Double)
        'Critical Value of Maximum t-test
        '   (if sigma > 0)
        ' Input
        '   q     : Probability Point
        '   n     : Group Number
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   t     : Critical Value

        Dim del, stp As Double
        Dim i As Integer
        Dim h2, d1, f, d2 As Double

        'Initialization
        t = 0.0

        If n < 2 Then
            Exit Sub
        End If

        'Step
        t = 2.0
        h2 = 0.00000001
        For i = 1 To 100
            'Func
            Call maxtq(t, n, mx, eps, f)
            d1 = f - q

            If Abs(d1) <= eps Then
                Exit Sub
            End If

            'Derivative
            t = t + h2
            Call maxtq(t, n, mx, eps, f)
            d2 = f - q

            If Abs(d2) <= eps Then
                Exit Sub
            End If

            del = (d2 - d1) / h2
            'Step
            stp = d2 / del

            If Abs(stp) <= eps Then
                Exit Sub
            End If

            t = t - stp
        Next i
    End Sub

    ''' <summary>
    ''' Upper probability of the maximum cut statistic with sigma estimated on sum(mx) - n degrees
    ''' of freedom. It loads mtn, mtt, mtv, mte and mtr, lauint integrates maxtq_func over [a2, b2],
    ''' and q = 1 - f1, floored at 0. All parameters are ByRef, but only q is assigned.
    ''' </summary>
    Public Sub maxtq(ByRef t As Double, ByRef n As Integer, ByRef mx() As Integer, _
                     ByRef eps As Double, ByRef q As Double)
        'Probability of Maximum t-test (Only Different)
        ' Input
        '   t     : Critrical Value
        '   n     : Group Number
        '   mx    : Data Number
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   q     : Probabilty Point

        Dim i, j As Integer
        Dim d As Double
        Dim a2, b2 As Double
        Dim nv, avv As Double
        Dim integrand As maxtFunc
        Dim sn1, sn2, f1 As Double

        'Initialization
        q = 0.0

        'Error Check
        If n < 2 Then
            Exit Sub
        End If

        'Common Variables
        mtn = n
        mtt = t

        'Coefficient Caluculation V
        nv = 0.0
        For j = 1 To n
            nv = nv + mx(j)
        Next j
        nv = nv - n
        mtv = nv

        'Coefficient Caluculation D, E
        avv = 0.5 * nv
        mte = avv * Log(nv) - lgamm(avv) - (avv - 1.0) * Log(2.0)

        'Number data Caluculation
        ReDim mtr(n - 1)

        For i = 1 To n - 1
            sn1 = 0.0
            sn2 = 0.0

            For j = 1 To i
                sn1 = sn1 + mx(j)
            Next j

            For j = i + 1 To n
                sn2 = sn2 + mx(j)
            Next j

            mtr(i) = sn1 / sn2
        Next i

        'Numerical Integration
        d = 10.0 / Sqrt(nv)
        a2 = 1 - d
        If a2 <= 0.0 Then
            a2 = 0.00000001
        End If
        b2 = 1 + d
        integrand = New maxtFunc
        Call lauint(AddressOf integrand.maxtq_func, a2, b2, eps, f1)

        'Probabilty Point
        If f1 > 1.0 Then
            q = 0.0
        Else
            q = 1.0 - f1
        End If
    End Sub

    ''' <summary>
    ''' Returns exp(mte + (mtv - 1) ln x - mtv x^2 / 2). With mte as set by maxtq or maxtpwr, this
    ''' is the density of the ratio of the sample standard deviation to the true one on mtv degrees
    ''' of freedom. mtv and mte must be set first, and x must be positive.
    ''' </summary>
    Public Function maxtXd(ByRef x As Double) As Double
        'The function procedure used in the numerical integration
        Dim f2 As Double
        Dim d1 As Double

        d1 = (mtv - 1.0) * Log(x)
        f2 = -mtv * x * x * 0.5

        maxtXd = Exp(mte + d1 + f2)
    End Function

    ''' <summary>
    ''' Probability that a chain of mtn - 1 correlated standard normals all stay at or below zz = x
    ''' * mtt. Going from cut j - 1 to cut j the correlation is sqrt(mtr(j - 1) / mtr(j)). Each pass
    ''' replaces fk by its integral against the conditional normal density given the next cut, and
    ''' the last step integrates against the plain normal density. Integration uses the nodes zlim +
    ''' laupt(i) * h1 with weights lauwt over [-20, zz].
    ''' </summary>
    Public Function maxtFk(ByVal x As Double) As Double
        'Calculate Probability of Maximum t statistic if sig is positive
        Dim zz, wx, zlim, arg, h1, d2, h2, s1, t1, arg2, f1 As Double
        Dim i, j, k, mi, nm As Integer
        Dim fk(), gk() As Double

        mi = nlau
        nm = mi - 1
        wx = 0.398942280401433
        zlim = -20.0
        zz = x * mtt
        h1 = zz - zlim
        ReDim fk(mi)
        ReDim gk(mi)
        For i = 1 To mi
            fk(i) = 1.0
        Next i

        ' With mtn = 2 this loop does not run and the result is the normal probability below zz.
        ' For mx = 4, 4, 4, mtr = 0.5, 2, so the single pass at j = 2 has arg = 0.25, correlation
        ' 0.5 and spread d2 = sqrt(0.75).
        For j = 2 To mtn - 1
            arg = mtr(j - 1) / mtr(j)
            d2 = Sqrt(1.0 - arg)

            For i = 1 To mi
                h2 = Sqrt(arg) * (zlim + laupt(i) * h1)
                s1 = 0.0

                For k = 1 To mi
                    t1 = zlim + laupt(k) * h1
                    arg2 = (t1 - h2) * (t1 - h2) / (1.0 - arg)
                    f1 = fk(k) * (wx / d2) * Exp(-0.5 * arg2) * lauwt(k)
                    s1 = s1 + f1
                Next k
                gk(i) = s1 * h1 / nm
            Next i

            ' The copy waits until every gk(i) is built, because each gk(i) sums over all fk(k) of
            ' the previous cut.
            For i = 1 To mi
                fk(i) = gk(i)
            Next i
        Next j

        s1 = 0.0
        For i = 1 To mi
            t1 = zlim + laupt(i) * h1
            arg2 = t1 * t1
            f1 = fk(i) * wx * Exp(-0.5 * arg2) * lauwt(i)
            s1 = s1 + f1
        Next i
        maxtFk = s1 * h1 / nm
    End Function

    ''' <summary>
    ''' Like maxtFk, but each cut statistic has mean mtl. The conditional centre becomes mtl(j - 1)
    ''' + sqrt(arg) (s - mtl(j)), and the last integral is centred at mtl(mtn - 1). With mtl all
    ''' zero it returns the same value as maxtFk.
    ''' </summary>
    Public Function maxtGk(ByRef x As Double) As Double
        'Calculate Probability of Maximum t statistic if sig is negative
        Dim zz, wx, zlim, arg, h1, d2, h2, s1, t1, arg2, f1 As Double
        Dim i, j, k, mi, nm As Integer
        Dim fk(), gk() As Double

        mi = nlau
        nm = mi - 1
        wx = 0.398942280401433
        zlim = -20.0
        zz = x * mtt
        h1 = zz - zlim
        ReDim fk(mi)
        ReDim gk(mi)

        For i = 1 To mi
            fk(i) = 1.0
        Next i

        For j = 2 To mtn - 1
            arg = mtr(j - 1) / mtr(j)
            d2 = Sqrt(1.0 - arg)

            For i = 1 To mi
                h2 = mtl(j - 1) + Sqrt(arg) * (zlim + laupt(i) * h1 - mtl(j))
                s1 = 0.0

                For k = 1 To mi
                    t1 = zlim + laupt(k) * h1
                    arg2 = (t1 - h2) * (t1 - h2) / (1.0 - arg)
                    f1 = fk(k) * (wx / d2) * Exp(-0.5 * arg2) * lauwt(k)
                    s1 = s1 + f1
                Next k
                gk(i) = s1 * h1 / nm
            Next i

            For i = 1 To mi
                fk(i) = gk(i)
            Next i
        Next j

        s1 = 0.0
        For i = 1 To mi
            t1 = zlim + laupt(i) * h1
            arg2 = (t1 - mtl(mtn - 1)) * (t1 - mtl(mtn - 1))
            f1 = fk(i) * wx * Exp(-0.5 * arg2) * lauwt(i)
            s1 = s1 + f1
        Next i
        maxtGk = s1 * h1 / nm
    End Function

#End Region

#Region "Rank Correlation Analysis"

    ''' <summary>
    ''' Rank analysis of covariance. x and y are replaced by their ranks, the y ranks are regressed
    ''' on the x ranks, and the residuals are sorted and grouped into jj classes. A group-by-class
    ''' count table is then tested by CMH2test with one stratum and score type 4, using the class
    ''' residuals rs as column scores.
    ''' </summary>
    Public Sub racov(ByVal x() As Double, ByVal y() As Double, ByVal g() As String, _
                     ByVal n As Integer, ByVal eps As Double, _
                     ByRef a As Double, ByRef b As Double, _
                     ByRef nx(,) As Integer, _
                     ByRef ii As Integer, ByRef jj As Integer, _
                     ByRef gs() As String, ByRef rs() As Double, _
                     ByRef x2 As Double, ByRef p As Double, ByRef d As String)
        'Analysis of Covalance
        ' Input
        '   x()   : Data
        '   y()   : Data
        '   g()   : Group
        '   n     : Data Numbers
        '   eps   : Epsilon (Convergence Condition)
        ' Output
        '   a     : Regression Coefficient
        '   b     : Intercept
        '   nx(,) : Number Data
        '   ii    : Class Number
        '   jj    : Class Number
        '   gs()  : Group Names
        '   rs()  : Residuals
        '   x2    : Chi-Square Statistics
        '   p     : probability
        '   d     : Judge

        Dim i, j, mz As Integer
        Dim rr As Double
        Dim nj() As Integer
        Dim nk() As Integer
        Dim ni(,,) As Integer
        Dim z() As Double
        Dim xm(), ym() As Double

        'Ranking
        ReDim xm(n)
        ReDim ym(n)
        Call rank(x, n, eps, xm)
        Call rank(y, n, eps, ym)

        'Residuals
        ReDim z(n)
        ' a and b fit ym on xm, so z(i) is the part of y's rank that x's rank does not explain; rr
        ' is not used here.
        Call reg(xm, ym, n, a, b, rr)
        For i = 1 To n
            z(i) = ym(i) - (xm(i) * a + b)
        Next i

        ReDim nj(n)
        ReDim nk(n)
        Call SortDblIX(z, nj, 1, n)
        ' As the loops below use them, positions nk(i - 1) + 1 to nk(i) of the index nj belong to
        ' class i, with nk(0) left at 0 by ReDim, and jj is the class count.
        Call UniMapDblIX(z, nj, n, nk, jj)

        ReDim rs(jj)
        For i = 1 To jj
            ' Each class's score is the residual at the last position of its run.
            rs(i) = z(nj(nk(i)))
        Next i

        'Stratification by Character
        ReDim gs(n)
        ' UniqStr collects the distinct labels of g into gs and leaves their count in ii; FindStr
        ' later maps a label back to its row.
        ii = 0
        For i = 1 To n
            Call UniqStr(gs, ii, g(i), mz)
        Next i

        'Number of Data
        ReDim nx(ii, jj)
        ' nx(group, class) counts the observations of each group whose residual falls in class i;
        ' ReDim starts every cell at 0.
        For i = 1 To jj
            For j = nk(i - 1) + 1 To nk(i)
                mz = FindStr(gs, ii, g(nj(j)))
                nx(mz, i) = nx(mz, i) + 1
            Next j
        Next i

        ' CMH2test takes a three-index table, so the counts are copied into a single stratum.
        ReDim ni(ii, jj, 1)
        For i = 1 To ii
            For j = 1 To jj
                ni(i, j, 1) = nx(i, j)
            Next j
        Next i

        'Chi-Square Test
        Call CMH2test(ni, ii, jj, 1, 4, rs, x2, p, d)
    End Sub

    ''' <summary>
    ''' Least-squares line y = a x + b through the means, with rr = ss3^2 / (ss1 ss2), the squared
    ''' correlation. x = 1, 2, 3 and y = 2, 4, 7 give ss1 = 2, ss3 = 5, a = 2.5 and b = 4.33 - 5 =
    ''' -0.67.
    ''' </summary>
    Public Sub reg(ByVal x() As Double, ByVal y() As Double, ByVal n As Integer, _
                   ByRef a As Double, ByRef b As Double, ByRef rr As Double)
        'Regression Analysis
        ' Input
        '   x()   : Data
        '   y()   : Data
        '   n     : Data Numbers
        ' Output
        '   a     : Regression Coefficient
        '   b     : Intercept
        '   rr    : Correlation Coefficient

        Dim i As Integer
        Dim ss1, ss2, ss3, s1, s2 As Double

        s1 = 0.0
        s2 = 0.0
        For i = 1 To n
            s1 = s1 + x(i)
            s2 = s2 + y(i)
        Next i
        s1 = s1 / n
        s2 = s2 / n

        ss1 = 0.0
        ss2 = 0.0
        ss3 = 0.0
        For i = 1 To n
            ss1 = ss1 + (x(i) - s1) ^ 2.0
            ss2 = ss2 + (y(i) - s2) ^ 2.0
            ss3 = ss3 + (x(i) - s1) * (y(i) - s2)
        Next i
        'Regression Coefficient(a), Intercept(b), Correlation Coefficient(rr)
        a = ss3 / ss1
        b = s2 - a * s1
        rr = ss3 * ss3 / (ss1 * ss2)
    End Sub

#End Region

#Region "Independence Test"

    ''' <summary>
    ''' Mean-score statistic over an ni x nj x nk table of rows, ordered columns and strata. Each
    ''' column gets a score in each stratum, and each row's score total is compared with its
    ''' expectation under independence within strata. The differences for rows 2..ni form a
    ''' quadratic form with the inverse of their covariance, and x2 is referred to chi-square on ni
    ''' - 1 degrees of freedom.
    ''' </summary>
    Public Sub CMH2test(ByVal nx(,,) As Integer, ByVal ni As Integer, ByVal nj As Integer, ByVal nk As Integer, _
                        ByVal isc As Integer, ByVal us() As Double, _
                        ByRef x2 As Double, ByRef p As Double, ByRef g As String)
        'Cochran-Mantel-Haenszel Test (Mean Score Statistic)
        ' Input
        '   nx(,,) : Data
        '   ni     : Row
        '   nj     : Column
        '   nk     : Stratum
        '   isc    : Score Type
        '   us()   : Scores (isc = 4)
        ' Output
        '   x2     : X2
        '   p      : probability
        '   g      : Judge
        Dim eps As Double
        Dim n, i, j, k, l, m, nn, isw As Integer
        Dim d, xa As Double
        Dim ai(), bi(), si() As Double
        Dim anx(,), avx(,) As Double
        Dim a(,) As Double
        Dim xnj() As Double
        Dim vrs(,) As Double
        Dim b(), v(), qi() As Double

        ReDim anx(ni, nk)
        ReDim avx(nj, nk)
        ReDim a(nj, nk)
        ReDim xnj(nk)
        ReDim ai(ni)
        ReDim bi(ni)
        ReDim si(ni)
        ReDim b(nk)
        ReDim v(nk)
        ReDim vrs(ni, ni)
        ReDim qi(ni)

        'Scores Established
        For l = 1 To nk
            ' Per stratum, anx(i, l) is the row total, avx(j, l) the column total and xnj(l) the
            ' stratum total.
            xnj(l) = 0
            For i = 1 To ni
                anx(i, l) = 0
                For j = 1 To nj
                    anx(i, l) = anx(i, l) + nx(i, j, l)
                Next j
                xnj(l) = xnj(l) + anx(i, l)
            Next i

            For j = 1 To nj
                avx(j, l) = 0
                For i = 1 To ni
                    avx(j, l) = avx(j, l) + nx(i, j, l)
                Next i
            Next j

            ' isc picks the scores: 0 gives 0, 1, 2, ...; 1 gives column midranks; 2 and 3 divide
            ' the midranks by n and n + 1; 4 takes us(j) in every stratum.
            Select Case isc
                Case 0

                    For j = 1 To nj
                        a(j, l) = j - 1
                    Next j
                Case 1, 2, 3
                    ' The midrank of column j is the count in earlier columns plus (1 + the count
                    ' in column j) / 2; column totals 3 and 2 give 2 and 3 + 1.5 = 4.5.
                    a(1, l) = (1.0 + avx(1, l)) / 2.0

                    For j = 2 To nj
                        a(j, l) = 0.0

                        For k = 1 To j - 1
                            a(j, l) = a(j, l) + avx(k, l)
                        Next k

                        a(j, l) = a(j, l) + (1.0 + avx(j, l)) / 2.0
                    Next j

                    If isc >= 2 Then
                        xa = xnj(l)

                        If isc = 3 Then
                            xa = xa + 1
                        End If

                        For j = 1 To nj
                            a(j, l) = a(j, l) / xa
                        Next j
                    End If
                Case 4

                    For j = 1 To nj
                        a(j, l) = us(j)
                    Next j
            End Select
        Next l

        'si() Established
        For i = 2 To ni
            ' Row 1 is left out because the differences si over all ni rows add to zero, so only
            ' ni - 1 of them vary freely and their covariance can be inverted.
            n = i - 1
            ai(n) = 0.0
            bi(n) = 0
            For j = 1 To nj
                For l = 1 To nk
                    ai(n) = ai(n) + a(j, l) * nx(i, j, l)
                    bi(n) = bi(n) + a(j, l) * anx(i, l) * avx(j, l) / xnj(l)
                Next l
            Next j
            ' si(n) is the observed score total of row i minus its expectation, the sum over
            ' strata of a(j, l) anx(i, l) avx(j, l) / xnj(l).
            si(n) = ai(n) - bi(n)
        Next i

        'v() Established
        For l = 1 To nk
            ' b(l) is the mean score in stratum l weighted by column share, and v(l) the variance
            ' of the scores about it.
            b(l) = 0.0
            For j = 1 To nj
                b(l) = b(l) + a(j, l) * (avx(j, l) / xnj(l))
            Next j
        Next l
        For l = 1 To nk
            v(l) = 0.0
            For j = 1 To nj
                v(l) = v(l) + (a(j, l) - b(l)) * (a(j, l) - b(l)) * (avx(j, l) / xnj(l))
            Next j
        Next l

        'vrs(,) Established
        eps = 0.00000001
        ' nn = ni - 1 is both the order of vrs and the degrees of freedom of x2.
        nn = ni - 1
        ' ldinv reads the upper triangle, so each entry is mirrored.
        For i = 2 To ni
            For j = 2 To i
                n = i - 1
                m = j - 1
                vrs(n, m) = 0.0
                ' The diagonal adds n_i (N - n_i) v / (N - 1) over the strata; the off-diagonal
                ' adds n_i n_j v / (N - 1) and is then negated.
                If n = m Then
                    For l = 1 To nk
                        vrs(n, m) = vrs(n, m) + _
                        anx(i, l) * (xnj(l) - anx(i, l)) * v(l) / (xnj(l) - 1.0)
                    Next l
                Else
                    For l = 1 To nk
                        vrs(n, m) = vrs(n, m) + _
                        anx(i, l) * anx(j, l) * v(l) / (xnj(l) - 1.0)
                    Next l
                    vrs(n, m) = -vrs(n, m)
                End If
                vrs(m, n) = vrs(n, m)
            Next j
        Next i
        Call ldinv(vrs, nn, eps, isw)
        ' A covariance that ldinv cannot invert returns x2 = 0, p = 0 and a blank judge.
        If isw <> 0 Then
            x2 = 0.0 : p = 0.0 : g = ""
            Exit Sub
        End If

        'Qi() Established
        For i = 1 To nn
            qi(i) = 0.0
            For j = 1 To nn
                qi(i) = qi(i) + si(j) * vrs(i, j)
            Next j
        Next i

        'X2 Caluculation
        x2 = 0.0
        For i = 1 To nn
            x2 = x2 + qi(i) * si(i)
        Next i

        'Chi-square Test
        Call x2q(nn, x2, p, d)

        'Judge
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Exact Kruskal-Wallis p. It counts every split of the mn ranks into groups of sizes mi whose
    ''' sum of (rank sum)^2 / size is at least the observed value, and divides by the number of
    ''' splits, mn! / prod mi!. MinPComb divides the groups into two lists; for each choice of which
    ''' ranks go to the first list, the within-list splits of both are tabulated once. Choices are
    ''' stepped through by moving one rank at a time, so each table entry changes by a single term.
    ''' </summary>
    Public Sub kwexact(ByVal d()() As Double, ByVal ni As Integer, ByVal mi() As Integer, _
                       ByVal eps As Double, _
                       ByRef p As Double)
        'Kruskal_Wallis Test
        '(Decrease Computation Time)
        ' Input
        '   d()() : Data
        '   ni    : Group Number
        '   mi()  : Data Number
        '   eps   : Epsilon
        ' Output
        '   p     : Significant Probability

        Dim i, j, k, l, m, mn, np, np1, n2m, mcm, mcf, lv As Integer
        Dim ic, jc, inew, iold As Integer
        Dim dsw, dm2s, h0, h2, s1, s2 As Double
        Dim sfact(), hsum1(), hsum2() As Double
        Dim nx(), swx(), sx1(), sx2() As Double
        Dim sx(,), wx(,) As Double
        Dim ime1(,), jme1(,) As Integer
        Dim jjme1()(,), jjme11()(,) As Integer
        Dim nk(), ncm(), ncf() As Integer
        Dim iime1(), iime11(), cfk1(), cfk2() As Integer
        Dim nx1(), nx2() As Integer
        Dim pos(), dirc(), lnk(), nxt(), fcs(), idx(), prv(), cur(), oth() As Integer
        Dim flg() As Boolean

        'Initialization
        p = 0.0

        'Error Check
        If ni < 2 Then
            Exit Sub
        End If

        'Number of Data
        mn = 0
        ' Any empty group ends the test with p = 0.
        For i = 1 To ni
            If mi(i) < 1 Then
                Exit Sub
            End If

            mn = mn + mi(i)
        Next i

        If mn < 1 Then
            Exit Sub
        End If

        'Wij (i=1~M, j=1~N)
        ReDim nx(mn)
        ReDim swx(mn)
        k = 0
        For i = 1 To ni
            For j = 1 To mi(i)
                k = k + 1
                nx(k) = d(i)(j)
            Next j
        Next i

        ' Tied values get averaged ranks, so swx can hold halves such as 2.5.
        Call rank(nx, k, eps, swx)

        'Kruskal_Wallis Test Statistic
        dsw = 0.0
        k = 0
        For i = 1 To ni
            dm2s = 0.0

            For j = 1 To mi(i)
                k = k + 1
                dm2s = dm2s + swx(k)
            Next j

            ' dsw is the sum of R_i^2 / n_i for the observed grouping; ranks {1, 2} and {3, 4}
            ' give 9 / 2 + 49 / 2 = 29.
            dsw = dsw + dm2s * dm2s / mi(i)
        Next i

        'Sorting
        Call SortDbl(swx, 1, k)

        'Factorial (Common Logarithm)
        ReDim sfact(mn)
        ' sfact(i) = log10(i!), so h0 = log10(mn! / prod mi!), the number of equally likely splits
        ' in base-10 logs. Two groups of 2 give log10(24 / 4) = log10 6.
        sfact(0) = 0.0

        For i = 1 To mn
            sfact(i) = Log(i, 10.0) + sfact(i - 1)
        Next i

        h0 = sfact(mn)

        For i = 1 To ni
            h0 = h0 - sfact(mi(i))
        Next i

        ReDim nk(ni)
        ReDim ncm(ni)
        ReDim ncf(ni)

        For i = 1 To ni
            nk(i) = Convert.ToInt32(CombD(mn, mi(i)))
        Next i

        ' MinPComb returns two group lists, ncm with mcm entries and ncf with mcf entries; the
        ' first set holds k ranks in all and the second m.
        Call MinPComb(nk, ni, ncm, mcm, ncf, mcf)

        ReDim iime1(mcm)
        ReDim iime11(mcf)
        k = 0

        For i = 1 To mcm
            iime1(i) = mi(ncm(i))
            k = k + iime1(i)
        Next i

        m = 0

        For i = 1 To mcf
            iime11(i) = mi(ncf(i))
            m = m + iime11(i)
        Next i

        'Combinations
        ReDim jjme1(mcm - 1)
        ReDim cfk1(mcm)
        ReDim jjme11(mcf - 1)
        ReDim cfk2(mcf)
        np = 1
        np1 = 1
        n2m = k
        ' For each group of a set except its last, GenComb fills jjme1(l) and its count cfk1(l)
        ' from the n2m members left by earlier groups. np and np1 are the products of those
        ' counts, and the last group takes the rest.
        For l = 1 To mcm - 1
            Call GenComb(n2m, iime1(l), jjme1(l), cfk1(l))
            np = np * cfk1(l)
            n2m = n2m - iime1(l)
        Next l
        n2m = m
        For l = 1 To mcf - 1
            Call GenComb(n2m, iime11(l), jjme11(l), cfk2(l))
            np1 = np1 * cfk2(l)
            n2m = n2m - iime11(l)
        Next l

        ReDim sx1(k)
        ReDim sx2(m)
        n2m = 0
        ' The first set starts with the first k values of the sorted ranks and the second set with
        ' the remaining m.
        For i = 1 To k
            n2m = n2m + 1
            sx1(i) = swx(n2m)
        Next i
        For i = 1 To m
            n2m = n2m + 1
            sx2(i) = swx(n2m)
        Next i
        ReDim ime1(np, k)
        ReDim jme1(np1, m)
        ReDim hsum1(np)
        ReDim hsum2(np1)
        ReDim sx(np, mcm)
        ReDim wx(np1, mcf)
        ' hsum1 and hsum2 receive, per combination, the sum over groups of (rank sum)^2 / size;
        ' sx and wx keep each group's rank sum so later exchanges can be applied incrementally.
        Call GenCombStruct(jjme1, cfk1, iime1, sx1, np, k, mcm, mn, ime1, hsum1, sx)
        Call GenCombStruct(jjme11, cfk2, iime11, sx2, np1, m, mcf, mn, jme1, hsum2, wx)

        ' Subtracting dsw once here lets the test below compare hsum1 + hsum2 with 0 (within
        ' eps) instead of with dsw.
        For i = 1 To np1
            hsum2(i) = hsum2(i) - dsw
        Next i

        'Exchange of Items between the Two Sets
        ReDim prv(k)
        ReDim cur(k)
        ReDim oth(m)
        ReDim pos(k)
        ReDim dirc(mn)
        ReDim lnk(k)
        ReDim nxt(k)
        ReDim fcs(k)
        ReDim idx(mn)
        ReDim flg(k)
        h2 = 0.0

        ' pos, dirc, lnk, nxt, fcs and flg drive the stepping through choices of k of the mn
        ' positions. cur(i) and prv(i) are the position held by slot i now and before the step,
        ' and idx maps a position back to its slot. All slots start at positions 1..k.
        For i = 1 To k
            pos(i) = i
            dirc(i) = 1
            lnk(i) = i
            nxt(i) = i
            fcs(i) = i
            idx(i) = i
            prv(i) = i
            cur(i) = i
        Next i

        ' oth lists the positions held by the second set, starting at k + 1..mn.
        For i = 1 To m
            oth(i) = k + i
        Next i

        dirc(k + 1) = -1
        ReDim nx1(np)
        ReDim nx2(np1)
        lv = k

        ' Each pass first counts the qualifying pairs of first-set and second-set splits for the
        ' current choice, then advances the choice, until lv reaches 0.
        Do
            ' The counting below takes position 1 of nx1 and nx2 as the largest sum and the last
            ' position as the smallest.
            Call QSortDblIX2(hsum1, nx1, 1, np)
            Call QSortDblIX2(hsum2, nx2, 1, np1)

            ' If even the two largest sums fall short, no pair counts; if the two smallest
            ' qualify, all np * np1 pairs do.
            If hsum1(nx1(1)) + hsum2(nx2(1)) >= (-eps) Then

                If hsum1(nx1(np)) + hsum2(nx2(np1)) >= (-eps) Then

                    h2 = h2 + np * np1
                Else

                    For i = 1 To np

                        ' For first-set split i, if pairing with the smallest second-set sum
                        ' qualifies, all np1 pairs do. Otherwise the second set is scanned from
                        ' its largest sum down until a pair fails.
                        If hsum1(nx1(i)) + hsum2(nx2(np1)) >= (-eps) Then

                            h2 = h2 + np1
                        Else

                            For j = 1 To np1

                                If hsum1(nx1(i)) + hsum2(nx2(j)) >= (-eps) Then

                                    h2 = h2 + 1
                                ElseIf j <> 1 Then

                                    Exit For
                                Else

                                    ' Failing already at the largest second-set sum means no
                                    ' later, smaller first-set sum can qualify either, so counting
                                    ' ends for this choice.
                                    GoTo 100

                                End If
                            Next j
                        End If
                    Next i
                End If
            End If
100:        If lv = 0 Then
                ' p = 10^(log10 h2 - h0) = h2 / (mn! / prod mi!); h2 = 0 gives a log of minus
                ' infinity and p = 0.
                p = 10.0 ^ (Log(h2, 10.0) - h0)
                Exit Sub
            End If

            ' lv is the slot being moved. The branches below choose its new position from its
            ' direction dirc and its link lnk, and record the move in cur and idx.
            If flg(lv) Then
                flg(lv) = False
                pos(lv - 1) = pos(lv) - 1
            End If

            If dirc(lv + 1) < 0 Then

                cur(idx(pos(lv))) = pos(lv) + dirc(lv)
                idx(pos(lv) + dirc(lv)) = idx(pos(lv))
            ElseIf dirc(lv) > 0 Then

                cur(idx(pos(lv))) = pos(lnk(lv)) + dirc(lv)
                idx(pos(lnk(lv)) + dirc(lv)) = idx(pos(lv))
            Else

                cur(idx(pos(lnk(lv)))) = pos(lv) + dirc(lv)
                idx(pos(lv) + dirc(lv)) = idx(pos(lnk(lv)))
            End If

            pos(lv) = pos(lv) + dirc(lv)

            If dirc(lv + 1) > 0 Then

                pos(lnk(lv)) = pos(lnk(lv)) + dirc(lv)
            End If
            fcs(lv) = lv

            ' When slot lv reaches the end of its range (mn - k + lv going up, one past slot lv -
            ' 1 going down), its direction reverses and control passes to another slot through fcs
            ' or nxt.
            If (dirc(lv) > 0 And pos(lv) = (mn - k + lv)) _
            Or (dirc(lv) < 0 And pos(lv) = (pos(lv - 1) + 1)) Then

                fcs(lv) = fcs(lv - 1)
                fcs(lv - 1) = lv - 1
                nxt(fcs(lv)) = lv

                If dirc(lv) < 0 Then

                    lnk(fcs(lv)) = lv
                    flg(lv) = True
                End If

                dirc(lv) = -dirc(lv)
                If dirc(lv) < 0 Or lv = k Then

                    lv = fcs(lv)
                Else

                    lv = nxt(lv)
                End If
            Else

                lv = nxt(lv)
            End If

            ' The incremental update below expects one slot to change per step. This loop finds
            ' it: ic is the slot and inew and iold its new and old position. It also copies cur
            ' into prv for the next pass.
            For i = 1 To k
                If cur(i) <> prv(i) Then

                    ic = i
                    inew = cur(i)
                    iold = prv(i)
                End If

                prv(i) = cur(i)
            Next i

            ' The position the first set took leaves the second set, which receives the vacated
            ' one, so oth stays the complement of cur.
            For i = 1 To m
                If oth(i) = inew Then

                    jc = i
                    oth(i) = iold
                    Exit For
                End If
            Next i

            ' Moving a rank from position iold to inew changes the first set's slot sum by s1 =
            ' swx(inew) - swx(iold), and the second set's by its negative.
            s1 = swx(inew) - swx(iold)
            s2 = -s1

            For i = 1 To np

                ' ime1(i, ic) is the group that slot ic belongs to in split i, so only that
                ' group's term of hsum1 changes.
                j = ime1(i, ic)
                ' Adding s1 to a group with rank sum S and size n changes S^2/n by s1*(s1 + 2S)/n;
                ' e.g. S = 5, n = 2, s1 = 1 gives (36 - 25)/2 = 5.5. hsum1 must be updated before
                ' sx, because the formula needs the old S.
                hsum1(i) = hsum1(i) + s1 * (s1 + 2.0 * sx(i, j)) / iime1(j)
                sx(i, j) = sx(i, j) + s1
            Next i

            For i = 1 To np1

                ' jme1(i, jc) is the second-set group holding slot jc in split i; hsum2 is updated
                ' before wx for the same reason as hsum1.
                j = jme1(i, jc)
                hsum2(i) = hsum2(i) + s2 * (s2 + 2.0 * wx(i, j)) / iime11(j)
                wx(i, j) = wx(i, j) + s2
            Next i
        Loop
    End Sub

    ''' <summary>
    ''' Builds one row per combined choice of members for a set of nn groups over nm slots. cm(g)(c,
    ''' *) lists, for choice c, which of the still unassigned slots group g takes, counted in their
    ''' remaining order, and the last group takes what is left. Row l stores the group of every slot
    ''' in u(l, slot), each group's rank sum in w(l, g) from r, and h(l) = sum of w^2 / mi. Rows
    ''' advance like an odometer over cmm, last digit fastest, and the routine returns when every
    ''' digit has run out.
    ''' </summary>
    Private Sub GenCombStruct(ByVal cm()(,) As Integer, ByVal nc() As Integer, ByVal mi() As Integer, _
                              ByVal r() As Double, ByVal nk As Integer, ByVal nm As Integer, ByVal nn As Integer, _
                              ByVal nt As Integer, ByRef u(,) As Integer, ByRef h() As Double, ByRef w(,) As Double)
        Dim i, l, np, j, j0, j1, j2, jj As Integer
        Dim cm1(), cm2(), cmm() As Integer
        Dim igj()() As Integer
        Dim s As Double

        ReDim cmm(nn)
        ReDim igj(nn)
        ReDim cm2(nm)
        ReDim cm1(nm)

        ' igj(g) receives the slots of group g for the current row.
        For i = 1 To nn
            cmm(i) = 1
            igj(i) = New Integer(mi(i)) {}
        Next i

        l = 0

        Do

            l = l + 1

            For i = 1 To nm
                cm2(i) = i
            Next i

            np = nm

            For j1 = 1 To nn - 1
                j2 = 0
                j0 = 0
                j = 1

                ' Two buffers alternate: odd groups read the unassigned slots from cm2 and write
                ' the leftovers to cm1, and even groups do the reverse, so each group sees only
                ' the slots earlier groups did not take.
                If j1 Mod 2 = 1 Then

                    For i = 1 To np
                        ' The listed positions must be increasing. j moves on only after a match
                        ' and stops at mi(j1), so each listed position is matched once as i passes
                        ' over the list.
                        If i = cm(j1)(cmm(j1), j) Then
                            j2 = j2 + 1
                            igj(j1)(j2) = cm2(i)

                            If j < mi(j1) Then j = j + 1
                        Else
                            j0 = j0 + 1
                            cm1(j0) = cm2(i)
                        End If
                    Next i

                    np = j0
                Else

                    For i = 1 To np
                        If i = cm(j1)(cmm(j1), j) Then

                            j0 = j0 + 1
                            igj(j1)(j0) = cm1(i)

                            If j < mi(j1) Then j = j + 1
                        Else
                            j2 = j2 + 1
                            cm2(j2) = cm1(i)
                        End If
                    Next i

                    np = j2
                End If
            Next j1

            ' After the loop the leftovers sit in cm2 when nn is odd and in cm1 when it is even;
            ' for nn = 1 the loop does not run and cm2 still holds 1..nm.
            If nn Mod 2 = 1 Then
                For i = 1 To np
                    igj(nn)(i) = cm2(i)
                Next i
            Else
                For i = 1 To np
                    igj(nn)(i) = cm1(i)
                Next i
            End If

            For j1 = 1 To nn
                For i = 1 To mi(j1)
                    u(l, igj(j1)(i)) = j1
                Next i
            Next j1

            h(l) = 0.0

            For j1 = 1 To nn

                s = 0.0

                For i = 1 To mi(j1)
                    s = s + r(igj(j1)(i))
                Next i

                w(l, j1) = s
                ' h(l) is the sum of (rank sum)^2 / size over this set's groups; rank sums 3 and 7
                ' with sizes 2 and 2 give 4.5 + 24.5 = 29.
                h(l) = h(l) + s * s / mi(j1)
            Next j1

            'Next Combination
            jj = nn
            ' kwexact leaves nc(nn) at 0, as cfk1(mcm) and cfk2(mcf) are never assigned, so the
            ' last digit never advances and the last group keeps its single way.
            Do
                i = cmm(jj) + 1

                If i <= nc(jj) Then
                    cmm(jj) = i

                    For j1 = jj + 1 To nn
                        cmm(j1) = 1
                    Next j1
                    Exit Do
                End If

                jj = jj - 1
                If jj < 1 Then
                    Exit Sub
                End If
            Loop
        Loop
    End Sub

    ''' <summary>
    ''' Exact rank-sum test for a 2 x nj table of ordered categories, where all observations in
    ''' category j share midrank nx(j). It counts the placements of nt observations across the
    ''' categories whose rank sum is at most the observed s, each weighted by the product of the
    ''' BiSerD factors wc. The categories are split into two lists, each list's partial placements
    ''' are built by count and rank sum, and entries whose counts add to nt are paired. p1 is the
    ''' count over t from CombD(nni(1) + nni(2), nt), capped at 0.5.
    ''' </summary>
    Public Sub wexactc(ByVal d(,) As Integer, ByVal ni As Integer, ByVal nj As Integer, _
                       ByRef p1 As Double, ByRef p2 As Double)
        'Wilcoxon Rank Sum Test for Categorized Data (Exact)
        ' Input
        '   d(,)  : Data (2 x nj)
        '   ni    : Row
        '   nj    : Column
        ' Output
        '   p1    : One-sided probability
        '   p2    : Two-sided probability
        Dim i, j, k, l, m, nn, nt, mj, nc, nf, nsz, nw, np, npq As Integer
        Dim j0, j1, j2, je, m1, kx As Integer
        Dim s, sv, s1, t, bai, cnt As Double
        Dim nni(), nnj(), nk(), nci(), nfj() As Integer
        Dim ime1(), ijme1(), ima(), ime2(), ijme2(), imb() As Integer
        Dim nx(), vx(), sx(), svx(), sy(), svy(), wc() As Double

        p1 = 0.0
        p2 = 0.0

        If ni <> 2 Or nj < 2 Then
            Exit Sub
        End If

        ReDim nni(ni)
        ReDim nnj(nj)
        For i = 1 To ni
            nni(i) = 0
            For j = 1 To nj
                nni(i) = nni(i) + d(i, j)
            Next j
        Next i
        For j = 1 To nj
            nnj(j) = 0
            For i = 1 To ni
                nnj(j) = nnj(j) + d(i, j)
            Next i
        Next j

        ReDim nx(nj)
        nn = 0
        For j = 1 To nj
            ' Midranks: category totals 2 and 3 give nx = 1.5 and 2 + 2 = 4.
            nx(j) = nn + (1 + nnj(j)) / 2.0
            nn = nn + nnj(j)
        Next j
        ReDim vx(ni)
        For i = 1 To ni
            vx(i) = 0.0
            For j = 1 To nj
                vx(i) = vx(i) + d(i, j) * nx(j)
            Next j
        Next i
        ' Cross-multiplying compares vx(1) / nni(1) with vx(2) / nni(2), so s takes the rank sum
        ' of the row with the smaller mean rank and nt its size, and the count below covers the
        ' lower tail.
        If vx(1) * nni(2) <= vx(2) * nni(1) Then
            s = vx(1)
            nt = nni(1)
        Else
            s = vx(2)
            nt = nni(2)
        End If

        ' m is the power of 10 just above s, so a key count * m + sum sorts by count first and
        ' then by sum while sums stay at or below s; s = 37.5 gives m = 100.
        m = Convert.ToInt32(Fix(10.0 ^ Fix(Log(s, 10.0) + 1.0)))
        t = CombD(nni(1) + nni(2), nt)
        bai = t / 2.0
        ReDim nk(nj)
        For j = 1 To nj
            ' Each observation taken from category j adds nx(j), so more than Fix(s / nx(j)) of
            ' them would exceed s. MinI combines that bound with the category size and nt.
            mj = Convert.ToInt32(Fix(s / nx(j)) + 1.0)
            nk(j) = MinI(nnj(j) + 1, nt + 1, mj)
        Next j
        ReDim nci(nj)
        ReDim nfj(nj)
        Call MinPComb(nk, nj, nci, nc, nfj, nf)

        'First Part
        nsz = 1
        For j = 1 To nc
            nsz = nsz * nk(nci(j))
        Next j
        ReDim sx(nsz)
        ReDim svx(nsz)
        ReDim ime1(nsz)
        ReDim ima(nsz)
        ReDim ijme1(nsz)
        ReDim wc(0)
        ' The first category seeds the table: entry k places k - 1 observations there, with rank
        ' sum (k - 1) nx(j) and weight wc(k).
        j = nci(1)
        Call BiSerD(nnj(j), wc)
        nw = nk(j)
        s1 = 0.0
        For k = 1 To nw
            sx(k) = wc(k)
            svx(k) = s1
            ime1(k) = k - 1
            s1 = s1 + nx(j)
        Next k
        ' ijme1 marks where each count group ends: group k (count k - 1) occupies ima positions
        ' ijme1(k - 1) + 1 to ijme1(k), with ijme1(0) = 0.
        ijme1(0) = 0
        For k = 1 To nw
            ima(k) = k
            ijme1(k) = k
        Next k
        np = nw
        For j0 = 2 To nc
            j1 = nci(j0)
            Call BiSerD(nnj(j1), wc)
            s1 = nx(j1)
            ' Adding j - 1 observations from category j1 to a group of count k - 1 gives count je
            ' = j + k - 2; placements beyond nt or with a rank sum above s are not kept.
            For j = 2 To nk(j1)
                For k = 1 To np
                    je = j + k - 2
                    If je > nt Then
                        Exit For
                    End If
                    For l = ijme1(k - 1) + 1 To ijme1(k)
                        m1 = ima(l)
                        sv = s1 + svx(m1)
                        ' Exit For here skips the rest of the group, which relies on the entries
                        ' within a group being in rising rank sum.
                        If sv > s Then
                            Exit For
                        End If
                        nw = nw + 1
                        sx(nw) = sx(m1) * wc(j)
                        svx(nw) = sv
                        ime1(nw) = je
                    Next l
                Next k
                s1 = s1 + nx(j1)
            Next j
            ReDim wc(nw)
            For k = 1 To nw
                wc(k) = ime1(k) * m + svx(k)
            Next k
            ' Sorting the keys regroups all entries by count and then rank sum; UniMapIntIX then
            ' rebuilds the group ends in ijme1 and sets np to the number of count groups.
            Call SortDblIX(wc, ima, 1, nw)
            Call UniMapIntIX(ime1, ima, nw, ijme1, np)
        Next j0

        'Second Part
        nsz = 1
        ' The second list is built the same way into sy, svy, ime2, imb and ijme2, with npq count
        ' groups.
        For j = 1 To nf
            nsz = nsz * nk(nfj(j))
        Next j
        ReDim sy(nsz)
        ReDim svy(nsz)
        ReDim ime2(nsz)
        ReDim imb(nsz)
        ReDim ijme2(nsz)
        j = nfj(1)
        Call BiSerD(nnj(j), wc)
        nw = nk(j)
        s1 = 0.0
        For k = 1 To nw
            sy(k) = wc(k)
            svy(k) = s1
            ime2(k) = k - 1
            s1 = s1 + nx(j)
        Next k
        ijme2(0) = 0
        For k = 1 To nw
            imb(k) = k
            ijme2(k) = k
        Next k
        npq = nw
        For j0 = 2 To nf
            j1 = nfj(j0)
            Call BiSerD(nnj(j1), wc)
            s1 = nx(j1)
            For j = 2 To nk(j1)
                For k = 1 To npq
                    je = j + k - 2
                    If je > nt Then
                        Exit For
                    End If
                    For l = ijme2(k - 1) + 1 To ijme2(k)
                        m1 = imb(l)
                        sv = s1 + svy(m1)
                        If sv > s Then
                            Exit For
                        End If
                        nw = nw + 1
                        sy(nw) = sy(m1) * wc(j)
                        svy(nw) = sv
                        ime2(nw) = je
                    Next l
                Next k
                s1 = s1 + nx(j1)
            Next j
            ReDim wc(nw)
            For k = 1 To nw
                wc(k) = ime2(k) * m + svy(k)
            Next k
            Call SortDblIX(wc, imb, 1, nw)
            Call UniMapIntIX(ime2, imb, nw, ijme2, npq)
        Next j0

        'Probability
        cnt = 0.0
        ' Group i of the first part has count i - 1, so the matching second-part group has count
        ' nt - (i - 1), index kx = nt - i + 2; starting i at nt - npq + 2 keeps kx at or below
        ' npq.
        For i = nt - npq + 2 To np
            kx = nt - i + 2
            For j = ijme1(i - 1) + 1 To ijme1(i)
                j1 = ima(j)
                For k = ijme2(kx - 1) + 1 To ijme2(kx)
                    j2 = imb(k)
                    ' Within a second-part group the sums rise, so the first pair over s ends the
                    ' scan for that first-part entry.
                    If svx(j1) + svy(j2) > s Then
                        Exit For
                    End If
                    cnt = cnt + sx(j1) * sy(j2)
                Next k
            Next j
        Next i
        ' If cnt exceeds half of the t placements, the observed sum is not in the lower tail, so
        ' p1 = 0.5 and p2 = 1.
        If cnt > bai Then
            p1 = 0.5
            p2 = 1.0
        Else
            p1 = cnt / t
            p2 = p1 * 2.0
        End If
    End Sub

    ''' <summary>
    ''' Exact rank-sum test by counting subsets. The pooled values are ranked, s is the rank sum of
    ''' the sample with the smaller mean rank and nm its size, and t(j)(k) counts the ways to choose
    ''' k of the sorted ranks with doubled sum j. The count at size nm over doubled sums up to 2s is
    ''' divided by CombD(m, nm). Doubling turns midranks such as 2.5 into whole numbers.
    ''' </summary>
    Public Sub wexact(ByVal a() As Double, ByVal na As Integer, _
                      ByVal b() As Double, ByVal nb As Integer, _
                      ByVal eps As Double, _
                      ByRef p1 As Double, ByRef p2 As Double)
        'Auxiliary Program#: Wilcoxon (Mann-Whitney) rank sum test, by the forward recursion
        '(H.B.Mann and D.R.Whitney, Ann.Math.Statist.,18,52-54,1947.)
        ' Input
        '   A()   : data
        '   B()   : data
        '   eps   : epsilon (convergence condition)
        ' Output
        '   p1    : a-b < 0
        '   p2    : a-b > 0

        Dim i, j, k, m, n, j0, j1, mn, nm As Integer
        Dim s, s1, s2, bai, n2, t2 As Double
        Dim c() As Double
        Dim p() As Double
        Dim t()() As Double

        p1 = 0.0
        p2 = 0.0

        If na < 1 Or nb < 1 Then
            Exit Sub
        End If

        ReDim c(na + nb)

        m = 0

        For j = 1 To na
            m = m + 1
            c(m) = a(j)
        Next j

        For j = 1 To nb
            m = m + 1
            c(m) = b(j)
        Next j

        ReDim p(m)
        Call rank(c, m, eps, p)

        s1 = 0.0
        s2 = 0.0

        For j = 1 To na
            s1 = s1 + p(j)
        Next j

        For j = na + 1 To m
            s2 = s2 + p(j)
        Next j

        ' Cross-multiplying compares the mean ranks s1 / na and s2 / nb without dividing.
        If s1 * nb < s2 * na Then
            s = s1
            nm = na
        Else
            s = s2
            nm = nb
        End If

        Call SortDbl(p, 1, m)

        ' n is 2s rounded; s = 7.5 gives 15.
        n = Convert.ToInt32(Fix(s * 2.0 + 0.5))
        ReDim t(n)

        j0 = Convert.ToInt32(Fix(p(1) * 2.0 + 0.5))

        ' Rows of t are created only when some subset reaches that doubled sum; a Nothing row
        ' counts as zero.
        t(0) = New Double(nm) {}
        t(j0) = New Double(nm) {}
        t(0)(0) = 1.0
        t(j0)(1) = 1.0

        mn = 1
        j1 = j0

        ' Ranks are taken in rising order, so once one exceeds s no later rank can belong to a
        ' qualifying subset.
        For i = 2 To m
            If p(i) > s Then

                Exit For
            End If

            j0 = Convert.ToInt32(Fix(p(i) * 2.0 + 0.5))
            j1 = j1 + j0
            mn = mn + 1

            ' Sums above n are never needed, and subset sizes above nm are clipped at nm.
            If j1 > n Then j1 = n
            If mn > nm Then mn = nm

            ' Going down in j and k adds each rank at most once, because t(j - j0) is read before
            ' this rank has been added to it. Ranks 1 and 2 (doubled 2 and 4) leave t(6)(2) = 1
            ' for the pair and t(4)(1) = 1 for rank 2 alone.
            For j = j1 To j0 Step -1

                If Not IsNothing(t(j - j0)) Then
                    If IsNothing(t(j)) Then t(j) = New Double(nm) {}

                    For k = mn To 1 Step -1
                        t(j)(k) = t(j)(k) + t(j - j0)(k - 1)
                    Next k
                End If
            Next j
        Next i

        'Probabilty
        n2 = 0.0
        For j = 1 To n
            If Not IsNothing(t(j)) Then
                n2 = n2 + t(j)(nm)
            End If
        Next j

        t2 = CombD(m, nm)
        bai = t2 / 2.0

        ' If more than half of all subsets qualify, the tail is capped at p1 = 0.5 and p2 = 1.
        If n2 > bai Then
            p1 = 0.5
            p2 = 1.0
        Else
            p1 = n2 / t2
            p2 = p1 * 2.0
        End If
    End Sub

    ''' <summary>
    ''' Exact signed-rank test. Zero differences are dropped, absolute differences are ranked, s is
    ''' the smaller of the positive and negative rank sums, and c(j) counts subsets of ranks with
    ''' doubled sum j. Each subset is one sign pattern, so the count up to 2s over 2^m gives p1, and
    ''' p2 doubles it.
    ''' </summary>
    Public Sub wpexact(ByVal x() As Double, ByVal y() As Double, ByVal nn As Integer, _
                       ByVal eps As Double, _
                       ByRef p1 As Double, ByRef p2 As Double)
        'Paired Sample Wilcoxon Signed Rank Test, by the forward recursion
        '(F.Wilcoxon and R.A.Wilcox, Some Rapid Approximate Statistical Procedure, Lederle Labs.,1964)
        ' Input
        '   x()   : data
        '   y()   : data
        '   nn    : data numbers
        '   eps   : epsilon (convergence condition)
        ' Output
        '   p1    : a-b < 0
        '   p2    : a-b > 0

        Dim fngf, s, sp0, sn0, bai, n2 As Double
        Dim i, j, m, n, m2, nk As Integer
        Dim c(), b(), a() As Double
        Dim rk() As Double

        p1 = 0.0

        p2 = 0.0

        'Error Check
        If nn < 1 Then
            Exit Sub
        End If

        'Difference Calculation
        ReDim a(nn)
        ReDim b(nn)
        m = 0
        m2 = 0
        For i = 1 To nn
            s = y(i) - x(i)

            If s <> 0.0 Then

                m = m + 1
                a(m) = Abs(s)
                b(m) = s

                If s > 0.0 Then m2 = m2 + 1
            End If
        Next i

        'Error Check
        If m < 1 Then
            Exit Sub
        End If
        ' fngf = 2^m sign patterns, all equally likely when there is no difference.
        fngf = 2.0 ^ CDbl(m)
        bai = fngf / 2.0

        ' When every nonzero difference has the same sign, s is 0 and only the empty subset
        ' qualifies, so p1 = 1 / 2^m without counting.
        If m2 < 1 OrElse m = m2 Then
            p1 = 1.0 / fngf
            p2 = p1 * 2.0
            Exit Sub
        End If

        'Ranking
        ReDim rk(m)
        Call rank(a, m, eps, rk)
        sp0 = 0.0
        sn0 = 0.0
        For i = 1 To m
            If b(i) > 0.0 Then
                sp0 = sp0 + rk(i)
            Else
                sn0 = sn0 + rk(i)
            End If
        Next i
        If sp0 < sn0 Then
            s = sp0
        Else
            s = sn0
        End If

        Call SortDbl(rk, 1, m)

        ' c starts with c(0) = 1 for the empty subset and c(2 rk(1)) = 1 for the smallest rank
        ' alone.
        n = Convert.ToInt32(Fix(s * 2.0 + 0.5))

        ReDim c(n)

        m2 = Convert.ToInt32(Fix(rk(1) * 2.0 + 0.5))
        c(0) = 1.0
        c(m2) = 1.0

        For i = 2 To m

            If rk(i) > s Then

                Exit For
            End If

            nk = Convert.ToInt32(Fix(rk(i) * 2.0 + 0.5))
            m2 = m2 + nk

            If m2 > n Then m2 = n

            ' Descending j adds each rank once per subset. With ranks 1, 2, 3 and s = 3, c(0),
            ' c(2) and c(4) are 1 and c(6) is 2 ({3} and {1, 2}), so 5 of the 8 patterns qualify.
            For j = m2 To nk Step -1
                c(j) = c(j) + c(j - nk)
            Next j
        Next i

        'Probabilty
        n2 = 0.0
        For j = 0 To n
            n2 = n2 + c(j)
        Next j

        If n2 > bai Then
            p1 = 0.5
            p2 = 1.0
        Else
            p1 = n2 / fngf
            p2 = p1 * 2.0
        End If
    End Sub

#End Region

#Region "Sample Size Test"

    ''' <summary>
    ''' Runs the F-test on the two variances first. If its p is above 0.05 the pooled-variance t
    ''' from tcp is used, otherwise the unequal-variance t from awcp. pz is the one-sided value that
    ''' either routine returns.
    ''' </summary>
    Public Sub ttesta(ByVal a() As Double, ByVal na As Integer, ByVal b() As Double, ByVal nb As Integer, _
                     ByRef f As Double, ByRef pf As Double, ByRef gf As String, _
                     ByRef z As Double, ByRef pz As Double, ByRef gz As String)
        'Student's t-test (sigma is known)
        ' Input
        '    a()    : data
        '    na     : data number
        '    b()    : data
        '    nb     : data number
        ' Output
        '    f     : F
        '    pf    : probability (F-test)
        '    gf    : judge (F-test)
        '    z     : t
        '    pz    : probability (t-test)
        '    gz    : judge (t-test)

        Dim se1, se2, dfw As Double
        Dim n, n1, n2 As Integer
        Dim xm1, xm2, sd1, sd2 As Double

        'Initialization
        f = 0.0
        pf = 0.0
        gf = ""
        z = 0.0
        pz = 0.0
        gz = ""

        'Error Check
        If na < 2 Or nb < 2 Then
            Exit Sub
        End If

        'Average & Deviation
        Call MeanSD(a, na, xm1, sd1, se1)
        Call MeanSD(b, nb, xm2, sd2, se2)

        'F-test
        Call fcp(na, nb, sd1, sd2, n1, n2, f, pf)
        Call judgeq(pf, gf)

        If pf > 0.05 Then

            'Students' t-test
            Call tcp(na, nb, xm1, xm2, sd1, sd2, n, z, pz)
        Else

            'Aspin-Welch's t-test
            Call awcp(na, nb, xm1, xm2, sd1, sd2, dfw, z, pz)
        End If

        Call judgeq(pz, gz)
    End Sub

    ''' <summary>
    ''' Runs the F-test first. With pf above 0.05 the pooled t from tcp is used; otherwise wtest,
    ''' whose continuity-corrected statistic, probability and mark become z, pz and gz. wtest's
    ''' uncorrected outputs land in local variables and are dropped.
    ''' </summary>
    Public Sub ttestw(ByVal a() As Double, ByVal na As Integer, ByVal b() As Double, ByVal nb As Integer, _
                    ByRef f As Double, ByRef pf As Double, ByRef gf As String, _
                    ByRef z As Double, ByRef pz As Double, ByRef gz As String)
        'Students' t-test (sigma is unknown)
        ' Input
        '    a()    : data
        '    na     : data number
        '    b()    : data
        '    nb     : data number
        ' Output
        '    f     : F
        '    pf    : probability (F-test)
        '    gf    : judge (F-test)
        '    z     : t
        '    pz    : probability (t-test)
        '    gz    : judge (t-test)

        Dim eps As Double
        Dim n, n1, n2 As Integer
        Dim xm1, xm2, se1, se2, sd1, sd2 As Double
        Dim wxa, wxb, wq, wp As Double
        Dim wg As String = ""

        'Initialization
        f = 0.0
        pf = 0.0
        gf = ""
        z = 0.0
        pz = 0.0
        gz = ""

        'Error Check
        If na < 2 Or nb < 2 Then
            Exit Sub
        End If

        'Average & Deviation
        Call MeanSD(a, na, xm1, sd1, se1)
        Call MeanSD(b, nb, xm2, sd2, se2)

        'F-test
        Call fcp(na, nb, sd1, sd2, n1, n2, f, pf)
        Call judgeq(pf, gf)

        'Students' t-test
        eps = 0.0000000001
        If pf > 0.05 Then
            Call tcp(na, nb, xm1, xm2, sd1, sd2, n, z, pz)
            Call judgeq(pz, gz)
        Else
            'Welch's Separate Variance t-test
            Call wtest(a, na, b, nb, eps, wxa, wxb, wq, wp, wg, z, pz, gz)
        End If
    End Sub

    ''' <summary>
    ''' Pearson chi-square for an ni x nj table: each cell's expected count is rsi(i) csj(j) /
    ''' total, and (observed - expected)^2 / expected is summed on (ni - 1)(nj - 1) degrees of
    ''' freedom. Rows 10, 0 and 0, 10 have expected 5 everywhere and x2 = 4 * 25 / 5 = 20.
    ''' </summary>
    Public Sub x2test(ByVal d(,) As Integer, ByVal ni As Integer, ByVal nj As Integer, _
                  ByRef x2 As Double, ByRef p As Double)
        'Independence Test
        ' Input
        '   d(,)   : Data
        '   ni     : Row
        '   nj     : Column
        ' Output
        '   x2     : X2
        '   p      : probability

        Dim n, i, j As Integer
        Dim gs, dens, tj As Double
        Dim rsi() As Double
        Dim csj() As Double

        'Initialization
        x2 = 0.0
        p = 0.0

        'Error Check
        If ni < 2 Or nj < 2 Then
            Exit Sub
        End If

        gs = 0.0
        ReDim rsi(ni)
        ReDim csj(nj)

        For i = 1 To ni
            rsi(i) = 0.0

            For j = 1 To nj
                rsi(i) = rsi(i) + d(i, j)
            Next j

            gs = gs + rsi(i)
        Next i

        For j = 1 To nj
            csj(j) = 0.0

            For i = 1 To ni
                csj(j) = csj(j) + d(i, j)
            Next i
        Next j

        For i = 1 To ni
            For j = 1 To nj
                tj = rsi(i) * csj(j) / gs
                x2 = x2 + (d(i, j) - tj) ^ 2.0 / tj
            Next j
        Next i

        n = (ni - 1) * (nj - 1)

        Call x2q(n, x2, p, dens)
    End Sub

    ''' <summary>
    ''' Computes Pearson chi-square and a continuity-corrected version that shrinks each cell's
    ''' absolute deviation by 0.5 when it exceeds 0.5 and keeps smaller deviations as they are.
    ''' </summary>
    Public Sub x2test2(ByVal d(,) As Integer, ByVal ni As Integer, ByVal nj As Integer, _
                       ByRef x2 As Double, ByRef x2c As Double, _
                       ByRef p As Double, ByRef pc As Double)
        'Independence Test (Continuity)
        ' Input
        '   d(,)   : Data
        '   ni     : Row
        '   nj     : Column
        ' Output
        '   x2     : X2
        '   x2c    : Collect X2
        '   p      : probability
        '   pc     : Collect probability

        Dim n, i, j As Integer
        Dim gs, dens, tj, dex As Double
        Dim rsi() As Double
        Dim csj() As Double

        'Initialization
        x2 = 0.0
        x2c = 0.0
        p = 0.0
        pc = 0.0

        'Error Check
        If ni < 2 Or nj < 2 Then
            Exit Sub
        End If

        gs = 0.0
        ReDim rsi(ni)
        ReDim csj(nj)

        For i = 1 To ni
            rsi(i) = 0.0

            For j = 1 To nj
                rsi(i) = rsi(i) + d(i, j)
            Next j

            gs = gs + rsi(i)
        Next i

        For j = 1 To nj
            csj(j) = 0.0

            For i = 1 To ni
                csj(j) = csj(j) + d(i, j)
            Next i
        Next j

        For i = 1 To ni
            For j = 1 To nj
                tj = rsi(i) * csj(j) / gs
                dex = Abs(d(i, j) - tj)
                x2 = x2 + dex ^ 2.0 / tj

                ' Observed 7 against expected 5 adds 4 / 5 = 0.8 to x2 and 1.5^2 / 5 = 0.45 to
                ' x2c.
                If dex > 0.5 Then
                    x2c = x2c + (dex - 0.5) ^ 2.0 / tj
                Else
                    x2c = x2c + dex ^ 2.0 / tj
                End If
            Next j
        Next i

        n = (ni - 1) * (nj - 1)

        Call x2q(n, x2, p, dens)
        Call x2q(n, x2c, pc, dens)
    End Sub

    ''' <summary>
    ''' F-test on the two sample standard deviations; fcp puts the larger variance on top.
    ''' </summary>
    Public Sub ftest(ByVal a() As Double, ByVal na As Integer, ByVal b() As Double, ByVal nb As Integer, _
                     ByRef f As Double, ByRef p As Double, ByRef g As String)
        'F-test
        ' Input
        '   a()   : Data
        '   na    : Data Number
        '   b()   : Data
        '   nb    : Data Number
        ' Output
        '   f     : F
        '   p     : probability
        '   g     : Judge

        Dim se1, se2 As Double
        Dim n1, n2 As Integer
        Dim xm1, xm2, sd1, sd2 As Double

        'Initialization
        f = 0.0
        p = 0.0
        g = ""

        'Error Check
        If na < 2 Or nb < 2 Then
            Exit Sub
        End If

        'Average & Deviation
        Call MeanSD(a, na, xm1, sd1, se1)
        Call MeanSD(b, nb, xm2, sd2, se2)

        'F-test
        Call fcp(na, nb, sd1, sd2, n1, n2, f, p)
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Pooled-variance t-test; tcp returns a one-sided probability, which is doubled here to give a
    ''' two-sided p.
    ''' </summary>
    Public Sub ttest(ByVal a() As Double, ByVal na As Integer, ByVal b() As Double, ByVal nb As Integer, _
                     ByRef z As Double, ByRef p As Double, ByRef g As String)
        'Student's t-test (sigma is known)
        ' Input
        '   a()    : data
        '   na     : data number
        '   b()    : data
        '   nb     : data number
        ' Output
        '   z     : t
        '   p     : probability
        '   g     : judge

        Dim se1, se2 As Double
        Dim n As Integer
        Dim xm1, xm2, sd1, sd2 As Double

        'Initialization
        z = 0.0
        p = 0.0
        g = ""

        'Error Check
        If na < 2 Or nb < 2 Then
            Exit Sub
        End If

        'Average & Deviation
        Call MeanSD(a, na, xm1, sd1, se1)
        Call MeanSD(b, nb, xm2, sd2, se2)

        Call tcp(na, nb, xm1, xm2, sd1, sd2, n, z, p)
        p = p * 2.0

        'Judge
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Kruskal-Wallis H with tie correction. Ranks run over all mn values; rs = sum of (R_i - n_i
    ''' (mn + 1) / 2)^2 / n_i; dx is the variance of all ranks about their mean with divisor mn; h =
    ''' rs / dx (mn - 1) / mn. h is referred to chi-square on m - 1 degrees of freedom.
    ''' </summary>
    Public Sub kwtest(ByVal d()() As Double, ByVal m As Integer, _
                      ByVal nn() As Integer, ByVal eps As Double, _
                      ByRef h As Double, ByRef p As Double, ByRef g As String)
        'Kruskal-Wallis Test
        ' Input
        '   d()() : data
        '   m     : group number
        '   nn()  : data number
        '   eps   : epsilon (convergence condition)
        ' Output
        '   h     : Kruskal-Wallis
        '   p     : probability
        '   g     : judge
        Dim i, j, k, mn As Integer
        Dim rs, del2, di, ds As Double
        Dim x(), y() As Double
        Dim dx As Double

        'Initialization
        h = 0.0
        p = 0.0
        g = ""

        'Error Check
        If m < 2 Then
            Exit Sub
        End If

        'Number of Sample
        mn = 0
        For i = 1 To m
            If nn(i) < 1 Then
                Exit Sub
            End If

            mn = mn + nn(i)
        Next i
        ' Fewer than three values in all leave h and p at 0.
        If mn < 3 Then
            Exit Sub
        End If

        ReDim x(mn)
        ReDim y(mn)
        k = 0
        For i = 1 To m
            For j = 1 To nn(i)
                k = k + 1
                x(k) = d(i)(j)
            Next j
        Next i

        'Rank
        Call rank(x, mn, eps, y)

        'Ties
        rs = 0.0
        del2 = 0.0
        k = 0
        For i = 1 To m
            di = 0.0
            For j = 1 To nn(i)
                k = k + 1
                di = di + y(k)
                del2 = del2 + y(k) ^ 2.0
            Next j
            rs = rs + (di - nn(i) * (mn + 1) / 2.0) ^ 2.0 / nn(i)
        Next i

        ' Without ties dx = (mn^2 - 1) / 12, and h reduces to 12 rs / (mn (mn + 1)); ties shrink
        ' dx and so enlarge h.
        dx = del2 / mn - ((mn + 1) ^ 2.0) / 4.0
        h = rs / dx * (mn - 1) / mn

        'Chi-Square Test
        Call x2q(m - 1, h, p, ds)

        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Kruskal-Wallis H from an m x n table of groups by ordered categories. Every observation in
    ''' category j gets midrank rj(j), and dx is the total squared rank deviation over all s
    ''' observations. Each group contributes the square of its rank sum's departure from
    ''' expectation, divided by its size.
    ''' </summary>
    Public Sub kwtestc(ByVal nx(,) As Integer, ByVal m As Integer, ByVal n As Integer, _
                           ByRef h As Double, ByRef p As Double, ByRef g As String)
        'Kruskal-Wallis Test
        ' Input
        '   nx(,)  : data
        '   m     : group number
        '   n     : data number
        ' Output
        '   h     : Kruskal-Wallis
        '   p     : probability
        '   g     : judge
        Dim i, j, s, si1, ndf As Integer
        Dim ni(), nj() As Integer
        Dim tj0, sj0, rs, dx, ds As Double
        Dim rj() As Double

        'Initialization
        h = 0.0
        p = 0.0
        g = ""

        'Error Check
        If m < 2 Then
            Exit Sub
        End If

        'Error Check
        If n < 2 Then
            Exit Sub
        End If

        'Characterization
        ReDim ni(m)
        For i = 1 To m
            si1 = 0
            For j = 1 To n
                si1 = si1 + nx(i, j)
            Next j
            ' Every group and every category must be non-empty, or h, p and g stay at their
            ' initial values.
            If si1 < 1 Then
                Exit Sub
            End If
            ni(i) = si1
        Next i

        'Quantitation
        ReDim nj(n)
        For j = 1 To n
            si1 = 0
            For i = 1 To m
                si1 = si1 + nx(i, j)
            Next i
            If si1 < 1 Then
                Exit Sub
            End If
            nj(j) = si1
        Next j

        'Establish
        ReDim rj(n)
        s = 0
        For j = 1 To n
            ' Midranks: category totals 3 and 2 give 2 and 4.5; s ends as the grand total.
            rj(j) = s + (nj(j) + 1) / 2.0
            s = s + nj(j)
        Next j

        'Sum
        tj0 = 0.0
        sj0 = 0.0
        For j = 1 To n
            tj0 = tj0 + rj(j) * rj(j) * nj(j)
            sj0 = sj0 + rj(j) * nj(j)
        Next j

        'Calculate
        dx = tj0 - sj0 * sj0 / s
        If dx = 0.0 Then
            'Error
            Exit Sub
        End If

        'Calculate
        rs = 0.0
        For i = 1 To m
            sj0 = 0.0
            For j = 1 To n
                ' sj0 sums rj times (observed count minus expected count n_i n_j / s), which is
                ' the group's rank sum minus its expectation.
                sj0 = sj0 + rj(j) * (nx(i, j) - (ni(i) * nj(j) / s))
            Next j

            rs = rs + sj0 * sj0 / ni(i)
        Next i

        'Kruskal-Wallis Test
        h = rs / dx * (s - 1)

        'Freedom
        ndf = m - 1

        'Chi-square Test
        Call x2q(ndf, h, p, ds)

        'Judge
        Call judgeq(p, g)
    End Sub

    ''' <summary>
    ''' Works on ranks. The pooled values are ranked, and the difference in mean ranks is divided by
    ''' its standard error from the rank variance ve and referred to the normal distribution. The
    ''' corrected version subtracts half of 1 / na + 1 / nb from the difference when that amount
    ''' does not exceed it.
    ''' </summary>
    Public Sub wtest(ByVal a() As Double, ByVal na As Integer, ByVal b() As Double, ByVal nb As Integer, _
                     ByVal eps As Double, _
                     ByRef wa As Double, ByRef wb As Double, ByRef w As Double, _
                     ByRef p As Double, ByRef g As String, _
                     ByRef wc As Double, ByRef pc As Double, ByRef gc As String)
        'Welch's Seqarate Variance t-test
        ' Input
        '    a()     : data
        '    na      : data number
        '    b()     : data
        '    nb      : data number
        '    eps     : epsilon (convergence condition)
        ' Output
        '    wa      : Rank sum
        '    wb      : Rank sum
        '    w       : test
        '    p       : probability (t-test)
        '    g       : judge (t-test)
        '    wc      : test (Collect)
        '    pc      : probability (t-test) (Collect)
        '    gc      : judge (t-test) (Collect)
        Dim mn As Integer
        Dim c() As Double
        Dim ds, ve, ss, bs, es, dw As Double
        Dim j, m As Integer
        Dim rk() As Double

        'Initialization
        w = 0.0
        p = 0.0
        g = ""
        wc = 0.0
        pc = 0.0
        gc = ""

        'Error Check
        If na < 1 Or nb < 1 Then
            Exit Sub
        End If

        mn = na + nb
        ReDim c(mn)
        ReDim rk(mn)

        m = 0
        For j = 1 To na
            m = m + 1
            c(m) = a(j)
        Next j
        For j = 1 To nb
            m = m + 1
            c(m) = b(j)
        Next j

        'Rank
        Call rank(c, m, eps, rk)

        ss = 0.0
        wa = 0.0
        For j = 1 To na
            wa = wa + rk(j)
            ss = ss + rk(j) * rk(j)
        Next j
        wb = 0.0
        For j = na + 1 To m
            wb = wb + rk(j)
            ss = ss + rk(j) * rk(j)
        Next j

        'Error Variance
        ve = (ss - m * (m + 1.0) * (m + 1.0) / 4.0) / (m - 1)
        ' If all values are tied within eps, every rank is equal and ve = 0, so the outputs stay
        ' at zero.
        If ve <= 0.0 Then
            Exit Sub
        End If

        ds = Abs(wa / na - wb / nb)
        bs = 1.0 / na + 1.0 / nb
        es = Sqrt(ve * bs)

        'Welch's Separate Variance t-test
        w = ds / es

        ' With na = nb = 2, bs = 1 and dw = 0.5, so a mean-rank gap of 2 is reduced to 1.5 before
        ' dividing.
        dw = 0.5 * bs
        If dw > ds Then
            wc = w
        Else
            wc = (ds - dw) / es
        End If

        'Normal distribution Test Probability
        Call nq(w, p)

        Call nq(wc, pc)

        ' nq gives the upper tail for the absolute difference, so doubling yields two-sided p and
        ' pc.
        p = p * 2.0

        pc = pc * 2.0

        'Judge
        Call judgeq(p, g)

        Call judgeq(pc, gc)
    End Sub

#End Region

#Region "Basic Statistics and Distributions"

    ''' <summary>
    ''' Ranks d(1..n) into r, giving each run of tied values the mean of its positions. An index
    ''' array is sorted, so d itself is left unchanged; r must already be indexable to n.
    ''' </summary>
    Public Sub rank(ByVal d() As Double, ByVal n As Integer, ByVal eps As Double, ByRef r() As Double)
        'Ranking (Ties get Average Rank)
        ' Input
        '   d()   : Data
        '   n     : Data Number
        '   eps   : Epsilon (Tie Condition)
        ' Output
        '   r()   : Rank
        Dim i, k, iv, h, gap, ng, cnt As Integer
        Dim idx() As Integer
        Dim gaps(32) As Integer
        Dim rk As Double

        If n < 1 Then
            Exit Sub
        End If

        If n < 2 Then
            r(1) = 1.0
            Exit Sub
        End If

        ReDim idx(n)
        For i = 1 To n
            idx(i) = i
        Next i

        'Shell Sort (Gap Sequence)
        ng = 32
        gap = 1
        For i = 1 To 32
            gaps(i) = gap
            gap = Convert.ToInt32(Floor(n * 2.25)) + 1
            If gap > n Then
                ng = i
                Exit For
            End If
        Next i

        ' Gapped insertion sort of idx by d; only a strictly greater earlier value is moved, so
        ' equal keys keep their order.
        For k = ng To 1 Step -1
            gap = gaps(k)
            For i = gap + 1 To n
                iv = idx(i)
                h = i
                ' The loop compares d(idx(h - gap)) before checking the bound, which is valid
                ' because i starts at gap + 1; it stops once h - gap would drop below 1.
                Do While d(idx(h - gap)) > d(iv)
                    idx(h) = idx(h - gap)
                    h = h - gap
                    If h - gap < 1 Then
                        Exit Do
                    End If
                Loop
                idx(h) = iv
            Next i
        Next k

        'Ties
        i = 1
        ' A run is every following value within eps of the run's first value. The run at sorted
        ' positions i..i+cnt gets rank i + cnt / 2, so 3, 5, 5, 7 give 1, 2.5, 2.5, 4.
        Do
            cnt = 0
            For k = i + 1 To n
                If Abs(d(idx(i)) - d(idx(k))) > eps Then
                    Exit For
                End If
                cnt = cnt + 1
            Next k
            rk = i + cnt / 2.0
            For k = i To i + cnt
                r(idx(k)) = rk
            Next k
            i = i + cnt + 1
        Loop While i <= n
    End Sub

    ''' <summary>
    ''' Mean, sample standard deviation with n - 1 as divisor, and standard error sd / sqrt(n); with
    ''' one value only the mean is set, and with none all three are 0.
    ''' </summary>
    Public Sub MeanSD(ByVal a() As Double, ByVal n As Integer, _
                      ByRef xm As Double, ByRef sd As Double, ByRef se As Double)
        'Mean, Standard Deviation and Standard Error
        Dim i As Integer
        Dim s As Double

        xm = 0.0
        sd = 0.0
        se = 0.0

        If n < 1 Then
            Exit Sub
        End If

        s = 0.0
        For i = 1 To n
            s = s + a(i)
        Next i
        xm = s / n

        If n < 2 Then
            Exit Sub
        End If

        s = 0.0
        For i = 1 To n
            s = s + (a(i) - xm) ^ 2.0
        Next i
        sd = Sqrt(s / (n - 1))
        se = sd / Sqrt(n)
    End Sub

    ''' <summary>
    ''' Maps a probability to "***", "**", "*" or "NS". The checks start from the smallest limit, so
    ''' 0.001 itself gets "***" and 0.05 gets "*".
    ''' </summary>
    Public Sub judgeq(ByVal q As Double, ByRef g As String)
        'Judge by Significance Level
        Select Case q
            Case Is <= 0.001
                g = "***"
            Case Is <= 0.01
                g = "**"
            Case Is <= 0.05
                g = "*"
            Case Else
                g = "NS"
        End Select
    End Sub

    ''' <summary>
    ''' Puts the larger standard deviation on top so that f &gt;= 1, swapping the degrees of freedom
    ''' to match; p is the upper F tail from fq. A zero or negative sd leaves every output at 0. sa
    ''' = 2, sb = 1, na = 10, nb = 8 give f = 4 on 9 and 7 degrees of freedom.
    ''' </summary>
    Public Sub fcp(ByVal na As Integer, ByVal nb As Integer, ByVal sa As Double, ByVal sb As Double, _
                   ByRef n1 As Integer, ByRef n2 As Integer, ByRef f As Double, ByRef p As Double)
        'F-test from Standard Deviations
        n1 = 0
        n2 = 0
        f = 0.0
        p = 0.0

        If sa <= 0.0 Then
            Exit Sub
        End If
        If sb <= 0.0 Then
            Exit Sub
        End If

        If sa >= sb Then
            n1 = na - 1
            n2 = nb - 1
            f = sa * sa / (sb * sb)
        Else
            n1 = nb - 1
            n2 = na - 1
            f = sb * sb / (sa * sa)
        End If

        Call fq(n1, n2, f, p)
    End Sub

    ''' <summary>
    ''' Pooled-variance t: sp = ((na - 1) sa^2 + (nb - 1) sb^2) / (na + nb - 2) and h = |xa - xb| /
    ''' sqrt(sp / na + sp / nb) on na + nb - 2 degrees of freedom. p is the one-sided upper tail
    ''' from tq, since h is never negative.
    ''' </summary>
    Public Sub tcp(ByVal na As Integer, ByVal nb As Integer, ByVal xa As Double, ByVal xb As Double, _
                   ByVal sa As Double, ByVal sb As Double, _
                   ByRef n As Integer, ByRef h As Double, ByRef p As Double)
        'Student's t-test from Means and Standard Deviations
        Dim ssa, ssb, sp As Double

        ssa = sa * sa * (na - 1)
        ssb = sb * sb * (nb - 1)
        sp = (ssa + ssb) / (na + nb - 2)
        h = Abs(xa - xb) / Sqrt(sp / na + sp / nb)
        n = na + nb - 2
        Call tq(n, h, p)
    End Sub

    ''' <summary>
    ''' Unequal-variance t with degrees of freedom d = (va + vb)^2 / (va^2 / (na - 1) + vb^2 / (nb -
    ''' 1)). d need not be whole, so tq2 is used. Unit variances with na = nb = 10 give va = vb =
    ''' 0.1 and d = 0.04 / (2 * 0.01 / 9) = 18.
    ''' </summary>
    Public Sub awcp(ByVal na As Integer, ByVal nb As Integer, ByVal xa As Double, ByVal xb As Double, _
                    ByVal sa As Double, ByVal sb As Double, _
                    ByRef d As Double, ByRef z As Double, ByRef p As Double)
        'Aspin-Welch's t-test from Means and Standard Deviations
        Dim va, vb, vs As Double

        va = sa * sa / na
        vb = sb * sb / nb
        vs = va + vb
        z = Abs(xa - xb) / Sqrt(vs)
        d = vs * vs / (va * va / (na - 1) + vb * vb / (nb - 1))
        Call tq2(d, z, p)
    End Sub

    ''' <summary>
    ''' Solves for the noncentrality lambda at which ntq, at alpha / 2 and n degrees of freedom,
    ''' equals q. The start comes from a series in tp (the t point at alpha / 2) and up (the normal
    ''' point at q) in powers of 1 / n, followed by secant steps as in maxtpnt. Returns 0 on
    ''' convergence and 1 if 100 steps pass without it.
    ''' </summary>
    Public Function ntl(ByVal alpha As Double, ByVal q As Double, ByVal n As Integer, _
                        ByVal eps As Double, ByRef lambda As Double) As Integer
        'Noncentrality Parameter of Noncentral t-distribution
        Dim alp2, tp, up, t2, t3, t4, t5, t6, u2m As Double
        Dim qv, d1, d2, del, stp, hstep As Double
        Dim it As Integer

        alp2 = alpha / 2.0
        Call tpntx(n, alp2, tp)
        Call npntx(q, up)
        t2 = tp * tp
        t3 = t2 * tp
        t4 = t3 * tp
        t5 = t4 * tp
        t6 = t5 * tp
        u2m = up * up - 1.0
        lambda = tp - up + (-up * t2 - tp) / (4 * n) _
               + (up * t4 + 4.0 * u2m * t3 / 3.0 + 2.0 * up * t2 + tp) / (32.0 * n * n) _
               + (-3.0 * up * t6 - 8.0 * u2m * t5 _
               + (-6.0 * up * t4 + 4.0 * u2m * t3 + 12.0 * up * t2 + 15.0 * tp)) / (384.0 * n * n * n)

        hstep = 0.00000001
        For it = 1 To 100
            Call ntq(alp2, n, lambda, eps, qv)
            d1 = qv - q
            If Abs(d1) <= eps Then
                Return 0
            End If

            lambda = lambda + hstep
            Call ntq(alp2, n, lambda, eps, qv)
            d2 = qv - q
            If Abs(d2) <= eps Then
                Return 0
            End If

            del = (d2 - d1) / hstep
            stp = d2 / del
            If Abs(stp) <= eps Then
                Return 0
            End If

            lambda = lambda - stp
        Next it

        Return 1
    End Function

    ''' <summary>
    ''' Uses the same series as ntl's starting value, with tp and up from the iterative tpnt and
    ''' npnt, and no refinement.
    ''' </summary>
    Public Sub ntlx(ByVal alpha As Double, ByVal q As Double, ByVal n As Integer, _
                    ByVal eps As Double, ByRef lambda As Double)
        'Noncentrality Parameter of Noncentral t-distribution (Approximation)
        Dim tp, t2, t3, t4, t5, t6, up, u2m, xn As Double

        Call tpnt(n, alpha / 2.0, eps, tp)
        t2 = tp * tp
        t3 = t2 * tp
        t4 = t3 * tp
        t5 = t4 * tp
        t6 = t5 * tp
        Call npnt(q, eps, up)
        u2m = up * up - 1.0
        xn = n
        lambda = tp - up + (-up * t2 - tp) / (4.0 * xn) _
               + (up * t4 + 4.0 * u2m * t3 / 3.0 + 2.0 * up * t2 + tp) / (32.0 * xn * xn) _
               + (-3.0 * up * t6 - 8.0 * u2m * t5 _
               + (-6.0 * up * t4 + 4.0 * u2m * t3 + 12.0 * up * t2 + 15.0 * tp)) / (384.0 * xn * xn * xn)
    End Sub

    ''' <summary>
    ''' Probability for the noncentral t with n degrees of freedom and noncentrality lambda at the
    ''' point tp = tpnt(n, alpha). Two recursions, c1 and c2, each add two degrees of freedom per
    ''' pass and are summed into s1 and s2. Even n ends with nq(-lambda) minus scaled s2; odd n uses
    ''' the T function from tfunc2 and nq(-fl).
    ''' </summary>
    Public Sub ntq(ByVal alpha As Double, ByVal n As Integer, ByVal lambda As Double, _
                   ByVal eps As Double, ByRef q As Double)
        'Probability of Noncentral t-distribution
        Dim ra, bk, dg, dl, ee, fl, sg, h0, c1, c2, s1, s2 As Double
        Dim i As Integer
        Dim rt, xk, tp, tf, xn, pu As Double

        Call tpnt(n, alpha, eps, tp)
        xn = n
        ra = tp / Sqrt(xn)
        dl = ra * lambda
        ee = xn / (xn + tp * tp)
        sg = Sqrt(ee)
        fl = sg * lambda
        dg = dl * sg
        Call nq(dg, pu)
        rt = 0.398942280401433
        h0 = ra * sg * rt * Exp(-fl * fl / 2.0) * (1.0 - pu)
        c1 = ee * (dl * h0 + ra * rt * rt * Exp(-lambda * lambda / 2.0))
        c2 = ee * (dl * c1 + h0) / 2.0
        s1 = c1
        s2 = h0 + c2
        If n < 3 Then
            s1 = 0.0
            s2 = h0
        End If

        ' Each pass advances xk twice, so the loop from 5 in steps of 2 adds terms up to n; n = 3
        ' or 4 keep only the starting terms, and n below 3 keeps only h0.
        If n >= 5 Then
            xk = 2.0
            bk = 1.0
            For i = 5 To n Step 2
                xk = xk + 1.0
                bk = 1.0 / ((xk - 2.0) * bk)
                c1 = (xk - 1.0) / xk * ee * (bk * dl * c2 + c1)
                s1 = s1 + c1
                xk = xk + 1.0
                bk = 1.0 / ((xk - 2.0) * bk)
                c2 = (xk - 1.0) / xk * ee * (bk * dl * c1 + c2)
                s2 = s2 + c2
            Next i
        End If

        If n Mod 2 = 0 Then
            Call nq(-lambda, pu)
            q = pu - s2 / rt
        Else
            tf = tfunc2(fl, ra)
            Call nq(-fl, pu)
            q = pu - 2.0 * (tf + s1)
        End If
    End Sub

    ''' <summary>
    ''' Normal approximation: z is a series in dt = tp - lambda and tp in powers of 1 / n, and nqx
    ''' turns it into a tail probability.
    ''' </summary>
    Public Sub ntqx(ByVal alpha As Double, ByVal n As Integer, ByVal lambda As Double, ByRef q As Double)
        'Probability of Noncentral t-distribution (Approximation)
        Dim tp, dt, dt2, t2, t3, t4, t5, t6, xn, z As Double

        Call tpntx(n, alpha, tp)
        dt = tp - lambda
        xn = n
        dt2 = dt * dt
        t2 = tp * tp
        t3 = t2 * tp
        t4 = t3 * tp
        t5 = t4 * tp
        t6 = t5 * tp
        z = dt - (dt * t2 + tp) / (4.0 * xn) _
          + (3.0 * dt * t4 + (1.3333333333333333 * dt2 + 0.6666666666666666) * t3 + 2.0 * dt * t2 + tp) / (32.0 * xn * xn) _
          - (15.0 * dt * t6 + (20.0 * dt2 - 3.0) * t5 + 26.0 * dt * t4 - (4.0 * dt2 - 13.0) * t3 - 12.0 * dt * t2 - 15.0 * tp) / (384.0 * xn * xn * xn)
        Call nqx(z, q)
    End Sub

    ''' <summary>
    ''' Exact limits for the share of one kind among nn items when x of n drawn are of it: pu is the
    ''' least m / nn with hgp(nn, m, n, x) &lt;= alpha, and pl is 1 less the same limit for the other
    ''' kind (n - x of nn - m seen).
    ''' </summary>
    Public Sub hgci(ByVal alpha As Double, ByVal nn As Integer, ByVal n As Integer, ByVal x As Integer, _
                    ByRef p As Double, ByRef pl As Double, ByRef pu As Double)
        'Confidence Interval of Hypergeometric Distribution
        p = x / n
        pu = hgci_sub(alpha, nn, n, x) / nn
        pl = 1.0 - hgci_sub(alpha, nn, n, n - x) / nn
    End Sub

    ''' <summary>
    ''' Searches integer m by secant steps, kept inside the bracket lo..hi known so far (else
    ''' halving it), for the least m where hgp(nn, m, n, x) is at or below alpha, for up to 20
    ''' steps. If no step reaches alpha, mu stays at Fix(x / n * nn).
    ''' </summary>
    Private Function hgci_sub(ByVal alpha As Double, ByVal nn As Integer, ByVal n As Integer, ByVal x As Integer) As Integer
        'Upper Limit of Hypergeometric Count
        Dim stp, d1, d2 As Double
        Dim it, m1, m2 As Integer
        Dim m0, mu, lo, hi As Integer
        Dim q1, q2 As Double

        ' m0 scales the sample share to the population; x = 3 of n = 10 with nn = 50 starts the
        ' search at m = 15.
        m0 = Convert.ToInt32(Fix(x / n * nn))
        mu = m0
        m1 = m0
        lo = 0
        hi = nn
        For it = 1 To 20
            Call hgp(nn, m1, n, x, q1)
            d1 = q1 - alpha
            m2 = m1 + 1
            Call hgp(nn, m2, n, x, q2)
            d2 = q2 - alpha
            ' stp is the secant step estimated from the two trials one unit apart, applied from
            ' m2.
            stp = d2 * (m2 - m1) / (d2 - d1)

            ' Stops where the two trials straddle alpha; otherwise they narrow the bracket.
            If d1 > 0.0 And d2 <= 0.0 Then
                mu = m2
                Exit For
            ElseIf d1 > 0.0 Then
                lo = m2
            Else
                hi = m1
            End If

            ' The secant target is used only when it lies in [lo, hi); otherwise the midpoint (lo
            ' + hi) \ 2 is tried.
            If m2 - stp >= lo And m2 - stp < hi Then
                m1 = Convert.ToInt32(Fix(m2 - stp))
            Else
                m1 = (lo + hi) \ 2
            End If
        Next it

        Return mu
    End Function

    ''' <summary>
    ''' Normal-approximation interval for the share x / n with a finite population factor: the
    ''' limits are (cen -/+ wid) / (n + dv), with centre x + dv / 2 and half-width sqrt(dv (x (1 -
    ''' p) + dv / 4)).
    ''' </summary>
    Public Sub hgcix(ByVal alpha As Double, ByVal nn As Integer, ByVal n As Integer, ByVal x As Integer, _
                     ByRef p As Double, ByRef pl As Double, ByRef pu As Double)
        'Confidence Interval of Hypergeometric Distribution (Approximation)
        Dim cen, wid, den, dv, up As Double

        p = 0.0
        pl = 0.0
        pu = 0.0

        If nn < 1 Or n < 1 Then
            Exit Sub
        End If

        p = x / n
        Call npnt(alpha, 1.0E-15, up)
        ' dv = up^2 (nn - n) / (nn - 1) falls to 0 as n approaches nn, and both limits then
        ' collapse to x / n.
        dv = up * up * (nn - n) / (nn - 1)
        cen = x + dv / 2.0
        wid = Sqrt(dv * (x * (1.0 - p) + dv / 4.0))
        den = n + dv
        pl = (cen - wid) / den
        pu = (cen + wid) / den
    End Sub

    ''' <summary>
    ''' Same as hgcix with x replaced by x + 0.5 in the centre and width, which is a continuity
    ''' correction.
    ''' </summary>
    Public Sub hgcix2(ByVal alpha As Double, ByVal nn As Integer, ByVal n As Integer, ByVal x As Integer, _
                      ByRef p As Double, ByRef pl As Double, ByRef pu As Double)
        'Confidence Interval of Hypergeometric Distribution (Approximation, Continuity)
        Dim cen, wid, den, dv, xc, up As Double

        p = 0.0
        pl = 0.0
        pu = 0.0

        If nn < 1 Or n < 1 Then
            Exit Sub
        End If

        p = x / n
        Call npnt(alpha, 1.0E-15, up)
        dv = up * up * (nn - n) / (nn - 1)
        xc = x + 0.5
        cen = xc + dv / 2.0
        wid = Sqrt(dv * (xc * (1.0 - xc / n) + dv / 4.0))
        den = n + dv
        pl = (cen - wid) / den
        pu = (cen + wid) / den
    End Sub

    ''' <summary>
    ''' Upper tail by symmetry: at least x of the first kind among n drawn means at most n - x of
    ''' the other nn - mm, which hgp evaluates as a lower tail.
    ''' </summary>
    Public Function hgq(ByVal nn As Integer, ByVal mm As Integer, ByVal n As Integer, ByVal x As Integer, _
                        ByRef q As Double) As Integer
        'Upper Probability of Hypergeometric Distribution
        Return hgp(nn, nn - mm, n, n - x, q)
    End Function

    ''' <summary>
    ''' Normal approximation of the upper tail with continuity correction (x - 0.5) / n and finite
    ''' population factor. Returns 1 with q = 0 when nn does not exceed n or mm, and q = 0 when x
    ''' exceeds min(n, mm).
    ''' </summary>
    Public Function hgqx(ByRef nn As Integer, ByRef mm As Integer, ByRef n As Integer, ByRef x As Integer, _
                         ByRef q As Double) As Integer
        'Upper Probability of Hypergeometric Distribution (Approximation)
        Dim fpc As Double
        Dim mmin As Integer
        Dim qn, pd, pp, z As Double

        If nn <= n Or nn <= mm Then
            q = 0.0
            Return 1
        End If

        If n < mm Then
            mmin = n
        Else
            mmin = mm
        End If

        If x > mmin Then
            q = 0.0
            Return 0
        End If

        pd = (x - 0.5) / n
        pp = mm / nn
        fpc = (nn - n) / (nn - 1)
        z = Sqrt(n) * (pp - pd) / Sqrt(pp * (1.0 - pp) * fpc)
        Call nq(z, qn)
        q = 1.0 - qn
        Return 0
    End Function

    ''' <summary>
    ''' Lower tail P(X &lt;= x) of the count of the first kind (mm of nn) in n draws. It starts from
    ''' the probability of the smallest possible count, in logs via lpfact, and steps up with P(k +
    ''' 1) / P(k) = (mm - k)(n - k) / ((k + 1)(nn - mm - n + k + 1)). Returns 1 with p = 0 when nn
    ''' does not exceed n or mm.
    ''' </summary>
    Public Function hgp(ByVal nn As Integer, ByVal mm As Integer, ByVal n As Integer, ByVal x As Integer, _
                        ByRef p As Double) As Integer
        'Lower Probability of Hypergeometric Distribution
        Dim xa, xb, xc, xd, le As Double
        Dim i, i0, mmin As Integer

        If nn <= n Or nn <= mm Then
            p = 0.0
            Return 1
        End If

        If n < mm Then
            mmin = n
        Else
            mmin = mm
        End If

        If x >= mmin Then
            p = 1.0
            Return 0
        End If

        xa = mm
        xb = n
        xc = 1.0

        ' The smallest count is 0 when n + mm <= nn, otherwise n + mm - nn, with the ratio terms
        ' started there. nn = 5, mm = 2, n = 2, x = 0 give le = ln 6 - ln 20 and p = 0.3, which is
        ' C(3, 2) / C(5, 2).
        If n + mm <= nn Then
            i0 = 1
            xd = nn - mm - n + 1
            le = lpfact(nn - mm, n) - lpfact(nn, n)
        Else
            i0 = n + mm - nn + 1
            xa = nn - n
            xb = nn - mm
            xc = i0
            xd = 1.0
            le = lpfact(mm, nn - n) - lpfact(nn, nn - n)
        End If

        ' i0 - 1 is the smallest possible count: x below it gives 0, and x equal to it sums only
        ' the starting term.
        If x < i0 - 1 Then
            p = 0.0
            Return 0
        End If

        p = Exp(le)
        For i = i0 To x
            ' le moves from log P(count i - 1) to log P(count i) by adding the log of the ratio;
            ' xa, xb, xc and xd then step for the next count.
            le = le + Log(xa) + Log(xb) - Log(xc) - Log(xd)
            p = p + Exp(le)
            xa = xa - 1.0
            xb = xb - 1.0
            xc = xc + 1.0
            xd = xd + 1.0
        Next i

        Return 0
    End Function

    ''' <summary>
    ''' ln of fact (fact - 1) ... over min(fact, nfact) factors, a falling factorial; lpfact(5, 2) =
    ''' ln 20. A non-positive argument gives 0.
    ''' </summary>
    Public Function lpfact(ByRef fact As Integer, ByRef nfact As Integer) As Double
        'Logarithm of Partial Factorial
        Dim xf, s As Double
        Dim i, nmin As Integer

        If fact < 1 OrElse nfact < 1 Then
            Return 0.0
        End If

        If fact >= nfact Then
            nmin = nfact
        Else
            nmin = fact
        End If

        xf = fact
        s = Log(xf)
        For i = 2 To nmin
            xf = xf - 1.0
            s = s + Log(xf)
        Next i

        Return s
    End Function

    ''' <summary>
    ''' Closed-form normal approximation of the lower tail, built from 2/3 powers of x + 2/3, x +
    ''' 1/3 and the other cell counts and scaled by sg = sqrt(n (nn - n) mm (nn - mm) / nn^3), which
    ''' is formed in logs. p = 1 - nq(z).
    ''' </summary>
    Public Function hgpx(ByVal nn As Integer, ByVal mm As Integer, ByVal n As Integer, ByVal x As Integer, _
                         ByRef p As Double) As Integer
        'Lower Probability of Hypergeometric Distribution (Approximation)
        Dim xa, xb, sg, qn, z As Double

        If nn <= n Or nn <= mm Then
            p = 0.0
            Return 1
        End If

        xa = x + 0.6666666666666666
        xb = x + 0.3333333333333333
        sg = Sqrt(Exp(Log(n) + Log(nn - n) + Log(mm) + Log(nn - mm) - 3.0 * Log(nn)))
        z = 3.0 / (2.0 * sg ^ 0.3333333333333333 * nn ^ 0.6666666666666666) _
          * ((xa * ((nn - mm - n) + xa)) ^ 0.6666666666666666 - ((mm - xb) * (n - xb)) ^ 0.6666666666666666)
        Call nq(z, qn)
        p = 1.0 - qn
        Return 0
    End Function

    ''' <summary>
    ''' Exact interval through F points: pu = n1 F / (n2 + n1 F) with n1 = 2(x + 1) and n2 = 2(n -
    ''' x); pl uses the mirrored degrees of freedom. x = 0 gives pl = 0 and x = n gives pu = 1.
    ''' </summary>
    Public Sub bici(ByVal alpha As Double, ByVal n As Integer, ByVal x As Integer, _
                    ByRef p As Double, ByRef pl As Double, ByRef pu As Double)
        'Confidence Interval of Binomial Distribution
        Dim fv As Double
        Dim n1, n2 As Integer

        p = 0.0
        pl = 0.0
        pu = 0.0

        If n < 1 Then
            Exit Sub
        End If

        p = x / n
        n1 = 2 * (x + 1)
        n2 = 2 * (n - x)
        Call fpnt(n1, n2, alpha, 1.0E-15, fv)
        pu = If(x < n, n1 * fv / (n2 + n1 * fv), 1.0)
        n1 = 2 * (n - x + 1)
        n2 = 2 * x
        Call fpnt(n1, n2, alpha, 1.0E-15, fv)
        pl = If(x > 0, n2 / (n2 + n1 * fv), 0.0)
    End Sub

    ''' <summary>
    ''' Same limits as bici, but each F point fv is taken in closed form from the normal point up
    ''' instead of from fpnt; a1 = 2 / (9 n1) and a2 = 2 / (9 n2) are the cube-root terms for the
    ''' two degrees of freedom.
    ''' </summary>
    Public Sub bicix(ByRef alpha As Double, ByRef n As Integer, ByRef x As Integer, _
                     ByRef p As Double, ByRef pl As Double, ByRef pu As Double)
        'Confidence Interval of Binomial Distribution (Approximation)
        Dim a1, b1, c1, a2, b2, c2, fv As Double
        Dim n1, n2 As Integer
        Dim up, u2 As Double

        p = 0.0
        pl = 0.0
        pu = 0.0

        If n < 1 Then
            Exit Sub
        End If

        p = x / n
        Call npnt(alpha, 1.0E-15, up)
        u2 = up * up

        n1 = 2 * (x + 1)
        n2 = 2 * (n - x)
        a1 = 2.0 / (9 * n1)
        c1 = 1.0 - a1
        b1 = c1 * c1
        a2 = 2.0 / (9 * n2)
        c2 = 1.0 - a2
        b2 = c2 * c2
        fv = ((c1 * c2 + up * Sqrt(b1 * a2 + b2 * a1 - a1 * a2 * u2)) / (b2 - a2 * u2)) ^ 3.0
        pu = If(x < n, n1 * fv / (n2 + n1 * fv), 1.0)

        n1 = 2 * (n - x + 1)
        n2 = 2 * x
        a1 = 2.0 / (9 * n1)
        c1 = 1.0 - a1
        b1 = c1 * c1
        a2 = 2.0 / (9 * n2)
        c2 = 1.0 - a2
        b2 = c2 * c2
        fv = ((c1 * c2 + up * Sqrt(b1 * a2 + b2 * a1 - a1 * a2 * u2)) / (b2 - a2 * u2)) ^ 3.0
        pl = If(x > 0, n2 / (n2 + n1 * fv), 0.0)
    End Sub

    ''' <summary>
    ''' Upper binomial tail through the beta distribution: bp is called with 2x and 2(n - x + 1)
    ''' degrees of freedom at p.
    ''' </summary>
    Public Sub biq(ByVal x As Integer, ByVal n As Integer, ByVal p As Double, ByRef q As Double)
        'Upper Probability of Binomial Distribution
        Dim dens As Double
        Dim n1, n2 As Integer

        n1 = 2 * x
        n2 = 2 * (n - x + 1)
        Call bp(n1, n2, p, q, dens)
    End Sub

    ''' <summary>
    ''' P(X &lt;= a, Y &lt;= b) by inclusion and exclusion: 1 - P(X &gt; a) - P(Y &gt; b) + P(X &gt;
    ''' a, Y &gt; b).
    ''' </summary>
    Public Sub lp(ByVal a As Double, ByVal b As Double, ByVal rho As Double, ByRef p As Double)
        'Lower Probability of Bivariate Normal Distribution
        Dim qa, qb, qab As Double

        Call nq(a, qa)
        Call nq(b, qb)
        Call lq(a, b, rho, qab)
        p = 1.0 - qa - qb + qab
    End Sub

    ''' <summary>
    ''' P(X &gt; h, Y &gt; v) for standard normals with correlation rho. rho at or beyond -1 or 1
    ''' reduces to single tails, and a zero threshold goes straight to lq0. Otherwise the result is
    ''' two lq0 terms in |h| and |v| with adjusted correlations rh and rv, corrected afterwards for
    ''' the signs of h and v.
    ''' </summary>
    Public Sub lq(ByVal h As Double, ByVal v As Double, ByVal rho As Double, ByRef q As Double)
        'Upper Probability of Bivariate Normal Distribution
        Dim den, ha, qh, q1, qv, q2, rh, r, rv, va As Double

        Call nq(h, qh)
        Call nq(v, qv)

        If rho <= -1.0 Then
            If h + v >= 0.0 Then
                q = 0.0
                Exit Sub
            End If
            q = qh + qv - 1.0
            Exit Sub
        End If

        If rho >= 1.0 Then
            If h > v Then
                q = qh
                Exit Sub
            End If
            q = qv
            Exit Sub
        End If

        If h = 0.0 Then
            Call lq0(v, rho, q)
            Exit Sub
        End If

        If v = 0.0 Then
            Call lq0(h, rho, q)
            Exit Sub
        End If

        r = rho
        ' When exactly one threshold is negative, the correlation used with the absolute values
        ' changes sign.
        If h < 0.0 Xor v < 0.0 Then
            r = -r
        End If
        ha = Abs(h)
        va = Abs(v)
        den = Sqrt(ha * ha - 2.0 * r * ha * va + va * va)
        rh = (r * ha - va) / den
        rv = (r * va - ha) / den
        Call lq0(ha, rh, q1)
        Call lq0(va, rv, q2)
        q = q1 + q2

        If h < 0.0 Then
            If v < 0.0 Then
                q = q + qh + qv - 1.0
            Else
                q = qv - q
            End If
        ElseIf v < 0.0 Then
            q = qh - q
        End If
    End Sub

    ''' <summary>
    ''' Upper probability with the other threshold at 0: T(h, r) + Q(h) / 2 with r = rho / sqrt(1 -
    ''' rho^2), where T comes from tfunc2; rho = 0 gives Q(h) / 2.
    ''' </summary>
    Private Sub lq0(ByVal h As Double, ByVal rho As Double, ByRef q As Double)
        'Upper Probability of Bivariate Normal Distribution (v = 0)
        Dim r, qh, tf As Double

        Call nq(h, qh)

        If rho <= -1.0 Then
            If h >= 0.0 Then
                q = 0.0
                Exit Sub
            End If
            q = qh - 0.5
            Exit Sub
        End If

        If rho >= 1.0 Then
            If h <= 0.0 Then
                q = 0.5
                Exit Sub
            End If
            q = qh
            Exit Sub
        End If

        r = rho / Sqrt(1.0 - rho * rho)
        tf = tfunc2(h, r)
        q = tf + 0.5 * qh
    End Sub

    ''' <summary>
    ''' Series for the T function named in the header. For a &lt; 1 it sums directly. Otherwise it
    ''' uses T(h, a) = (Q(h) + Q(a h)) / 2 - Q(h) Q(a h) - T(a h, 1 / a), with Q from nq. The terms
    ''' alternate in sign with powers of b^2 and stop below 2e-16 or after 800 terms.
    ''' </summary>
    Public Function tfunc(ByRef h As Double, ByRef a As Double) As Double
        'Owen's T Function
        Dim b, c, d, e, f, g, hs As Double
        Dim k As Integer
        Dim cf, ss, hh, ex, s As Double

        If a < 1.0 Then
            b = a
            hs = h
        Else
            b = 1.0 / a
            hs = a * h
        End If
        c = b * b
        hh = hs * hs * 0.5
        e = Log(hh)
        ex = Exp(-hh)
        ss = 1.0 - ex
        f = 0.0
        cf = -c
        For k = 1 To 800
            g = k
            f = f - Log(g) + e
            ex = ex + Exp(-hh + f)
            d = cf * (1.0 - ex) / (2.0 * g + 1.0)
            ss = ss + d
            If Abs(d) < 2.0E-16 Then
                Exit For
            End If
            cf = -cf * c
        Next k

        s = (Atan(b) - ss * b) * 0.15915494309189535
        If a <= 1.0 Then
            Return s
        End If

        Call nq(h, c)
        Call nq(hs, hh)
        s = (c + hh) * 0.5 - c * hh - s
        Return s
    End Function

    ''' <summary>
    ''' Same series as tfunc with a 1e-15 limit. It works on |a| and negates the result for negative
    ''' a. h = 0 takes a closed form whose Atan argument, b / sqrt(1 - b^2), equals a.
    ''' </summary>
    Public Function tfunc2(ByRef h As Double, ByRef a As Double) As Double
        'Owen's T Function
        Dim b, c, aa, hh, lh, ex, ss, f, hs As Double
        Dim l As Integer
        Dim d, cf, s As Double

        If h = 0.0 Then
            b = a / Sqrt(1.0 + a * a)
            s = 0.15915494309189535 * Atan(b / Sqrt(-b * b + 1.0))
            Return s
        End If

        aa = Abs(a)
        If aa <= 1.0 Then
            b = aa
            hs = h
        Else
            b = 1.0 / aa
            hs = aa * h
        End If
        c = b * b
        hh = hs * hs * 0.5
        lh = Log(hh)
        ex = Exp(-hh)
        ss = 1.0 - ex
        f = 0.0
        cf = -c
        For l = 1 To 800
            f = f - Log(l) + lh
            ex = ex + Exp(-hh + f)
            d = cf * (1.0 - ex) / (2 * l + 1)
            ss = ss + d
            If Abs(d) <= 1.0E-15 Then
                Exit For
            End If
            cf = -cf * c
        Next l

        s = 0.15915494309189535 * (Atan(b) - ss * b)
        If aa > 1.0 Then
            Call nq(h, c)
            Call nq(hs, hh)
            s = (c + hh) / 2.0 - c * hh - s
        End If

        If a < 0.0 Then
            s = -s
        End If
        Return s
    End Function

    ''' <summary>
    ''' Converts the beta point through x = n / (n + t^2); q is one-sided, hence twice the smaller
    ''' tail. q &gt; 0.5 gives a negative point.
    ''' </summary>
    Public Sub tpnt(ByVal n As Integer, ByVal q As Double, ByVal eps As Double, ByRef t As Double)
        'Percentage Point of t-distribution
        Dim q2 As Double

        q2 = 2.0 * Min(q, 1.0 - q)
        Call bpnt(n, 1, q2, eps, t)
        t = Sqrt((1.0 - t) * n / t)
        If q > 0.5 Then
            t = -t
        End If
    End Sub

    ''' <summary>
    ''' Closed-form t point: a normal point z from a cubic in (-ln pq)^(1/3), then a series in 1 /
    ''' n; q = 0.5 returns 0, and q above 0.5 gives a negative point.
    ''' </summary>
    Public Sub tpntx(ByVal n As Integer, ByVal q As Double, ByRef t As Double)
        'Percentage Point of t-distribution (Approximation)
        Dim lg, pq, xn, z, z2 As Double

        Select Case q
            Case Is < 0.5
                pq = q
            Case Is > 0.5
                pq = 1.0 - q
            Case Else
                t = 0.0
                Exit Sub
        End Select

        xn = n
        lg = (-Log(pq)) ^ 0.3333333333333333
        z = ((0.075 * lg - 0.151) * lg + 2.991) * lg - 2.578
        z2 = z * z
        t = 1.0 + (z2 + 1.0) / (4.0 * xn) _
          + ((5.0 * z2 + 16.0) * z2 + 3.0) / (96.0 * xn * xn) _
          + (((3.0 * z2 + 19.0) * z2 + 17.0) * z2 - 15.0) / (384.0 * xn * xn * xn) _
          + ((((79.0 * z2 + 776.0) * z2 + 1482.0) * z2 - 1920.0) * z2 - 945.0) / (92160.0 * xn * xn * xn * xn)
        t = t * z
        If q > 0.5 Then
            t = -t
        End If
    End Sub

    ''' <summary>
    ''' Upper t tail from the lower beta probability at x = n / (n + t^2). bp gives the two-sided
    ''' tail, which is halved; for negative t the result is 1 minus that.
    ''' </summary>
    Public Sub tq(ByVal n As Integer, ByVal t As Double, ByRef q As Double)
        'Upper Probability of t-distribution
        Dim dens, xb As Double

        xb = n / (n + t * t)
        Call bp(n, 1, xb, q, dens)
        q = q * 0.5
        If t < 0.0 Then
            q = 1.0 - q
        End If
    End Sub

    ''' <summary>
    ''' As tq for a real degree of freedom u, using ibeta(u / 2, 1 / 2); the result is half the
    ''' two-sided tail for |t|.
    ''' </summary>
    Public Sub tq2(ByVal u As Double, ByVal t As Double, ByRef q As Double)
        'Upper Probability of t-distribution (Real Degree of Freedom)
        Dim ha, hb, dens, xb As Double

        ha = 0.5 * u
        hb = 0.5
        xb = u / (u + t * t)
        Call ibeta(ha, hb, xb, q, dens)
        q = q * 0.5
    End Sub

    ''' <summary>
    ''' Regularized incomplete beta by a power series, run on whichever of x and 1 - x is below 0.5
    ''' (swapping a and b) and complemented back when x &gt;= 0.5. d is the density at the point
    ''' used. ier = 0 once a term drops below 1e-13 within 61 terms.
    ''' </summary>
    Public Function ibeta(ByVal a As Double, ByVal b As Double, ByVal x As Double, _
                          ByRef p As Double, ByRef d As Double) As Integer
        'Incomplete Beta Function
        Dim aa, bb, fh, term As Double
        Dim i, ier As Integer
        Dim sum, xx As Double

        sum = 1.0
        term = 1.0
        If x < 0.5 Then
            aa = a
            bb = b
            xx = x
        Else
            aa = b
            bb = a
            xx = 1.0 - x
        End If

        d = Exp((aa - 1.0) * Log(xx) + (bb - 1.0) * Log(1.0 - xx) + lgamm(aa + bb) - lgamm(aa) - lgamm(bb))

        ier = 1
        For i = 1 To 61
            fh = i - 1
            term = term * (aa + bb + fh) * xx / (aa + 1.0 + fh)
            sum = sum + term
            If term < 0.0000000000001 Then
                ier = 0
                Exit For
            End If
        Next i

        p = d * sum * xx * (1.0 - xx) / aa
        If x >= 0.5 Then
            p = 1.0 - p
        End If
        Return ier
    End Function

    ''' <summary>
    ''' Chi-square point for a real degree of freedom u: starts from x2pntx at u rounded to a whole
    ''' number and refines by secant steps on x2q2, as in maxtpnt.
    ''' </summary>
    Public Sub x2pnt2(ByVal u As Double, ByVal q As Double, ByVal eps As Double, ByRef x2 As Double)
        'Percentage Point of Chi-square Distribution (Real Degree of Freedom)
        Dim del, stp, d1, d2 As Double
        Dim hstep As Double = 0.00000001
        Dim it As Integer
        Dim nu As Integer
        Dim qv As Double

        nu = Convert.ToInt32(Fix(u + 0.5))
        Call x2pntx(nu, q, x2)
        For it = 1 To 100
            Call x2q2(u, x2, qv)
            d1 = qv - q
            If Abs(d1) <= eps Then
                Exit Sub
            End If

            x2 = x2 + hstep
            Call x2q2(u, x2, qv)
            d2 = qv - q
            If Abs(d2) <= eps Then
                Exit Sub
            End If

            del = (d2 - d1) / hstep
            stp = d2 / del
            If Abs(stp) <= eps Then
                Exit Sub
            End If

            x2 = x2 - stp
        Next it
    End Sub

    ''' <summary>
    ''' n = 2 has the exact form -2 ln q, and n = 1 squares the normal point at q / 2. Larger n
    ''' start from an expansion in the normal point z and powers of 1 / sqrt(n), then take up to 10
    ''' second-order steps.
    ''' </summary>
    Public Sub x2pnt(ByVal n As Integer, ByVal q As Double, ByVal eps As Double, ByRef x2 As Double)
        'Percentage Point of Chi-square Distribution
        Dim dens, deriv As Double
        Dim i As Integer
        Dim cf() As Double
        Dim qv, stp, disc, z, z2 As Double

        If n = 2 Then
            x2 = -Log(q) * 2.0
            Exit Sub
        End If

        If n < 2 Then
            qv = 0.5 * q
            Call npnt(qv, eps, z)
            x2 = z * z
            Exit Sub
        End If

        ReDim cf(9)
        Call npnt(q, eps, z)
        z2 = z * z
        cf(1) = (z2 - 7.0) * z / 36.0
        cf(2) = ((-3.0 * z2 - 7.0) * z2 + 16.0) / 810.0
        cf(3) = ((9.0 * z2 + 256.0) * z2 - 433.0) * z / 38880.0
        cf(4) = (((12.0 * z2 - 243.0) * z2 - 923.0) * z2 + 1472.0) / 204120.0
        cf(5) = (((-3753.0 * z2 - 4353.0) * z2 + 289517.0) * z2 + 289717.0) * z / 146966400.0
        cf(6) = ((((270.0 * z2 + 4614.0) * z2 - 9513.0) * z2 - 104989.0) * z2 + 35968.0) / 55112400.0
        cf(7) = ((((-5139.0 * z2 - 547848.0) * z2 - 2742210.0) * z2 + 7016224.0) * z2 + 375013259.0) * z / 358400.0 / 59049.0
        cf(8) = (((((-364176.0 * z2 + 6208146.0) * z2 + 125735778.0) * z2 + 303753831.0) * z2 - 672186949.0) * z2 - 2432820224.0) / 17537553.0 / 112000.0
        cf(9) = (((((199112985.0 * z2 + 1885396761.0) * z2 - 31857434154.0) * z2 - 287542736226.0) * z2 - 556030221167.0) * z2 + 487855454729.0) * z / 2087956777984000.0
        x2 = n + 1.4142135623731 * Sqrt(n) * z + (z2 - 1.0) / 3.0 * 2.0
        For i = 1 To 9
            x2 = x2 + Sqrt(2.0 ^ (i + 2) * n ^ (-i)) * cf(i)
        Next i

        For i = 1 To 10
            Call x2q(n, x2, qv, dens)
            deriv = dens * ((n * 0.5 - 1.0) / x2 - 0.5)
            ' The step is the smaller root of deriv stp^2 / 2 + dens stp + (q - qv) = 0; a
            ' non-positive discriminant falls back to -dens / deriv.
            disc = dens * dens - (q - qv) * deriv * 2.0
            If disc <= 0.0 Then
                stp = -dens / deriv
            Else
                stp = (q - qv) * 2.0 / (-dens - Sqrt(disc))
            End If
            x2 = x2 + stp
            If Abs(stp) <= eps Then
                Exit Sub
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Closed form: n = 2 is exact, n = 1 comes from the normal point at q / 2, and otherwise x2 =
    ''' n (1 - w + z sqrt(w))^3 with w = 2 / (9 n), so n = 9 gives w = 2 / 81.
    ''' </summary>
    Public Sub x2pntx(ByVal n As Integer, ByVal q As Double, ByRef x2 As Double)
        'Percentage Point of Chi-square Distribution (Approximation)
        Dim w, z As Double

        If n = 2 Then
            x2 = -Log(q) * 2.0
            Exit Sub
        End If

        If n < 2 Then
            w = 0.5 * q
            Call npntx(w, z)
            x2 = z * z
            Exit Sub
        End If

        w = 2.0 / (9 * n)
        Call npntx(q, z)
        x2 = n * (1.0 - w + z * Sqrt(w)) ^ 3.0
    End Sub

    ''' <summary>
    ''' Upper chi-square tail for whole n by a finite series. Even n starts from exp(-x2 / 2) and
    ''' odd n from 2 Q(sqrt(x2)); each added term is the previous one times x2 / i. dens is the
    ''' density at x2. n = 4, x2 = 2 give q = 2 e^-1 = 0.736 and dens = e^-1 / 2 = 0.184.
    ''' </summary>
    Public Sub x2q(ByVal n As Integer, ByVal x2 As Double, ByRef q As Double, ByRef dens As Double)
        'Upper Probability of Chi-square Distribution
        Dim lt As Double
        Dim i, i0, nmax As Integer
        Dim term As Double

        If x2 <= 0.0 Then
            q = 1.0
            dens = 0.0
            Exit Sub
        End If

        If n Mod 2 > 0 Then
            term = Sqrt(x2)
            Call nq(term, q)
            q = 2.0 * q
            lt = -0.5 * (Log(x2) + x2 + 0.4515827052894549)
            i0 = 1
        Else
            q = Exp(-0.5 * x2)
            lt = -0.5 * x2
            i0 = 2
        End If

        nmax = n - 2
        If nmax > 0 Then
            For i = i0 To nmax Step 2
                lt = lt + Log(x2 / i)
                ' A term whose log is -50 or below is added as 0 rather than passed to Exp.
                If lt + 50.0 <= 0.0 Then
                    term = 0.0
                Else
                    term = Exp(lt)
                End If
                q = q + term
            Next i
        End If

        dens = Exp(lt) * 0.5
    End Sub

    ''' <summary>
    ''' Cube-root normal approximation z = ((x2 / n)^(1/3) - (1 - w)) / sqrt(w), with w = 2 / (9 n)
    ''' and the tail from nqx; n &lt;= 0 gives 0 and x2 &lt;= 0 gives 1.
    ''' </summary>
    Public Sub x2qx(ByVal n As Integer, ByVal x2 As Double, ByRef q As Double)
        'Upper Probability of Chi-square Distribution (Approximation)
        Dim w, z As Double

        If n <= 0 Then
            q = 0.0
            Exit Sub
        End If

        If x2 <= 0.0 Then
            q = 1.0
            Exit Sub
        End If

        w = 2.0 / (9 * n)
        z = ((x2 / n) ^ 0.3333333333333333 - (1.0 - w)) / Sqrt(w)
        Call nqx(z, q)
    End Sub

    ''' <summary>
    ''' Upper chi-square tail for a real u, as the complement of the lower regularized gamma at (u /
    ''' 2, x2 / 2) from igamm.
    ''' </summary>
    Public Sub x2q2(ByVal u As Double, ByVal x2 As Double, ByRef q As Double)
        'Upper Probability of Chi-square Distribution (Real Degree of Freedom)
        Dim ha, dens, hx As Double

        ha = u / 2.0
        hx = x2 / 2.0
        Call igamm(ha, hx, q, dens)
    End Sub

    ''' <summary>
    ''' Lower regularized gamma from the series x^alpha e^-x / Gamma(alpha + 1) * sum x^k / ((alpha
    ''' + 1) ... (alpha + k)), whose terms are all positive; q is its complement and d the gamma
    ''' density. ier = 1 if 500 terms do not bring one down to 1e-15.
    ''' </summary>
    Public Function igamm(ByVal alpha As Double, ByVal x As Double, ByRef q As Double, ByRef d As Double) As Integer
        'Incomplete Gamma Function
        Dim term, gm As Double
        Dim i, ier As Integer
        Dim s As Double

        term = 1.0
        gm = gamma(alpha)
        s = 1.0
        ier = 1
        For i = 1 To 500
            term = term * x / (alpha + i)
            s = s + term
            If Abs(term) <= 1.0E-15 Then
                ier = 0
                Exit For
            End If
        Next i

        q = 1.0 - x ^ alpha * Exp(-x) * s / (alpha * gm)
        d = x ^ (alpha - 1.0) * Exp(-x) / gm
        Return ier
    End Function

    ''' <summary>
    ''' ln Gamma(y) by the asymptotic series for y &gt;= 8. Smaller y is shifted up by 8 and
    ''' corrected with ln(y (y + 1) ... (y + 7)), since Gamma(y + 8) is that product times Gamma(y).
    ''' </summary>
    Public Function lgamm(ByVal y As Double) As Double
        'Logarithm of Gamma Function
        Dim s1, s2, s, prod As Double
        Dim i, sgn As Integer
        Dim xs, w As Double

        If y >= 8.0 Then
            xs = y
            sgn = 1
        Else
            xs = y + 8.0
            sgn = -1
        End If

        w = 1.0 / (xs * xs)
        s1 = (xs - 0.5) * Log(xs) - xs + 0.918938533204673
        s2 = ((((0.000766345188 * w - 0.00059409561052) * w + 0.0007936431104845) * w - 0.00277777775657725) * w + 0.0833333333333169) / xs
        s = s1 + s2
        If sgn >= 0 Then
            Return s
        End If

        ' After the step back, prod = (y + 7)(y + 6) ... y, eight factors.
        xs = xs - 1.0
        prod = xs
        For i = 1 To 7
            prod = prod * (xs - i)
        Next i
        Return s - Log(prod)
    End Function

    ''' <summary>
    ''' Gamma(x) as a product built from the whole part of x times a rational function of its
    ''' fractional part; the rational part is 1 at fraction 0. For x = 3, prod = 4 * 3 * 2 / (3 * 4)
    ''' = 2 = Gamma(3).
    ''' </summary>
    Public Function gamma(ByVal x As Double) As Double
        'Gamma Function
        Dim prod, xs, num, den As Double

        xs = x
        prod = 1.0 / (x * (x + 1.0))
        Do
            xs = xs - 1.0
            If xs < 0.0 Then
                Exit Do
            End If
            prod = prod * (xs + 2.0)
        Loop

        xs = x - Fix(x)
        num = (((-45.3010476515162 * xs - 261.028495061646) * xs - 1817.79919115643) * xs - 4954.76897267727) * xs - 13572.6501110369
        den = ((((((1.0 * xs - 16.1616062977346) * xs + 93.7769173224393) * xs - 124.794725622738) * xs - 931.178504559348) * xs + 3440.69924134645) * xs + 783.534880055955) * xs - 13572.6501110369
        Return prod * num / den
    End Function

    ''' <summary>
    ''' F point from the beta point with the degrees of freedom swapped: f = (1 - x) n2 / (n1 x).
    ''' </summary>
    Public Sub fpnt(ByVal n1 As Integer, ByVal n2 As Integer, ByVal q As Double, ByVal eps As Double, ByRef f As Double)
        'Percentage Point of F-distribution
        Call bpnt(n2, n1, q, eps, f)
        f = (1.0 - f) * n2 / (n1 * f)
    End Sub

    ''' <summary>
    ''' Upper F tail as a lower beta probability at n2 / (n2 + n1 f).
    ''' </summary>
    Public Sub fq(ByVal n1 As Integer, ByVal n2 As Integer, ByVal f As Double, ByRef q As Double)
        'Upper Probability of F-distribution
        Dim dens, xb As Double

        xb = n2 / (n2 + n1 * f)
        Call bp(n2, n1, xb, q, dens)
    End Sub

    ''' <summary>
    ''' Inverts bp. The start comes from bpnt_sub when one count is 1, or from a cube-root normal
    ''' formula otherwise, and is converted to x = na / (na + nb |x|). Up to 10 second-order steps,
    ''' as in x2pnt, then refine it; na = nb = 1 keeps the start.
    ''' </summary>
    Public Sub bpnt(ByVal na As Integer, ByVal nb As Integer, ByVal p As Double, ByVal eps As Double, ByRef x As Double)
        'Percentage Point of Beta Distribution
        Dim ya, yb, cc, dens As Double
        Dim it As Integer
        Dim pc, stp As Double

        If na < 1 Or nb < 1 Then
            x = 0.0
            Exit Sub
        End If

        If nb = 1 Then
            pc = 0.5 * p
            Call bpnt_sub(na, pc, eps, x)
        ElseIf na = 1 Then
            pc = (1.0 - p) * 0.5
            Call bpnt_sub(nb, pc, eps, x)
            x = 1.0 / x
        Else
            Call npnt(p, eps, x)
            ya = 1.0 - 2.0 / (9 * nb)
            yb = 1.0 - 2.0 / (9 * na)
            cc = yb * yb - (1.0 - yb) * x * x
            dens = Sqrt(Abs(ya * ya * yb * yb - cc * (ya * ya - (1.0 - ya) * x * x)))
            If p > 0.5 Then
                dens = -dens
            End If
            x = ((ya * yb + dens) / cc) ^ 3.0
        End If

        x = na / (na + nb * Abs(x))
        If na = 1 And nb = 1 Then
            Exit Sub
        End If

        For it = 1 To 10
            Call bp(na, nb, x, pc, dens)
            ya = dens * ((0.5 * na - 1.0) / x + (0.5 * nb - 1.0) / (1.0 - x))
            yb = dens * dens - 2.0 * (pc - p)
            If yb <= 0.0 Then
                stp = -dens / ya
            Else
                stp = 2.0 * (pc - p) / (-dens - Sqrt(yb))
            End If
            x = x + stp
            If Abs(stp) <= eps Then
                Exit For
            End If
        Next it
    End Sub

    ''' <summary>
    ''' Start values as a squared t-type point: n = 1 and n = 2 have closed forms in q, and larger n
    ''' use a series in the normal point z and powers of 1 / n.
    ''' </summary>
    Private Sub bpnt_sub(ByVal n As Integer, ByVal q As Double, ByVal eps As Double, ByRef x As Double)
        'Initial Value of Percentage Point of Beta Distribution
        Dim ang, xn, z2, z As Double

        Select Case n
            Case 1
                ang = PI * (0.5 - q)
                x = Sin(ang) / Cos(ang)
            Case 2
                ang = (1.0 - 2.0 * q) ^ 2.0
                x = Sqrt(2.0 * ang / (1.0 - ang))
            Case Else
                Call npnt(q, eps, z)
                xn = n
                z2 = z * z
                x = z + (z2 + 1.0) * z / (4.0 * xn) _
                  + ((5.0 * z2 + 16.0) * z2 + 3.0) * z / (96.0 * xn ^ 2.0) _
                  + (((3.0 * z2 + 19.0) * z2 + 17.0) * z2 - 15.0) * z / (384.0 * xn ^ 3.0) _
                  + ((((79.0 * z2 + 776.0) * z2 + 1482.0) * z2 - 1920.0) * z2 - 945.0) * z / (92160.0 * xn ^ 4.0) _
                  + (((((27.0 * z2 + 339.0) * z2 + 930.0) * z2 - 1782.0) * z2 - 765.0) * z2 + 17955.0) * z / (368640.0 * xn ^ 5.0)
        End Select

        x = x * x
    End Sub

    ''' <summary>
    ''' Lower probability of the beta distribution with parameters na / 2 and nb / 2 for whole na
    ''' and nb. The base case depends on which counts are odd, and each loop step raises one count
    ''' by 2 while updating the running density term. dens on return is the density at x, and 0 at
    ''' either end.
    ''' </summary>
    Public Sub bp(ByVal na As Integer, ByVal nb As Integer, ByVal x As Double, ByRef p As Double, ByRef dens As Double)
        'Lower Probability of Beta Distribution
        Dim xa, xb As Double
        Dim i, ib, ia As Integer
        Dim sq As Double

        sq = Sqrt(1.0 - x)
        ' ib and ia are 1 for odd and 2 for even counts: nb = 3 gives 2 - 3 + 2 = 1, and nb = 4
        ' gives 4 - 4 + 2 = 2.
        ib = Convert.ToInt32(2.0 * Fix(nb / 2.0) - nb + 2.0)
        ia = Convert.ToInt32(2.0 * Fix(na / 2.0) - na + 2.0)

        If ib <= 1 Then
            If ia <= 1 Then
                p = 1.0 - 0.6366197723675814 * Atan(sq / Sqrt(x))
                dens = 0.3183098861837907 * sq * Sqrt(x)
            Else
                p = 1.0 - sq
                dens = 0.5 * sq * x
            End If
        ElseIf ia <= 1 Then
            p = Sqrt(x)
            dens = 0.5 * (1.0 - x) * p
        Else
            p = x
            dens = x * (1.0 - x)
        End If

        xb = ib
        For i = ia To na Step 2
            xa = i
            If na <= i Then
                Exit For
            End If
            p = p - 2.0 / xa * dens
            dens = dens * x * (xb + xa) / xa
        Next i

        For i = ib To nb Step 2
            If nb <= i Then
                Exit For
            End If
            xb = i
            p = p + 2.0 / xb * dens
            dens = dens * (1.0 - x) * (xb + xa) / xb
        Next i

        If x = 1.0 Or x = 0.0 Then
            dens = 0.0
        Else
            dens = dens / (x * (1.0 - x))
        End If
    End Sub

    ''' <summary>
    ''' Normal point from an explicit start in w = -ln(4 pp (1 - pp)), refined by up to 10
    ''' second-order steps on nq. q above 0.5 is handled by symmetry, and q = 0.5 gives 0.
    ''' </summary>
    Public Sub npnt(ByVal q As Double, ByVal eps As Double, ByRef u As Double)
        'Percentage Point of Normal Distribution
        Dim deriv, dens As Double
        Dim i As Integer
        Dim pp As Double
        Dim qv, stp, disc As Double
        Dim w As Double

        If q = 0.5 Then
            u = 0.0
            Exit Sub
        End If

        If q > 0.5 Then
            pp = 1.0 - q
        Else
            pp = q
        End If

        w = -Log(pp * (1.0 - pp) * 4.0)
        u = Sqrt(w * (2.0611786 - 5.7262204 / (w + 11.640595)))
        For i = 1 To 10
            dens = Exp(-0.5 * u * u) * 0.3989422804014327
            deriv = -u * dens
            Call nq(u, qv)
            disc = dens * dens - (pp - qv) * deriv * 2.0
            If disc <= 0.0 Then
                stp = -dens / deriv
            Else
                stp = (pp - qv) * 2.0 / (-dens - Sqrt(disc))
            End If
            u = u + stp
            If Abs(stp) <= eps Then
                Exit For
            End If
        Next i

        If q > 0.5 Then
            u = -u
        End If
    End Sub

    ''' <summary>
    ''' One-line approximation u = sqrt(a polynomial in w times w), with w = -ln(4 q (1 - q)); q
    ''' above 0.5 gives a negative point.
    ''' </summary>
    Public Sub npntx(ByVal q As Double, ByRef u As Double)
        'Percentage Point of Normal Distribution (Approximation)
        Dim s As Double
        Dim w As Double

        w = -Log(4.0 * q * (1.0 - q))
        s = ((((((((((6.936233982E-13 * w + 3.657763036E-11) * w - 3.231081277E-09) * w + 8.360937017E-08) * w - 1.04527497E-06) * w + 5.824238515E-06) * w + 6.841218299E-06) * w - 0.0002250947176) * w - 0.0008364353589) * w + 0.03706987906) * w + 1.570796288) * w
        u = Sqrt(s)
        If q > 0.5 Then
            u = -u
        End If
    End Sub

    ''' <summary>
    ''' Upper normal tail. For |u| &gt; 3 a continued fraction for the tail is evaluated from its
    ''' 28th level back; otherwise a continued fraction for the central part is subtracted from 0.5.
    ''' Negative u uses 1 - q.
    ''' </summary>
    Public Sub nq(ByVal u As Double, ByRef q As Double)
        'Upper Probability of Normal Distribution
        Dim i, k As Integer
        Dim sgn, xa, x2, dens As Double

        sgn = -1.0
        xa = Abs(u)
        x2 = xa * xa
        dens = Exp(-0.5 * x2) * 0.3989422804014327
        q = 0.0
        k = 28

        If xa > 3.0 Then
            For i = 1 To 28
                q = k / (xa + q)
                k = k - 1
            Next i
            q = dens / (xa + q)
        Else
            For i = 1 To 28
                q = k * x2 / ((2 * k + 1) + sgn * q)
                sgn = -sgn
                k = k - 1
            Next i
            q = 0.5 - dens * xa / (1.0 - q)
        End If

        If u < 0.0 Then
            q = 1.0 - q
        End If
    End Sub

    ''' <summary>
    ''' Polynomial approximation q = 0.5 (1 + s)^-16 with s a polynomial in |u|; u = 0 gives 0.5.
    ''' </summary>
    Public Sub nqx(ByVal u As Double, ByRef q As Double)
        'Upper Probability of Normal Distribution (Approximation)
        Dim s As Double
        Dim xa As Double

        xa = Abs(u)
        s = (((((5.383E-06 * xa + 4.88906E-05) * xa + 3.80036E-05) * xa + 0.0032776263) * xa + 0.0211410061) * xa + 0.049867347) * xa
        q = 0.5 * (1.0 + s) ^ (-16.0)
        If u < 0.0 Then
            q = 1.0 - q
        End If
    End Sub

#End Region

End Module
