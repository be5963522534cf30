Option Explicit On

Imports System.Math

Module IntegLib

    ' iform : functional form
    '   1: integral_a-^(+a) f(x)dx
    '   2: integral_0-^(+inf) f(x)dx

    Public Const npow As Integer = 6

    ''' <summary>
    ''' Set by defint to the column l it used and by dehint to the point form it chose, 1 to 3.
    ''' </summary>
    Public iform As Integer

    ' neval : number of the evaluations of fx
    Public neval As Integer

    ' data points and weights for defint() and lauint()
    Public Const nlau As Integer = 257
    Public Const ndef As Integer = 608
    ''' <summary>
    ''' Row 0 is the centre node. Column 1 holds the nodes and column 2 holds 1 minus the column-1
    ''' node; defint picks the column with l.
    ''' </summary>
    Public defpt(ndef, 2), defwt(ndef) As Double
    Public laupt(nlau), lauwt(nlau) As Double

    ' local value
    Private Const half As Double = 0.5
    Private Const eps0 As Double = 1.0E-32
    ''' <summary>
    ''' Caps column-1 nodes just below 1, so a scaled node never lands exactly on the interval end.
    ''' </summary>
    Private Const a9 As Double = 0.999999999999999

    '------------------------------------------------------------------------------
    Sub fiab()
        ' do only once at initializing in the main procedure.
        ' this procedure calculate data points and weights for defint().
        ' they are not changed during the program, so save and use them for defint().
        '
        Dim tstep As Double = 0.0078125
        Dim xp, xm, expP1, sp, sm, u, epu, eq2mu, trans As Double
        Dim i As Integer

        ' The step in t is 2^-7 = 0.0078125, so after i steps xp = e^(i/128), and sp, sm are cosh
        ' t and sinh t. The last node, i = 608, sits at t = 4.75.
        expP1 = Exp(tstep)
        ' u is pi/2.
        u = 2.0 * Atan(1.0)
        defpt(0, 1) = 0.0
        defpt(0, 2) = 1.0
        defwt(0) = u
        xp = 1.0
        i = 1
        While i <= ndef
            xp *= expP1
            xm = 1.0 / xp
            sp = 0.5 * (xp + xm)
            sm = 0.5 * (xp - xm)
            epu = Exp(u * sm)
            eq2mu = 1.0 / epu
            trans = 2.0 / (epu + eq2mu)
            ' (epu - eq2mu)/2 * trans is sinh/cosh, that is tanh(u sinh t).
            defpt(i, 1) = (epu - eq2mu) / 2.0 * trans
            If defpt(i, 1) >= a9 Then
                defpt(i, 1) = a9
            End If
            ' 2e^(-y)/(e^y + e^(-y)) equals 1 - tanh(y); computing it this way keeps its digits
            ' where tanh is close to 1.
            defpt(i, 2) = eq2mu * trans
            ' The weight is the derivative of tanh(u sinh t) with respect to t.
            defwt(i) = u * sp * trans ^ 2
            i += 1
        End While
        defpt(ndef, 2) = defpt(ndef - 1, 2)

    End Sub

    '------------------------------------------------------------------------------
    Sub defint(ByVal func As IntegDelegate, ByVal a As Double, ByVal b As Double, ByVal eps As Double, ByVal l As Integer, ByRef v As Double)
        ' input: func : function to integrate, of the form
        '               Function sss(ByVal x As Double) As Double
        '               set e.g.) integfunc = New IntegDelegate(AddressOf func_name)
        '               or
        '               set e.g.) integfunc = AddressOf func_name (in VB)
        '        a    : start of closed interval I = [ a , b ].
        '        b    : end of closed interval.
        '        eps  : error bound; values smaller than eps0 are replaced by eps0.
        '        l    : column of the data points (1 or 2); other values are taken as 1.
        'output : v : the approximate of integrals
        '------------------------------------------------------------------------------

        Dim m, ichoice, itern, istep, iup, iilow, iiup As Integer
        Dim hold, hstep, ba2, abpa2, abma2, sum, abtol, errtol, aerrl, aerru, fcl, fcu As Double

        ' data points and weight for defpt(i,1) and defwt(i) are set at fiab()
        If l < 1 Or l > 2 Then
            l = 1
        End If
        iform = l
        ba2 = (b - a) / 2.0
        Select Case l
            Case 1
                abpa2 = (b + a) / 2.0
                abma2 = abpa2
            Case Else
                ' Column 2 holds d = 1 - t, so the points are a + ba2 * d and b - ba2 * d.
                abpa2 = a
                abma2 = b
        End Select
        aerrl = 0.0
        aerru = 0.0
        If Abs(eps) >= eps0 Then
            abtol = Abs(eps)
        Else
            abtol = eps0
        End If
        ' Successive levels are compared against 0.2 times the square root of the tolerance; eps =
        ' 1e-10 gives errtol = 2e-6.
        errtol = 0.2 * Sqrt(abtol)
        ' refer to [Davis & Rabinowitz 1967] about "three point rule of theory"
        ' and "convergence rate".
        hstep = half
        ' The coarsest pass takes every 64th node, a spacing of 64/128 = 0.5 in t, which matches
        ' hstep. Six halvings reach spacing 1, that is every node.
        ichoice = 64
        istep = ichoice
        ' if "sum" varies more frequently than level, then itern = 1.
        ' if level varies more frequently than "sum", then itern = 2.
        itern = 0
        iup = 0
        iilow = 0
        iiup = 0
        sum = func(defpt(0, l) * ba2 + abpa2) * defwt(0)
        ' neval is not reset here, so it keeps counting across calls.
        neval = neval + 1
        '
        ' In TDE62, DEFT, ACM263, and EINP115, the maximum level is set to 11, level 0 to 1,
        ' 1 to 2, ...,  10 to 1024, and the maximum number of function evaluations is 2047.
        ' This level ( m <= 11 ) corresponds to E_k <= 2^k * E_0 for k = 1,...,11.
        ' So E_k is very small for k > 11. TSNR342 and TSSQ616 specify that level m should
        ' be smaller than 11 both. defint() tests m <= 6 for reaching the convergence at
        ' level <= 6.
        '
        For m = ichoice To ndef Step istep
            ' Each side stops sampling after two consecutive weighted terms no larger than abtol.
            ' The index one step before that bounds the later levels for that side.
            If itern <= 1 Then
                fcu = func(defpt(m, l) * ba2 + abpa2) * defwt(m)
                neval = neval + 1
                sum += fcu
                If Abs(fcu) <= abtol Then
                    itern += 1
                    If itern >= 2 Then
                        iilow = m - istep
                    End If
                Else
                    itern = 0
                End If
            End If
            If iup <= 1 Then
                fcl = func(abma2 - defpt(m, l) * ba2) * defwt(m)
                neval = neval + 1
                sum += fcl
                If Abs(fcl) <= abtol Then
                    iup += 1
                    If iup >= 2 Then
                        iiup = m - istep
                    End If
                Else
                    iup = 0
                End If
            End If
            If itern = 2 And iup = 2 Then
                Exit For
            End If
        Next

        ' If a tail never became small, the whole table is used and the tolerance is widened to
        ' the square root of the last term.
        If iilow = 0 Then
            iilow = ndef
            aerrl = Sqrt(Abs(fcu))
        End If
        If iiup = 0 Then
            iiup = ndef
            aerru = Sqrt(Abs(fcl))
        End If
        errtol = MaxD(errtol, aerrl, aerru)       ' target value

        '-----------------------------------------
        ' search the lerel that satisfies "errtol"
        '-----------------------------------------
        hold = (ba2 * hstep) * sum  ' for the next level
        ' go to next level
        For itern = 1 To 6
            sum = 0.0
            istep = ichoice
            ichoice = ichoice \ 2
            ' Starting at the new spacing and stepping by the old one visits only nodes not summed
            ' before. Their earlier contribution is carried in hold.
            For m = ichoice To iilow Step istep
                sum += func(defpt(m, l) * ba2 + abpa2) * defwt(m)
                neval = neval + 1
            Next

            For m = ichoice To iiup Step istep
                sum += func(abma2 - defpt(m, l) * ba2) * defwt(m)
                neval = neval + 1
            Next
            ' sum is Riemann Integral
            sum = half * (hold + hstep * ba2 * sum)
            If Abs(sum - hold) < errtol Then
                Exit For
            End If
            hstep = half * hstep
            hold = sum     ' for the next level
        Next
        v = sum

    End Sub


    ' global variables for hiab()
    Public Const ndeh As Integer = 640
    Public dehpp(ndeh, 3), dehwp(ndeh, 3), dehpm(ndeh, 3), dehwm(ndeh, 3) As Double

    '------------------------------------------------------------------------------
    Sub hiab()
        ' do only once at initializing in the main procedure.
        ' this procedure calculate data points and weights for dehint(),
        ' they are not changed during the program, so save and use them for dehint().

        Dim tstep As Double = 0.0078125
        Dim expP1, xp, xm, sp, sm As Double
        Dim j As Integer

        ' Same t step as fiab, 2^-7; j = 640 reaches t = 5.
        expP1 = Exp(tstep)

        ' dehpp(j,i), dehwp(j,i) : data points and weights on the upper side
        ' dehpm(j,i), dehwm(j,i) : data points and weights on the lower side

        dehpp(0, 1) = Exp(-1.0)
        dehwp(0, 1) = 1.5 * dehpp(0, 1)
        xp = 1.0
        For j = 1 To ndeh
            xp *= expP1
            xm = 1.0 / xp
            ' Form 1 maps t to exp(t/2 - e^-t) above and exp(-t/2 - e^t) below. Each weight is the
            ' derivative of its point with respect to t.
            sm = 0.5 * tstep * j
            sp = sm - xm
            sm = -sm - xp
            dehpp(j, 1) = Exp(sp)
            dehpm(j, 1) = Exp(sm)

            dehwp(j, 1) = (0.5 + xm) * dehpp(j, 1)
            dehwm(j, 1) = (0.5 + xp) * dehpm(j, 1)
        Next

        dehpp(0, 2) = Exp(-1.0)
        dehwp(0, 2) = 2.0 * dehpp(0, 2)
        xp = 1.0
        For j = 1 To ndeh
            xp *= expP1
            xm = 1.0 / xp
            ' Form 2 maps t to exp(t - e^-t) and exp(-t - e^t); at t = 0 the point is e^-1 with
            ' weight 2 e^-1.
            sp = tstep * j
            sm = -sp
            sp -= xm
            sm -= xp
            dehpp(j, 2) = Exp(sp)
            dehpm(j, 2) = Exp(sm)
            dehwp(j, 2) = (1.0 + xm) * dehpp(j, 2)
            dehwm(j, 2) = (1.0 + xp) * dehpm(j, 2)
        Next

        dehpp(0, 3) = 1.0
        dehwp(0, 3) = 2.0
        xp = 1.0
        For j = 1 To ndeh
            xp = expP1 * xp
            xm = 1.0 / xp
            ' Form 3 maps t to exp(2 sinh t) and its reciprocal, with weight 2 cosh t times the
            ' point. At t = 0 that is 1 with weight 2.
            sp = xp - xm
            sm = xp + xm
            dehpp(j, 3) = Exp(sp)
            dehpm(j, 3) = 1.0 / dehpp(j, 3)
            dehwp(j, 3) = sm * dehpp(j, 3)
            dehwm(j, 3) = sm * dehpm(j, 3)
        Next

    End Sub

    '------------------------------------------------------------------------------
    Sub dehint(ByVal func As IntegDelegate, ByVal a As Double, ByVal eps As Double, ByRef v As Double)
        '   func    : function to integrate, of the form
        '             Function sss(ByVal x As Double) As Double
        '             set e.g.) integfunc = New IntegDelegate(AddressOf func_name)
        '             or
        '             set e.g.) integfunc = AddressOf func_name (in VB)
        '   a       : shift of the data points
        '   eps     : error bound; values smaller than eps0 are replaced by eps0.
        '   v : the approximate of integrals
        '------------------------------------------------------------------------------
        ' the form of the data points (1 to 3) is chosen here and saved in iform.
        '-------------------------------------------------------------------------
        ' consantants eps0 : eps0 needed to prevent errtol from being zero.
        '-------------------------------------------------------------------------

        Dim level, m, mhold, mlow, mstep, ilow, iup As Integer
        Dim irange, mcheck As Integer
        Dim errll, errlu, errtol, hstep, fcup, fclow, abtol, sum, hold As Double

        errll = 0.0
        errlu = 0.0
        If Abs(eps) >= eps0 Then
            abtol = Abs(eps)
        Else
            abtol = eps0
        End If
        errtol = 0.2 * Sqrt(abtol)
        hstep = half
        ' The coarsest pass uses every 64th node, as in defint.
        mhold = 64
        mstep = mhold
        ' Each call starts the count at zero. The nested integrals call dehint from inside func,
        ' which resets it too.
        neval = 0
        ' The forms are tried in order 1 to 3, keeping the first whose upper tail drops to abtol
        ' for two consecutive terms. Form 3 is kept even if it never does.
        For irange = 1 To 3
            ilow = 0
            iup = 0
            mcheck = 0
            mlow = 0
            ' The upper-side sum restarts for each form, so only the chosen form's terms remain.
            sum = 0.0
            For m = mhold To ndeh Step mstep
                If iup <= 1 Then
                    fcup = func(dehpp(m, irange) + a) * dehwp(m, irange)
                    neval += 1
                    sum += fcup
                    If Abs(fcup) <= abtol Then
                        iup += 1
                        If iup >= 2 Then
                            mcheck = m - mstep
                            Exit For
                        End If
                    Else
                        iup = 0
                    End If
                End If
            Next
            ' Leaving at irange = 3 keeps irange a valid table column; a loop that ran out would
            ' leave it at 4.
            If irange > 2 Or mcheck > 0 Then
                Exit For
            End If
        Next
        iform = irange
        ' The lower side is sampled only with the chosen form.
        For m = mhold To ndeh Step mstep
            If ilow <= 1 Then
                fclow = func(dehpm(m, irange) + a) * dehwm(m, irange)
                neval += 1
                sum += fclow
                If Abs(fclow) <= abtol Then
                    ilow += 1
                    If ilow >= 2 Then
                        mlow = m - mstep
                        Exit For
                    End If
                Else
                    ilow = 0
                End If
            End If
        Next
        ' The centre node t = 0 is added once, after both sides.
        sum += func(dehpp(0, irange) + a) * dehwp(0, irange)
        neval += 1

        If mlow = 0 Then
            mlow = ndeh
            errll = 0.2 * Sqrt(Abs(fclow))
        End If
        If mcheck = 0 Then
            mcheck = ndeh
            errlu = 0.2 * Sqrt(Abs(fcup))
        End If
        errtol = MaxD(errtol, errll, errlu)     ' target value

        ' No interval scaling is needed, since the points are only shifted by a.
        hold = hstep * sum
        For level = 1 To 6
            sum = 0.0
            mstep = mhold
            mhold = mhold \ 2
            ' As in defint, each level adds only the nodes between those already summed.
            For m = mhold To mlow Step mstep
                sum += func(dehpm(m, irange) + a) * dehwm(m, irange)
                neval += 1
            Next
            For m = mhold To mcheck Step mstep
                sum += func(dehpp(m, irange) + a) * dehwp(m, irange)
                neval += 1
            Next
            ' sum is Riemann Integral
            sum = half * (hold + hstep * sum)
            If Abs(sum - hold) < errtol Then
                Exit For
            End If
            hstep *= half
            hold = sum
        Next
        v = sum

    End Sub

    ' global variables for deh2int(), deh3int()
    Private h2a2 As Double
    Private h2eps As Double
    Private h2func As IntegDelegate
    ''' <summary>
    ''' func receives only x2; it must read x1 from h2x1.
    ''' </summary>
    Public h2x1, h2x2 As Double
    Private h3a2 As Double, _
        h3a3 As Double, _
        h3eps As Double, _
        h3func As IntegDelegate
    ''' <summary>
    ''' func receives only x3; x1 and x2 must be read from h3x1 and h3x2.
    ''' </summary>
    Public h3x1, h3x2, h3x3 As Double


    '------------------------------------------------------------------------------
    Sub deh2int(ByVal func As IntegDelegate, ByVal a1 As Double, ByVal a2 As Double, ByVal eps As Double, ByRef v As Double)
        ' Improper double integrals : \int_a1-^(+inf)\int_a2-^(+inf) f(x1,x2) dx1dx2
        '------------------------------------------------------------------------------
        ' input: a1,a2 and points of integrals
        '        eps     : error bound
        ' output: v: the approximate of double integrals
        '------------------------------------------------------------------------------

        Dim fn As IntegDelegate
        ' The delegate takes one argument, so the inner lower limit, tolerance and integrand pass
        ' through module fields. Calling deh2int again from inside func would overwrite them.
        h2a2 = a2
        h2eps = eps
        h2func = func
        Dim integrand As New IntegFunc
        fn = AddressOf integrand.deh2int_func1
        dehint(fn, a1, eps, v)
    End Sub

    '------------------------------------------------------------------------------
    Function f1deh2int(ByVal x As Double) As Double
        ' input\output : not allowed to use
        ' used in deh2int
        ' x is the point of integral.
        '------------------------------------------------------------------------------
        Dim fn As IntegDelegate
        h2x1 = x
        Dim integrand As New IntegFunc
        fn = AddressOf integrand.deh2int_func2
        ' Passing the function name ByRef stores the inner integral directly as this function's
        ' result.
        dehint(fn, h2a2, h2eps, f1deh2int)
    End Function

    '------------------------------------------------------------------------------
    Function f2deh2int(ByVal x As Double) As Double
        ' input\output : not allowed to use
        ' used in deh2int
        ' x is the point of integral.
        '------------------------------------------------------------------------------
        h2x2 = x
        f2deh2int = h2func(x)
    End Function

    '------------------------------------------------------------------------------
    Sub deh3int(ByVal func As IntegDelegate, ByVal a1 As Double, ByVal a2 As Double, ByVal a3 As Double, ByVal eps As Double, ByRef v As Double)
        ' Improper triple integrals : \int_a1-^(+inf)\int_a2-^(+inf)\int_a3-^(+inf) f(x1,x2,x3) dx1dx2dx3
        '------------------------------------------------------------------------------
        ' input: a1,a2,a3 and points of integrals
        '        eps     : error bound
        ' output: v: the approximate of triple integrals
        '------------------------------------------------------------------------------
        Dim fn As IntegDelegate
        ' Same shared-field scheme as deh2int. f1deh3int, f2deh3int and f3deh3int set x1, x2 and
        ' x3 in turn.
        h3a2 = a2
        h3a3 = a3
        h3eps = eps
        h3func = func
        Dim integrand As New IntegFunc
        fn = AddressOf integrand.deh3int_func1
        dehint(fn, a1, eps, v)
    End Sub

    '------------------------------------------------------------------------------
    Function f1deh3int(ByVal x As Double) As Double
        ' input\output : not allowed to use
        ' used in deh3int
        ' x is the point of integral.
        '------------------------------------------------------------------------------
        Dim fn As IntegDelegate
        h3x1 = x
        Dim integrand As New IntegFunc
        fn = AddressOf integrand.deh3int_func2
        dehint(fn, h3a2, h3eps, f1deh3int)
    End Function

    '------------------------------------------------------------------------------
    Function f2deh3int(ByVal x As Double) As Double
        ' input\output : not allowed to use
        ' used in deh3int
        ' x is the point of integral.
        '------------------------------------------------------------------------------

        Dim fn As IntegDelegate
        h3x2 = x
        Dim integrand As New IntegFunc
        fn = AddressOf integrand.deh3int_func3
        dehint(fn, h3a3, h3eps, f2deh3int)
    End Function

    '------------------------------------------------------------------------------
    Function f3deh3int(ByVal x As Double) As Double
        ' input\output : not allowed to use
        ' used in deh3int
        ' x is the point of integral.
        '------------------------------------------------------------------------------
        h3x3 = x
        f3deh3int = h3func(x)
    End Function

    '------------------------------------------------------------------------------
    Sub laupw()
        '------------------------------------------------------------------------------
        ' This command is performed only once during the program run
        ' before the call first invocation of lauint.
        ' This procedure calculate data points and weights for lauint().
        ' They are not changed at later, so save and use them for lauint().
        ' nlau must be (power of 2) + 1 :  e.g. nlau = 2^8 + 1
        '------------------------------------------------------------------------------

        Dim p, w As Double
        Dim k, nlm1 As Integer

        nlm1 = nlau - 1

        ' laupt(k) : coefficients for the data points for a transformation
        ' of the closed interval [a,b] onto the interval [0,1].
        ' lauwt(k) : weights

        laupt(1) = 0.0
        lauwt(1) = 0.0
        For k = 2 To nlau
            ' p runs from 0 to 1 in steps of 1/256.
            p = (k - 1) / nlm1
            w = p * (1.0 - p)
            ' The map sends p = 0, 0.5, 1 to 0, 0.5, 1, and lauwt is its derivative in p. At p =
            ' 0.5, w = 0.25 and the weight is 21 x 0.0625 x 1.5 = 1.96875.
            laupt(k) = 0.5 + (2.0 * p - 1.0) * (0.5 + w + 3.0 * w * w * (1.0 + w))
            ' The weight is zero at both ends (w = 0), so the endpoint values of func contribute
            ' nothing.
            lauwt(k) = 21.0 * w * w * (1.0 + 2.0 * w)
        Next

    End Sub

    '------------------------------------------------------------------------------
    Sub lauint(ByVal func As IntegDelegate, ByVal a As Double, ByVal b As Double, ByVal eps As Double, ByRef v As Double)
        ' input: func : function to integrate f(x) for 1D.  Var x should be defined in f.
        '                The function must be given in Double function(Double x) form.
        '        a,b : integral from a to b
        '        eps : A function in the column which evaluates successively
        '              better approximations should terminate when two successive
        '              entries agree to within eps.
        ' output : v : the approximate of integrals
        '------------------------------------------------------------------------------
        ' nlau must be (a power of 2) + 1.
        '---------------------------------------------

        Dim int1, int2, int3, kk, ll, jjmax, nm1, nf As Integer
        Dim h, sum0, vold, vnew As Double
        nm1 = nlau - 1
        ll = nm1
        jjmax = 0
        ' Counts halvings of nlau - 1 down to 1; for 256 this gives jjmax = 8.
        For nf = 1 To 20
            ll \= 2
            If ll = 1 Then
                jjmax = nf
                Exit For
            End If
        Next
        h = b - a
        sum0 = 0.0
        ' The first pass takes every 32nd point, 9 points at spacing 1/8, hence the division by 8.
        int3 = (nlau - 1) \ 8
        For kk = 1 To nlau Step int3
            sum0 += func(a + laupt(kk) * h) * lauwt(kk)
        Next
        vold = sum0 * h / 8.0
        ' Level nf adds the points halfway between those already summed, and the spacing becomes
        ' 2^-nf. For example, nf = 4 adds 17, 49, ..., 241, and nf = 8 reaches every point.
        For nf = 4 To jjmax
            int2 = CInt(2.0 ^ (jjmax - nf))
            int1 = 1 + int2
            int3 = nlau - int2
            ll = CInt(2.0 ^ (jjmax + 1 - nf))
            For kk = int1 To int3 Step ll
                sum0 += func(a + laupt(kk) * h) * lauwt(kk)
            Next
            ' Because the end weights are zero, the plain sum times the spacing is the trapezoid
            ' rule with no end halving.
            vnew = (sum0 * h) / (2.0 ^ nf)

            ' eps bounds the absolute change between successive levels.
            If Math.Abs(vnew - vold) < eps Then
                Exit For
            End If
            vold = vnew
        Next
        v = vnew

    End Sub

End Module
