' Stand-in for the core model library's unit, formatting and geography helpers (module MathHelpers).
Public Module MathHelpers

    Public Function UnitkWh(value As Single, month As Short, dpm As Short) As Single
        Return value
    End Function

    Public Function UnitWh(value As Single, month As Short, dpm As Short) As Single
        Return value
    End Function

    Public Function UnitMJm2m1(value As Single, month As Short, dpm As Short) As Single
        Return value
    End Function

    Public Function UnitkJh(value As Single) As Single
        Return value
    End Function

    Public Function UnitBtu(value As Single) As Single
        Return value
    End Function

    Public Function Unitkwhd(value As Single) As Single
        Return value
    End Function

    Public Function UnitF(value As Single) As Single
        Return value
    End Function

    Public Function Unitkn(value As Single) As Single
        Return value
    End Function

    Public Function Unitkmh(value As Single) As Single
        Return value
    End Function

    Public Function UnitHg(value As Single) As Single
        Return value
    End Function

    Public Function Unit10m1(value As Single) As Single
        Return value
    End Function

    Public Function UniGX(value As Single, month As Short, unitIndex As Short, dpm As Short) As String
        Return CStr(value)
    End Function

    Public Function UniTX(value As Single, tempIndex As Short) As String
        Return CStr(value)
    End Function

    Public Function UniFX(value As Single, windIndex As Short) As String
        Return CStr(value)
    End Function

    Public Function UniPX(value As Single) As String
        Return CStr(value)
    End Function

    Public Function RadToDeg(value As Double) As Single
        Return CSng(value * 180.0 / System.Math.PI)
    End Function

    Public Function LnTrm(text As String, width As Short) As String
        Return text
    End Function

    Public Function LnTrm0(text As String, width As Short) As String
        Return text
    End Function

    Public Function LnTrmLeft(text As String, width As Short) As String
        Return text
    End Function

    Public Function LnTrP(text As String, width As Short) As String
        Return text
    End Function

    Public Function clear_specialsigns(text As String) As String
        Return text
    End Function

    Public Function clear_commas(text As String) As String
        Return text
    End Function

    Public Function NearCH(longitude As Single, latitude As Single) As Boolean
        Return False
    End Function

    Public Function InOutCH(x As Single, y As Single, datadir As String) As Boolean
        Return False
    End Function

    Public Function nation_europe(latitude As Single, longitude As Single, datadir As String) As Short
        Return 0
    End Function

    Public Function AltitudeX(datadir As String, latitude As Single, longitude As Single, checkOnline As Boolean) As Single
        Return 0
    End Function

    Public Function Altitude_europe_2km(latitude As Single, longitude As Single, datadir As String) As Single
        Return 0
    End Function

End Module
