' Stand-in for the core model library's weather generators (module mnd_module2). Every generator
' computes a synthetic year with the model of SyntheticYear.vb (which also fills globaldefinitions,
' as the library's hourly generators do) and returns the rows its caller in part 001 reads; the
' minute generators add the minute model of MinuteModel.vb. An error code goes where the caller
' looks for it (0 = no error, 105 = unreadable hourly import file, 110 = no database).
' get_solar_position(_15min) give the sun's azimuth (row 0, from south, west positive, as
' Sonne.azs_spez gives it) and elevation (row 1) in radians, as part 004 reads them into DoublePoint X (azimuth) and Y (elevation).
Imports System.Math

Public Module mnd_module2

    ''' <summary>Seed of System.Random from the random seed setting and the site.</summary>
    Friend Function SeedOf(randomSeed As Short, latitude As Single, longitude As Single) As Integer
        Return CInt((CLng(randomSeed) * 1000003L + CLng(Round(latitude * 1000)) * 7919L + CLng(Round(longitude * 1000))) Mod Integer.MaxValue)
    End Function

    Private Function StandardRun(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, IZRM As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, tli() As Single, Period_Adaption As Short, Period_AdaptionR As Short, scenX As Short, gen_variante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short) As WeatherRun
        Return New WeatherRun With {
            .Latitude = latitude, .Longitude = longitude, .Altitude = altitude, .TimeZone = IZZone, .TimeReference = IZRM,
            .Situation = lokal, .Imported = imp2, .DataDir = datadir, .TiltDeg = FlNeigDeg, .AzimuthDeg = FlAziDeg,
            .FixAlbedo = Fix_Albedo, .Turbidity = tli, .PeriodT = Period_Adaption, .PeriodR = Period_AdaptionR,
            .Scenario = scenX, .RadiationModel = gen_variante,
            .TaExtremes = Ta_extr, .TaYear = Ta_year, .TaWinter = Ta_WiMo, .TaSummer = Ta_SoMo,
            .GhExtremes = gh_extr, .GhYear = Gh_year, .GhWinter = Gh_WiMo, .GhSummer = Gh_SoMo,
            .Seed = SeedOf(RandomSeed, latitude, longitude), .ImportFile = importfilename, .Year = yearx}
    End Function

    ''' <summary>A reference year (365 days, horizontal plane, automatic albedo) of the given seed.</summary>
    Friend Function ReferenceRun(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, seed As Integer) As WeatherRun
        Return New WeatherRun With {
            .Latitude = latitude, .Longitude = longitude, .Altitude = altitude, .TimeZone = IZZone, .TimeReference = -30,
            .Situation = lokal, .DataDir = datadir, .FixAlbedo = -999, .PeriodT = Period_Adaption, .PeriodR = Period_AdaptionR,
            .RadiationModel = 1, .TaExtremes = Ta_extr, .TaYear = Ta_year, .TaWinter = Ta_WiMo, .TaSummer = Ta_SoMo,
            .GhExtremes = gh_extr, .GhYear = Gh_year, .GhWinter = Gh_WiMo, .GhSummer = Gh_SoMo,
            .Seed = seed, .Year = globaldefinitions.yearx, .CommonYear = True}
    End Function

    Public Function get_meteo_h(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As Short
        Return SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
    End Function

    Public Function get_meteo_gk4_h(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As Short
        Return SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
    End Function

    Public Function get_meteo_min(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f527043_11s
        Dim result As New mnd_class1.f527043_11s
        result.Initialize()
        Dim code = SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
        If code = 0 Then MinuteModel.FillMinuteRows(SyntheticYear.LastRun, result)
        result.fd(0, 527041) = code
        Return result
    End Function

    Public Function get_meteo_spectral(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8784_21s
        Dim result As New mnd_class1.f8784_21s
        result.Initialize()
        Dim code = SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
        If code = 0 Then
            Dim rows = {globaldefinitions.Gh, globaldefinitions.Bm, globaldefinitions.dh, globaldefinitions.ta, globaldefinitions.td, globaldefinitions.bew, Nothing,
                globaldefinitions.gcuva, globaldefinitions.gcuvb, globaldefinitions.gcuve, globaldefinitions.Guva, globaldefinitions.guvb, globaldefinitions.guve,
                globaldefinitions.dd, globaldefinitions.ff, globaldefinitions.ghpar, globaldefinitions.duva, globaldefinitions.guvi, globaldefinitions.Gkh}
            For k = 0 To rows.Length - 1
                If rows(k) IsNot Nothing Then Hourly(rows(k), result.fd, k)
            Next
            For j = 0 To 12
                result.fd(20, 10 + j) = globaldefinitions.ddi(j)
                result.fd(20, 23 + j) = globaldefinitions.rdi(j)
                result.fd(20, 36 + j) = globaldefinitions.ghmonth(j)
                result.fd(20, 49 + j) = globaldefinitions.DhMonth(j)
                result.fd(20, 62 + j) = globaldefinitions.rri(j)
                result.fd(20, 75 + j) = globaldefinitions.sdi(j)
                result.fd(20, 88 + j) = globaldefinitions.ffi(j)
                result.fd(20, 101 + j) = globaldefinitions.Guvemm(j)
                result.fd(20, 114 + j) = globaldefinitions.ghhmonth(j)
                result.fd(20, 127 + j) = globaldefinitions.dhhmonth(j)
            Next
            Stations(result.fd, 20, 200, 206)
            result.fd(20, 300) = globaldefinitions.NStatGhFlag
            result.fd(20, 301) = globaldefinitions.NStatTaFlag
            result.fd(20, 302) = globaldefinitions.snowdaysMorning
            result.fd(20, 303) = globaldefinitions.snmax
            Quality(result.fd, 20, 400)
        End If
        result.fd(20, 0) = code
        Return result
    End Function

    Public Function get_meteo_tiltmove(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8784_2s
        Dim result As New mnd_class1.f8784_2s
        result.Initialize()
        Dim code = SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
        If code = 0 Then
            ' gn1: plane of inclination FlNeigDeg turning about a vertical axis towards the sun;
            ' gn2: plane normal to the sun (two axes). Isotropic sky, ground with the albedo.
            For d = 0 To SyntheticYear.DaysInYear - 1
                For h = 0 To 23
                    Dim g, df As Double
                    SyntheticYear.Tilted(d, h, FlNeigDeg * PI / 180, SyntheticYear.SunAzimuth(d, h), g, df)
                    result.fd(0, d * 24 + h) = CSng(g)
                    SyntheticYear.Tilted(d, h, Max(0, PI / 2 - SyntheticYear.Elevation(d, h)), SyntheticYear.SunAzimuth(d, h), g, df)
                    result.fd(1, d * 24 + h) = CSng(g)
                Next
            Next
        End If
        result.fd(1, 0) = code
        Return result
    End Function

    Public Function get_meteo_pvscout(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f1232_168s
        Dim result As New mnd_class1.f1232_168s
        result.Initialize()
        Dim code = SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
        If code = 0 Then MinuteModel.FillHistograms(SyntheticYear.LastRun, result)
        result.fd(0, 1231) = code
        Return result
    End Function

    Public Function get_meteo_short(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8764_4s
        Dim result As New mnd_class1.f8764_4s
        result.Initialize()
        Dim code = SyntheticYear.Generate(StandardRun(latitude, longitude, altitude, IZZone, IZRM, lokal, imp2, datadir, FlNeigDeg, FlAziDeg, Fix_Albedo, tli, Period_Adaption, Period_AdaptionR, scenX, gen_variante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx))
        If code = 0 Then
            Hourly(globaldefinitions.Gh, result.fd, 0)
            Hourly(globaldefinitions.dh, result.fd, 1)
            Hourly(globaldefinitions.ta, result.fd, 2)
        End If
        result.fd(3, 0) = code
        Return result
    End Function

    Public Function get_meteo_etu(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short) As mnd_class1.f8762_17s
        Dim result As New mnd_class1.f8762_17s
        result.Initialize()
        If SyntheticYear.Generate(ReferenceRun(latitude, longitude, altitude, IZZone, lokal, datadir, Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, SeedOf(RandomSeed, latitude, longitude))) = 0 Then ReferenceRows(result.fd, 0)
        ' the caller adds the year (index 12) of these monthly means up itself from zero
        For Each values In {globaldefinitions.ffi, globaldefinitions.tti, globaldefinitions.tdi, globaldefinitions.rhi, globaldefinitions.ppi, globaldefinitions.ghi, globaldefinitions.bgi, globaldefinitions.irumon, globaldefinitions.irdmon}
            values(12) = 0
        Next
        Return result
    End Function

    Public Function get_meteo_etu3(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short) As mnd_class1.f26282_17s
        Dim result As New mnd_class1.f26282_17s
        result.Initialize()
        ' three years of three seeds; the shared state keeps the third
        For y = 0 To 2
            If SyntheticYear.Generate(ReferenceRun(latitude, longitude, altitude, IZZone, lokal, datadir, Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, SeedOf(CShort(y), latitude, longitude))) <> 0 Then Exit For
            ReferenceRows(result.fd, y * 8760)
        Next
        result.fd(14, 26281) = 0
        Return result
    End Function

    Public Function get_meteo_etu3_m(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short) As mnd_class1.f39_16s
        Dim result As New mnd_class1.f39_16s
        result.Initialize()
        For y = 0 To 2
            If SyntheticYear.Generate(ReferenceRun(latitude, longitude, altitude, IZZone, lokal, datadir, Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, SeedOf(CShort(y), latitude, longitude))) <> 0 Then Exit For
            ' monthly records; note pressure in row 5 and precipitation in row 6, as the caller reads them
            Dim rows = {globaldefinitions.bgi, Array.ConvertAll(globaldefinitions.ddi, Function(x) CSng(x)), globaldefinitions.ffi, Nothing, Nothing,
                globaldefinitions.ppi, Array.ConvertAll(globaldefinitions.rri, Function(x) CSng(x)), globaldefinitions.tti, globaldefinitions.rhi,
                globaldefinitions.bkmonth, globaldefinitions.DhMonth, globaldefinitions.ghlumm, globaldefinitions.irumon, globaldefinitions.irdmon, globaldefinitions.snowmon}
            For k = 0 To rows.Length - 1
                If rows(k) Is Nothing Then Continue For
                For m = 0 To 11
                    result.fd(k, y * 12 + m) = rows(k)(m)
                Next
            Next
        Next
        result.fd(14, 38) = 0
        Return result
    End Function

    Public Function get_meteo_pvd(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, is_usa As Boolean, RandomSeed As Short, accessKey As String) As mnd_class1.f8762_6s
        Dim result As New mnd_class1.f8762_6s
        result.Initialize()
        If SyntheticYear.Generate(ReferenceRun(latitude, longitude, altitude, IZZone, lokal, datadir, 1, 1, 1, 1, 1, 1, 0, 0, 1, 1, SeedOf(RandomSeed, latitude, longitude))) = 0 Then
            Dim rows = {globaldefinitions.Gh, globaldefinitions.Bm, globaldefinitions.dh, globaldefinitions.ta, globaldefinitions.ff, globaldefinitions.albedo}
            For k = 0 To 5
                Hourly(rows(k), result.fd, k)
            Next
            result.fd(0, 8761) = globaldefinitions.ghi(12)
        End If
        Return result
    End Function

    Public Function get_solar_position(latitude As Double, longitude As Double, altitude As Double, timezone As Double, timereference As Double, year As Integer, acknowledgeTimeReference As Boolean) As mnd_class1.get_sp_data
        Dim result As New mnd_class1.get_sp_data
        result.Initialize()
        ' with the time reference acknowledged, hour i is the hourly value ending at i+1 and the
        ' sun is taken timereference minutes from its end (-30: the middle of the hour)
        For i = 0 To (If(Date.IsLeapYear(year), 366, 365) * 24) - 1
            Position(latitude, longitude, altitude, timezone, timereference, year, i \ 24, i Mod 24, acknowledgeTimeReference, result.fd, i)
        Next
        Return result
    End Function

    Public Function get_solar_position_15min(latitude As Double, longitude As Double, altitude As Double, timezone As Double, timereference As Double, year As Integer, acknowledgeTimeReference As Boolean) As mnd_class1.get_sp_data15
        Dim result As New mnd_class1.get_sp_data15
        result.Initialize()
        ' quarter-hour i starts at i/4 h; with the time reference acknowledged the sun is taken a
        ' quarter of timereference from its end (-30: the middle of the quarter hour)
        For i = 0 To (If(Date.IsLeapYear(year), 366, 365) * 96) - 1
            Dim t = (i Mod 96) / 4.0 + If(acknowledgeTimeReference, 0.25 + timereference / 240.0, 0)
            Position(latitude, longitude, altitude, timezone, 0, year, i \ 96, t, False, result.fd, i)
        Next
        Return result
    End Function

    Private Sub Position(latitude As Double, longitude As Double, altitude As Double, timezone As Double, timereference As Double, year As Integer, dofy As Integer, hour As Double, flag As Boolean, fd(,) As Double, i As Integer)
        fd(0, i) = Sonne.azs_spez(CSng(latitude), CSng(longitude), CSng(altitude), CSng(timezone), CSng(timereference), CShort(year), CShort(dofy), CSng(hour), flag)
        fd(1, i) = Sonne.hs_spez(CSng(latitude), CSng(longitude), CSng(altitude), CSng(timezone), CSng(timereference), CShort(year), CShort(dofy), CSng(hour), flag)
    End Sub

    ''' <summary>Copies the hourly values of the year into row k of fd, index day * 24 + hour.</summary>
    Friend Sub Hourly(src(,) As Single, fd(,) As Single, k As Integer)
        For d = 0 To SyntheticYear.DaysInYear - 1
            For h = 0 To 23
                fd(k, d * 24 + h) = src(d, h)
            Next
        Next
    End Sub

    ''' <summary>The six nearest stations (WMO numbers) for Gh and Ta at columns gh.. and ta.. of row.</summary>
    Friend Sub Stations(fd(,) As Single, row As Integer, gh As Integer, ta As Integer)
        For j = 0 To 5
            fd(row, gh + j) = CSng(Val(globaldefinitions.NearestStationGh(j)))
            fd(row, ta + j) = CSng(Val(globaldefinitions.NearestStationTa(j)))
        Next
    End Sub

    ''' <summary>Trend, variability, quality, end and duration of the Gh measurements, distances and the horizon flag.</summary>
    Friend Sub Quality(fd(,) As Single, row As Integer, col As Integer)
        fd(row, col) = globaldefinitions.gh_trendM
        fd(row, col + 1) = globaldefinitions.gh_variabilityM
        fd(row, col + 2) = globaldefinitions.gh_qualityM
        fd(row, col + 3) = globaldefinitions.gh_endperiodM
        fd(row, col + 4) = globaldefinitions.gh_durationM
        fd(row, col + 5) = globaldefinitions.gh_dist_nearest_statsM
        fd(row, col + 6) = globaldefinitions.tt_dist_nearest_statsM
        fd(row, col + 7) = If(globaldefinitions.SHF, -1, 0)
    End Sub

    ''' <summary>Test reference year rows: N, DD, FF, Td, -, RR, p, Ta, RH, beam horizontal, Dh, illuminance, longwave up, down, snow.</summary>
    Private Sub ReferenceRows(fd(,) As Single, offset As Integer)
        Dim rows = {globaldefinitions.bew, globaldefinitions.dd, globaldefinitions.ff, globaldefinitions.td, Nothing, globaldefinitions.ppt, globaldefinitions.prs, globaldefinitions.ta,
            globaldefinitions.rh, globaldefinitions.bkz, globaldefinitions.dh, globaldefinitions.ghlum, globaldefinitions.iru, globaldefinitions.ird, globaldefinitions.snta}
        For k = 0 To rows.Length - 1
            If rows(k) Is Nothing Then Continue For
            For d = 0 To 364
                For h = 0 To 23
                    fd(k, offset + d * 24 + h) = rows(k)(d, h)
                Next
            Next
        Next
    End Sub

End Module
