' Writes the station-source part of a text report: notes on parameters whose station count flag is
' below 5, the measured parameter list, nearest stations with distances, orientation, heating and
' cooling day settings, and yearly uncertainty and trend figures. onlyXstationPr prints the
' station-count notes to a file number the caller has already opened. onlyXstationSv appends the
' same notes and the rest of the block to the file named by MonSaveName, opening and closing it
' around each section. Station names and distances come from name_dist_nearest_site, which
' searches the regular station database, then the user station database, and measures distance
' from the module-level site position latrad/lonrad.
Imports System.IO
Imports mn7_dataconnection
Imports System.Data.SQLite
Imports ModelData.globaldefinitions
Partial Module OutPut3


    ''' <summary>
    ''' stations description if source is only stations
    ''' </summary>
    Sub onlyXstationPr(ByVal nn As Short, ByVal NStatGhFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal formattyp As Short, ByVal fnum As Short)

        ' Nothing is written unless at least one of the seven station count flags is below 5, so a
        ' source with enough stations for every parameter leaves the report unchanged.
        If NStatGhFlag < 5 Or NStatTaFlag < 5 Or NStatTdFlag < 5 Or NStatRRFlag < 5 Or NStatFFFlag < 5 Or NStatSdFlag < 5 Or NStatRdFlag < 5 Then
            Dim minstat As String = "OnlyNur"
            Menue_Bezeichnung(minstat)
            Dim minstat2 As String = "stationforint"
            Menue_Bezeichnung(minstat2)
            Dim textinterpol As String = "DataOfZonal"
            Menue_Bezeichnung(textinterpol)
            ' When Gh, Ta, Td, RR and FF are all below 5, one combined line is written using only
            ' the Gh count, and the Sd and Rd flags are not reported separately. Otherwise each
            ' parameter below 5 gets its own line.
            If NStatGhFlag < 5 And NStatTaFlag < 5 And NStatTdFlag < 5 And NStatRRFlag < 5 And NStatFFFlag < 5 Then
                ' A flag of 0 selects the zonal-data text. Any other value below 5 is written
                ' between the two station labels, e.g. NStatGhFlag = 3 gives minstat + " 3 " +
                ' minstat2.
                If NStatGhFlag = 0 Then
                    PrintLine(fnum, textinterpol)
                Else
                    PrintLine(fnum, minstat + " " + CStr(NStatGhFlag) + " " + minstat2)
                End If
            Else
                ' In this per-parameter branch the label and text are separated by ";", so the
                ' line splits into two fields when read as semicolon-separated text.
                If NStatGhFlag < 5 Then
                    If NStatGhFlag = 0 Then
                        PrintLine(fnum, "Gh: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "Gh: " + ";" + minstat + " " + CStr(NStatGhFlag) + " " + minstat2)
                    End If
                End If
                If NStatTaFlag < 5 Then
                    If NStatTaFlag = 0 Then
                        PrintLine(fnum, "Ta: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "Ta: " + ";" + minstat + " " + CStr(NStatTaFlag) + " " + minstat2)
                    End If
                End If
                If NStatTdFlag < 5 Then
                    If NStatTdFlag = 0 Then
                        ' The Td flag is reported under the label "Rh".
                        PrintLine(fnum, "Rh: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "Rh: " + ";" + minstat + " " + CStr(NStatTdFlag) + " " + minstat2)
                    End If
                End If
                If NStatRRFlag < 5 Then
                    If NStatRRFlag = 0 Then
                        PrintLine(fnum, "RR: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "RR: " + ";" + minstat + " " + CStr(NStatRRFlag) + " " + minstat2)
                    End If
                End If
                If NStatFFFlag < 5 Then
                    If NStatFFFlag = 0 Then
                        PrintLine(fnum, "FF: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "FF: " + ";" + minstat + " " + CStr(NStatFFFlag) + " " + minstat2)
                    End If
                End If
                ' Sd and Rd lines appear only in this branch, that is, when at least one of the
                ' first five flags is 5 or more.
                If NStatSdFlag < 5 Then
                    If NStatSdFlag = 0 Then
                        PrintLine(fnum, "SD: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "SD: " + ";" + minstat + " " + CStr(NStatSdFlag) + " " + minstat2)
                    End If
                End If
                If NStatRdFlag < 5 Then
                    If NStatRdFlag = 0 Then
                        PrintLine(fnum, "RD: " + ";" + textinterpol)
                    Else
                        PrintLine(fnum, "RD: " + ";" + minstat + " " + CStr(NStatRdFlag) + " " + minstat2)
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' OnlyStations for Extra Output
    ''' </summary>

    Sub onlyXstationSv(ByVal nn As Short, ByVal MonSaveName As String, ByVal NStatGhFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal flneigdeg As Single, ByVal FlAziDeg As Single, ByVal nr_cold_days As Short, ByVal phpp_runs As Short, ByVal phpp_means_cold As Short, ByVal phpp_means_hot As Short, ByVal nr_hot_days As Short, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal gh_extra As Single, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal stramonindex As Short)

        Dim minstat, minstat2, mname, mnames As String
        Dim smallcode As Short
        Dim i As Short
        Dim ip As Short
        Dim text_neigb As String

        ' Same station-count rules as onlyXstationPr, but the lines are appended to the file
        ' MonSaveName. The per-parameter lines here have no ";" between label and text.
        If NStatGhFlag < 5 Or NStatTaFlag < 5 Or NStatTdFlag < 5 Or NStatRRFlag < 5 Or NStatFFFlag < 5 Or NStatSdFlag < 5 Or NStatRdFlag < 5 Then


            ' Each section of this routine takes its own FreeFile number, opens MonSaveName in
            ' Append mode and closes it again. Sections therefore add to the file in the order
            ' they appear, after whatever the file already holds.
            ip = FreeFile()
            FileOpen(ip, MonSaveName, OpenMode.Append)

            minstat = "OnlyNur"
            Menue_Bezeichnung(minstat)
            minstat2 = "stationforint"
            Menue_Bezeichnung(minstat2)
            mname = "DataOfZonal"
            Menue_Bezeichnung(mname)

            If NStatGhFlag < 5 And NStatTaFlag < 5 And NStatTdFlag < 5 And NStatRRFlag < 5 And NStatFFFlag < 5 Then
                If NStatGhFlag = 0 Then
                    PrintLine(ip, mname)
                Else
                    PrintLine(ip, minstat + " " + CStr(NStatGhFlag) + " " + minstat2)
                End If
            Else
                If NStatGhFlag < 5 Then
                    If NStatGhFlag = 0 Then
                        PrintLine(ip, "Gh: " + mname)
                    Else
                        PrintLine(ip, "Gh: " + minstat + " " + CStr(NStatGhFlag) + " " + minstat2)
                    End If
                End If
                If NStatTaFlag < 5 Then
                    If NStatTaFlag = 0 Then
                        PrintLine(ip, "Ta: " + mname)
                    Else
                        PrintLine(ip, "Ta: " + minstat + " " + CStr(NStatTaFlag) + " " + minstat2)
                    End If
                End If
                If NStatTdFlag < 5 Then
                    If NStatTdFlag = 0 Then
                        PrintLine(ip, "Rh: " + mname)
                    Else
                        PrintLine(ip, "Rh: " + minstat + " " + CStr(NStatTdFlag) + " " + minstat2)
                    End If
                End If
                If NStatRRFlag < 5 Then
                    If NStatRRFlag = 0 Then
                        PrintLine(ip, "RR: " + mname)
                    Else
                        PrintLine(ip, "RR: " + minstat + " " + CStr(NStatRRFlag) + " " + minstat2)
                    End If
                End If
                If NStatFFFlag < 5 Then
                    If NStatFFFlag = 0 Then
                        PrintLine(ip, "FF: " + mname)
                    Else
                        PrintLine(ip, "FF: " + minstat + " " + CStr(NStatFFFlag) + " " + minstat2)
                    End If
                End If
                If NStatSdFlag < 5 Then
                    If NStatSdFlag = 0 Then
                        PrintLine(ip, "SD: " + mname)
                    Else
                        PrintLine(ip, "SD: " + minstat + " " + CStr(NStatSdFlag) + " " + minstat2)
                    End If
                End If
                If NStatRdFlag < 5 Then
                    If NStatRdFlag = 0 Then
                        PrintLine(ip, "RD: " + mname)
                    Else
                        PrintLine(ip, "RD: " + minstat + " " + CStr(NStatRdFlag) + " " + minstat2)
                    End If
                End If
            End If
            FileClose(ip)
        End If

        ' Source types 1, 11, 12, 2, 3, 8 and 10 get a list of measured parameters. Every other
        ' type gets the nearest-station lines of the Else branch instead.
        If styp = 1 Or styp = 11 Or styp = 12 Or styp = 2 Or styp = 3 Or styp = 8 Or styp = 10 Then
            ip = FreeFile()
            FileOpen(ip, MonSaveName, OpenMode.Append)

            mname = "MeasParams"
            Menue_Bezeichnung(mname)
            mnames = mname + " ="
            ' Types 1, 11 and 12 get the "(DRY data)" suffix with no trailing "=". The other types
            ' in this group name the station by sindex.
            If styp = 1 Or styp = 11 Or styp = 12 Then       'stations Or scattered data
                mnames = mname + " (DRY data)"
            Else                                        'import station
                mnames = mname + " (WMO nr: " + sindex + ") ="
            End If
            If smallcode = 0 Then                   'not mnd-file and more data than header in Pdata
                ' period_adaptionR selects whether the Gh presence flag is read from Param(1) or
                ' Param(9). period_adaption does the same for Ta, FF, RR and Td (0, 2, 4, 6 versus
                ' 8, 10, 11, 12). DD always comes from Param(3).
                If period_adaptionR = 0 Then
                    If Param(1) <> 0 Then mnames = mnames + " Gh"
                Else
                    If Param(9) <> 0 Then mnames = mnames + " Gh"
                End If
                If period_adaption = 0 Then

                    ' The combined test decides whether Ta gets a leading comma. For example, with
                    ' Param(0) and Param(1) set, plus Param(2), styp = 2 and sindex "X", the line
                    ' reads mname + " (WMO nr: X) = Gh, Ta, FF".
                    If Param(0) And Param(1) Then
                        mnames = mnames + ", Ta"
                    ElseIf Param(0) <> 0 Then
                        mnames = mnames + " Ta"
                    End If
                    If Param(2) <> 0 Then mnames = mnames + ", FF"
                    If Param(3) <> 0 Then mnames = mnames + ", DD"
                    If Param(4) <> 0 Then mnames = mnames + ", RR"
                    If Param(6) <> 0 Then mnames = mnames + ", Td"
                Else
                    If Param(8) And Param(9) Then
                        mnames = mnames + ", Ta"
                    ElseIf Param(8) <> 0 Then
                        mnames = mnames + " Ta"
                    End If
                    If Param(10) <> 0 Then mnames = mnames + ", FF"
                    If Param(3) <> 0 Then mnames = mnames + ", DD"
                    If Param(11) <> 0 Then mnames = mnames + ", RR"
                    If Param(12) <> 0 Then mnames = mnames + ", Td"

                End If
                ' Sd and Rd are read from Param(5) and Param(7) whatever the period adaption
                ' settings.
                If Param(5) <> 0 Then mnames = mnames + ", Sd"
                If Param(7) <> 0 Then mnames = mnames + ", Rd"
                PrintLine(ip, mnames)
                ' For type 10 without imported Gh, a second line lists the stations used for Gh.
                If styp = 10 And imp_gh = 0 Then
                    ' A Gh flag of 90 means satellite interpolation, so no station names are
                    ' listed. A flag of 99 skips the loop and names only NearestStationGh(0).
                    If NStatGhFlag <> 90 Then
                        mnames = translate("lbl_tl_nearest") + ": " + "Gh: "
                        i = 0
                        If NStatGhFlag <> 99 Then
                            ' The loop upper bound is Min(1, flag - 2). After the loop, i is one
                            ' past that bound, so the trailing name follows the comma-separated
                            ' ones. Flag 3: i runs 0 and 1, then NearestStationGh(2), three names.
                            ' Flag 2: i runs 0, then index 1, two names. Flag 1: the body is
                            ' skipped, i stays 0, one name.
                            For i = 0 To Math.Min(1, NStatGhFlag - 2)
                                text_neigb = name_dist_nearest_site(NearestStationGh(i)) + ", "
                                mnames = mnames + text_neigb
                            Next i
                        End If
                        text_neigb = name_dist_nearest_site(NearestStationGh(i))
                        mnames = mnames + text_neigb
                    Else
                        mnames = "Gh: " + translate("lbl_satinterpol")
                    End If
                    PrintLine(ip, mnames)
                End If
            End If
            FileClose(ip)
        Else
            ip = FreeFile()
            FileOpen(ip, MonSaveName, OpenMode.Append)
            mnames = ""
            ' For the other source types, the Gh line is built only when Gh was not imported. Its
            ' first station goes through name_dist_nearest_site_period, and the remaining ones go
            ' through name_dist_nearest_site.
            If imp_gh = 0 Then
                If NStatGhFlag <> 90 Then
                    mnames = translate("lbl_tl_nearest") + ": " + "Gh: "
                    i = 0
                    If NStatGhFlag <> 99 Then
                        For i = 0 To Math.Min(1, NStatGhFlag - 2)
                            If i = 0 Then
                                text_neigb = name_dist_nearest_site_period(NearestStationGh(i)) + ", "
                            Else
                                text_neigb = name_dist_nearest_site(NearestStationGh(i)) + ", "
                            End If
                            mnames = mnames + text_neigb
                        Next i
                    End If
                    text_neigb = name_dist_nearest_site(NearestStationGh(i))
                    mnames = mnames + text_neigb
                Else
                    mnames = "Gh: " + translate("lbl_satinterpol")
                End If
                ' The satellite share is multiplied by 100 and rounded to a whole number, e.g.
                ' 0.25 gives "25%". It is appended after either the station list or the
                ' satellite-interpolation text.
                text_neigb = " " + String.Format(translateX("(Share of satellite data: {0}%)"), Format(Gh_share_satellite * 100, "0"))
                mnames = mnames + text_neigb
            End If
            ' When taimp is 0 but imp_gh is not, mnames is still the empty string set above, so an
            ' empty line is written before the Ta line.
            If taimp = 0 Or imp_gh = 0 Then PrintLine(ip, mnames)
            If taimp = 0 Then
                mnames = translate("lbl_tl_nearest") + ": " + "Ta: "
                i = 0
                ' The Ta list uses the same count rules as Gh: 99 gives one name, and otherwise
                ' the name count is Min(1, flag - 2) + 2. There is no special case for 90 here.
                If NStatTaFlag <> 99 Then
                    For i = 0 To Math.Min(1, NStatTaFlag - 2)
                        text_neigb = name_dist_nearest_site(NearestStationTa(i)) + ", "
                        mnames = mnames + text_neigb
                    Next i
                End If
                text_neigb = name_dist_nearest_site(NearestStationTa(i))
                mnames = mnames + text_neigb
                PrintLine(ip, mnames)
            End If
            FileClose(ip)
        End If

        ' The azimuth and tilt line is written only for tilts above 2 degrees. Both angles are
        ' rounded to whole degrees.
        If flneigdeg > 2 Then
            ip = FreeFile()
            FileOpen(ip, MonSaveName, OpenMode.Append)

            mnames = translate("lbl_azimut") + " = " + Format$(FlAziDeg, "0") + "°"
            mnames = mnames + ",  " + translate("csLabel5") + " = " + Format$(flneigdeg, "0") + "°"
            PrintLine(ip, mnames)
            FileClose(ip)
        End If

        ' Only format types 24 and 36 get the heating and cooling day line. For each of the two
        ' day counts, a nonzero phpp_means flag writes the mean-value label and zero writes the
        ' extremes label.
        If formattyp = 24 Or formattyp = 36 Then
            ip = FreeFile()
            FileOpen(ip, MonSaveName, OpenMode.Append)
            mnames = translate("lbl_heating_days") + " = " + Format(nr_cold_days, "0")
            If phpp_means_cold <> 0 Then
                mnames = mnames + ",  " + translate("lbl_means_extremes") + " = " + translate("lbl_meanval")
            Else
                mnames = mnames + ",  " + translate("lbl_means_extremes") + " = " + translate("chk_Extrem")
            End If

            mnames = mnames + ".  " + translate("lbl_cooling_days") + " = " + Format(nr_hot_days, "0")
            If phpp_means_hot <> 0 Then
                mnames = mnames + ",  " + translate("lbl_means_extremes") + " = " + translate("lbl_meanval")
            Else
                mnames = mnames + ",  " + translate("lbl_means_extremes") + " = " + translate("chk_Extrem")
            End If
            PrintLine(ip, mnames)
            FileClose(ip)
        End If

        ' This last section is always written, even when none of the earlier conditions held.
        ip = FreeFile()
        FileOpen(ip, MonSaveName, OpenMode.Append)
        ' With a tilt above 0, the Gk uncertainty is included as well. For a horizontal plane,
        ' only Gh, Bn and Ta appear.
        If flneigdeg > 0 Then
            mnames = translate("Uncertainty of yearly values:") + " Gh = " + Format(gh_quality_Ip, "0") + "%, Bn = " + Format(bn_quality, "0") + "%, " + "Gk = " + Format(gk_quality, "0") + "%, Ta = " + KoTrm(tt_quality_Ip, 1) + " °C"
        Else
            mnames = translate("Uncertainty of yearly values:") + " Gh = " + Format(gh_quality_Ip, "0") + "%, Bn = " + Format(bn_quality, "0") + " %, Ta = " + KoTrm(tt_quality_Ip, 1) + " °C"
        End If

        PrintLine(ip, mnames)

        ' The trend, variability and P90/P10 lines are written only when a positive monthly Gh
        ' quality value exists and gh_extra is 0.
        If gh_qualityM > 0 And gh_extra = 0 Then

            ' The trend is expressed relative to GlobalHorizontal(12). For example, gh_trendM = 20
            ' with GlobalHorizontal(12) = 1000 hands 100 * 20 / 1000 = 2 to KoTrm. Values of -50
            ' or lower print "- %" instead of a number.
            If gh_trendM > -50 Then
                mnames = translate("Trend of Gh / decade") + " = " + KoTrm(100 * gh_trendM / GlobalHorizontal(12), 1) + "%"
            Else
                mnames = translate("Trend of Gh / decade") + " = " + "- %"
            End If
            PrintLine(ip, mnames)

            mnames = translate("Variability of Gh / year") + " = " + KoTrm(gh_variability, 1) + "%"
            PrintLine(ip, mnames)
            ' The module-level gh_10ymin and gh_10ymax are scaled by GlobalHorizontal(12) in the
            ' same way as the trend, giving two percentages.
            mnames = translate("P90 and P10 of yearly Gh, referenced to average") + " = " + KoTrm(100 * gh_10ymin / GlobalHorizontal(12), 1) + "%, " + KoTrm(100 * gh_10ymax / GlobalHorizontal(12), 1) + "%"
            PrintLine(ip, mnames)
        End If
        FileClose(ip)
    End Sub

    ''' <summary>
    ''' Returns a station name with its distance in km from the current site, e.g. "Name (111 km)".
    ''' If the identifier is found in neither database the result is "Import site", and any
    ''' exception gives an empty string.
    ''' </summary>
    Function name_dist_nearest_site(ByVal NearestStation As String) As String

        Dim sqlQuery As String
        Dim distdegn, lon1 As Single
        Dim sinl1, cosl1, sin_lamdag, cos_lamdag As Single
        Dim sin_pg, cos_pg, sin_p, cos_p As Single
        Dim cosc As Single
        Dim distkm As Single
        Dim lat1 As Single
        Dim mout As String = ""

        Try
            ' The identifier is first matched against wmonr in the regular station table. If
            ' several rows match, the last row read supplies the name and coordinates.
            Dim conn_stations_regular = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
            conn_stations_regular.Open()
            sqlQuery = "SELECT * FROM mn70_stations WHERE wmonr = @wmonr"
            Dim cmdStations As New SQLiteCommand(sqlQuery, conn_stations_regular)
            cmdStations.Parameters.AddWithValue("@wmonr", NearestStation)
            Dim readerP As SQLiteDataReader = cmdStations.ExecuteReader()
            ' -999 marks "not found". Because the While loop overwrites lat1 only when a row
            ' exists, the test below tells a hit from a miss.
            lat1 = -999
            While readerP.Read()
                mout = CStr(readerP("snamedb"))
                lat1 = CSng(readerP("lat"))
                lon1 = CSng(readerP("lon"))
            End While
            conn_stations_regular.Close()
            If lat1 > -999 Then
                sinl1 = Math.Sin(lon1 * 0.01745329)        ' grad zu bogen und dann sin
                cosl1 = Math.Cos(lon1 * 0.01745329)

                ' lonrad and latrad are used directly in Sin/Cos, so the site position must
                ' already be in radians, unlike the station coordinates, which are converted from
                ' degrees.
                sin_lamdag = Math.Sin(lonrad)
                cos_lamdag = Math.Cos(lonrad)
                sin_pg = Math.Sin(lat1 * 0.01745329)
                cos_pg = Math.Cos(lat1 * 0.01745329)
                sin_p = Math.Sin(latrad)
                cos_p = Math.Cos(latrad)

                ' Both positions become unit vectors (cos lat sin lon, cos lat cos lon, sin lat),
                ' and this is the straight-line chord between them.
                cosc = Math.Sqrt((cos_pg * sinl1 - cos_p * sin_lamdag) ^ 2 + (cos_pg * cosl1 - cos_p * cos_lamdag) ^ 2 + (sin_pg - sin_p) ^ 2)

                ' A chord c on the unit sphere spans a central angle of 2 asin(c/2). For two
                ' points one degree apart on a meridian, c ≈ 0.017453, so the angle is about
                ' 0.017453 rad.
                distdegn = 2 * Math.Asin(cosc / 2)

                If (distdegn < 0) Then
                    distdegn = -distdegn
                End If
                If (distdegn > Math.PI / 2) Then
                    distdegn = distdegn - (Math.PI / 2)
                End If
                ' The angle in radians times an earth radius of 6378 km gives the distance. The
                ' example above gives about 111.3 km, written as "(111 km)".
                distkm = Math.Sqrt((distdegn * 6378.0F) ^ 2)
                name_dist_nearest_site = mout + " (" + Format$(distkm, "0") + " km)"
            Else
                ' When no regular station matches, the same identifier is looked up as a guid in
                ' the user station table. The distance is then computed the same way.
                Dim conn_stations_User = SQLiteMNConnectionFactory.GenericConnection(userdir, "stnuser2013.sqlite")
                conn_stations_User.Open()
                sqlQuery = "SELECT * FROM KS_USER WHERE guid = @guid"
                Dim cmdUser As New SQLiteCommand(sqlQuery, conn_stations_User)
                cmdUser.Parameters.AddWithValue("@guid", NearestStation)
                Dim readerU As SQLiteDataReader = cmdUser.ExecuteReader()
                lat1 = -999
                While readerU.Read()
                    mout = CStr(readerU("SNamedb"))
                    lat1 = CSng(readerU("lat"))
                    lon1 = CSng(readerU("lon"))
                End While
                conn_stations_User.Close()
                If lat1 > -999 Then
                    sinl1 = Math.Sin(lon1 * 0.01745329)        ' grad zu bogen und dann sin
                    cosl1 = Math.Cos(lon1 * 0.01745329)

                    sin_lamdag = Math.Sin(lonrad)
                    cos_lamdag = Math.Cos(lonrad)
                    sin_pg = Math.Sin(lat1 * 0.01745329)
                    cos_pg = Math.Cos(lat1 * 0.01745329)
                    sin_p = Math.Sin(latrad)
                    cos_p = Math.Cos(latrad)

                    cosc = Math.Sqrt((cos_pg * sinl1 - cos_p * sin_lamdag) ^ 2 + (cos_pg * cosl1 - cos_p * cos_lamdag) ^ 2 + (sin_pg - sin_p) ^ 2)

                    distdegn = 2 * Math.Asin(cosc / 2)

                    If (distdegn < 0) Then
                        distdegn = -distdegn
                    End If
                    If (distdegn > Math.PI / 2) Then
                        distdegn = distdegn - (Math.PI / 2)
                    End If
                    distkm = Math.Sqrt((distdegn * 6378.0F) ^ 2)
                    name_dist_nearest_site = mout + " (" + Format$(distkm, "0") + " km)"
                Else
                    ' An identifier found in neither table is reported as "Import site", with no
                    ' distance.
                    name_dist_nearest_site = "Import site"
                End If

            End If
        Catch ex As Exception
            ' Any database or conversion failure, including a missing user database file, produces
            ' an empty name, so the calling report line still gets written.
            name_dist_nearest_site = ""
        End Try
    End Function


End Module
