' Stand-in for the core model library's weather model, the part that the generators of
' mnd_module2 and mnd_module1 share. The real model (interpolated station climatologies and a
' stochastic generator) cannot be had. This one computes a synthetic year for a site from plain,
' documented physics and writes it into globaldefinitions, as the library's hourly generators do:
' - sun: Sonne, taken in the middle of each hourly value (time reference IZRM); extraterrestrial
'   G0 = I0 sin(hs).
' - clear sky: ESRA model (Rigollier, Bauer and Wald 2000) with the Linke turbidity tli, or where
'   tli is 0 the turbidity climatology of Turbidity.TLxx_scs.
' - cloud cover N (octas): a monthly mean by latitude band and season with day-to-day and
'   hour-to-hour AR(1) anomalies; Gh = Gcs (1 - 0.75 (N/8)^3.4) (Kasten and Czeplak 1980).
' - diffuse: Erbs, Klein and Duffie (1982) from the hourly clearness index; beam normal
'   Bn = (Gh - Dh) / sin(hs).
' - tilted planes: isotropic sky and ground reflection with the albedo (0.2, up to 0.7 with snow,
'   or the fixed albedo); facades east, south, west and north in GkHel(1..4), GkHel(0) = Gh.
' - temperature: annual mean by latitude and a lapse rate of 6.5 K/km, a seasonal cosine (warmest
'   in July in the north, in January in the south), AR(1) day anomalies, a daily range that
'   shrinks with cloud cover and a daily cycle by true solar time with its maximum at 15 h.
' - humidity (Magnus formula), pressure (standard atmosphere), wind (mean by latitude and
'   situation, daily and hourly variation, prevailing direction by latitude band), precipitation
'   (annual sum by latitude; the wet days are the cloudiest days), snow (degree-day model),
'   longwave (Brutsaert emissivity with a cloud term), UV, PAR and illuminance as fractions of
'   the radiation components, precipitable water (Leckner), aerosol optical depth from the
'   turbidity (Ineichen 2008), wet-bulb temperature (Stull 2011).
' - imported monthly means (imp2, -999 = none) and an imported hourly file replace the model's
'   values; the extremes, period and scenario settings shift the monthly means.
' Not modelled: horizons (SHF stays False and the "with horizon" values equal the plain ones),
' tilt and diffuse model choices, time systems, measured station data.
' Random numbers come from System.Random seeded from RandomSeed and the site, so a run repeats.
Imports System.Math

''' <summary>Inputs of one synthetic year.</summary>
Friend Class WeatherRun
    Public Latitude, Longitude, Altitude, TimeZone, TimeReference As Single
    Public Situation As Short
    Public Imported As mnd_class1.impdata
    Public DataDir As String
    Public TiltDeg, AzimuthDeg, FixAlbedo As Single
    Public Turbidity() As Single
    Public PeriodT, PeriodR, Scenario, RadiationModel As Short
    Public TaExtremes, TaYear, TaWinter, TaSummer, GhExtremes, GhYear, GhWinter, GhSummer As Short
    Public Seed As Integer
    Public ImportFile As String
    Public Year As Short
    ''' <summary>Reference years (test and design reference years) always have 365 days.</summary>
    Public CommonYear As Boolean
End Class

Friend Module SyntheticYear

    Const StefanBoltzmann As Double = 0.0000000567
    Const Deg As Double = PI / 180

    ' error codes of the library (DLLErrorCode in part 004)
    Friend Const HourlyImportFileInvalid As Short = 105
    Friend Const NoDbAccess As Short = 110

    Private rng As Random
    Private nDays As Integer
    Private monthOfDay(365) As Integer
    Private sinH(365, 23), azimuth(365, 23), bcs(365, 23), tsol(365, 23) As Double
    Private cloud(365, 23), dailyCloud(365) As Double

    ''' <summary>Inputs of the year last generated.</summary>
    Friend Property LastRun As WeatherRun

    ''' <summary>Number of days of the year last generated.</summary>
    Friend ReadOnly Property DaysInYear As Integer
        Get
            Return nDays
        End Get
    End Property

    ''' <summary>Generates the year into globaldefinitions; returns 0 or an error code.</summary>
    Friend Function Generate(r As WeatherRun) As Short
        LastRun = r
        Calendar(r)
        rng = New Random(r.Seed)
        globaldefinitions.latrad = r.Latitude * Deg
        globaldefinitions.lonrad = r.Longitude * Deg
        If Not NearestStations(r) Then Return NoDbAccess
        Sun(r)
        Clouds(r)
        Dim import As HourlyImport = Nothing
        If Not String.IsNullOrEmpty(r.ImportFile) Then
            import = HourlyImport.Read(r.ImportFile, nDays)
            If import Is Nothing Then Return HourlyImportFileInvalid
        End If
        Radiation(r, import)
        Temperature(r, import)
        Humidity(r, import)
        Wind(r, import)
        Precipitation(r, import)
        Derived(r)
        Aggregate(r)
        globaldefinitions.imp_gh = HasImport(r, 0) Or (import IsNot Nothing AndAlso import.Has("gh"))
        globaldefinitions.imp_ta = HasImport(r, 1) Or (import IsNot Nothing AndAlso import.Has("ta"))
        Return 0
    End Function

#Region "calendar, random numbers, helpers"

    Private Sub Calendar(r As WeatherRun)
        DayNrofMonth()
        If r.CommonYear Then
            For m = 1 To 13
                globaldefinitions.sy(m) = 0
            Next
        End If
        Dim leap = globaldefinitions.sy(1)
        nDays = globaldefinitions.tnr(13, leap)
        For m = 0 To 11
            For d = globaldefinitions.tnr(m + 1, leap) To globaldefinitions.tnr(m + 2, leap) - 1
                monthOfDay(d) = m
            Next
        Next
    End Sub

    Friend Function MonthStart(m As Integer) As Integer
        Return globaldefinitions.tnr(m + 1, globaldefinitions.sy(1))
    End Function

    Friend Function MonthEnd(m As Integer) As Integer
        Return globaldefinitions.tnr(m + 2, globaldefinitions.sy(1)) - 1
    End Function

    Private Function Gauss() As Double
        Dim u1 = 1.0 - rng.NextDouble(), u2 = rng.NextDouble()
        Return Sqrt(-2 * Log(u1)) * Cos(2 * PI * u2)
    End Function

    Private Function Clamp(x As Double, lo As Double, hi As Double) As Double
        Return Max(lo, Min(hi, x))
    End Function

    ''' <summary>+1 in the warm season's middle, -1 in the cold one's (south: shifted half a year).</summary>
    Private Function Season(r As WeatherRun, d As Integer) As Double
        Return If(r.Latitude >= 0, 1, -1) * Cos(2 * PI * (d - 200) / 365.0)
    End Function

    Private Function MidMonth(m As Integer) As Integer
        Return MonthStart(m) + 14
    End Function

    ''' <summary>Imported monthly value of row/month, or Double.NaN where none is given.</summary>
    Private Function Imported(r As WeatherRun, row As Integer, m As Integer) As Double
        If r.Imported.fd Is Nothing Then Return Double.NaN
        Dim v = r.Imported.fd(row, m)
        If v < -997 Then Return Double.NaN
        Return v
    End Function

    Private Function HasImport(r As WeatherRun, row As Integer) As Boolean
        For m = 0 To 11
            If Not Double.IsNaN(Imported(r, row, m)) Then Return True
        Next
        Return False
    End Function

    ''' <summary>Saturation vapour pressure over water (hPa), Magnus formula.</summary>
    Friend Function Es(t As Double) As Double
        Return 6.112 * Exp(17.62 * t / (243.12 + t))
    End Function

    Private Function DewPoint(e As Double) As Double
        Dim l = Log(Max(e, 0.01) / 6.112)
        Return 243.12 * l / (17.62 - l)
    End Function

    ''' <summary>The value for the site's situation (lokal): sea, summit, valley or depression, city, other.</summary>
    Private Function Situation(r As WeatherRun, sea As Double, summit As Double, valley As Double, city As Double, other As Double) As Double
        Select Case r.Situation
            Case 3 : Return sea
            Case 13 : Return summit
            Case 1, 2, 7, 8, 10 : Return valley
            Case 4 : Return city
        End Select
        Return other
    End Function

    ''' <summary>Mean of the month's hourly values of a.</summary>
    Private Function MonthMean(a(,) As Single, m As Integer) As Double
        Dim sum = 0.0
        For d = MonthStart(m) To MonthEnd(m)
            For h = 0 To 23
                sum += a(d, h)
            Next
        Next
        Return sum / ((MonthEnd(m) - MonthStart(m) + 1) * 24)
    End Function

    ''' <summary>Scales the month's values of a so their mean becomes target.</summary>
    Private Sub ScaleMonth(a(,) As Single, m As Integer, target As Double)
        Dim mean = MonthMean(a, m)
        If mean <= 0 Then Return
        For d = MonthStart(m) To MonthEnd(m)
            For h = 0 To 23
                a(d, h) = CSng(a(d, h) * target / mean)
            Next
        Next
    End Sub

    ''' <summary>Shifts the month's values of a so their mean becomes target.</summary>
    Private Sub ShiftMonth(a(,) As Single, m As Integer, target As Double)
        Dim dt = target - MonthMean(a, m)
        For d = MonthStart(m) To MonthEnd(m)
            For h = 0 To 23
                a(d, h) = CSng(a(d, h) + dt)
            Next
        Next
    End Sub

#End Region

#Region "stations"

    ''' <summary>
    ''' Takes the six stations of mn70_stations nearest to the site as the stations "used" for Gh
    ''' and Ta, with their distance and measurement period. False when the database cannot be read.
    ''' </summary>
    Private Function NearestStations(r As WeatherRun) As Boolean
        Dim found As New List(Of Tuple(Of Double, String, Integer, Integer))
        Try
            Using con = mn7_dataconnection.SQLiteMNConnectionFactory.Meteonorm7Connection(r.DataDir)
                con.Open()
                Using cmd As New System.Data.SQLite.SQLiteCommand("SELECT wmonr, lat, lon, g2yearbeg, g2yearend FROM mn70_stations", con)
                    Using rd = cmd.ExecuteReader()
                        While rd.Read()
                            Dim dist = GreatCircleKm(r.Latitude, r.Longitude, CDbl(rd("lat")), CDbl(rd("lon")))
                            found.Add(Tuple.Create(dist, CStr(CLng(rd("wmonr"))), CInt(rd("g2yearbeg")), CInt(rd("g2yearend"))))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
        found.Sort(Function(a, b) a.Item1.CompareTo(b.Item1))
        Dim n = Min(6, found.Count)
        For i = 0 To 5
            globaldefinitions.NearestStationGh(i) = If(i < n, found(i).Item2, "")
            globaldefinitions.NearestStationTa(i) = If(i < n, found(i).Item2, "")
        Next
        Dim nearest = If(n > 0, found(0).Item1, 9999)
        globaldefinitions.NStatGhFlag = CShort(n) : globaldefinitions.NStatTaFlag = CShort(n)
        globaldefinitions.NStatTdFlag = CShort(n) : globaldefinitions.NStatRRFlag = CShort(n)
        globaldefinitions.NStatFFFlag = CShort(n) : globaldefinitions.NStatSDFlag = CShort(n)
        globaldefinitions.NStatRDFlag = CShort(n)
        globaldefinitions.gh_dist_nearest_statsM = CSng(nearest)
        globaldefinitions.tt_dist_nearest_statsM = CSng(nearest)
        ' beyond 50 km the model leans on satellite data, fully so from 300 km
        globaldefinitions.Gh_share_satellite = CSng(Clamp((nearest - 50) / 250, 0, 1))
        globaldefinitions.nearestGh_y1 = CShort(If(n > 0, found(0).Item3, 0))
        globaldefinitions.nearestGh_y2 = CShort(If(n > 0, found(0).Item4, 0))
        globaldefinitions.gh_endperiodM = globaldefinitions.nearestGh_y2
        globaldefinitions.gh_durationM = CShort(If(n > 0, found(0).Item4 - found(0).Item3 + 1, 0))
        globaldefinitions.gh_qualityM = CSng(2 + 3 * globaldefinitions.Gh_share_satellite)
        globaldefinitions.gh_variabilityM = 4
        globaldefinitions.gh_trendM = 0
        Return True
    End Function

    Private Function GreatCircleKm(lat1 As Double, lon1 As Double, lat2 As Double, lon2 As Double) As Double
        Dim c = Sin(lat1 * Deg) * Sin(lat2 * Deg) + Cos(lat1 * Deg) * Cos(lat2 * Deg) * Cos((lon2 - lon1) * Deg)
        Return 6371 * Acos(Clamp(c, -1, 1))
    End Function

#End Region

#Region "sun and clear sky"

    Private Function Turbidity(r As WeatherRun, m As Integer) As Double
        If r.Turbidity IsNot Nothing AndAlso r.Turbidity.Length > m AndAlso r.Turbidity(m) > 0 Then Return r.Turbidity(m)
        Return TLxx_scs(r.DataDir, m, r.Latitude, r.Longitude, r.Altitude)
    End Function

    Private Function PressureRatio(r As WeatherRun) As Double
        Return Exp(-r.Altitude / 8434.5)
    End Function

    ''' <summary>ESRA clear-sky beam normal and diffuse horizontal irradiance.</summary>
    Friend Sub ClearSky(sh As Double, i0 As Double, tl As Double, pRatio As Double, ByRef beam As Double, ByRef diffuse As Double)
        beam = 0 : diffuse = 0
        If sh <= 0 Then Return
        Dim hDeg = Asin(sh) / Deg
        Dim am = pRatio / (sh + 0.50572 * (hDeg + 6.07995) ^ -1.6364)
        Dim dr = If(am <= 20, 1 / (6.6296 + 1.7513 * am - 0.1202 * am ^ 2 + 0.0065 * am ^ 3 - 0.00013 * am ^ 4), 1 / (10.4 + 0.718 * am))
        beam = i0 * Exp(-0.8662 * tl * am * dr)
        Dim trd = -0.015843 + 0.030543 * tl + 0.0003797 * tl ^ 2
        Dim a0 = 0.26463 - 0.061581 * tl + 0.0031408 * tl ^ 2
        If a0 * trd < 0.002 Then a0 = 0.002 / trd
        Dim a1 = 2.0402 + 0.018945 * tl - 0.011161 * tl ^ 2
        Dim a2 = -1.3025 + 0.039231 * tl + 0.0085079 * tl ^ 2
        diffuse = Max(0, i0 * trd * (a0 + a1 * sh + a2 * sh ^ 2))
    End Sub

    Private Sub Sun(r As WeatherRun)
        Dim pr = PressureRatio(r)
        For d = 0 To nDays - 1
            Dim tl = Turbidity(r, monthOfDay(d))
            globaldefinitions.tl_daily(d) = CSng(tl)
            Dim i0 = Sonne.I0(CShort(d))
            For h = 0 To 23
                Dim e = Sonne.get_hs(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), h, True)
                sinH(d, h) = Sin(e)
                azimuth(d, h) = Sonne.azs_spez(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), h, True) + PI ' from north
                tsol(d, h) = Sonne.get_ts(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), h, True)
                Dim b, df As Double
                ClearSky(sinH(d, h), i0, tl, pr, b, df)
                bcs(d, h) = b
                globaldefinitions.g0h(d, h) = CSng(Max(0, i0 * sinH(d, h)))
                globaldefinitions.gdif(d, h) = CSng(df)
                globaldefinitions.Gcs(d, h) = CSng(b * Max(0, sinH(d, h)) + df)
            Next
        Next
    End Sub

#End Region

#Region "clouds and radiation"

    Private Function CloudClimate(r As WeatherRun, d As Integer) As Double
        Dim aphi = Abs(r.Latitude)
        Return Clamp(6.3 - 3.3 * Exp(-((aphi - 25) / 9) ^ 2) - 0.8 * Season(r, d) * Min(1, aphi / 40), 0.5, 7.5)
    End Function

    Private Sub Clouds(r As WeatherRun)
        Dim a = 0.0, b = 0.0
        For d = 0 To nDays - 1
            a = 0.5 * a + 1.6 * Gauss()
            dailyCloud(d) = Clamp(CloudClimate(r, d) + a, 0, 8)
            For h = 0 To 23
                b = 0.8 * b + 0.6 * Gauss()
                cloud(d, h) = If(r.RadiationModel = 3, 0, Clamp(dailyCloud(d) + b, 0, 8))
            Next
        Next
    End Sub

    Private Function CloudFactor(n As Double) As Double
        Return 1 - 0.75 * (Clamp(n, 0, 8) / 8) ^ 3.4
    End Function

    Private Function MonthMeanGh(m As Integer, shift As Double) As Double
        Dim sum = 0.0, n = 0
        For d = MonthStart(m) To MonthEnd(m)
            For h = 0 To 23
                sum += globaldefinitions.Gcs(d, h) * CloudFactor(cloud(d, h) + shift) : n += 1
            Next
        Next
        Return sum / n
    End Function

    ''' <summary>Factor on the month's Gh for the extremes and radiation period settings.</summary>
    Private Function GhFactor(r As WeatherRun, m As Integer) As Double
        Dim f = If(r.PeriodR = 0, 0.97, 1.0)
        If r.GhExtremes > 0 Then
            Dim sel = If(Season(r, MidMonth(m)) > 0, r.GhSummer, r.GhWinter)
            f *= (1 + (sel - 1) * 0.08) * (1 + (r.GhYear - 1) * 0.04)
        End If
        Return f
    End Function

    Private Sub Radiation(r As WeatherRun, import As HourlyImport)
        For m = 0 To 11
            Dim target = Imported(r, 0, m)
            If Double.IsNaN(target) Then target = MonthMeanGh(m, 0) * GhFactor(r, m)
            ' shift the month's cloud cover until the mean Gh meets the target
            Dim lo = -8.0, hi = 8.0
            For i = 1 To 30
                Dim mid = (lo + hi) / 2
                If MonthMeanGh(m, mid) > target Then lo = mid Else hi = mid
            Next
            For d = MonthStart(m) To MonthEnd(m)
                For h = 0 To 23
                    cloud(d, h) = Clamp(cloud(d, h) + (lo + hi) / 2, 0, 8)
                    globaldefinitions.Gh(d, h) = CSng(globaldefinitions.Gcs(d, h) * CloudFactor(cloud(d, h)))
                Next
            Next
            ScaleMonth(globaldefinitions.Gh, m, target)
        Next
        If import IsNot Nothing Then
            For d = 0 To nDays - 1
                For h = 0 To 23
                    Dim v = import.Value("gh", d, h)
                    If Not Double.IsNaN(v) Then
                        globaldefinitions.Gh(d, h) = CSng(If(sinH(d, h) > 0, Max(0, v), 0))
                        ' cloud cover that goes with the imported Gh (inverse of Kasten and Czeplak)
                        If globaldefinitions.Gcs(d, h) > 0 Then cloud(d, h) = 8 * Clamp((1 - v / globaldefinitions.Gcs(d, h)) / 0.75, 0, 1) ^ (1 / 3.4)
                    End If
                Next
            Next
        End If
        For d = 0 To nDays - 1
            For h = 0 To 23
                Diffuse(d, h, import)
            Next
        Next
        For m = 0 To 11
            Dim target = Imported(r, 6, m)
            If Not Double.IsNaN(target) Then
                ScaleMonth(globaldefinitions.dh, m, target)
                For d = MonthStart(m) To MonthEnd(m)
                    For h = 0 To 23
                        globaldefinitions.dh(d, h) = Min(globaldefinitions.dh(d, h), globaldefinitions.Gh(d, h))
                        Beam(d, h)
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>Erbs diffuse fraction of the hour, then the beam.</summary>
    Private Sub Diffuse(d As Integer, h As Integer, import As HourlyImport)
        Dim gh = globaldefinitions.Gh(d, h), g0 = globaldefinitions.g0h(d, h)
        Dim kd As Double
        If g0 <= 0 Or gh <= 0 Then
            kd = 1
        Else
            Dim kt = Min(1, gh / g0)
            If kt <= 0.22 Then
                kd = 1 - 0.09 * kt
            ElseIf kt <= 0.8 Then
                kd = 0.9511 - 0.1604 * kt + 4.388 * kt ^ 2 - 16.638 * kt ^ 3 + 12.336 * kt ^ 4
            Else
                kd = 0.165
            End If
        End If
        globaldefinitions.dh(d, h) = CSng(kd * gh)
        If import IsNot Nothing Then
            Dim v = import.Value("dh", d, h)
            If Not Double.IsNaN(v) Then globaldefinitions.dh(d, h) = CSng(Clamp(v, 0, gh))
        End If
        Beam(d, h)
    End Sub

    ''' <summary>Beam normal from Gh and Dh; below 2 degrees of elevation all goes to the diffuse part.</summary>
    Private Sub Beam(d As Integer, h As Integer)
        Dim gh = globaldefinitions.Gh(d, h)
        Dim bn = 0.0
        If sinH(d, h) >= 0.035 Then
            bn = Min((gh - globaldefinitions.dh(d, h)) / sinH(d, h), 0.98 * Sonne.I0(CShort(d)))
        End If
        globaldefinitions.dh(d, h) = CSng(gh - bn * Max(0, sinH(d, h)))
        globaldefinitions.Bm(d, h) = CSng(bn)
    End Sub

#End Region

#Region "temperature, humidity, wind, pressure"

    Private Function TemperatureShift(r As WeatherRun, m As Integer) As Double
        Dim dt = 0.0
        If r.PeriodT = 0 Then dt = -0.6
        If r.PeriodT = 2 Then
            Dim rate = 0.025
            If r.Scenario = 1 Then rate = 0.018
            If r.Scenario = 3 Then rate = 0.035
            dt = rate * (r.Year - 2005)
        End If
        If r.TaExtremes > 0 Then
            Dim sel = If(Season(r, MidMonth(m)) > 0, r.TaSummer, r.TaWinter)
            dt += (sel - 1) * 2.0 + (r.TaYear - 1) * 1.0
        End If
        Return dt
    End Function

    Private Sub Temperature(r As WeatherRun, import As HourlyImport)
        Dim aphi = Abs(r.Latitude)
        ' cities are 1 K warmer, cold-air lakes 1 K colder
        Dim annual = 27 - 0.45 * Max(0, aphi - 15) - 0.0065 * r.Altitude + Situation(r, 0, 0, 0, 1, 0) - If(r.Situation = 2, 1, 0)
        Dim amplitude = 0.2 * aphi * Situation(r, 0.5, 1, 1, 1, 1)
        Dim tday(366), range(366) As Double
        Dim a = 0.0
        For d = 0 To nDays - 1
            Dim s = Season(r, d)
            a = 0.75 * a + 1.6 * (0.4 + 0.6 * Min(1, aphi / 35)) * Gauss()
            tday(d) = annual + amplitude * s + TemperatureShift(r, monthOfDay(d)) + a + 0.4 * (CloudClimate(r, d) - dailyCloud(d)) * s
            range(d) = (3 + 9 * (1 - dailyCloud(d) / 8)) * Situation(r, 0.6, 0.8, 1.2, 0.9, 1)
        Next
        tday(nDays) = tday(nDays - 1)
        For d = 0 To nDays - 1
            Dim slope = (tday(d + 1) - tday(Max(0, d - 1))) / 2
            For h = 0 To 23
                globaldefinitions.ta(d, h) = CSng(tday(d) + slope * (h - 11.5) / 24 + range(d) / 2 * Cos(2 * PI * (tsol(d, h) - 15) / 24))
            Next
        Next
        For m = 0 To 11
            Dim tmin = Imported(r, 7, m), tmax = Imported(r, 8, m), target = Imported(r, 1, m)
            If Not Double.IsNaN(tmin) And Not Double.IsNaN(tmax) Then
                ' stretch the daily cycles to the imported mean daily range
                Dim rsum = 0.0
                For d = MonthStart(m) To MonthEnd(m)
                    Dim lo = Double.MaxValue, hi = Double.MinValue
                    For h = 0 To 23
                        lo = Min(lo, globaldefinitions.ta(d, h)) : hi = Max(hi, globaldefinitions.ta(d, h))
                    Next
                    rsum += hi - lo
                Next
                Dim f = (tmax - tmin) / Max(0.1, rsum / (MonthEnd(m) - MonthStart(m) + 1))
                For d = MonthStart(m) To MonthEnd(m)
                    Dim mean = 0.0
                    For h = 0 To 23
                        mean += globaldefinitions.ta(d, h) / 24
                    Next
                    For h = 0 To 23
                        globaldefinitions.ta(d, h) = CSng(mean + (globaldefinitions.ta(d, h) - mean) * f)
                    Next
                Next
                If Double.IsNaN(target) Then target = (tmin + tmax) / 2
            End If
            If Not Double.IsNaN(target) Then ShiftMonth(globaldefinitions.ta, m, target)
        Next
        Overwrite(import, "ta", globaldefinitions.ta)
    End Sub

    Private Sub Overwrite(import As HourlyImport, column As String, a(,) As Single)
        If import Is Nothing OrElse Not import.Has(column) Then Return
        For d = 0 To nDays - 1
            For h = 0 To 23
                Dim v = import.Value(column, d, h)
                If Not Double.IsNaN(v) Then a(d, h) = CSng(v)
            Next
        Next
    End Sub

    Private Sub Humidity(r As WeatherRun, import As HourlyImport)
        Dim aphi = Abs(r.Latitude)
        For d = 0 To nDays - 1
            Dim mean = 0.0
            For h = 0 To 23
                mean += globaldefinitions.ta(d, h) / 24
            Next
            Dim rh = Clamp(78 - 22 * Exp(-((aphi - 25) / 9) ^ 2) - 5 * Season(r, d) * Min(1, aphi / 40) + Situation(r, 5, -5, 3, -3, 0) + 2.5 * (dailyCloud(d) - CloudClimate(r, d)), 20, 97)
            Dim tdDay = DewPoint(rh / 100 * Es(mean))
            For h = 0 To 23
                globaldefinitions.td(d, h) = CSng(tdDay + 0.3 * Gauss())
            Next
        Next
        For m = 0 To 11
            Dim target = Imported(r, 3, m)
            If Not Double.IsNaN(target) Then ShiftMonth(globaldefinitions.td, m, target)
        Next
        Overwrite(import, "td", globaldefinitions.td)
        For d = 0 To nDays - 1
            For h = 0 To 23
                Dim t = globaldefinitions.ta(d, h)
                If import IsNot Nothing AndAlso Not Double.IsNaN(import.Value("rh", d, h)) Then
                    globaldefinitions.td(d, h) = CSng(DewPoint(Clamp(import.Value("rh", d, h), 1, 100) / 100 * Es(t)))
                End If
                globaldefinitions.td(d, h) = Min(globaldefinitions.td(d, h), t)
                globaldefinitions.rh(d, h) = CSng(100 * Es(globaldefinitions.td(d, h)) / Es(t))
            Next
        Next
    End Sub

    Private Sub Wind(r As WeatherRun, import As HourlyImport)
        Dim aphi = Abs(r.Latitude)
        Dim mean = (2.5 + 2.0 * Exp(-((aphi - 50) / 15) ^ 2) + 1.0 * Exp(-((aphi - 15) / 8) ^ 2)) * Situation(r, 1.6, 2.0, 0.6, 0.75, 1)
        Dim prevailing = If(aphi < 30 Or aphi > 60, 90.0, 250.0)
        Dim pressure = 1013.25 * (1 - 0.0000225577 * r.Altitude) ^ 5.25588
        Dim a = 0.0, b = 0.0, p = 0.0
        For d = 0 To nDays - 1
            a = 0.6 * a + 0.4 * Gauss()
            p = 0.7 * p + 4 * Gauss()
            Dim daily = mean * (1 - 0.15 * Season(r, d) * Min(1, aphi / 40)) * Exp(a - 0.2)
            For h = 0 To 23
                b = 0.9 * b + 20 * Gauss()
                Dim ff = daily * (1 + 0.35 * Cos(2 * PI * (tsol(d, h) - 14) / 24)) * Exp(0.15 * Gauss())
                globaldefinitions.ff(d, h) = CSng(ff)
                globaldefinitions.dd(d, h) = CSng(((prevailing + b) Mod 360 + 360) Mod 360)
                globaldefinitions.prs(d, h) = CSng(pressure + p - 1.5 * (dailyCloud(d) - CloudClimate(r, d)))
            Next
        Next
        For m = 0 To 11
            Dim target = Imported(r, 2, m)
            If Not Double.IsNaN(target) Then ScaleMonth(globaldefinitions.ff, m, target)
        Next
        Overwrite(import, "ff", globaldefinitions.ff)
        Overwrite(import, "dd", globaldefinitions.dd)
        Overwrite(import, "p", globaldefinitions.prs)
        For d = 0 To nDays - 1
            For h = 0 To 23
                globaldefinitions.ffx(d, h) = CSng(globaldefinitions.ff(d, h) * (1.5 + 0.3 * rng.NextDouble()) + 1)
            Next
        Next
    End Sub

#End Region

#Region "precipitation and snow"

    Private Sub Precipitation(r As WeatherRun, import As HourlyImport)
        Dim aphi = Abs(r.Latitude)
        Dim annual = 150 + 1700 * Exp(-(aphi / 12) ^ 2) + 850 * Exp(-((aphi - 50) / 15) ^ 2)
        Dim dayRain(365) As Double
        For m = 0 To 11
            Dim first = MonthStart(m), last = MonthEnd(m), days = last - first + 1
            Dim total = Imported(r, 4, m)
            If Double.IsNaN(total) Then total = annual * days / 365 * (1 + 0.2 * Season(r, MidMonth(m)) * Min(1, aphi / 40))
            Dim wet = Imported(r, 5, m)
            If Double.IsNaN(wet) Then wet = Min(0.7 * days, total / 8 + 3)
            Dim nWet = CInt(Clamp(Round(wet), If(total > 0, 1, 0), days))
            ' the wet days are the month's cloudiest days
            Dim order = Enumerable.Range(first, days).OrderByDescending(Function(d) dailyCloud(d)).ToList()
            Dim sum = 0.0
            For i = 0 To nWet - 1
                dayRain(order(i)) = -Log(1 - rng.NextDouble() * 0.999) + 0.05
                sum += dayRain(order(i))
            Next
            For i = 0 To nWet - 1
                dayRain(order(i)) *= total / sum
            Next
        Next
        For d = 0 To nDays - 1
            Dim hours = If(dayRain(d) > 0, 2 + rng.Next(11), 0)
            Dim start = rng.Next(24)
            For h = 0 To 23
                globaldefinitions.ppt(d, h) = 0
                globaldefinitions.drr(d, h) = 0
            Next
            For k = 0 To hours - 1
                globaldefinitions.ppt(d, (start + k) Mod 24) = CSng(dayRain(d) / hours)
                globaldefinitions.drr(d, (start + k) Mod 24) = 1
            Next
        Next
        If import IsNot Nothing AndAlso import.Has("rr") Then
            Overwrite(import, "rr", globaldefinitions.ppt)
            For d = 0 To nDays - 1
                For h = 0 To 23
                    globaldefinitions.drr(d, h) = If(globaldefinitions.ppt(d, h) > 0, 1, 0)
                Next
            Next
        End If
        Snow(r)
    End Sub

    ''' <summary>
    ''' Snow depth (mm) from precipitation falling below 1 degree C (1 mm water = 10 mm snow) and a
    ''' degree-day melt of 3 mm water per K and day; the year runs twice so January starts with the
    ''' December snow. Albedo 0.2, rising to 0.7 under 50 mm of snow, or the fixed albedo.
    ''' </summary>
    Private Sub Snow(r As WeatherRun)
        Dim depth = 0.0, sinceSnow = 99
        globaldefinitions.snmax = 0
        globaldefinitions.snowdaysMorning = 0
        For pass = 0 To 1
            For d = 0 To nDays - 1
                Dim fall = 0.0, tmean = 0.0
                For h = 0 To 23
                    tmean += globaldefinitions.ta(d, h) / 24
                    If globaldefinitions.ta(d, h) < 1 Then fall += globaldefinitions.ppt(d, h)
                Next
                depth = Max(0, depth + 10 * fall - 30 * Max(0, tmean))
                sinceSnow = If(fall > 0.1, 0, Min(99, sinceSnow + 1))
                If pass = 0 Then Continue For
                Dim rho = If(r.FixAlbedo >= 0, r.FixAlbedo, 0.2 + 0.5 * Min(1, depth / 50))
                globaldefinitions.rhody(d) = CSng(rho)
                For h = 0 To 23
                    globaldefinitions.snta(d, h) = CSng(depth)
                    globaldefinitions.dsls(d, h) = sinceSnow
                    globaldefinitions.albedo(d, h) = CSng(rho)
                Next
                globaldefinitions.snmax = CSng(Max(globaldefinitions.snmax, depth))
                If depth >= 10 Then globaldefinitions.snowdaysMorning += 1S
            Next
        Next
    End Sub

#End Region

#Region "derived quantities"

    ''' <summary>
    ''' Isotropic irradiance on a plane of inclination beta and normal azimuth gamma (rad, from north,
    ''' clockwise) for a sun at sin(elevation) sh and azimuth az: total and diffuse (sky and ground).
    ''' </summary>
    Friend Sub Isotropic(sh As Double, az As Double, bn As Double, dh As Double, gh As Double, rho As Double, beta As Double, gamma As Double, ByRef total As Double, ByRef diffuse As Double)
        Dim cosTheta = sh * Cos(beta) + Sqrt(Max(0, 1 - sh * sh)) * Sin(beta) * Cos(az - gamma)
        diffuse = dh * (1 + Cos(beta)) / 2 + rho * gh * (1 - Cos(beta)) / 2
        total = diffuse + If(sh > 0, bn * Max(0, cosTheta), 0)
    End Sub

    ''' <summary>Isotropic irradiance of hour h of day d on a plane (see Isotropic).</summary>
    Friend Sub Tilted(d As Integer, h As Integer, beta As Double, gamma As Double, ByRef total As Double, ByRef diffuse As Double)
        Isotropic(sinH(d, h), azimuth(d, h), globaldefinitions.Bm(d, h), globaldefinitions.dh(d, h), globaldefinitions.Gh(d, h), globaldefinitions.albedo(d, h), beta, gamma, total, diffuse)
    End Sub

    ''' <summary>Plane azimuth of the settings (from south, east positive) as normal azimuth from north.</summary>
    Friend Function PlaneAzimuth(azimuthFromSouthDeg As Double) As Double
        Return PI - azimuthFromSouthDeg * Deg
    End Function

    ''' <summary>Solar elevation (rad) in the middle of the hour.</summary>
    Friend Function Elevation(d As Integer, h As Integer) As Double
        Return Asin(sinH(d, h))
    End Function

    Friend Function SunAzimuth(d As Integer, h As Integer) As Double
        Return azimuth(d, h)
    End Function

    Private Sub Derived(r As WeatherRun)
        Dim beta = r.TiltDeg * Deg, gamma = PlaneAzimuth(r.AzimuthDeg)
        Dim facades() As Double = {0, PI / 2, PI, 3 * PI / 2, 0}
        For d = 0 To nDays - 1
            For h = 0 To 23
                Dim gh = globaldefinitions.Gh(d, h), dh = globaldefinitions.dh(d, h), bn = globaldefinitions.Bm(d, h)
                Dim gcs = globaldefinitions.Gcs(d, h), sh = Max(0, sinH(d, h))
                Dim t = globaldefinitions.ta(d, h), tk = t + 273.15, n = cloud(d, h)
                Dim rho = globaldefinitions.albedo(d, h)
                globaldefinitions.bew(d, h) = CSng(n)
                globaldefinitions.BMh(d, h) = CSng(bn)
                globaldefinitions.bkz(d, h) = CSng(gh - dh)
                globaldefinitions.ghmp(d, h) = CSng(gh)
                globaldefinitions.DkHel(d, h) = CSng(dh)
                globaldefinitions.BnHel(d, h) = CSng(bn)
                Dim g, df As Double
                Tilted(d, h, beta, gamma, g, df)
                globaldefinitions.Gkh(d, h) = CSng(g)
                globaldefinitions.Dkh(d, h) = CSng(df)
                globaldefinitions.GkHel(0, d, h) = CSng(gh)
                For k = 1 To 4
                    Tilted(d, h, PI / 2, facades(k), g, df)
                    globaldefinitions.GkHel(k, d, h) = CSng(g)
                Next
                ' illuminance (lux) with luminous efficacies of 105 lm/W (beam) and 125 lm/W (diffuse)
                globaldefinitions.ghlum(d, h) = CSng(105 * (gh - dh) + 125 * dh)
                globaldefinitions.dhlum(d, h) = CSng(125 * dh)
                globaldefinitions.ghpar(d, h) = CSng(2.04 * gh)
                ' sunshine (minutes) where the beam exceeds the WMO threshold of 120 W/m2
                Dim sdm = If(bn >= 120, 60 * Min(1, bn / Max(120, 0.7 * bcs(d, h))), 0)
                globaldefinitions.sd(d, h) = CSng(sdm)
                globaldefinitions.sdhor(d, h) = CSng(sdm)
                UltraViolet(d, h, gh, dh, gcs, globaldefinitions.gdif(d, h), sh)
                ' water vapour, longwave and surface
                Dim e = Es(globaldefinitions.td(d, h))
                Dim p = globaldefinitions.prs(d, h)
                globaldefinitions.mx(d, h) = CSng(622 * e / (p - e))
                Dim rhv = globaldefinitions.rh(d, h)
                globaldefinitions.tatf(d, h) = CSng(t * Atan(0.151977 * Sqrt(rhv + 8.313659)) + Atan(t + rhv) - Atan(rhv - 1.676331) + 0.00391838 * rhv ^ 1.5 * Atan(0.023101 * rhv) - 4.686035)
                globaldefinitions.precw(d, h) = CSng(10 * 0.493 * rhv / 100 * Exp(26.23 - 5416 / tk) / tk)
                Dim eps = Min(1, 1.24 * (e / tk) ^ (1 / 7.0) * (1 + 0.22 * (n / 8) ^ 2))
                Dim ird = eps * StefanBoltzmann * tk ^ 4
                Dim snowCover = globaldefinitions.snta(d, h) >= 10
                Dim ts = t + 0.012 * gh * (1 - rho) - If(gh <= 0, 2.5 * (1 - n / 8), 0)
                If snowCover Then ts = Min(ts, 0)
                Dim emis = If(snowCover, 0.99, 0.97)
                Dim iru = emis * StefanBoltzmann * (ts + 273.15) ^ 4 + (1 - emis) * ird
                globaldefinitions.ehx(d, h) = CSng(eps)
                globaldefinitions.ird(d, h) = CSng(ird)
                globaldefinitions.iru(d, h) = CSng(iru)
                globaldefinitions.irv(d, h) = CSng((ird + iru) / 2)
                globaldefinitions.tsurf(d, h) = CSng(ts)
                globaldefinitions.tsky(d, h) = CSng((ird / StefanBoltzmann) ^ 0.25 - 273.15)
                globaldefinitions.rbil(d, h) = CSng((1 - rho) * gh + ird - iru)
            Next
            Dim w = 0.0
            For h = 0 To 23
                w += globaldefinitions.precw(d, h) / 240
            Next
            ' aerosol optical depth at 550 nm from the Linke turbidity (Ineichen 2008), w in cm
            Dim x = PressureRatio(r)
            Dim tl = globaldefinitions.tl_daily(d)
            globaldefinitions.aot_daily(d) = CSng(Max(0.01, (tl - 0.376 * Log(Max(0.1, w)) - 2 - 0.54 / x + 0.5 / x ^ 2 - 0.16 / x ^ 3) / (3.91 * Exp(0.689 * x))))
        Next
    End Sub

    ''' <summary>
    ''' UV in W/m2: UV-A 5.8 % of the global (diffuse share 1.6 times the diffuse fraction), UV-B
    ''' 0.35 % of Gcs times sin(hs)^0.6, erythemal 0.028 % of Gcs times sin(hs)^1.3; cloudy values
    ''' follow the ratio Gh/Gcs. UV index = 40 times the erythemal irradiance.
    ''' </summary>
    Private Sub UltraViolet(d As Integer, h As Integer, gh As Double, dh As Double, gcs As Double, dcs As Double, sh As Double)
        Dim cmf = If(gcs > 0, Clamp(gh / gcs, 0, 1.2), 0)
        Dim dfr = If(gh > 0, Min(1, 0.5 + 0.5 * dh / gh), 1)
        globaldefinitions.gcuva(d, h) = CSng(0.058 * gcs)
        globaldefinitions.dcuva(d, h) = CSng(Min(0.058 * gcs, 0.058 * 1.6 * dcs))
        globaldefinitions.Guva(d, h) = CSng(0.058 * gh)
        globaldefinitions.duva(d, h) = CSng(Min(0.058 * gh, 0.058 * 1.6 * dh))
        globaldefinitions.gcuvb(d, h) = CSng(0.0035 * gcs * sh ^ 0.6)
        globaldefinitions.guvb(d, h) = CSng(globaldefinitions.gcuvb(d, h) * cmf)
        globaldefinitions.duvb(d, h) = CSng(globaldefinitions.guvb(d, h) * dfr)
        globaldefinitions.gcuve(d, h) = CSng(0.00028 * gcs * sh ^ 1.3)
        globaldefinitions.dcuve(d, h) = CSng(0.55 * globaldefinitions.gcuve(d, h))
        globaldefinitions.guve(d, h) = CSng(globaldefinitions.gcuve(d, h) * cmf)
        globaldefinitions.guvi(d, h) = CSng(40 * globaldefinitions.guve(d, h))
        globaldefinitions.duvib(d, h) = CSng(40 * globaldefinitions.guve(d, h) * dfr)
        globaldefinitions.guvib(d, h) = globaldefinitions.guvi(d, h) - globaldefinitions.duvib(d, h)
    End Sub

#End Region

#Region "daily and monthly values"

    ''' <summary>Monthly means of the hourly values (index 12: mean of the twelve months).</summary>
    Private Sub Monthly(src(,) As Single, dst() As Single)
        dst(12) = 0
        For m = 0 To 11
            dst(m) = CSng(MonthMean(src, m))
            dst(12) += dst(m) / 12
        Next
    End Sub

    ''' <summary>Monthly sums of the hourly values divided by div (index 12: the year's sum).</summary>
    Private Function MonthlySum(src(,) As Single, div As Double) As Double()
        Dim s(12) As Double
        For m = 0 To 11
            For d = MonthStart(m) To MonthEnd(m)
                For h = 0 To 23
                    s(m) += src(d, h) / div
                Next
            Next
            s(12) += s(m)
        Next
        Return s
    End Function

    ''' <summary>Daily means of the hourly values.</summary>
    Private Sub Daily(src(,) As Single, dst() As Single)
        For d = 0 To nDays - 1
            Dim sum = 0.0
            For h = 0 To 23
                sum += src(d, h)
            Next
            dst(d) = CSng(sum / 24)
        Next
    End Sub

    Private Sub Aggregate(r As WeatherRun)
        Dim g = globaldefinitions.Gh
        Monthly(g, globaldefinitions.ghi) : Monthly(g, globaldefinitions.ghmonth) : Monthly(g, globaldefinitions.ghhmonth)
        Monthly(globaldefinitions.Bm, globaldefinitions.BmMonth) : Monthly(globaldefinitions.BMh, globaldefinitions.BmhMonth)
        Monthly(globaldefinitions.dh, globaldefinitions.DhMonth) : Monthly(globaldefinitions.dh, globaldefinitions.dhhmonth)
        Monthly(globaldefinitions.ghlum, globaldefinitions.ghlumm) : Monthly(globaldefinitions.dhlum, globaldefinitions.dhlumm)
        Monthly(globaldefinitions.bew, globaldefinitions.bgi) : Monthly(globaldefinitions.ta, globaldefinitions.tti)
        Monthly(globaldefinitions.td, globaldefinitions.tdi) : Monthly(globaldefinitions.rh, globaldefinitions.rhi)
        Monthly(globaldefinitions.prs, globaldefinitions.ppi) : Monthly(globaldefinitions.ff, globaldefinitions.ffi)
        Monthly(globaldefinitions.Gkh, globaldefinitions.gkmonth) : Monthly(globaldefinitions.Dkh, globaldefinitions.DkMonth)
        Monthly(globaldefinitions.mx, globaldefinitions.mxmon) : Monthly(globaldefinitions.tatf, globaldefinitions.tpsi)
        Monthly(globaldefinitions.rbil, globaldefinitions.rbilmon) : Monthly(globaldefinitions.iru, globaldefinitions.irumon)
        Monthly(globaldefinitions.ird, globaldefinitions.irdmon) : Monthly(globaldefinitions.irv, globaldefinitions.irvmon)
        Monthly(globaldefinitions.tsurf, globaldefinitions.tsi) : Monthly(globaldefinitions.ghpar, globaldefinitions.ghparm)
        Monthly(globaldefinitions.Gcs, globaldefinitions.gcsi) : Monthly(globaldefinitions.albedo, globaldefinitions.rho)
        Monthly(globaldefinitions.snta, globaldefinitions.snowmon) : Monthly(globaldefinitions.g0h, globaldefinitions.ghex)
        Monthly(globaldefinitions.Guva, globaldefinitions.Guvam) : Monthly(globaldefinitions.gcuva, globaldefinitions.gcuvam)
        Monthly(globaldefinitions.dcuva, globaldefinitions.dcuvam) : Monthly(globaldefinitions.gcuvb, globaldefinitions.gcuvbm)
        Monthly(globaldefinitions.gcuve, globaldefinitions.gcuvem) : Monthly(globaldefinitions.dcuve, globaldefinitions.dcuvem)
        Monthly(globaldefinitions.duva, globaldefinitions.duvam) : Monthly(globaldefinitions.guvb, globaldefinitions.guvbm)
        Monthly(globaldefinitions.duvb, globaldefinitions.duvbm) : Monthly(globaldefinitions.guve, globaldefinitions.guvem)
        Monthly(globaldefinitions.guvi, globaldefinitions.Guvim) : Monthly(globaldefinitions.duvib, globaldefinitions.Duvim)
        Monthly(globaldefinitions.guvib, globaldefinitions.guvibm) : Monthly(globaldefinitions.duvib, globaldefinitions.duvibm)
        Monthly(globaldefinitions.bkz, globaldefinitions.bkmonth) : Monthly(globaldefinitions.precw, globaldefinitions.precwmon)
        Monthly(globaldefinitions.tsky, globaldefinitions.tskymon) : Monthly(globaldefinitions.ehx, globaldefinitions.moneh)
        Monthly(globaldefinitions.DkHel, globaldefinitions.MonDkHel) : Monthly(globaldefinitions.BnHel, globaldefinitions.MonBeam)
        Dim duve(365, 23) As Single
        For d = 0 To nDays - 1
            For h = 0 To 23
                duve(d, h) = globaldefinitions.duvib(d, h) / 40
            Next
        Next
        Monthly(duve, globaldefinitions.duvem)
        Dim plane(12) As Single, plane2(365, 23) As Single
        For k = 0 To 4
            For d = 0 To nDays - 1
                For h = 0 To 23
                    plane2(d, h) = globaldefinitions.GkHel(k, d, h)
                Next
            Next
            Monthly(plane2, plane)
            Dim day(365) As Single
            Daily(plane2, day)
            For m = 0 To 12
                globaldefinitions.MonGkHel(k, m) = plane(m)
            Next
            For d = 0 To nDays - 1
                globaldefinitions.DayGkHel(k, d) = day(d)
            Next
        Next
        ' sums: precipitation (mm), sunshine and astronomical sunshine (h), rain duration (h)
        Dim rr = MonthlySum(globaldefinitions.ppt, 1), sdh = MonthlySum(globaldefinitions.sd, 60), dr = MonthlySum(globaldefinitions.drr, 1)
        Dim sun(365, 23) As Single
        For d = 0 To nDays - 1
            For h = 0 To 23
                sun(d, h) = If(sinH(d, h) > 0, 1, 0)
            Next
        Next
        Dim sa = MonthlySum(sun, 1)
        For m = 0 To 12
            globaldefinitions.rri(m) = CShort(Round(rr(m)))
            globaldefinitions.sdi(m) = CShort(Round(sdh(m)))
            globaldefinitions.sdic(m) = CSng(sdh(m))
            globaldefinitions.sdich(m) = CSng(sdh(m))
            globaldefinitions.sda(m) = CShort(Round(sa(m)))
            globaldefinitions.drrmon(m) = CShort(Round(dr(m)))
        Next
        ' days, wet days, wind direction, extremes
        Dim tmin(365), tmax(365) As Single
        globaldefinitions.rdi(12) = 0
        For m = 0 To 11
            Dim wet = 0, east = 0.0, north = 0.0
            Dim lo = Single.MaxValue, hi = Single.MinValue, sumLo = 0.0, sumHi = 0.0, enth = 0.0
            For d = MonthStart(m) To MonthEnd(m)
                Dim rain = 0.0
                tmin(d) = Single.MaxValue : tmax(d) = Single.MinValue
                For h = 0 To 23
                    rain += globaldefinitions.ppt(d, h)
                    east += globaldefinitions.ff(d, h) * Sin(globaldefinitions.dd(d, h) * Deg)
                    north += globaldefinitions.ff(d, h) * Cos(globaldefinitions.dd(d, h) * Deg)
                    tmin(d) = Min(tmin(d), globaldefinitions.ta(d, h)) : tmax(d) = Max(tmax(d), globaldefinitions.ta(d, h))
                    enth += 1.006 * globaldefinitions.ta(d, h) + globaldefinitions.mx(d, h) / 1000 * (2501 + 1.86 * globaldefinitions.ta(d, h))
                Next
                If rain >= 0.1 Then wet += 1
                lo = Min(lo, tmin(d)) : hi = Max(hi, tmax(d)) : sumLo += tmin(d) : sumHi += tmax(d)
            Next
            Dim days = MonthEnd(m) - MonthStart(m) + 1
            globaldefinitions.rdi(m) = wet : globaldefinitions.rdi(12) += wet
            globaldefinitions.ddi(m) = CShort((Atan2(east, north) / Deg + 360) Mod 360)
            globaldefinitions.minti(m) = lo : globaldefinitions.maxti(m) = hi
            globaldefinitions.tamindm(m) = CSng(sumLo / days) : globaldefinitions.tamaxdm(m) = CSng(sumHi / days)
            globaldefinitions.enthmon(m) = CSng(enth / (days * 24))
            Dim aod = 0.0
            For d = MonthStart(m) To MonthEnd(m)
                aod += globaldefinitions.aot_daily(d) / days
            Next
            globaldefinitions.aotdbi(m) = CSng(aod)
        Next
        Dim e12 = 0.0, n12 = 0.0
        For m = 0 To 11
            e12 += Sin(globaldefinitions.ddi(m) * Deg) : n12 += Cos(globaldefinitions.ddi(m) * Deg)
        Next
        globaldefinitions.ddi(12) = CShort((Atan2(e12, n12) / Deg + 360) Mod 360)
        globaldefinitions.enthmon(12) = globaldefinitions.enthmon.Take(12).Average()
        globaldefinitions.aotdbi(12) = globaldefinitions.aotdbi.Take(12).Average()
        globaldefinitions.minti(12) = globaldefinitions.minti.Take(12).Min()
        globaldefinitions.maxti(12) = globaldefinitions.maxti.Take(12).Max()
        globaldefinitions.tamindm(12) = globaldefinitions.tamindm.Take(12).Average()
        globaldefinitions.tamaxdm(12) = globaldefinitions.tamaxdm.Take(12).Average()
        ' daily values
        Daily(g, globaldefinitions.ghdm) : Daily(globaldefinitions.ta, globaldefinitions.taday)
        Daily(globaldefinitions.ta, globaldefinitions.ttday) : Daily(globaldefinitions.td, globaldefinitions.tdday)
        Daily(globaldefinitions.rh, globaldefinitions.rhday) : Daily(globaldefinitions.Gkh, globaldefinitions.gkday)
        Daily(globaldefinitions.Gcs, globaldefinitions.GHmaxDy) : Daily(globaldefinitions.DkHel, globaldefinitions.DayDkHel)
        Daily(globaldefinitions.BnHel, globaldefinitions.DayBeam)
        Daily(globaldefinitions.gcuva, globaldefinitions.gcuvad) : Daily(globaldefinitions.dcuva, globaldefinitions.duvad)
        Daily(globaldefinitions.gcuvb, globaldefinitions.gcuvbd) : Daily(globaldefinitions.gcuve, globaldefinitions.gcuved)
        Daily(globaldefinitions.dcuve, globaldefinitions.dcuved) : Daily(globaldefinitions.Guva, globaldefinitions.guvad)
        Daily(globaldefinitions.guvb, globaldefinitions.guvbd) : Daily(globaldefinitions.duvb, globaldefinitions.duvbd)
        Daily(globaldefinitions.guve, globaldefinitions.guved) : Daily(duve, globaldefinitions.duved)
        Daily(globaldefinitions.guvib, globaldefinitions.guvibd) : Daily(globaldefinitions.duvib, globaldefinitions.duvibd)
        For d = 0 To nDays - 1
            globaldefinitions.taminday(d) = tmin(d) : globaldefinitions.tamaxday(d) = tmax(d)
            Dim rain = 0.0, uvi = 0.0F
            For h = 0 To 23
                rain += globaldefinitions.ppt(d, h)
                uvi = Math.Max(uvi, globaldefinitions.guvi(d, h))
            Next
            globaldefinitions.rrday(d) = CSng(rain)
            globaldefinitions.Guvid(d) = uvi
        Next
        ' mean daily maximum of the erythemal irradiance (W/m2); the writers print 40 times it as UV index
        globaldefinitions.Guvemm(12) = 0
        For m = 0 To 11
            Dim peak = 0.0
            For d = MonthStart(m) To MonthEnd(m)
                Dim dayPeak = 0.0F
                For h = 0 To 23
                    dayPeak = Math.Max(dayPeak, globaldefinitions.guve(d, h))
                Next
                peak += dayPeak / (MonthEnd(m) - MonthStart(m) + 1)
            Next
            globaldefinitions.Guvemm(m) = CSng(peak)
            globaldefinitions.Guvemm(12) += CSng(peak / 12)
        Next
        ' design temperatures: lowest two-day mean (DIN) and lowest daily mean (SIA)
        Dim din = Double.MaxValue, sia = Double.MaxValue
        For d = 0 To nDays - 1
            sia = Min(sia, globaldefinitions.taday(d))
            If d > 0 Then din = Min(din, (globaldefinitions.taday(d) + globaldefinitions.taday(d - 1)) / 2)
        Next
        globaldefinitions.tt_din = CSng(din)
        globaldefinitions.taminsia = CSng(sia)
        ' year-to-year variability of 4 %: P10 and P90 of the yearly mean Gh
        globaldefinitions.gh_10ymin = CSng(globaldefinitions.ghi(12) * (1 - 1.28 * 0.04))
        globaldefinitions.gh_10ymax = CSng(globaldefinitions.ghi(12) * (1 + 1.28 * 0.04))
        globaldefinitions.Prn_Strahlungsregion = ClimateZone(r)
        globaldefinitions.SHF = False
        SunriseSunset(r)
    End Sub

    Private Function ClimateZone(r As WeatherRun) As String
        Dim aphi = Abs(r.Latitude)
        If aphi < 23.5 Then Return "tropical"
        If aphi < 35 Then Return "subtropical"
        If aphi < 60 Then Return "temperate"
        If aphi < 66.5 Then Return "subpolar"
        Return "polar"
    End Function

    ''' <summary>
    ''' SAU(0, d) and SAU(1, d): local standard time (h) of sunrise and sunset over a flat horizon;
    ''' 0.01 and 24 in polar day, 0 in polar night (no interval). Further pairs stay 0.
    ''' </summary>
    Private Sub SunriseSunset(r As WeatherRun)
        For d = 0 To 365
            For k = 0 To globaldefinitions.SAU.GetUpperBound(0)
                globaldefinitions.SAU(k, d) = 0
            Next
        Next
        For d = 0 To nDays - 1
            Dim ws = Sonne.get_wss(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d))
            Dim noon = 24 - Sonne.get_ts(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), 12, False)
            If ws >= PI - 0.000001 Then
                globaldefinitions.SAU(0, d) = 0.01F : globaldefinitions.SAU(1, d) = 24
            ElseIf ws > 0.000001 Then
                globaldefinitions.SAU(0, d) = CSng(noon - ws * 12 / PI)
                globaldefinitions.SAU(1, d) = CSng(noon + ws * 12 / PI)
            End If
        Next
    End Sub

#End Region

End Module
