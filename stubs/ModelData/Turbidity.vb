' Stand-in for the core model library's turbidity climatology (module Turbidity).
' A simple climatology from latitude, altitude and season; the data directory is not read.
' Sea-level broadband aerosol optical depth 0.08 + 0.22 cos^2(latitude) and precipitable water
' 0.8 + 3.2 cos^4(latitude) cm both shrink with altitude over a 2 km scale height and swing
' with the season (largest in mid-July in the north, mid-January in the south) by +-30 % and
' +-45 %, the swing growing from nothing at the equator to full size at 30 degrees. The Linke
' turbidity is 2.2 for clean air with 1 cm of water, plus 0.376 ln(water) and 7.8 times the
' aerosol optical depth. Months are 0..11; a missing altitude (-999) counts as sea level.
Public Module Turbidity

    Private Function MidMonthDay(month As Integer) As Double
        Return 30.4375 * month + 14.5
    End Function

    ''' <summary>1 + amplitude cos(2 pi (day - peak) / 365.25); day 0 is 1 January.</summary>
    Private Function Season(latitude As Double, day As Double, amplitude As Double) As Double
        Dim peak = If(latitude >= 0, 196.0, 15.0)
        Dim swing = amplitude * System.Math.Min(1.0, System.Math.Abs(latitude) / 30.0)
        Return 1 + swing * System.Math.Cos(2 * System.Math.PI * (day - peak) / 365.25)
    End Function

    Private Function AltitudeFactor(altitude As Double) As Double
        Return System.Math.Exp(-System.Math.Max(0.0, altitude) / 2000.0)
    End Function

    Private Function AerosolDepth(latitude As Double, altitude As Double, day As Double) As Double
        Dim c = System.Math.Cos(latitude * System.Math.PI / 180)
        Return (0.08 + 0.22 * c * c) * AltitudeFactor(altitude) * Season(latitude, day, 0.3)
    End Function

    Private Function PrecipitableWater(latitude As Double, altitude As Double, day As Double) As Double
        Dim c = System.Math.Cos(latitude * System.Math.PI / 180)
        Return System.Math.Max(0.2, (0.8 + 3.2 * c ^ 4) * AltitudeFactor(altitude) * Season(latitude, day, 0.45))
    End Function

    ''' <summary>Monthly Linke turbidity (air mass 2) of the middle of the month.</summary>
    Public Function TLxx_scs(datadir As String, month As Integer, latitude As Double, longitude As Double, altitude As Double) As Single
        Dim day = MidMonthDay(month)
        Return CSng(2.2 + 0.376 * System.Math.Log(PrecipitableWater(latitude, altitude, day)) + 7.8 * AerosolDepth(latitude, altitude, day))
    End Function

    ''' <summary>
    ''' Monthly broadband aerosol optical depth of the middle of the month. Also fills the shared
    ''' arrays the hourly writers read after calling it: aot_daily for every day of the month (by
    ''' the calendar tnr/sy), aotdbi(month) and aotdbi(12), the mean of the twelve months.
    ''' </summary>
    Public Function aot_scs(datadir As String, month As Integer, latitude As Double, longitude As Double, altitude As Double) As Single
        Dim result = CSng(AerosolDepth(latitude, altitude, MidMonthDay(month)))
        If month >= 0 And month <= 11 Then
            Dim first = globaldefinitions.tnr(month + 1, globaldefinitions.sy(month + 1))
            Dim last = globaldefinitions.tnr(month + 2, globaldefinitions.sy(month + 2)) - 1
            For dofy As Integer = first To last
                globaldefinitions.aot_daily(dofy) = CSng(AerosolDepth(latitude, altitude, dofy))
            Next
            globaldefinitions.aotdbi(month) = result
            Dim year As Double = 0
            For m As Integer = 0 To 11
                year += AerosolDepth(latitude, altitude, MidMonthDay(m))
            Next
            globaldefinitions.aotdbi(12) = CSng(year / 12)
        End If
        Return result
    End Function

End Module
