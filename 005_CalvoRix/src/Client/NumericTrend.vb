' Another Trend subtype with no members of its own, so it inherits all behaviour.
Namespace Client
Public Class NumericTrend
    Inherits Trend
End Class
End Namespace
