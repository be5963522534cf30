''' <summary>
''' Declares two Friend delegate types, each mapping one Double argument to a Double.
''' </summary>
Friend Delegate Function IntegDelegate(ByVal x As Double) As Double
Friend Delegate Function maxtDelegate(ByVal x As Double) As Double
