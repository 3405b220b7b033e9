' Stand-in for the core model library's solar geometry (module Sonne).
' Spencer's Fourier series for declination, equation of time and the sun-earth distance;
' angles are in radians. Times are local standard times of the time zone IZZone (hours east
' of UTC). With the flag set, hour h names the hourly value that ends at h+1 and the sun is
' taken at h+1 plus the time reference IZRM (minutes, -30 = middle of the hour); without it,
' the sun is taken at the time h itself.
Public Module Sonne

    Private Function DayAngle(dofy As Double) As Double
        Return 2 * System.Math.PI * dofy / 365.0
    End Function

    ''' <summary>Declination (rad) of day dofy (0 = 1 January).</summary>
    Private Function declination(dofy As Double) As Double
        Dim g = DayAngle(dofy)
        Return 0.006918 - 0.399912 * System.Math.Cos(g) + 0.070257 * System.Math.Sin(g) - 0.006758 * System.Math.Cos(2 * g) + 0.000907 * System.Math.Sin(2 * g) - 0.002697 * System.Math.Cos(3 * g) + 0.00148 * System.Math.Sin(3 * g)
    End Function

    ''' <summary>Equation of time in hours.</summary>
    Private Function EquationOfTime(dofy As Double) As Double
        Dim g = DayAngle(dofy)
        Return 229.18 * (0.000075 + 0.001868 * System.Math.Cos(g) - 0.032077 * System.Math.Sin(g) - 0.014615 * System.Math.Cos(2 * g) - 0.040849 * System.Math.Sin(2 * g)) / 60.0
    End Function

    Private Function LocalTime(hour As Double, IZRM As Double, flag As Boolean) As Double
        If flag Then Return hour + 1 + IZRM / 60.0
        Return hour
    End Function

    ''' <summary>True solar time (hours 0..24 and beyond by the day's edges).</summary>
    Public Function get_ts(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Double, flag As Boolean) As Single
        Return CSng(LocalTime(hour, IZRM, flag) + (longitude - 15.0 * IZZone) / 15.0 + EquationOfTime(dofy))
    End Function

    Public Function ts(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Double, flag As Boolean) As Single
        Return get_ts(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hour, flag)
    End Function

    Private Sub Position(latitude As Double, longitude As Double, IZZone As Double, IZRM As Double, dofy As Double, hour As Double, flag As Boolean, ByRef elevation As Double, ByRef azimuth As Double)
        Dim t = LocalTime(hour, IZRM, flag) + (longitude - 15.0 * IZZone) / 15.0 + EquationOfTime(dofy)
        Dim w = (t - 12.0) * System.Math.PI / 12.0
        Dim phi = latitude * System.Math.PI / 180.0
        Dim dec = declination(dofy)
        Dim sinh = System.Math.Sin(phi) * System.Math.Sin(dec) + System.Math.Cos(phi) * System.Math.Cos(dec) * System.Math.Cos(w)
        elevation = System.Math.Asin(System.Math.Max(-1.0, System.Math.Min(1.0, sinh)))
        ' azimuth from south, clockwise seen from above (east = -pi/2, west = pi/2, north = -pi),
        ' as part 004's horizon line and part 005's sun views use it
        Dim y = System.Math.Cos(dec) * System.Math.Sin(w)
        Dim x = System.Math.Cos(dec) * System.Math.Sin(phi) * System.Math.Cos(w) - System.Math.Sin(dec) * System.Math.Cos(phi)
        azimuth = System.Math.Atan2(y, x)
    End Sub

    ''' <summary>Solar elevation (rad).</summary>
    Public Function get_hs(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Double, flag As Boolean) As Single
        Dim e, a As Double
        Position(latitude, longitude, IZZone, IZRM, dofy, hour, flag, e, a)
        Return CSng(e)
    End Function

    Public Function hs(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Double, flag As Boolean) As Single
        Return get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hour, flag)
    End Function

    Public Function hs_spez(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Single, flag As Boolean) As Single
        Return get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hour, flag)
    End Function

    ''' <summary>Solar azimuth (rad, -pi..pi, 0 = south, east negative).</summary>
    Public Function azs_spez(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short, hour As Single, flag As Boolean) As Single
        Dim e, a As Double
        Position(latitude, longitude, IZZone, IZRM, dofy, hour, flag, e, a)
        Return CSng(a)
    End Function

    Public Function get_declination(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short) As Single
        Return CSng(declination(dofy))
    End Function

    ''' <summary>Sunset hour angle (rad) of day dofy.</summary>
    Public Function get_wss(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, yearx As Short, dofy As Short) As Single
        Dim c = -System.Math.Tan(latitude * System.Math.PI / 180.0) * System.Math.Tan(declination(dofy))
        Return CSng(System.Math.Acos(System.Math.Max(-1.0, System.Math.Min(1.0, c))))
    End Function

    ''' <summary>Extraterrestrial normal irradiance (W/m2) of day dofy.</summary>
    Public Function I0(dofy As Short) As Single
        Dim g = DayAngle(dofy)
        Return CSng(1367.0 * (1.00011 + 0.034221 * System.Math.Cos(g) + 0.00128 * System.Math.Sin(g) + 0.000719 * System.Math.Cos(2 * g) + 0.000077 * System.Math.Sin(2 * g)))
    End Function

    ''' <summary>
    ''' Direction of the sun's ray mirrored on a plane of azimuth planeAz and inclination
    ''' planeIncl (rad; azimuths from south, east negative): fd(0) azimuth (-180..180) and fd(1)
    ''' elevation of the reflected ray in degrees, as part 004's GetReflection hands them to the
    ''' horizon chart unconverted, fd(2) the cosine of the angle of incidence (greater than 0 when
    ''' the sun shines on the plane's front).
    ''' </summary>
    Public Function reflex(sunAz As Double, sunEl As Double, planeAz As Double, planeIncl As Double) As mnd_class1.pa2
        Dim r As New mnd_class1.pa2
        r.Initialize()
        ' unit vectors along (azimuth 90 = west, azimuth 0 = south, up)
        Dim s() As Double = {System.Math.Cos(sunEl) * System.Math.Sin(sunAz), System.Math.Cos(sunEl) * System.Math.Cos(sunAz), System.Math.Sin(sunEl)}
        Dim n() As Double = {System.Math.Sin(planeIncl) * System.Math.Sin(planeAz), System.Math.Sin(planeIncl) * System.Math.Cos(planeAz), System.Math.Cos(planeIncl)}
        Dim c = s(0) * n(0) + s(1) * n(1) + s(2) * n(2)
        ' the ray travels along -s; its reflection is -s + 2 c n
        Dim rx = -s(0) + 2 * c * n(0), ry = -s(1) + 2 * c * n(1), rz = -s(2) + 2 * c * n(2)
        r.fd(0) = CSng(System.Math.Atan2(rx, ry) * 180 / System.Math.PI)
        r.fd(1) = CSng(System.Math.Asin(System.Math.Max(-1.0, System.Math.Min(1.0, rz))) * 180 / System.Math.PI)
        r.fd(2) = CSng(c)
        Return r
    End Function

End Module
