' Stand-in for the core model library's turbidity climatology (module Turbidity).
Public Module Turbidity

    Public Function TLxx_scs(datadir As String, month As Integer, latitude As Double, longitude As Double, altitude As Double) As Single
        Return 0
    End Function

    Public Function aot_scs(datadir As String, month As Integer, latitude As Double, longitude As Double, altitude As Double) As Single
        Return 0
    End Function

End Module
