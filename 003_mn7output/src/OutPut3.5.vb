' Writes report and export outputs for the current site: a station label with its distance and
' period, a station-to-site distance, an hourly semicolon file and two monthly tables. The
' distance functions look up a station in the Meteonorm SQLite database (or the user-station
' database) and compare it with the module-level site coordinates latrad and lonrad. The writers
' read module-level arrays (hourly Gh, dh, Gkh, Dkh, ta, ird, ff, rh and monthly GlobalHorizontal,
' DhMonth, ghhmonth, dhhmonth, irdmon and others) and format them through UniGX and KoTrm. Each
' writer opens its own file with FreeFile, closes it on success and on error, and rethrows errors
' as a new Exception carrying only the message.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports mn7_dataconnection.SQLiteMNConnectionFactory
Imports ModelData.globaldefinitions
Imports ModelData.Meteonorm
Imports ModelData.meteo
Imports ModelData.MathHelpers
Imports ModelData.mndatum
Imports System.Linq


Partial Module OutPut3

    ''' <summary>
    ''' Builds a label such as "Name (y1-y2, 123 km)" for the nearest station. It looks the code up
    ''' first as a WMO number in mn70_stations, then as a guid in the user table KS_USER. If neither
    ''' matches, it returns "Import site"; if anything throws, it returns "".
    ''' </summary>
    Public Function name_dist_nearest_site_period(ByVal NearestStation As String) As String

        ' used on pdf and word report 
        Dim myDistStationname As String
        Dim sqlselect As String
        Dim lat1 As Single
        Dim lon1 As Single

        ' Sines and cosines of station (1) and site (2) longitude (l) and latitude (p), used to
        ' build unit-sphere Cartesian points.
        Dim sinl1 As Single
        Dim cosl1 As Single
        Dim sinl2 As Single
        Dim cosl2 As Single
        Dim sinp1 As Single
        Dim cosp1 As Single
        Dim sinp2 As Single
        Dim cosp2 As Single
        Dim dxyz As Single
        Dim bog As Single
        Dim dist As Single
        Dim myStationname As String = ""
        ' Both connections start as Nothing so the Catch block can close whichever one was
        ' actually created.
        Dim myConn As SQLiteConnection = Nothing
        Dim myConBenutzer As SQLiteConnection = Nothing

        Try
            'Meteonorm-Datenbank öffnen
            myConn = Meteonorm7Connection(datadir)
            myConn.Open()
            sqlselect = "SELECT * FROM mn70_stations WHERE wmonr = @wmonr"
            Dim commandD As SQLiteCommand = New SQLiteCommand(sqlselect, myConn)
            commandD.Parameters.AddWithValue("@wmonr", NearestStation)
            Dim readerD As SQLiteDataReader = commandD.ExecuteReader()
            lat1 = -999.0  ' set optimal value result if no rows are resturned from sql query
            ' If several rows match, each one overwrites the previous, so the last row read wins;
            ' with no row, lat1 keeps the -999 sentinel.
            While readerD.Read
                myStationname = readerD("snamedb")
                lat1 = readerD("lat")
                lon1 = readerD("lon")
            End While
            myConn.Close()
            ' end Meteonorm-Datenbank

            If lat1 > -999.0 Then
                'Stationen MeteoNorm
                sinl1 = Math.Sin(lon1 * 0.01745329)
                ' 0.01745329 is pi/180, converting station degrees to radians; latrad and lonrad
                ' are passed to Sin and Cos unconverted, so they are taken to be radians already.
                cosl1 = Math.Cos(lon1 * 0.01745329)
                sinl2 = Math.Sin(lonrad)
                cosl2 = Math.Cos(lonrad)
                sinp1 = Math.Sin(lat1 * 0.01745329)
                cosp1 = Math.Cos(lat1 * 0.01745329)
                sinp2 = Math.Sin(latrad)
                cosp2 = Math.Cos(latrad)
                ' Straight-line (chord) distance between the two points on a unit sphere, with x =
                ' cos(lat)·sin(lon), y = cos(lat)·cos(lon), z = sin(lat).
                dxyz = Math.Sqrt((cosp1 * sinl1 - cosp2 * sinl2) ^ 2 + (cosp1 * cosl1 - cosp2 * cosl2) ^ 2 + (sinp1 - sinp2) ^ 2)
                ' The chord c and the central angle θ satisfy c = 2·sin(θ/2), so this recovers the
                ' angle in radians. Example: both points on the equator, 1° apart, give c ≈
                ' 0.017452 and θ ≈ 0.017453.
                bog = 2 * Math.Asin(dxyz / 2)
                If bog < 0 Then bog = -bog
                If bog > Math.PI / 2 Then bog = bog - Math.PI / 2
                ' Angle times a radius of 6378 km; the square root of the square yields the
                ' absolute value. Example: 0.017453 · 6378 ≈ 111.3 km.
                dist = Math.Sqrt((bog * 6378) ^ 2)
                ' Format "0" rounds to whole kilometres, so the 1° example becomes "Name (y1-y2,
                ' 111 km)"; nearestGh_y1 and nearestGh_y2 are read from module state.
                myDistStationname = myStationname & " (" & nearestGh_y1 & "-" & nearestGh_y2 & ", " & Format(dist, "0") & " km)"
            Else
                ' Stations Benutzer

                'Benutzerstationen 2014
                'Datenbank öffnen
                myConBenutzer = GenericConnection(userdir, "stnuser2013.sqlite")
                myConBenutzer.Open()
                ' Fallback lookup in the user-station database under userdir, keyed by guid
                ' instead of WMO number; the same last-row-wins and sentinel rules apply.
                sqlselect = "SELECT * FROM KS_USER WHERE guid = @guid"
                Dim commandBenutzer As SQLiteCommand = New SQLiteCommand(sqlselect, myConBenutzer)
                commandBenutzer.Parameters.AddWithValue("@guid", NearestStation)
                Dim readerBenutzer As SQLiteDataReader = commandBenutzer.ExecuteReader()
                lat1 = -999  ' set optimal value result if no rows are resturned from sql query
                While readerBenutzer.Read()
                    myStationname = readerBenutzer("SNamedb")
                    lat1 = readerBenutzer("lat")
                    lon1 = readerBenutzer("lon")
                End While
                myConBenutzer.Close()
                'end Benutzerstationen

                If lat1 > -999 Then
                    sinl1 = Math.Sin(lon1 * 0.01745329)
                    cosl1 = Math.Cos(lon1 * 0.01745329)
                    sinl2 = Math.Sin(lonrad)
                    cosl2 = Math.Cos(lonrad)
                    sinp1 = Math.Sin(lat1 * 0.01745329)
                    cosp1 = Math.Cos(lat1 * 0.01745329)
                    sinp2 = Math.Sin(latrad)
                    cosp2 = Math.Cos(latrad)
                    dxyz = Math.Sqrt((cosp1 * sinl1 - cosp2 * sinl2) ^ 2 + (cosp1 * cosl1 - cosp2 * cosl2) ^ 2 + (sinp1 - sinp2) ^ 2)
                    bog = 2 * Math.Asin(dxyz / 2)
                    If bog < 0 Then bog = -bog
                    If bog > Math.PI / 2 Then bog = bog - Math.PI / 2
                    dist = Math.Sqrt((bog * 6378) ^ 2)
                    ' Same chord-to-arc computation and label format as the Meteonorm branch,
                    ' applied to the user station's coordinates.
                    myDistStationname = myStationname & " (" & nearestGh_y1 & "-" & nearestGh_y2 & ", " & Format(dist, "0") & " km)"
                Else
                    ' must be an import stations with lat lon
                    myDistStationname = "Import site"
                End If
            End If

        Catch ex As Exception
            ' Closing here covers a failure after Open but before the normal Close; the empty
            ' return lets report callers print nothing instead of failing.
            If myConn IsNot Nothing Then myConn.Close()
            If myConBenutzer IsNot Nothing Then myConBenutzer.Close()
            myDistStationname = ""
        End Try

        Return myDistStationname
    End Function
    ''' <summary>
    ''' Returns the distance in km between a Meteonorm station and the site, using the same
    ''' chord-to-arc formula as name_dist_nearest_site_period. There is no user-database fallback,
    ''' and any exception yields -999.
    ''' </summary>
    Public Function dist_wmo_site(ByVal NearestStation As String) As Single  ' distance between wmo station and site, used for site selection in hourly generations

        Dim sqlselect As String
        Dim lat1 As Single
        Dim lon1 As Single
        Dim sinl1 As Single
        Dim cosl1 As Single
        Dim sinl2 As Single
        Dim cosl2 As Single
        Dim sinp1 As Single
        Dim cosp1 As Single
        Dim sinp2 As Single
        Dim cosp2 As Single
        Dim dxyz As Single
        Dim bog As Single
        Dim myStationname As String
        Dim dist As Single
        Dim myConn As SQLiteConnection = Nothing

        Try
            'Meteonorm-Datenbank öffnen
            myConn = Meteonorm7Connection(datadir)
            myConn.Open()
            sqlselect = "SELECT * FROM mn70_stations WHERE wmonr = @wmonr"
            Dim commandD As SQLiteCommand = New SQLiteCommand(sqlselect, myConn)
            commandD.Parameters.AddWithValue("@wmonr", NearestStation)
            Dim readerD As SQLiteDataReader = commandD.ExecuteReader()
            ' With no matching row, lat1 and lon1 keep their default 0, so the distance is
            ' measured from latitude 0, longitude 0 rather than reported as missing.
            While readerD.Read
                myStationname = readerD("snamedb")
                lat1 = readerD("lat")
                lon1 = readerD("lon")
            End While


            sinl1 = Math.Sin(lon1 * 0.01745329)
            cosl1 = Math.Cos(lon1 * 0.01745329)
            sinl2 = Math.Sin(lonrad)
            cosl2 = Math.Cos(lonrad)
            sinp1 = Math.Sin(lat1 * 0.01745329)
            cosp1 = Math.Cos(lat1 * 0.01745329)
            sinp2 = Math.Sin(latrad)
            cosp2 = Math.Cos(latrad)
            dxyz = Math.Sqrt((cosp1 * sinl1 - cosp2 * sinl2) ^ 2 + (cosp1 * cosl1 - cosp2 * cosl2) ^ 2 + (sinp1 - sinp2) ^ 2)
            bog = 2 * Math.Asin(dxyz / 2)
            If bog < 0 Then bog = -bog
            If bog > Math.PI / 2 Then bog = bog - Math.PI / 2
            ' As above, the result is |angle| · 6378 km, with angles over pi/2 first reduced by
            ' pi/2.
            dist = Math.Sqrt((bog * 6378) ^ 2)

            myConn.Close()

            Return dist

        Catch ex As Exception

            If myConn IsNot Nothing Then myConn.Close()
            ' -999 is the failure value; callers must test for it before using the result as a
            ' distance.
            Return -999

        End Try

    End Function


    ''' <summary>
    ''' Writes one year of hourly values to hoursavename, semicolon-separated, after the block
    ''' written by Header. shf selects which radiation pair is written. Rows run month by month and
    ''' day by day, 24 per day.
    ''' </summary>
    Public Sub PolySOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Int16, _
                            ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single,
                             ByVal useranz As Int16, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Int16)

        Dim slin As String
        Dim myFilenumber As Int16
        Dim i As Int16
        Dim sep As String = ";"

        Try
            ' FreeFile gives an unused VB file number; every exit path closes it again.
            myFilenumber = FreeFile()
            FileOpen(myFilenumber, hoursavename, OpenMode.Output)
            Header(myFilenumber, formattyp, sname, CShort(shf), flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' HourIndex is module-level and counts rows across the whole year, so it must be reset
            ' before each export.
            HourIndex = 0

            If shf Then ' selected diffuse as main radiation

                For i = 0 To 11 ' monats schleife
                    For d1 As Integer = 0 To DaysPM(i) - 1  '-1 because dofy is one day ahead 
                        ' dofy is module-level as well; tnr(month, sy(month)) gives the day offset
                        ' for the month, so each day of month i maps to a row of the hourly
                        ' arrays.
                        dofy = d1 + tnr(i + 1, sy(i + 1))
                        For j As Integer = 0 To 23
                            HourIndex = HourIndex + 1
                            ' First column is seconds from the start of the year: row 1 gives 0,
                            ' row 2 gives 3600, and with 365 days the last row gives 8759 · 3600 =
                            ' 31532400.
                            slin = CStr((HourIndex - 1) * 3600) + sep
                            ' Radiation is rounded to whole numbers by Format "0"; temperature,
                            ' longwave, wind and humidity go through KoTrm with 1 as its second
                            ' argument.
                            slin = slin & Format(Gkh(dofy, j), "0") & sep _
                            & Format(Dkh(dofy, j), "0") & sep _
                            & KoTrm(ta(dofy, j), 1) & sep _
                            & KoTrm(ird(dofy, j), 1) & sep _
                             & KoTrm(ff(dofy, j), 1) & sep _
                             & KoTrm(rh(dofy, j), 1)

                            PrintLine(myFilenumber, slin)
                        Next j

                    Next d1
                Next i

            Else  ' global as main radiatiaon

                For i = 0 To 11 ' monats schleife
                    For d1 As Integer = 0 To DaysPM(i) - 1      '-1 because dofy is one day ahead 
                        dofy = d1 + tnr(i + 1, sy(i + 1))
                        For j As Integer = 0 To 23
                            HourIndex = HourIndex + 1
                            slin = CStr((HourIndex - 1) * 3600) + sep
                            ' Same layout as the shf branch, but with the Gh and dh arrays instead
                            ' of Gkh and Dkh.
                            slin = slin & Format(Gh(dofy, j), "0") & sep _
                            & Format(dh(dofy, j), "0") & sep _
                            & KoTrm(ta(dofy, j), 1) & sep _
                            & KoTrm(ird(dofy, j), 1) & sep _
                             & KoTrm(ff(dofy, j), 1) & sep _
                             & KoTrm(rh(dofy, j), 1)
                            PrintLine(myFilenumber, slin)
                        Next j

                    Next d1
                Next i

            End If
            FileClose(myFilenumber)
        Catch ex As Exception

            Dim myStr As String = ex.Message
            FileClose(myFilenumber)
            ' Only the message survives; the original exception type and stack trace are not
            ' passed on.
            Throw New System.Exception(myStr)
        End Try

    End Sub
    ''' <summary>
    ''' Writes a semicolon-separated monthly table to monsavename: a title row, a units row, rows 0
    ''' to 12 of the monthly arrays, then a legend. shf picks ghhmonth/dhhmonth over
    ''' GlobalHorizontal/DhMonth, both in the rows and in the legend text.
    ''' </summary>
    Public Sub PolySOutMon(ByVal sname As String, _
                              ByVal stramonindex As Int16, _
                             ByVal tempindex As Int16, _
                               ByVal shf As Boolean, _
                               ByVal shhf As Boolean, _
                               ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

        Dim dat1 As Double
        Dim slin As String
        Dim slin1 As String
        Dim myFilenumber As Int16
        Dim i As Int16

        Try
            myFilenumber = FreeFile()
            FileOpen(myFilenumber, monsavename, OpenMode.Output)
            ' Runs before any line is written, ahead of the header that reads HeaderPrefix,
            ' HorizontalSuffix and HorizontalSuffixDh.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            '' variant with mdi in month diagrams
            PrintLine(myFilenumber, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Ta", ";", "H_Lin", ";", "FF", ";", "RH")
            PrintLine(myFilenumber, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]", ";", "[kWh/m2]", ";", "[m/s]", ";", "[%]")

            If shf Then ' selected diffuse as main radiation
                ' Index 12 is written as a 13th row straight after the months, with no gap; UniGX
                ' gets the row index, stramonindex and DaysPM for that row.
                For i = 0 To 12
                    PrintLine(myFilenumber, monname(i), ";", _
                    UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)), ";", _
                    UniGX(dhhmonth(i), i, stramonindex, DaysPM(i)), ";", _
                      KoTrm(AirTemperature(i), 1), ";", _
                    UniGX(irdmon(i), i, stramonindex, DaysPM(i)), ";", _
                      KoTrm(WindSpeed(i), 1), ";", _
                    Format(RelativeHumidity(i), "0"))
                Next

            Else
                For i = 0 To 12
                    PrintLine(myFilenumber, monname(i), ";", _
                    UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", _
                    UniGX(DhMonth(i), i, stramonindex, DaysPM(i)), ";", _
                     KoTrm(AirTemperature(i), 1), ";", _
                    UniGX(irdmon(i), i, stramonindex, DaysPM(i)), ";", _
                      KoTrm(WindSpeed(i), 1), ";", _
                    Format(RelativeHumidity(i), "0"))
                Next
            End If

            ' legende     
            PrintLine(myFilenumber, "")
            ' The legend text comes from translateX keys; the Gh and Dh descriptions switch with
            ' shf, matching the columns written above.
            PrintLine(myFilenumber, translateX("Leg_Legende"))
            Dim grah, grahhor, gdh, gdhhor, tlufttemp, gwindg, grh, girdh As String
            grah = translateX("Leg_G_Gh")
            grahhor = translateX("Leg_G_Ghhor")
            gdh = translateX("Leg_G_Dh")
            gdhhor = translateX("Leg_G_Dhhor")
            tlufttemp = translateX("chk_Lufttemp")
            gwindg = translateX("chk_Windg")
            grh = translateX("chk_RH")
            girdh = translateX("chk_IRh")

            PrintLine(myFilenumber, "Ta:", ";", tlufttemp)
            PrintLine(myFilenumber, "FF:", ";", gwindg)
            If shf Then
                PrintLine(myFilenumber, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", grahhor)
                PrintLine(myFilenumber, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", gdhhor)
            Else
                PrintLine(myFilenumber, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", grah)
                PrintLine(myFilenumber, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", gdh)
            End If
            PrintLine(myFilenumber, "IRd:", ";", girdh)
            PrintLine(myFilenumber, "RH:", ";", grh)
            FileClose(myFilenumber)
        Catch ex As Exception
            Dim myStr As String = ex.Message
            FileClose(myFilenumber)
            Throw New System.Exception(myStr)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a tab-separated monthly report: a comment block from SetHorMaxComm, a header, rows 0
    ''' to 11, a blank line, row 12, then a legend and unit lines. It then hands the finished file
    ''' to onlyXstationSv. Most parameters are only passed through to those two routines.
    ''' </summary>
    Public Sub PolySMonSave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Int16, _
                              ByVal tempindex As Int16, ByVal sname As String, _
                              ByVal NStatghFlag As Int16, ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, _
                              ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, _
                               ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16, ByVal flneigdeg As Int16, _
                               ByVal flazideg As Int16, ByVal nr_cold_days As Int16, _
                               ByVal nr_hot_days As Int16, ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16, _
                               ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Int16, ByVal gh_extra As Int16, _
                               ByVal randomseed As Int16, ByVal phpp_runs As Int16, ByVal imp_gh As Int16, ByVal taimp As Int16, _
                               ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, _
                               ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, _
                               ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, _
                              ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                              ByVal fix_albedo As Int16, ByVal formattyp As Int16, ByVal styp As Int16, ByVal period_adaption As Int16, _
                               ByVal period_adaptionR As Int16, _
                              ByVal gen_variante As Int16, ByVal tempvariante As Int16, ByVal diffuse_model As Int16)


        Dim myFilenumber As Int16
        Dim slin As String
        Dim i As Int16
        Dim tabSep As String = vbTab

        Try
            myFilenumber = FreeFile()
            FileOpen(myFilenumber, monsavename, OpenMode.Output)      ' schreibe Monatswerte

            ' Receives the open file number, so everything it writes comes before the column
            ' header. Imported temperature is passed as CShort(UseImportedTemperature) from module
            ' state.
            Call SetHorMaxComm(myFilenumber, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                               NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, _
                               Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), _
                               shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, _
                               styp, period_adaption, period_adaptionR)

            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)  ' replaces the lines from IDW_SaveM.Click
            ' monname(13) is the label of the first header column; month rows use monname(0) to
            ' monname(11), and the separate row uses monname(12).
            PrintLine(myFilenumber, monname(13) & tabSep & HeaderPrefix & "Gh" & HorizontalSuffix & tabSep & HeaderPrefix & "Dh" & HorizontalSuffixDh & tabSep & "Ta" & tabSep & "H_Lin" & tabSep & "FF" & tabSep & "RH")

            PrintLine(myFilenumber, "")

            If shf Then
                For i = 0 To 11
                    slin = monname(i) & tabSep & _
                      UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                      UniGX(dhhmonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                     KoTrm(AirTemperature(i), 1) & tabSep & _
                    UniGX(irdmon(i), i, stramonindex, DaysPM(i)) & tabSep & _
                      KoTrm(WindSpeed(i), 1) & tabSep & _
                    Format(RelativeHumidity(i), "0")
                    PrintLine(myFilenumber, slin)
                Next
                ' In the shf case, stramonindex switches to 4 after the month rows. Row 12 and the
                ' later onlyXstationSv call therefore use unit index 4, while the month rows used
                ' the caller's index. The change stays local because the parameter is ByVal.
                stramonindex = 4
            Else
                For i = 0 To 11
                    slin = monname(i) & tabSep & _
                     UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)) & tabSep & _
                     UniGX(DhMonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                    KoTrm(AirTemperature(i), 1) & tabSep & _
                    UniGX(irdmon(i), i, stramonindex, DaysPM(i)) & tabSep & _
                    KoTrm(WindSpeed(i), 1) & tabSep & _
                    Format(RelativeHumidity(i), "0")
                    PrintLine(myFilenumber, slin)
                Next
            End If

            PrintLine(myFilenumber, "")

            ' Row 12 is written on its own, after a blank line, so it stands apart from the twelve
            ' month rows.
            i = 12
            If shf = True Then
                slin = monname(i) & tabSep & _
                  UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  UniGX(dhhmonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  KoTrm(AirTemperature(i), 1) & tabSep & _
                  UniGX(irdmon(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  KoTrm(WindSpeed(i), 1) & tabSep & _
                  Format(RelativeHumidity(i), "0")
            Else
                slin = monname(i) & tabSep & _
                  UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  UniGX(DhMonth(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  KoTrm(AirTemperature(i), 1) & tabSep & _
                  UniGX(irdmon(i), i, stramonindex, DaysPM(i)) & tabSep & _
                  KoTrm(WindSpeed(i), 1) & tabSep & _
                  Format(RelativeHumidity(i), "0")
            End If
            PrintLine(myFilenumber, slin)


            'legende
            PrintLine(myFilenumber, "")
            PrintLine(myFilenumber, "================================================================================")
            PrintLine(myFilenumber, "")
            PrintLine(myFilenumber, translate("Leg_Legende"))

            Dim grah, grahhor, gdh, gdhhor, tlufttemp, gwindg, grh, girdh As String
            grah = translateX("Leg_G_Gh")
            grahhor = translateX("Leg_G_Ghhor")
            gdh = translateX("Leg_G_Dh")
            gdhhor = translateX("Leg_G_Dhhor")
            tlufttemp = translateX("chk_Lufttemp")
            gwindg = translateX("chk_Windg")
            grh = translateX("chk_RH")
            girdh = translateX("chk_IRh")
            PrintLine(myFilenumber, "")
            ' TAB(0) and TAB(12) place the legend label and its text in fixed columns, unlike the
            ' tab-separated data rows above.
            PrintLine(myFilenumber, TAB(0), "Ta:", TAB(12), tlufttemp)
            PrintLine(myFilenumber, TAB(0), "FF:", TAB(12), gwindg)
            If shf = True Then
                PrintLine(myFilenumber, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), grahhor)
                PrintLine(myFilenumber, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(12), gdhhor)
            Else
                PrintLine(myFilenumber, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), grah)
                PrintLine(myFilenumber, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(12), gdh)
            End If
            PrintLine(myFilenumber, TAB(0), "IRd:", TAB(12), girdh)
            PrintLine(myFilenumber, TAB(0), "RH:", TAB(12), grh)
            PrintLine(myFilenumber, "")
            Dim myStr As String

            ' Menue_Bezeichnung is called with a key string, and myStr is printed as it stands
            ' after the call, followed by the unit.
            myStr = "Strahlungin"

            Call Menue_Bezeichnung(myStr)
            PrintLine(myFilenumber, myStr & "  [W/m²]")
            myStr = "Temperaturin"
            Call Menue_Bezeichnung(myStr)
            PrintLine(myFilenumber, myStr & "  [°C]")
            myStr = "Windgeschwin"
            Call Menue_Bezeichnung(myStr)

            PrintLine(myFilenumber, myStr & "  [m/s]")

            ' The file is closed before onlyXstationSv receives monsavename, so all lines written
            ' here are on disk when it works with that path.
            FileClose(myFilenumber)

            ' The leading 1 and the possibly changed stramonindex are passed along with the
            ' quality, extra and adaption values this method does not use itself.
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                              NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, _
                              nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, _
                              gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, _
                              formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim myStr As String = ex.Message
            FileClose(myFilenumber)
            ' Same rethrow as the other writers: the file is closed and only the message is passed
            ' on.
            Throw New System.Exception(myStr)
        End Try
    End Sub
End Module
