' User editable class
''' <summary>
''' Each method passes x unchanged to the IntegLib function for the same routine and dimension, so
''' the integrand is defined there.
''' </summary>
Public Class IntegFunc

    ' Function for deh2int, dim = 1
    Function deh2int_func1(x As Double) As Double
        Return IntegLib.f1deh2int(x)
    End Function

    ' Function for deh2int, dim = 2
    Function deh2int_func2(x As Double) As Double
        Return IntegLib.f2deh2int(x)
    End Function

    ' Function for deh3int, dim = 1
    Function deh3int_func1(x As Double) As Double
        Return IntegLib.f1deh3int(x)
    End Function

    ' Function for deh3int, dim = 2
    Function deh3int_func2(x As Double) As Double
        Return IntegLib.f2deh3int(x)
    End Function

    ' Function for deh3int, dim = 3
    Function deh3int_func3(x As Double) As Double
        Return IntegLib.f3deh3int(x)
    End Function

End Class
