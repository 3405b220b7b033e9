' Stand-in for the core model library's minute generation (get_meteo_min, get_meteo_pvscout). It
' refines the hourly year of SyntheticYear.vb into minutes: the sun is taken in the middle of each
' minute, the clear-sky index of the hour varies from minute to minute by an AR(1) process whose
' spread is largest for broken clouds (hourly clear-sky index near 0.5), and the minutes are then
' scaled so that each hour's mean equals the hourly Gh. Diffuse by Erbs, tilted plane isotropic,
' temperature interpolated between the hours, PV as the tilted irradiance with a temperature loss
' of 0.4 %/K above 25 degrees C of the module (module = air + 0.03 K per W/m2).
Imports System.Math

Friend Module MinuteModel

    ''' <summary>Fills the minute arrays of globaldefinitions; returns the sun's elevation (rad) per minute.</summary>
    Private Function Minutes(r As WeatherRun) As Single()
        Dim n = SyntheticYear.DaysInYear
        Dim elevation(n * 1440 - 1) As Single
        Dim rng As New Random(r.Seed + 1)
        Dim beta = r.TiltDeg * PI / 180, gamma = SyntheticYear.PlaneAzimuth(r.AzimuthDeg)
        Dim pr = Exp(-r.Altitude / 8434.5)
        Dim state = 0.0
        Dim g(59), sh(59), az(59), gcs(59) As Double
        For d = 0 To n - 1
            Dim i0 = Sonne.I0(CShort(d))
            Dim tl = globaldefinitions.tl_daily(d)
            For h = 0 To 23
                Dim gh = globaldefinitions.Gh(d, h), gcsH = globaldefinitions.Gcs(d, h)
                Dim kc = If(gcsH > 0, gh / gcsH, 0)
                Dim spread = 0.35 * Sqrt(Max(0, kc * (1.05 - kc)))
                Dim sum = 0.0
                For mi = 0 To 59
                    Dim t = h + (mi + 0.5) / 60
                    Dim e = Sonne.get_hs(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), t, False)
                    sh(mi) = Sin(e)
                    az(mi) = Sonne.azs_spez(r.Latitude, r.Longitude, r.Altitude, r.TimeZone, r.TimeReference, r.Year, CShort(d), CSng(t), False) + PI ' from north
                    elevation((d * 24 + h) * 60 + mi) = CSng(e)
                    Dim b, df As Double
                    SyntheticYear.ClearSky(sh(mi), i0, tl, pr, b, df)
                    gcs(mi) = b * Max(0, sh(mi)) + df
                    Dim u1 = 1.0 - rng.NextDouble(), u2 = rng.NextDouble()
                    state = 0.85 * state + spread * 0.5 * Sqrt(-2 * Log(u1)) * Cos(2 * PI * u2)
                    g(mi) = Max(0, kc + state) * gcs(mi)
                    sum += g(mi)
                Next
                Dim f = If(sum > 0, 60 * gh / sum, 0)
                Dim slope = (globaldefinitions.ta(d, Min(23, h + 1)) - globaldefinitions.ta(d, Max(0, h - 1))) / 2
                Dim rho = globaldefinitions.albedo(d, h)
                For mi = 0 To 59
                    Dim gm = g(mi) * f, g0 = i0 * Max(0, sh(mi))
                    Dim kd = 1.0
                    If g0 > 0 And gm > 0 Then
                        Dim kt = Min(1, gm / g0)
                        kd = If(kt <= 0.22, 1 - 0.09 * kt, If(kt <= 0.8, 0.9511 - 0.1604 * kt + 4.388 * kt ^ 2 - 16.638 * kt ^ 3 + 12.336 * kt ^ 4, 0.165))
                    End If
                    Dim dm = kd * gm
                    Dim bn = If(sh(mi) >= 0.035, (gm - dm) / sh(mi), 0)
                    If bn = 0 Then dm = gm
                    Dim gk, dk As Double
                    SyntheticYear.Isotropic(sh(mi), az(mi), bn, dm, gm, rho, beta, gamma, gk, dk)
                    Dim ta = globaldefinitions.ta(d, h) + slope * ((mi + 0.5) / 60 - 0.5)
                    Dim k = h * 60 + mi
                    globaldefinitions.ghmi(d, k) = CShort(Round(gm))
                    globaldefinitions.dhmi(d, k) = CShort(Round(dm))
                    globaldefinitions.gkmi(d, k) = CShort(Round(gk))
                    globaldefinitions.dkmi(d, k) = CShort(Round(dk))
                    globaldefinitions.gcsmi(d, k) = CShort(Round(gcs(mi)))
                    globaldefinitions.pvmi(d, k) = CShort(Round(gk * (1 - 0.004 * (ta + 0.03 * gk - 25))))
                    globaldefinitions.tami(d, k) = CSng(ta)
                Next
            Next
        Next
        Return elevation
    End Function

    ''' <summary>
    ''' Minute rows of get_meteo_min: 0 Gh, 1 elevation, 2 Gh of the hour, 3 Dh, 4 Gk, 5 Dk, 6 PV,
    ''' 7 Ta and 8 FF of the hour, 9 hourly mean of the minute Gh, 10 Ta; row 8 from column 10000
    ''' carries the monthly figures and flags the caller reads there.
    ''' </summary>
    Friend Sub FillMinuteRows(r As WeatherRun, result As mnd_class1.f527043_11s)
        Dim elevation = Minutes(r)
        Dim fd = result.fd
        For d = 0 To SyntheticYear.DaysInYear - 1
            For h = 0 To 23
                Dim mean = 0.0
                For mi = 0 To 59
                    mean += globaldefinitions.ghmi(d, h * 60 + mi) / 60.0
                Next
                For mi = 0 To 59
                    Dim i = (d * 24 + h) * 60 + mi, k = h * 60 + mi
                    fd(0, i) = globaldefinitions.ghmi(d, k)
                    fd(1, i) = elevation(i)
                    fd(2, i) = globaldefinitions.Gh(d, h)
                    fd(3, i) = globaldefinitions.dhmi(d, k)
                    fd(4, i) = globaldefinitions.gkmi(d, k)
                    fd(5, i) = globaldefinitions.dkmi(d, k)
                    fd(6, i) = globaldefinitions.pvmi(d, k)
                    fd(7, i) = globaldefinitions.ta(d, h)
                    fd(8, i) = globaldefinitions.ff(d, h)
                    fd(9, i) = CSng(mean)
                    fd(10, i) = globaldefinitions.tami(d, k)
                Next
            Next
        Next
        For j = 0 To 12
            fd(8, 10000 + j) = globaldefinitions.ddi(j)
            fd(8, 10013 + j) = globaldefinitions.rdi(j)
            fd(8, 10052 + j) = globaldefinitions.rri(j)
            fd(8, 10065 + j) = globaldefinitions.sdi(j)
        Next
        For j = 0 To 11
            fd(8, 10026 + j) = globaldefinitions.ghhmonth(j)
            fd(8, 10039 + j) = globaldefinitions.dhhmonth(j)
        Next
        mnd_module2.Stations(fd, 8, 10100, 10110)
        ' the caller reads the two station counts at 10206 and 10207
        fd(8, 10206) = globaldefinitions.NStatGhFlag
        fd(8, 10207) = globaldefinitions.NStatTaFlag
        fd(8, 10302) = globaldefinitions.snowdaysMorning
        fd(8, 10303) = globaldefinitions.snmax
        fd(8, 10304) = r.TimeReference
        fd(8, 10305) = r.TimeZone
        mnd_module2.Quality(fd, 8, 10400)
    End Sub

    ''' <summary>
    ''' Histograms of get_meteo_pvscout over the tilted minute irradiance (bin = Gk - 1 W/m2, 0..1229,
    ''' sun up only): rows 0-11 minutes per month, row 165 the sum of module temperatures (air +
    ''' 0.03 K per W/m2), row 166 all minutes. Column 1231 holds the monthly figures in blocks of 13
    ''' from row 1, row 167 the daily Gh (columns 0-365), daily Ta (370-735) and scalars from 900.
    ''' </summary>
    Friend Sub FillHistograms(r As WeatherRun, result As mnd_class1.f1232_168s)
        Dim elevation = Minutes(r)
        Dim fd = result.fd
        For d = 0 To SyntheticYear.DaysInYear - 1
            Dim m = 0
            While m < 11 AndAlso d > SyntheticYear.MonthEnd(m)
                m += 1
            End While
            For k = 0 To 1439
                If elevation(d * 1440 + k) <= 0 Then Continue For
                Dim gk = globaldefinitions.gkmi(d, k)
                Dim bin = Max(0, Min(1229, gk - 1))
                fd(m, bin) += 1
                fd(165, bin) += CSng(globaldefinitions.tami(d, k) + 0.03 * gk)
                fd(166, bin) += 1
            Next
            fd(167, d) = globaldefinitions.ghdm(d)
            fd(167, 370 + d) = globaldefinitions.taday(d)
        Next
        Dim blocks = {Array.ConvertAll(globaldefinitions.ddi, Function(x) CSng(x)), globaldefinitions.rdi, globaldefinitions.ghhmonth, globaldefinitions.dhhmonth,
            Array.ConvertAll(globaldefinitions.rri, Function(x) CSng(x)), Array.ConvertAll(globaldefinitions.sdi, Function(x) CSng(x)), globaldefinitions.ffi,
            globaldefinitions.tti, globaldefinitions.tamindm, globaldefinitions.tamaxdm, globaldefinitions.minti, globaldefinitions.maxti}
        For b = 0 To blocks.Length - 1
            For j = 0 To 12
                fd(1 + 13 * b + j, 1231) = blocks(b)(j)
            Next
        Next
        For j = 0 To 5
            fd(167, 900 + j) = CSng(Val(globaldefinitions.NearestStationGh(j)))
            fd(167, 906 + j) = CSng(Val(globaldefinitions.NearestStationTa(j)))
        Next
        fd(167, 912) = globaldefinitions.NStatGhFlag
        fd(167, 913) = globaldefinitions.NStatTaFlag
        fd(167, 914) = globaldefinitions.snowdaysMorning
        fd(167, 915) = globaldefinitions.snmax
        fd(167, 916) = r.TimeReference
        fd(167, 917) = r.TimeZone
        fd(167, 918) = globaldefinitions.gh_trendM
        fd(167, 919) = globaldefinitions.gh_variabilityM
        fd(167, 920) = globaldefinitions.gh_qualityM
        fd(167, 921) = globaldefinitions.gh_endperiodM
        fd(167, 922) = globaldefinitions.gh_durationM
        fd(167, 923) = globaldefinitions.gh_dist_nearest_statsM
        fd(167, 924) = globaldefinitions.tt_dist_nearest_statsM
        fd(167, 925) = If(globaldefinitions.SHF, -1, 0)
    End Sub

End Module
