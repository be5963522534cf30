''' <summary>
''' Integrands over x = s/sigma for lauint: each multiplies the StatLib kernel at x by maxtXd(x),
''' the density of s/sigma.
''' </summary>
Public Class maxtFunc

    ' Function for maxtq
    Function maxtq_func(x As Double) As Double
        Return StatLib.maxtFk(x) * StatLib.maxtXd(x)
    End Function

    ' Function for maxtpwr
    Function maxtpwr_func(x As Double) As Double
        Return StatLib.maxtGk(x) * StatLib.maxtXd(x)
    End Function

End Class
