' Stand-in for the core model library's unit, formatting and geography helpers (module MathHelpers).
' Irradiances arrive as mean values in W/m2 over a period: month -1 is one hour, months 0..11
' are the calendar months with dpm days and month 12 is the year. Unit indexes (set per format
' by part 001's load_result_sub or read from a user format file):
'   monthly radiation 0 W/m2, 1 MJ/m2, 2 kJ/m2, 3 Btu/ft2, 4 kWh/m2, 5 Wh/m2, 6 kWh/m2d
'   temperature 0 C, 1 1/10 C, 2 F; wind 0 m/s, 1 1/10 m/s, 2 kn, 3 km/h; pressure 0 hPa, 1 inHg
' The geography uses coarse outlines (a few dozen points per country); the data directory is
' not read for it. Altitudes come from the dtm3 terrain tiles that part 004's Horizon reads.
Public Module MathHelpers

    ''' <summary>Value that part 004 reads as "no value" (LegacyValueExtensions.NullValue).</summary>
    Private Const Missing As Single = -999

    ''' <summary>Hours that a mean of the period stands for: 1 for month -1, dpm days for months
    ''' 0..11, the days of the current calendar year (tnr) for month 12.</summary>
    Private Function PeriodHours(month As Short, dpm As Short) As Single
        If month < 0 Then Return 1
        If month < 12 Then Return 24.0F * dpm
        Dim leap As Integer = If(globaldefinitions.sy(13) = 1, 1, 0)
        Dim days As Integer = globaldefinitions.tnr(13, leap)
        Return 24.0F * If(days > 0, days, 365)
    End Function

    Private Function Fixed(value As Single, decimals As Integer) As String
        Return value.ToString("F" & decimals, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Mean irradiance (W/m2) of the period to its sum in kWh/m2.</summary>
    Public Function UnitkWh(value As Single, month As Short, dpm As Short) As Single
        Return value * PeriodHours(month, dpm) / 1000.0F
    End Function

    ''' <summary>Mean irradiance (W/m2) of the period to its sum in Wh/m2.</summary>
    Public Function UnitWh(value As Single, month As Short, dpm As Short) As Single
        Return value * PeriodHours(month, dpm)
    End Function

    ''' <summary>Mean irradiance (W/m2) of the period to its sum in MJ/m2 (1 Wh = 0.0036 MJ).</summary>
    Public Function UnitMJm2m1(value As Single, month As Short, dpm As Short) As Single
        Return value * PeriodHours(month, dpm) * 0.0036F
    End Function

    ''' <summary>Mean irradiance (W/m2) to the hour's sum in kJ/m2.</summary>
    Public Function UnitkJh(value As Single) As Single
        Return value * 3.6F
    End Function

    ''' <summary>Mean irradiance (W/m2) to the hour's sum in Btu/ft2 (3.6 kJ/m2 / 1.055056 kJ/Btu / 10.76391 ft2/m2).</summary>
    Public Function UnitBtu(value As Single) As Single
        Return CSng(value * 3.6 / 1.055056 / 10.76391)
    End Function

    ''' <summary>Mean irradiance (W/m2) of a day to the day's sum in kWh/m2.</summary>
    Public Function Unitkwhd(value As Single) As Single
        Return value * 24.0F / 1000.0F
    End Function

    ''' <summary>Degrees Celsius to degrees Fahrenheit.</summary>
    Public Function UnitF(value As Single) As Single
        Return value * 9.0F / 5.0F + 32.0F
    End Function

    ''' <summary>m/s to knots (1 kn = 1852 m/h).</summary>
    Public Function Unitkn(value As Single) As Single
        Return value * 3600.0F / 1852.0F
    End Function

    ''' <summary>m/s to km/h.</summary>
    Public Function Unitkmh(value As Single) As Single
        Return value * 3.6F
    End Function

    ''' <summary>hPa to inches of mercury (1 inHg = 33.8639 hPa).</summary>
    Public Function UnitHg(value As Single) As Single
        Return value / 33.8639F
    End Function

    ''' <summary>Value in tenths (12.3 C gives 123).</summary>
    Public Function Unit10m1(value As Single) As Single
        Return value * 10.0F
    End Function

    ''' <summary>Monthly mean irradiance (W/m2) as text in the monthly unit unitIndex (see the
    ''' table at the top); unknown indexes give kWh/m2 like part 003's ComposeUnitLine.</summary>
    Public Function UniGX(value As Single, month As Short, unitIndex As Short, dpm As Short) As String
        Select Case unitIndex
            Case 0 : Return Fixed(value, 0)
            Case 1 : Return Fixed(UnitMJm2m1(value, month, dpm), 0)
            Case 2 : Return Fixed(UnitMJm2m1(value, month, dpm) * 1000.0F, 0)
            Case 3 : Return Fixed(UnitBtu(value) * PeriodHours(month, dpm), 0)
            Case 5 : Return Fixed(UnitWh(value, month, dpm), 0)
            Case 6 : Return Fixed(Unitkwhd(value), 2)
            Case Else : Return Fixed(UnitkWh(value, month, dpm), 0)
        End Select
    End Function

    ''' <summary>Temperature (C) as text: 0 C with one decimal, 1 tenths of C, 2 F with one decimal.</summary>
    Public Function UniTX(value As Single, tempIndex As Short) As String
        Select Case tempIndex
            Case 1 : Return Fixed(Unit10m1(value), 0)
            Case 2 : Return Fixed(UnitF(value), 1)
            Case Else : Return Fixed(value, 1)
        End Select
    End Function

    ''' <summary>Wind speed (m/s) as text: 0 m/s, 1 tenths of m/s (whole), 2 kn, 3 km/h.</summary>
    Public Function UniFX(value As Single, windIndex As Short) As String
        Select Case windIndex
            Case 1 : Return Fixed(Unit10m1(value), 0)
            Case 2 : Return Fixed(Unitkn(value), 1)
            Case 3 : Return Fixed(Unitkmh(value), 1)
            Case Else : Return Fixed(value, 1)
        End Select
    End Function

    ''' <summary>Air pressure (hPa) as whole hPa; the monthly user line passes no pressure unit.</summary>
    Public Function UniPX(value As Single) As String
        Return Fixed(value, 0)
    End Function

    Public Function RadToDeg(value As Double) As Single
        Return CSng(value * 180.0 / System.Math.PI)
    End Function

    ''' <summary>text right-aligned in width columns; longer text is kept whole.</summary>
    Public Function LnTrm(text As String, width As Short) As String
        Return text.PadLeft(width)
    End Function

    ''' <summary>text padded with leading zeros to width; a minus sign stays in front ("-50" in 4 gives "-050").</summary>
    Public Function LnTrm0(text As String, width As Short) As String
        If text.StartsWith("-") Then Return "-" & text.Substring(1).PadLeft(width - 1, "0"c)
        Return text.PadLeft(width, "0"c)
    End Function

    ''' <summary>text left-aligned in width columns; longer text is kept whole.</summary>
    Public Function LnTrmLeft(text As String, width As Short) As String
        Return text.PadRight(width)
    End Function

    ''' <summary>Whole number right-aligned in width columns and followed by a decimal point, so it
    ''' reads as a real number: the field takes width + 1 columns, which is the step between the
    ''' TAB positions of the fixed-column hourly writer.</summary>
    Public Function LnTrP(text As String, width As Short) As String
        Return LnTrm(text, width) & "."
    End Function

    ''' <summary>Site name in plain printable ASCII: umlauts become two letters (ä ae, ß ss), other
    ''' accented letters lose their accents and remaining other characters are dropped.</summary>
    Public Function clear_specialsigns(text As String) As String
        Dim pairs() As String = {"ä", "ae", "ö", "oe", "ü", "ue", "Ä", "Ae", "Ö", "Oe", "Ü", "Ue", "ß", "ss"}
        For i As Integer = 0 To pairs.Length - 1 Step 2
            text = text.Replace(pairs(i), pairs(i + 1))
        Next
        Dim result As New System.Text.StringBuilder
        For Each c As Char In text.Normalize(System.Text.NormalizationForm.FormD)
            If AscW(c) >= 32 And AscW(c) <= 126 Then result.Append(c)
        Next
        Return result.ToString()
    End Function

    ''' <summary>Site name without commas, so it stays one field of a comma-separated line.</summary>
    Public Function clear_commas(text As String) As String
        Return text.Replace(",", "")
    End Function

    ''' <summary>Within about 50 km of Switzerland: the box 45.8..47.8 N, 6.0..10.5 E widened by 0.5 degrees.</summary>
    Public Function NearCH(longitude As Single, latitude As Single) As Boolean
        Return latitude >= 45.3 And latitude <= 48.3 And longitude >= 5.45 And longitude <= 11.0
    End Function

    ''' <summary>Swiss grid point (x east, y north, km as GeoKoord2 of part 003 gives them) inside
    ''' Switzerland. The point goes back to degrees with swisstopo's approximate formulas.</summary>
    Public Function InOutCH(x As Single, y As Single, datadir As String) As Boolean
        Dim e = (x * 1000.0 - 600000.0) / 1000000.0
        Dim n = (y * 1000.0 - 200000.0) / 1000000.0
        Dim lon = (2.6779094 + 4.728982 * e + 0.791484 * e * n + 0.1306 * e * n * n - 0.0436 * e * e * e) * 100.0 / 36.0
        Dim lat = (16.9023892 + 3.238272 * n - 0.270978 * e * e - 0.002528 * n * n - 0.0447 * e * e * n - 0.014 * n * n * n) * 100.0 / 36.0
        Return Inside(Switzerland, lat, lon)
    End Function

    ''' <summary>Country of a point as its international dialling code, the codes the snow/wind-load
    ''' and station writers test: 41 CH, 423 LI, 43 AT, 49 DE, 33 FR, 39 IT, 44 UK; 0 elsewhere.</summary>
    Public Function nation_europe(latitude As Single, longitude As Single, datadir As String) As Short
        If Inside(Liechtenstein, latitude, longitude) Then Return 423
        If Inside(Switzerland, latitude, longitude) Then Return 41
        If Inside(Austria, latitude, longitude) Then Return 43
        If Inside(Germany, latitude, longitude) Then Return 49
        If Inside(France, latitude, longitude) OrElse Inside(Corsica, latitude, longitude) Then Return 33
        If Inside(Italy, latitude, longitude) OrElse Inside(Sicily, latitude, longitude) OrElse Inside(Sardinia, latitude, longitude) Then Return 39
        If Inside(GreatBritain, latitude, longitude) OrElse Inside(NorthernIreland, latitude, longitude) Then Return 44
        Return 0
    End Function

    ''' <summary>Ray-casting test of a point against a polygon given as latitude, longitude pairs.</summary>
    Private Function Inside(polygon() As Double, lat As Double, lon As Double) As Boolean
        Dim result = False
        Dim n = polygon.Length \ 2
        Dim j = n - 1
        For i As Integer = 0 To n - 1
            Dim latI = polygon(2 * i), lonI = polygon(2 * i + 1), latJ = polygon(2 * j), lonJ = polygon(2 * j + 1)
            If (latI > lat) <> (latJ > lat) AndAlso lon < lonI + (lat - latI) * (lonJ - lonI) / (latJ - latI) Then result = Not result
            j = i
        Next
        Return result
    End Function

    ' Coarse outlines (latitude, longitude), clockwise; neighbours share their border points.
    Private ReadOnly Switzerland() As Double = {
        47.59, 7.59, 47.56, 7.8, 47.6, 8.23, 47.57, 8.5, 47.81, 8.62, 47.7, 8.87, 47.65, 9.16, 47.49, 9.56,
        47.27, 9.53, 47.13, 9.49, 47.05, 9.5, 47.06, 9.61, 47.0, 9.88, 46.85, 10.1, 46.99, 10.48, 46.84, 10.49,
        46.62, 10.49, 46.55, 10.45, 46.56, 10.3, 46.6, 10.15, 46.43, 10.05, 46.3, 10.15, 46.23, 10.15, 46.27, 10.05,
        46.3, 9.75, 46.33, 9.55, 46.5, 9.33, 46.3, 9.25, 46.22, 9.15, 46.02, 9.05, 45.82, 9.03, 45.97, 8.86,
        46.11, 8.72, 46.18, 8.6, 46.46, 8.37, 46.19, 8.14, 45.94, 7.87, 45.98, 7.66, 45.87, 7.17, 45.92, 7.04,
        46.03, 6.95, 46.15, 6.85, 46.39, 6.8, 46.45, 6.5, 46.35, 6.3, 46.3, 6.24, 46.19, 6.22, 46.14, 6.11,
        46.13, 5.96, 46.26, 5.97, 46.31, 6.12, 46.46, 6.07, 46.58, 6.18, 46.72, 6.38, 46.9, 6.45, 47.06, 6.7,
        47.25, 6.95, 47.43, 6.93, 47.5, 7.0, 47.5, 7.13, 47.45, 7.22, 47.48, 7.45, 47.54, 7.56}

    Private ReadOnly Liechtenstein() As Double = {47.27, 9.53, 47.22, 9.6, 47.17, 9.64, 47.06, 9.61, 47.05, 9.5, 47.13, 9.49}

    Private ReadOnly Austria() As Double = {
        47.53, 9.72, 47.55, 9.95, 47.27, 10.22, 47.57, 10.7, 47.42, 10.98, 47.4, 11.26, 47.58, 12.17, 47.55, 13.0,
        47.85, 12.95, 48.26, 13.03, 48.58, 13.45, 48.77, 13.84, 48.6, 14.35, 49.02, 15.0, 48.85, 15.6, 48.72, 16.39,
        48.61, 16.94, 48.14, 17.06, 47.88, 17.1, 47.71, 16.75, 47.42, 16.45, 46.87, 16.11, 46.68, 15.99, 46.62, 15.05,
        46.43, 14.26, 46.52, 13.71, 46.62, 13.0, 46.7, 12.35, 46.93, 12.2, 47.05, 11.75, 47.0, 11.51, 46.78, 11.0,
        46.84, 10.49, 46.99, 10.48, 46.85, 10.1, 47.0, 9.88, 47.06, 9.61, 47.17, 9.64, 47.22, 9.6, 47.27, 9.53,
        47.49, 9.56}

    Private ReadOnly Germany() As Double = {
        53.3, 7.2, 53.7, 7.0, 54.1, 8.2, 54.55, 8.55, 55.05, 8.4, 54.8, 9.45, 54.8, 9.9, 54.45, 10.25,
        54.5, 11.25, 54.0, 11.4, 54.2, 12.1, 54.7, 13.4, 53.93, 14.25, 53.4, 14.4, 52.6, 14.6, 52.0, 14.7,
        51.4, 15.0, 51.15, 15.0, 50.85, 14.8, 50.88, 14.23, 50.7, 13.55, 50.42, 12.95, 50.32, 12.1, 50.08, 12.25,
        49.5, 12.6, 49.0, 13.4, 48.77, 13.84, 48.58, 13.45, 48.26, 13.03, 47.85, 12.95, 47.55, 13.0, 47.58, 12.17,
        47.4, 11.26, 47.42, 10.98, 47.57, 10.7, 47.27, 10.22, 47.55, 9.95, 47.53, 9.72, 47.49, 9.56, 47.65, 9.16,
        47.7, 8.87, 47.81, 8.62, 47.57, 8.5, 47.6, 8.23, 47.56, 7.8, 47.59, 7.59, 48.0, 7.57, 48.57, 7.8,
        48.97, 8.22, 49.02, 7.95, 49.06, 7.5, 49.15, 7.05, 49.1, 6.75, 49.47, 6.37, 49.8, 6.5, 50.13, 6.13,
        50.35, 6.4, 50.75, 6.02, 50.97, 5.87, 51.37, 6.2, 51.8, 5.95, 51.85, 6.7, 52.2, 7.03, 52.43, 6.98,
        52.85, 7.08}

    Private ReadOnly France() As Double = {
        51.09, 2.55, 50.78, 3.12, 50.5, 4.05, 50.15, 4.85, 49.8, 4.8, 49.55, 5.8, 49.47, 6.37, 49.1, 6.75,
        49.15, 7.05, 49.06, 7.5, 49.02, 7.95, 48.97, 8.22, 48.57, 7.8, 48.0, 7.57, 47.59, 7.59, 47.54, 7.56,
        47.48, 7.45, 47.45, 7.22, 47.5, 7.13, 47.5, 7.0, 47.43, 6.93, 47.25, 6.95, 47.06, 6.7, 46.9, 6.45,
        46.72, 6.38, 46.58, 6.18, 46.46, 6.07, 46.31, 6.12, 46.26, 5.97, 46.13, 5.96, 46.14, 6.11, 46.19, 6.22,
        46.3, 6.24, 46.35, 6.3, 46.45, 6.5, 46.39, 6.8, 46.15, 6.85, 46.03, 6.95, 45.92, 7.04, 45.83, 6.86,
        45.25, 6.9, 44.93, 6.72, 44.4, 6.9, 44.15, 7.56, 43.78, 7.53, 43.55, 7.0, 43.1, 6.1, 43.2, 5.5,
        43.33, 5.3, 43.4, 4.5, 43.3, 3.5, 42.7, 3.05, 42.43, 3.17, 42.45, 2.0, 42.55, 1.45, 42.7, 0.7,
        42.8, -0.3, 43.0, -1.0, 43.35, -1.78, 44.5, -1.25, 45.6, -1.2, 46.15, -1.2, 47.2, -2.2, 47.7, -3.5,
        48.0, -4.7, 48.4, -4.8, 48.7, -4.0, 48.85, -3.0, 48.6, -1.6, 49.72, -1.95, 49.67, -1.25, 49.35, -1.1,
        49.33, -0.4, 49.5, 0.1, 50.0, 1.4, 50.7, 1.6, 50.87, 1.58, 50.97, 1.84}

    Private ReadOnly Corsica() As Double = {43.02, 9.42, 41.37, 9.22, 41.7, 8.75, 42.6, 8.55}

    Private ReadOnly Italy() As Double = {
        43.78, 7.53, 44.15, 7.56, 44.4, 6.9, 44.93, 6.72, 45.25, 6.9, 45.83, 6.86, 45.92, 7.04, 45.87, 7.17,
        45.98, 7.66, 45.94, 7.87, 46.19, 8.14, 46.46, 8.37, 46.18, 8.6, 46.11, 8.72, 45.97, 8.86, 45.82, 9.03,
        46.02, 9.05, 46.22, 9.15, 46.3, 9.25, 46.5, 9.33, 46.33, 9.55, 46.3, 9.75, 46.27, 10.05, 46.23, 10.15,
        46.3, 10.15, 46.43, 10.05, 46.6, 10.15, 46.56, 10.3, 46.55, 10.45, 46.62, 10.49, 46.84, 10.49, 46.78, 11.0,
        47.0, 11.51, 47.05, 11.75, 46.93, 12.2, 46.7, 12.35, 46.62, 13.0, 46.52, 13.71, 46.3, 13.6, 45.94, 13.62,
        45.58, 13.85, 45.8, 13.53, 45.68, 13.12, 45.5, 12.64, 45.4, 12.4, 44.8, 12.4, 44.0, 12.6, 43.6, 13.5,
        42.4, 14.2, 41.9, 15.2, 41.9, 16.2, 41.1, 16.9, 40.6, 18.0, 39.8, 18.4, 40.45, 17.2, 39.9, 16.6,
        39.1, 17.15, 38.7, 16.55, 38.24, 16.26, 37.92, 16.06, 37.92, 15.7, 38.1, 15.62, 38.43, 15.88, 38.62, 15.83,
        38.74, 16.16, 39.36, 16.03, 39.82, 15.79, 40.07, 15.63, 40.65, 14.75, 40.8, 14.2, 41.25, 13.2, 41.73, 12.28,
        42.4, 11.2, 42.93, 10.5, 43.55, 10.3, 44.05, 10.0, 44.4, 8.9, 43.9, 8.0}

    Private ReadOnly Sicily() As Double = {38.27, 15.6, 37.1, 15.3, 36.65, 15.1, 36.9, 14.3, 37.5, 12.5, 38.02, 12.5, 38.2, 13.3, 38.0, 14.0}

    Private ReadOnly Sardinia() As Double = {41.25, 9.2, 40.9, 9.75, 39.95, 9.7, 39.1, 9.5, 38.87, 8.6, 39.1, 8.35, 40.6, 8.15, 41.05, 8.2}

    Private ReadOnly GreatBritain() As Double = {
        50.05, -5.7, 50.2, -3.7, 50.6, -2.0, 50.75, 0.3, 51.1, 1.4, 51.4, 1.45, 52.0, 1.6, 52.7, 1.75,
        52.95, 1.0, 53.55, 0.1, 54.5, -0.55, 55.0, -1.4, 55.8, -1.95, 56.0, -2.55, 56.45, -2.55, 57.7, -1.75,
        58.65, -3.0, 58.6, -5.0, 57.6, -5.9, 56.3, -6.4, 55.3, -5.8, 54.85, -5.0, 54.7, -3.45, 54.0, -3.2,
        53.4, -3.1, 53.4, -4.6, 52.8, -4.8, 52.0, -5.1, 51.7, -5.3, 51.6, -4.0, 51.2, -4.3, 50.7, -4.7}

    Private ReadOnly NorthernIreland() As Double = {55.3, -6.2, 54.6, -5.5, 54.05, -6.1, 54.2, -7.0, 54.45, -8.2, 55.2, -7.4}

    ''' <summary>Altitude (m) of the terrain tile point nearest south-west of the site; -999 when the
    ''' tile is missing or the point is void. checkOnline is not used: the tiles are the only source.</summary>
    Public Function AltitudeX(datadir As String, latitude As Single, longitude As Single, checkOnline As Boolean) As Single
        Return TileMean(datadir, latitude, longitude, 0)
    End Function

    ''' <summary>Mean altitude (m) over the 2 x 2 km square centred on the site; -999 as AltitudeX.</summary>
    Public Function Altitude_europe_2km(latitude As Single, longitude As Single, datadir As String) As Single
        Return TileMean(datadir, latitude, longitude, 1.0)
    End Function

    ''' <summary>
    ''' Mean of the valid cells within halfSideKm of the site in the tile dtm3_{lat}_{lon}.rdm,
    ''' named and indexed as part 004's Horizon does: Int16 cells, 3601 rows of 1/1200.3 degree
    ''' from the tile's southern edge northwards, Truncate(3601 cos(lat + 1)) columns over 3 degrees
    ''' from its western edge. Short.MinValue marks a void cell.
    ''' </summary>
    Private Function TileMean(datadir As String, latitude As Double, longitude As Double, halfSideKm As Double) As Single
        Dim lat = 2 * System.Math.Floor((latitude + 0.5) / 2) - 1
        Dim lon = 2 * System.Math.Floor((longitude + 0.5) / 2) - 1
        Dim lats = lat.ToString(If(lat < 0, "0", "00"), System.Globalization.CultureInfo.InvariantCulture)
        Dim lons = lon.ToString(If(lon < 0, "0", "00"), System.Globalization.CultureInfo.InvariantCulture)
        Dim path = System.IO.Path.Combine(datadir.TrimEnd("\"c, "/"c), "dtm3_" & lats & "_" & lons & ".rdm")
        If Not System.IO.File.Exists(path) Then Return Missing

        Dim gridWidth = CInt(System.Math.Truncate(3601 * System.Math.Cos((lat + 1) / 57.296)))
        Dim row = CInt(System.Math.Truncate((latitude - lat) * 1200.3))
        Dim col = CInt(System.Math.Truncate((longitude - lon) * (gridWidth / 3.0)))
        ' one km is 1/111.2 degree of latitude and 1/(111.2 cos(latitude)) degree of longitude
        Dim dRow = CInt(System.Math.Round(halfSideKm / 111.2 * 1200.3))
        Dim dCol = CInt(System.Math.Round(halfSideKm / (111.2 * System.Math.Cos(latitude * System.Math.PI / 180)) * gridWidth / 3.0))
        Dim sum As Double = 0
        Dim count As Integer = 0
        Using reader As New System.IO.BinaryReader(System.IO.File.OpenRead(path))
            For r As Integer = System.Math.Max(0, row - dRow) To System.Math.Min(3600, row + dRow)
                Dim c0 = System.Math.Max(0, col - dCol)
                reader.BaseStream.Seek((CLng(r) * gridWidth + c0) * 2, System.IO.SeekOrigin.Begin)
                For c As Integer = c0 To System.Math.Min(gridWidth - 1, col + dCol)
                    Dim z = reader.ReadInt16()
                    If z <> Short.MinValue Then
                        sum += z
                        count += 1
                    End If
                Next
            Next
        End Using
        If count = 0 Then Return Missing
        Return CSng(sum / count)
    End Function

End Module
