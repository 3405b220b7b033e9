' Stand-in for the core model library's spatial helpers (module InterPolation).
' Time zones follow a simple rule; snow and wind loads are the characteristic values (kN/m2) of
' the national norms' altitude formulas, with the norms' zone maps reduced to a coarse choice by
' position. The data directory is not read.
Public Module InterPolation

    ''' <summary>
    ''' Time zone (hours east of UTC): Central European Time (+1) in Switzerland, Liechtenstein,
    ''' Austria, Germany, France, Italy, Spain, the Benelux countries and western Norway, 0 in the
    ''' United Kingdom, Ireland, Portugal and Iceland, elsewhere the nautical zone
    ''' Floor(longitude / 15 + 0.5).
    ''' </summary>
    Public Function calc_timezone(datadir As String, latitude As Single, longitude As Single) As Single
        Select Case MathHelpers.nation_europe(latitude, longitude, datadir)
            Case 41, 423, 43, 49, 33, 39 : Return 1
            Case 44 : Return 0
        End Select
        If InBox(latitude, longitude, 51.4, 55.4, -10.6, -5.9) Then Return 0 ' Ireland
        If InBox(latitude, longitude, 36.9, 42.2, -9.6, -6.2) Then Return 0 ' Portugal
        If InBox(latitude, longitude, 63.0, 67.0, -25.0, -13.0) Then Return 0 ' Iceland
        If InBox(latitude, longitude, 36.0, 43.8, -9.4, 3.4) Then Return 1 ' Spain
        If InBox(latitude, longitude, 49.4, 53.6, 2.5, 7.3) Then Return 1 ' Belgium, Netherlands, Luxembourg
        If InBox(latitude, longitude, 57.9, 71.5, 4.5, 7.5) Then Return 1 ' western Norway
        Return CSng(System.Math.Floor(longitude / 15.0 + 0.5))
    End Function

    Private Function InBox(lat As Single, lon As Single, latMin As Double, latMax As Double, lonMin As Double, lonMax As Double) As Boolean
        Return lat >= latMin And lat <= latMax And lon >= lonMin And lon <= lonMax
    End Function

    Private Function Above0(altitude As Single) As Double
        Return System.Math.Max(0.0, altitude)
    End Function

    ''' <summary>SIA 261 ground snow load: 0.4 (1 + (h / 350)^2), at least 0.9.</summary>
    Public Function snowlast_ch(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Dim h = Above0(altitude)
        Return CSng(System.Math.Max(0.9, 0.4 * (1 + (h / 350) ^ 2)))
    End Function

    ''' <summary>
    ''' Alpine-region formula of EN 1991-1-3 that the Austrian annex builds on:
    ''' (0.642 Z + 0.009) (1 + (A / 728)^2), with zone Z 3 west of 13 E (the northern Alps of
    ''' Vorarlberg, Tyrol and Salzburg) and 2 further east.
    ''' </summary>
    Public Function snowlast_at(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Dim z = If(longitude < 13, 3, 2)
        Dim a = Above0(altitude)
        Return CSng((0.642 * z + 0.009) * (1 + (a / 728) ^ 2))
    End Function

    ''' <summary>
    ''' French annex of EN 1991-1-3: the region's load at 200 m (A 0.45 west of 2 E, B 0.55 up to
    ''' 5 E, C 0.65 further east, D 0.90 in the Alps and Jura, 44..47.5 N east of 5.5 E) plus the
    ''' altitude increment A/1000 - 0.2 from 200 m, 1.5 A/1000 - 0.45 from 500 m and
    ''' 3.5 A/1000 - 2.45 from 1000 m (continued above 2000 m).
    ''' </summary>
    Public Function snowlast_fr(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Dim s200 As Double
        If longitude >= 5.5 And latitude >= 44 And latitude <= 47.5 Then
            s200 = 0.9
        ElseIf longitude >= 5 Then
            s200 = 0.65
        ElseIf longitude >= 2 Then
            s200 = 0.55
        Else
            s200 = 0.45
        End If
        Dim a = Above0(altitude) / 1000
        Dim increment As Double = 0
        If a > 1 Then
            increment = 3.5 * a - 2.45
        ElseIf a > 0.5 Then
            increment = 1.5 * a - 0.45
        ElseIf a > 0.2 Then
            increment = a - 0.2
        End If
        Return CSng(s200 + increment)
    End Function

    ''' <summary>
    ''' German annex of EN 1991-1-3 with x = (A + 140) / 760: zone 1 0.19 + 0.91 x^2 (at least 0.65)
    ''' west of 9.5 E, zone 2 0.25 + 1.91 x^2 (at least 0.85) east of it, zone 3 0.31 + 2.91 x^2
    ''' (at least 1.10) along the Alps south of 47.9 N.
    ''' </summary>
    Public Function snowlast_de(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Dim x2 = ((Above0(altitude) + 140) / 760) ^ 2
        If latitude < 47.9 Then Return CSng(System.Math.Max(1.1, 0.31 + 2.91 * x2))
        If longitude >= 9.5 Then Return CSng(System.Math.Max(0.85, 0.25 + 1.91 * x2))
        Return CSng(System.Math.Max(0.65, 0.19 + 0.91 * x2))
    End Function

    ''' <summary>
    ''' Height factor of the German annex of EN 1991-1-4 for sites above 800 m, 0.2 + A / 1000
    ''' (continued above 1100 m); 1 below.
    ''' </summary>
    Private Function WindHeightFactor(altitude As Single) As Double
        Return System.Math.Max(1.0, 0.2 + Above0(altitude) / 1000)
    End Function

    ''' <summary>SIA 261 reference dynamic pressure: 0.9 in the lowlands, raised with the height factor of WindHeightFactor.</summary>
    Public Function windlast_ch(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return CSng(0.9 * WindHeightFactor(altitude))
    End Function

    ''' <summary>
    ''' Peak velocity pressure 10 m above open inland ground (German annex of EN 1991-1-4):
    ''' 1.7 qb with the zone's basic velocity pressure qb 0.32, 0.39, 0.47, 0.56 for zones 1..4,
    ''' times WindHeightFactor. Zone 1 south of 49.5 N, 2 up to 52 N, 3 further north; a site
    ''' by the sea (lokal 3) is one zone higher.
    ''' </summary>
    Public Function windlast_de(datadir As String, latitude As Single, longitude As Single, altitude As Single, lokal As Short) As Single
        Dim qb() As Double = {0.32, 0.39, 0.47, 0.56}
        Dim zone = If(latitude < 49.5, 0, If(latitude < 52, 1, 2))
        If lokal = 3 Then zone += 1
        Return CSng(1.7 * qb(zone) * WindHeightFactor(altitude))
    End Function

End Module
