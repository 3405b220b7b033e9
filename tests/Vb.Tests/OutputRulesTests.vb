''' <summary>
''' Rules that several output formats share, through the save routine of the chain
''' (Chain_algorithms.cmd_save_sub) after a calculation of the site.
''' </summary>
Public Class OutputRulesTests

    ''' <summary>A user format file (.muf) as part 005 saves it: the column position of each of the 45
    ''' parameters (global radiation 8, air temperature 19, wind speed 24), then the separator, the
    ''' units and the header switch.</summary>
    Private Shared Function UserFormat(site As Site, separator As String, straMonIndex As Short, strahlIndex As Short, tempIndex As Short, windIndex As Short, headers As Short) As String
        Dim file = IO.Path.Combine(site.Dir, "user.muf")
        Dim rows = Enumerable.Range(0, 45).Select(Function(i) If(i = 8, "1", If(i = 19, "2", If(i = 24, "3", "0")))).ToList()
        rows.Add(String.Format("3,""{0}"",0,""[hPa]"",{1},""[u]"",{2},""[u]"",{3},""[u]"",{4},""[u]"",{5},""txt""", separator, strahlIndex, straMonIndex, tempIndex, windIndex, headers))
        IO.File.WriteAllText(file, String.Join(vbLf, rows))
        Return file
    End Function

    Private Shared Function Calculated(format As Short) As Site
        Dim site = New Site(format)
        Chain_algorithms.load_result_sub()
        Return site
    End Function

    ''' <summary>January's mean (100 W/m2, 12.3 C, 5 m/s) in the monthly file and 1 January 12:00 to
    ''' 13:00 (500 W/m2, 12.3 C, 5 m/s) in the hourly file, each in the units the format file asks for.</summary>
    <Theory>
    <InlineData(0S, 0S, 0S, 0S, "100", "500", "12.3", "5.0")>
    <InlineData(4S, 4S, 1S, 1S, "74", "0.500", "123", "50")>
    <InlineData(1S, 1S, 2S, 2S, "268", "1.800", "54.1", "9.7")>
    <InlineData(2S, 2S, 0S, 3S, "267840", "1800", "12.3", "18.0")>
    Public Sub UserFormatWritesRadiationTemperatureAndWindInTheChosenUnits(straMonIndex As Short, strahlIndex As Short, tempIndex As Short, windIndex As Short, monthGh As String, hourGh As String, ta As String, ff As String)
        Using site = New Site(5)
            globaldefinitions.userformatfile = UserFormat(site, ";", straMonIndex, strahlIndex, tempIndex, windIndex, 0)
            Chain_algorithms.load_result_sub()
            globaldefinitions.ghi(0) = 100 : globaldefinitions.tti(0) = 12.3 : globaldefinitions.ffi(0) = 5
            globaldefinitions.Gh(0, 12) = 500 : globaldefinitions.ta(0, 12) = 12.3 : globaldefinitions.ff(0, 12) = 5
            Dim month = IO.Path.Combine(site.Dir, "site-mon.txt"), hour = IO.Path.Combine(site.Dir, "site-hour.txt")

            Chain_algorithms.cmd_save_sub(0, month)
            Chain_algorithms.cmd_save_sub(2, hour)

            Dim january = IO.File.ReadAllLines(month).Single(Function(l) l.StartsWith("Jan" & vbTab)).Split(CChar(vbTab))
            Assert.Equal({"Jan", monthGh, ta, ff}, january)
            Assert.Equal({hourGh, ta, ff}, IO.File.ReadAllLines(hour)(12).Split(";"c))
        End Using
    End Sub

    ''' <summary>The hourly user file starts with four header lines (site, coordinates, a blank line and
    ''' the column names) only when the format file asks for them, and separates its fields with the
    ''' separator of the format file.</summary>
    <Theory>
    <InlineData(";", 1S)>
    <InlineData(vbTab, 0S)>
    <InlineData(",", 1S)>
    Public Sub UserFormatHourlyFileHasTheHeaderLinesAndSeparatorOfTheFormatFile(separator As String, headers As Short)
        Using site = New Site(5)
            globaldefinitions.userformatfile = UserFormat(site, separator, 0, 0, 0, 0, headers)
            Chain_algorithms.load_result_sub()
            Dim hour = IO.Path.Combine(site.Dir, "site-hour.txt")

            Chain_algorithms.cmd_save_sub(2, hour)

            Dim lines = IO.File.ReadAllLines(hour)
            Dim header = 4 * headers
            Assert.Equal(8760 + header, lines.Length)
            If headers = 1 Then
                Assert.Equal("Bern", lines(0))
                Assert.Equal({"G_Gh", "Ta", "FF"}, lines(3).Split(CChar(separator)).Select(Function(f) f.Trim()))
            End If
            Dim noon = lines(header + 183 * 24 + 12).Split(CChar(separator))
            Assert.Equal({Format(globaldefinitions.Gh(183, 12), "0"), mn7_output.mn_output_calc.KoTrm(globaldefinitions.ta(183, 12), 1), mn7_output.mn_output_calc.KoTrm(globaldefinitions.ff(183, 12), 1)}, noon)
        End Using
    End Sub

    ''' <summary>The tilt model other than the default (Perez) goes into the file name in front of its
    ''' four-character extension, except with radiation model 2.</summary>
    <Theory>
    <InlineData(0S, 1S, "site.txt")>
    <InlineData(1S, 1S, "site_hay.txt")>
    <InlineData(2S, 1S, "site_gueymard.txt")>
    <InlineData(3S, 1S, "site_skartveit.txt")>
    <InlineData(3S, 2S, "site.txt")>
    Public Sub SaveNamesTheFileAfterTheTiltModel(tiltModel As Short, radiationModel As Short, name As String)
        Using site = Calculated(1)
            globaldefinitions.Tilt_model = tiltModel
            globaldefinitions.gen_variante = radiationModel

            Chain_algorithms.cmd_save_sub(0, IO.Path.Combine(site.Dir, "site.txt"))
            Chain_algorithms.cmd_save_sub(2, IO.Path.Combine(site.Dir, "site.dat"))

            Assert.True(IO.File.Exists(IO.Path.Combine(site.Dir, name)))
            Assert.True(IO.File.Exists(IO.Path.Combine(site.Dir, IO.Path.ChangeExtension(name, ".dat"))))
            Assert.Equal(2, IO.Directory.GetFiles(site.Dir, "site*").Length)
        End Using
    End Sub

    ''' <summary>The monthly files with snow and wind loads print -999 for a site outside the countries
    ''' whose legislation gives them (Sydney), and the loads for Bern.</summary>
    <Theory>
    <InlineData(11S, 46.95F, 7.44F, 1.0F, False)>
    <InlineData(11S, -33.86F, 151.21F, 10.0F, True)>
    <InlineData(90S, -33.86F, 151.21F, 10.0F, True)>
    <InlineData(101S, -33.86F, 151.21F, 10.0F, True)>
    Public Sub LoadsOutsideTheirCountriesAreMarkedMissing(format As Short, latitude As Single, longitude As Single, timezone As Single, missing As Boolean)
        Using site = New Site(format)
            globaldefinitions.latitude = latitude : globaldefinitions.longitude = longitude : globaldefinitions.IZZone = timezone
            Chain_algorithms.load_result_sub()
            Dim month = IO.Path.Combine(site.Dir, "site-mon.txt")

            Chain_algorithms.cmd_save_sub(0, month)

            Dim lines = IO.File.ReadAllLines(month)
            For Each load In {"Snow load", "Wind load"}
                Dim line = lines.Single(Function(l) l.StartsWith(load))
                Assert.Equal(missing, line.Contains("-999.00 [kN/m2]"))
            Next
        End Using
    End Sub

End Class
