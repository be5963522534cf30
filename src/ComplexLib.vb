''' <summary>
''' Does complex arithmetic on numbers passed as separate real and imaginary Double parts, and
''' writes each result into the ByRef pair cr, ci. Only cdiv returns a status: 0 on success and -1
''' for a zero divisor.
''' </summary>
Module ComplexLib

    Public Sub cadd(ar As Double, ai As Double,
                    br As Double, bi As Double,
                    ByRef cr As Double, ByRef ci As Double)
        cr = ar + br
        ci = ai + bi
    End Sub

    Public Sub csub(ar As Double, ai As Double,
                    br As Double, bi As Double,
                    ByRef cr As Double, ByRef ci As Double)
        cr = ar - br
        ci = ai - bi
    End Sub

    Public Sub cmul(ar As Double, ai As Double,
                    br As Double, bi As Double,
                    ByRef cr As Double, ByRef ci As Double)
        cr = ar * br - ai * bi
        ci = ar * bi + ai * br
    End Sub

    Public Function cdiv(ar As Double, ai As Double,
                         br As Double, bi As Double,
                         ByRef cr As Double, ByRef ci As Double) As Integer
        Dim t As Double

        t = br * br + bi * bi

        If t = 0.0 Then
            cr = 0.0
            ci = 0.0
            cdiv = -1
            Exit Function
        End If

        ' Equal operands give exactly 1 + 0i; this test runs after the zero-divisor test.
        If ar = br AndAlso ai = bi Then
            cr = 1.0
            ci = 0.0
            cdiv = 0
            Exit Function
        End If

        ' Multiplies by the divisor's conjugate and divides by its squared magnitude t:
        ' (1+2i)/(3+4i) gives t = 25, cr = (3+8)/25 = 0.44, ci = (6-4)/25 = 0.08.
        cr = (ar * br + ai * bi) / t
        ci = (ai * br - ar * bi) / t
        cdiv = 0
    End Function

End Module
