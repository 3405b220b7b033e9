' Stand-in for the core model library's record types (class mnd_class1).
' Each structure holds one array fd; its name gives the shape the callers index, and
' Initialize() allocates it. Rows and columns are described beside each type.
Public Class mnd_class1

    ''' <summary>Column position of each of the 45 output parameters (ParamX).</summary>
    Public Structure ParameterSet
        Public fd() As Single
        Public Sub Initialize()
            ReDim fd(44)
        End Sub
    End Structure

    ''' <summary>Hourly Gh, Td, FF over the year: fd(row, day*24+hour).</summary>
    Public Structure HourlyData
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(2, 8783)
        End Sub
    End Structure

    ''' <summary>Minute Gh, Dh, Gk, Dk, Gcs, PV, Ta over the year: fd(row, (day*24+hour)*60+minute).</summary>
    Public Structure MinuteData
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(6, 527041)
        End Sub
    End Structure

    ''' <summary>Histograms (rows 0-166, columns 0-1229) with monthly and daily summaries.</summary>
    Public Structure HourlyDataSet
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(167, 1231)
        End Sub
    End Structure

    ''' <summary>Hourly values and UV/PAR components, row 20 the summary figures.</summary>
    Public Structure f8784_21s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(20, 8783)
        End Sub
    End Structure

    ''' <summary>Irradiance on one- and two-axis tracked planes; fd(1,0) also carries the error code.</summary>
    Public Structure f8784_2s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(1, 8783)
        End Sub
    End Structure

    ''' <summary>Three years of hourly test-reference-year values.</summary>
    Public Structure f26282_17s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(16, 26281)
        End Sub
    End Structure

    ''' <summary>One year of hourly test-reference-year values.</summary>
    Public Structure f8762_17s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(16, 8761)
        End Sub
    End Structure

    ''' <summary>36 monthly test-reference-year records.</summary>
    Public Structure f39_16s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(15, 38)
        End Sub
    End Structure

    ''' <summary>Hourly Gh, Bn, Dh, Ta, FF, albedo of a design reference year.</summary>
    Public Structure f8762_6s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(5, 8761)
        End Sub
    End Structure

    ''' <summary>Minute values with monthly statistics from column 10000 of row 8.</summary>
    Public Structure f527043_11s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(10, 527042)
        End Sub
    End Structure

    ''' <summary>Histograms of minute irradiance for the yield calculation.</summary>
    Public Structure f1232_168s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(167, 1231)
        End Sub
    End Structure

    ''' <summary>Four hourly rows; fd(3,0) carries the error code.</summary>
    Public Structure f8764_4s
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(3, 8763)
        End Sub
    End Structure

    ''' <summary>Imported monthly means: rows Gh, Ta, FF, Td, RR, RD, Dh, Tmin, Tmax, Thmin, Thmax.</summary>
    Public Structure impdata
        Public fd(,) As Single
        Public Sub Initialize()
            ReDim fd(10, 11)
        End Sub
    End Structure

    ''' <summary>Three operating-temperature figures.</summary>
    Public Structure pa3
        Public fd() As Single
        Public Sub Initialize()
            ReDim fd(2)
        End Sub
    End Structure

    ''' <summary>Reflected sun azimuth, elevation and visibility (greater than 0 when seen).</summary>
    Public Structure pa2
        Public fd() As Single
        Public Sub Initialize()
            ReDim fd(2)
        End Sub
    End Structure

    ''' <summary>Hourly sun azimuth (row 0, from south, west positive) and elevation (row 1) in radians.</summary>
    Public Structure get_sp_data
        Public fd(,) As Double
        Public Sub Initialize()
            ReDim fd(1, 8783)
        End Sub
    End Structure

    ''' <summary>Quarter-hourly sun azimuth (row 0) and elevation (row 1) in radians.</summary>
    Public Structure get_sp_data15
        Public fd(,) As Double
        Public Sub Initialize()
            ReDim fd(1, 35135)
        End Sub
    End Structure

End Class
