''' <summary>
''' Declares one conversion from a resistance in ohms to a temperature, which implementers supply.
''' </summary>
Public Interface TTable
    Function Temperature(ByVal ResistanceOhm As Double) As Double
End Interface
