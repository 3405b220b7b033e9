' Writes two monthly climate reports as text files, using module-level arrays indexed by month 0
' to 11 plus a combined row at index 12, with monname supplying the row labels. ZalberaMonSave
' writes a tab-separated report: a translated title, a header from SetHorMaxComm, two monthly
' tables, snow and wind load lines, a legend and unit notes. After closing its file it passes the
' same path to onlyXstationSv. HumidOutMon writes a semicolon-separated humidity table with its
' own legend. In both routines, shf chooses between the ghhmonth/sdich arrays and the
' GlobalHorizontal/sdic arrays, and any exception closes the file and is rethrown with only its
' message.
Imports ModelData
Imports ModelData.globaldefinitions

Partial Module OutPut3

    ''' <summary>
    ''' Builds the tab-separated monthly report at monsavename from the module's monthly arrays and
    ''' the location globals latitude, longitude and altitude. Most parameters are only forwarded to
    ''' SetHorMaxComm and onlyXstationSv. The ones used directly here are shf, styp, drynr, lokal,
    ''' snowdaysmorning and datadir.
    ''' </summary>
    Sub ZalberaMonSave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Int16, ByVal tempindex As Int16, ByVal sname As String, _
                        ByVal NStatghFlag As Int16, ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, ByVal NStatSdFlag As Int16, _
                        ByVal NStatRdFlag As Int16, ByVal flneigdeg As Int16, ByVal flazideg As Int16, ByVal nr_cold_days As Int16, ByVal nr_hot_days As Int16, _
                        ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Int16, ByVal gh_extra As Int16, _
                        ByVal randomseed As Int16, ByVal phpp_runs As Int16, ByVal imp_gh As Int16, ByVal taimp As Int16, ByVal sindex As String, _
                        ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, _
                        ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
                        ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                        ByVal fix_albedo As Int16, ByVal formattyp As Int16, ByVal styp As Int16, ByVal period_adaption As Int16, ByVal period_adaptionR As Int16, ByVal gen_variante As Int16, ByVal tempvariante As Int16, _
                        ByVal diffuse_model As Int16, ByVal lokal As Int16, ByVal snmax As Single, ByVal snowdaysmorning As Single, ByVal datadir As String)
        ' Column separator for both tables; the legend and load lines use TAB() positions instead.
        Dim tb As String = Chr(9)
        Dim handle As Int16
        Dim nr As Int16
        Dim tbuffer As String
        Dim tbuffer2 As String
        Dim sastr As Single
        Dim dcom As Int16
        Dim f As Single

        Dim snlast As Single
        Dim windlast As Single

        Try

            ' FreeFile returns an unused file number; the Catch block closes this handle too, so
            ' the file is released on every path.
            handle = FreeFile()
            FileOpen(handle, monsavename, OpenMode.Output)

            'Name vom Menue ermitteln
            tbuffer = "prn_Auswertungstd"
            ' The key is put in tbuffer and tbuffer is printed after the call, so the title line
            ' is whatever the call leaves in tbuffer.
            Sprache_output.Menue_Bezeichnung(tbuffer)
            PrintLine(handle, " ")
            PrintLine(handle, tbuffer)
            PrintLine(handle, " ")


            SetHorMaxComm(handle, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Called before any table is written, with the same flags that later choose the
            ' radiation and sunshine arrays.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            ' -999 marks "no value": it stays and is printed when none of the branches below sets
            ' a load.
            snlast = -999
            windlast = -999

            Dim nation As Int16 = 0
            nation = MathHelpers.nation_europe(latitude, longitude, datadir)

            ' Codes 41 and 423 take the _ch interpolations directly, without the coordinate test
            ' used in the next branch.
            If nation = 41 Or nation = 423 Then
                snlast = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                windlast = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)

            ElseIf MathHelpers.NearCH(longitude, latitude) <> 0 Then
                'für die Schweiz exakte Standorte?
                GeoKoord2()
                ' GeoKoord2 runs just before InOutCH reads LaKoX and LaKoY. Inside that test the
                ' _ch interpolations are used; otherwise it falls back to the same per-code
                ' choices as the outer Else.
                If MathHelpers.InOutCH(LaKoX, LaKoY, datadir) <> 0 Then
                    snlast = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                    windlast = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)
                Else
                    ' Only code 49 also sets windlast (via windlast_de with lokal); codes 43 and
                    ' 33 leave windlast at -999.
                    If nation = 43 Then
                        snlast = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                    ElseIf nation = 33 Then
                        snlast = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                    ElseIf nation = 49 Then
                        snlast = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                        windlast = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                    End If
                End If

                ' Außerhalb der CH
            Else
                ' Same per-code choices as the fallback above, for locations where NearCH returns
                ' 0.
                If nation = 43 Then
                    snlast = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                ElseIf nation = 33 Then
                    snlast = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                ElseIf nation = 49 Then
                    snlast = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                    windlast = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                End If
            End If


            ' monname(13) labels the header cell of the first column.
            tbuffer2 = monname(13) & tb & "Ta" & tb & "Ta min" & tb & "Ta dmin" & tb & "Ta dmx" & tb & "Ta max" & tb + "RH" & tb + "DH" & tb + "BN"
            PrintLine(handle, tbuffer2)
            PrintLine(handle)
            For nr = 0 To 11
                ' Monthly temperature columns use KoTrm with one place; RH, DH and BN are rounded
                ' with "0", and DH and BN are first passed through UnitkWh with the month's day
                ' count.
                tbuffer2 = monname(nr) + tb + KoTrm(AirTemperature(nr), 1) & tb & KoTrm(minti(nr), 1) + tb + KoTrm(tamindm(nr), 1) + tb + KoTrm(tamaxdm(nr), 1) & tb & KoTrm(maxti(nr), 1) & tb & Format(RelativeHumidity(nr), "0") & tb & Format(MathHelpers.UnitkWh(DhMonth(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(MathHelpers.UnitkWh(BmMonth(nr), nr, CShort(DaysPM(nr))), "0")
                PrintLine(handle, tbuffer2)
            Next

            PrintLine(handle)
            ' After the For loop nr is 12, so this row prints index 12. Its min/max temperature
            ' columns are left blank.
            tbuffer2 = monname(nr) & tb & KoTrm(AirTemperature(nr), 1) & tb & " " & tb & " " & tb & " " & tb & " " & tb & Format(RelativeHumidity(nr), "0") & tb & Format(MathHelpers.UnitkWh(DhMonth(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(MathHelpers.UnitkWh(BmMonth(nr), nr, CShort(DaysPM(nr))), "0")
            PrintLine(handle, tbuffer2)
            PrintLine(handle)
            PrintLine(handle)
            PrintLine(handle)

            tbuffer2 = monname(13) & tb & HeaderPrefix & "Gh" & HorizontalSuffix & tb & "SDm" & HorizontalSuffix & tb & "SDd" & HorizontalSuffix & tb & "SDastr" & tb & "RR" & tb & "RD" & tb & "FF" & tb & "DD"
            PrintLine(handle, tbuffer2)
            PrintLine(handle)
            For nr = 0 To 11

                'Berechnung der Sonnenscheindauer (Astronomische)
                'Wichtig, dass die eingelesene Tagesanzahl erfolgt
                'Problematisch aufgrund der Restriktion des Einlesevorganges und bisheriger weiterer Berechnung
                dcom = CShort(DaysPM(nr))

                ' dofy and d are not declared in this routine, so this loop overwrites them as
                ' module state for each month. dofy is 15 added to what tnr returns for month
                ' index nr+1.
                dofy = CShort(15 + CInt(tnr(nr + 1, sy(nr + 1))))
                sastr = Sonne.get_wss(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)
                d = Sonne.get_declination(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)
                ' And binds tighter than Or, so this reads (d>0 And lat>0 And sastr=0) Or (d<0 And
                ' lat<0 And sastr=0). A zero angle with declination and latitude on the same side
                ' is printed as 24 h instead of 0 h.
                If d > 0 And latitude > 0 And sastr = 0 Or d < 0 And latitude < 0 And sastr = 0 Then
                    f = 24
                Else
                    ' Converts the angle in radians to hours: sastr = π/2 gives 12.0, and sastr =
                    ' 2π/3 gives 16.0.
                    f = CSng(24 * (sastr / Math.PI))
                End If

                ' Without shf, the unshaded GlobalHorizontal and sdic arrays are printed; with
                ' shf, ghhmonth and sdich are printed. The SDastr value f is the same in both
                ' cases.
                If shf = False Then
                    ' For styp 1 with drynr below 34, the SDm column comes from sdi instead of
                    ' sdic. SDd is still sdic divided by the day count.
                    If styp = 1 And drynr < 34 Then
                        tbuffer2 = monname(nr) + tb + Format(MathHelpers.UnitkWh(GlobalHorizontal(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(sdi(nr), "0") + tb + KoTrm(CSng(sdic(nr) / dcom), 1) + tb + KoTrm(f, 1) + tb + Format(Precipitation(nr), "0") + tb + Format(rdi(nr), "0") + tb + KoTrm(WindSpeed(nr), 1) + tb + Format(DegreeDays(nr), "0")
                    Else
                        tbuffer2 = monname(nr) + tb + Format(MathHelpers.UnitkWh(GlobalHorizontal(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(sdic(nr), "0") + tb + KoTrm(CSng(sdic(nr) / dcom), 1) + tb + KoTrm(f, 1) + tb + Format(Precipitation(nr), "0") + tb + Format(rdi(nr), "0") + tb + KoTrm(WindSpeed(nr), 1) + tb + Format(DegreeDays(nr), "0")
                    End If

                Else
                    tbuffer2 = monname(nr) + tb + Format(MathHelpers.UnitkWh(ghhmonth(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(sdich(nr), "0") + tb + KoTrm(CSng(sdich(nr) / dcom), 1) + tb + KoTrm(f, 1) + tb + Format(Precipitation(nr), "0") + tb + Format(rdi(nr), "0") + tb + KoTrm(WindSpeed(nr), 1) + tb + Format(DegreeDays(nr), "0")
                End If

                PrintLine(handle, tbuffer2)
            Next

            PrintLine(handle)
            ' Index 12 row: sunshine is divided by 365 instead of a month's day count, and the
            ' double tab leaves the SDastr column empty.
            If shf = False Then
                tbuffer2 = monname(nr) + tb + Format(MathHelpers.UnitkWh(GlobalHorizontal(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(sdic(nr), "0") + tb + KoTrm(CSng(sdic(nr) / 365), 1) + tb + tb + Format(Precipitation(nr), "0") + tb + Format(rdi(nr), "0") + tb + KoTrm(WindSpeed(nr), 1) + tb + Format(DegreeDays(nr), "0")
            Else
                tbuffer2 = monname(nr) + tb + Format(MathHelpers.UnitkWh(ghhmonth(nr), nr, CShort(DaysPM(nr))), "0") + tb + Format(sdich(nr), "0") + tb + KoTrm(CSng(sdich(nr) / 365), 1) + tb + tb + Format(Precipitation(nr), "0") + tb + Format(rdi(nr), "0") + tb + KoTrm(WindSpeed(nr), 1) + tb + Format(DegreeDays(nr), "0")
            End If
            PrintLine(handle, tbuffer2)
            PrintLine(handle)
            ' TAB(30), TAB(46) and TAB(66) place the value, label and day count in fixed columns.
            ' snlast prints with two places, so an unset load shows as -999.
            PrintLine(handle, Sprache_output.translate("Snow load") + " (DE/AT/CH/FR):", TAB(30), KoTrm(snlast, 2) & " [kN/m2]", TAB(46), Sprache_output.translate("days with snow") & ": ", TAB(66), Format(snowdaysmorning, "0") & " [" & Sprache_output.translate("days") & "]")
            ' windlast is only set for the _ch and _de cases, so other locations print the -999
            ' marker here.
            PrintLine(handle, Sprache_output.translate("Wind load") + " (DE/CH):", TAB(30), KoTrm(windlast, 2) & " [kN/m2]")
            PrintLine(handle, Sprache_output.translate("Approximate data of snow and wind loads data based on national legislation"))

            PrintLine(handle)
            PrintLine(handle, "================================================================================")
            PrintLine(handle)

            PrintLine(handle, Sprache_output.translateX("Leg_Legende"))
            PrintLine(handle)

            Dim tabb As String = Sprache_output.translateX("chk_Lufttemp")
            Dim rhText As String = Sprache_output.translateX("chk_RH")
            Dim sversch As String = Sprache_output.translateX("param_RR")
            Dim sonnensc As String = Sprache_output.translateX("param_Sd")
            Dim wind As String = Sprache_output.translateX("chk_Windg")
            Dim rdText As String = Sprache_output.translateX("chk_RD")
            Dim uversch As String = Sprache_output.translateX("chk_lowEx")
            Dim oversch As String = Sprache_output.translateX("chk_highEx")
            Dim mintemp As String = Sprache_output.translateX("param_MinTa")
            Dim maxtemp As String = Sprache_output.translateX("param_MaxTa")
            Dim astro As String = Sprache_output.translateX("Astronom")
            Dim windric As String = Sprache_output.translateX("chk_WindR")

            ' Legend in two fixed columns: code at 0 and text at 10 on the left, code at 44 and
            ' text at 54 on the right.
            PrintLine(handle, TAB(0), "Ta:", TAB(10), tabb, TAB(44), "RH:", TAB(54), rhText)
            PrintLine(handle, TAB(0), "Ta min:", TAB(10), uversch + " (approx.)", TAB(44), "Ta max:", TAB(54), oversch + " (approx.)")
            PrintLine(handle, TAB(0), "Ta dmin:", TAB(10), mintemp, TAB(44), "Ta dmax:", TAB(54), maxtemp)
            PrintLine(handle, TAB(0), "SD:", TAB(10), sonnensc, TAB(44), "RR:", TAB(54), sversch)
            PrintLine(handle, TAB(0), "RD:", TAB(10), rdText, TAB(44), "FF:", TAB(54), wind)
            PrintLine(handle, TAB(0), "SD astr.:", TAB(10), sonnensc + ", " + astro, TAB(44), "DD:", TAB(54), windric)

            Dim gh As String = Sprache_output.translateX("Leg_H_Gh")
            PrintLine(handle, TAB(0), "H_Gh:", TAB(10), gh)
            PrintLine(handle)


            'Parameter sind extra zu übersetzen, weil sie nicht in der Sprachdatei abgelegt sind
            tbuffer = "Temperaturin"
            ' Same pattern as the title: each key is placed in tbuffer, and what the call leaves
            ' there is printed with its unit.
            Sprache_output.Menue_Bezeichnung(tbuffer)
            PrintLine(handle, tbuffer & "  [°C]")
            tbuffer = "Windgeschwin"
            Sprache_output.Menue_Bezeichnung(tbuffer)
            PrintLine(handle, tbuffer & "  [m/s]")
            tbuffer = "SunShineDin"
            Sprache_output.Menue_Bezeichnung(tbuffer)
            PrintLine(handle, tbuffer)
            tbuffer = "Strahlungin"
            Sprache_output.Menue_Bezeichnung(tbuffer)
            PrintLine(handle, tbuffer & "  [kWh/m²]")

            ' The report is closed, which flushes what was written, before onlyXstationSv receives
            ' the same path.
            FileClose(handle)

            ' Receives 1 as its first argument, the finished file's path and the station, quality
            ' and period settings, including stramonindex.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch myx As Exception
            'In dieser Routine stürzt etwas weg->error abfangen!!!!!!!!!!!!!
            Dim fehler As String = myx.Message
            ' Closes the handle opened above so a failure part-way does not leave the file open.
            ' The new exception carries only the original message.
            FileClose(handle)
            Throw New Exception(fehler)
        End Try

    End Sub
    ''' <summary>
    ''' Writes a semicolon-separated table of monthly radiation, air and dew point temperature,
    ''' relative humidity, Tp, mx, enthalpy and precipitation to monsavename. The row for index 12
    ''' is included, and a translated legend follows the table.
    ''' </summary>
    Sub HumidOutMon(ByVal stramonindex As Int16, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

        Dim handle As Int16

        Try

            ' New file number; the file is opened for Output, so any existing file at monsavename
            ' is replaced.
            handle = FreeFile()
            FileOpen(handle, monsavename, OpenMode.Output)

            'Speichersignale monatliches Maximum
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            'Titel Ausgabe
            PrintLine(handle, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta", ";", "Td", ";", "RH", ";", "Tp", ";", "mx", ";", "Enthalpy", ";", "RR")
            ' Units line under the header, one entry per column in the same order.
            PrintLine(handle, "", ";", "[W/m2]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[C]", ";", "[g/kg]", ";", "[kJ/kg]", ";", "[mm]")

            ' Runs to 12 inclusive, so the index 12 row comes directly after the months with no
            ' blank line.
            For j As Int16 = 0 To 12

                ' shf switches the radiation column to ghhmonth; every other column is the same in
                ' both branches.
                If shf Then
                    PrintLine(handle, monname(j), ";", Format(ghhmonth(j), "0"), ";", KoTrm(AirTemperature(j), 1), ";", KoTrm(tdi(j), 1), ";", Format(RelativeHumidity(j), "0"), ";", KoTrm(tpsi(j), 1), ";", KoTrm(mxmon(j), 1), ";", KoTrm(enthmon(j), 1), ";", Format(Precipitation(j), 0))
                Else
                    PrintLine(handle, monname(j), ";", Format(GlobalHorizontal(j), "0"), ";", KoTrm(AirTemperature(j), 1), ";", KoTrm(tdi(j), 1), ";", Format(RelativeHumidity(j), "0"), ";", KoTrm(tpsi(j), 1), ";", KoTrm(mxmon(j), 1), ";", KoTrm(enthmon(j), 1), ";", Format(Precipitation(j), 0))
                End If

            Next

            PrintLine(handle, "")
            PrintLine(handle, Sprache_output.translateX("Leg_Legende"))

            Dim gh As String = Sprache_output.translateX("Leg_G_Gh")
            Dim whor As String = Sprache_output.translateX("Leg_G_Ghhor")
            Dim tabb As String = Sprache_output.translateX("chk_Lufttemp")
            Dim tabt As String = Sprache_output.translateX("chk_TaupTemp")
            Dim strahlg As String = Sprache_output.translateX("chk_RH")
            Dim tfeucht As String = Sprache_output.translateX("chk_FeuchtTemp")
            Dim rmx As String = Sprache_output.translateX("chk_Mx")
            Dim sversch As String = Sprache_output.translateX("param_RR")

            ' The radiation legend text follows the same shf switch, so it describes the array
            ' actually printed.
            If shf Then
                PrintLine(handle, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", whor)
            Else
                PrintLine(handle, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gh)
            End If
            PrintLine(handle, "Ta:", ";", tabb)
            PrintLine(handle, "Td:", ";", tabt)
            PrintLine(handle, "RH:", ";", strahlg)
            PrintLine(handle, "Tp:", ";", tfeucht)
            PrintLine(handle, "mx:", ";", rmx)
            PrintLine(handle, "RR:", ";", sversch)


            FileClose(handle)

        Catch myx As Exception
            'In dieser Routine stürzt etwas weg->error abfangen!!!!!!!!!!!!!
            Dim fehler As String = myx.Message
            ' As in ZalberaMonSave, the handle is closed before the message is rethrown.
            FileClose(handle)
            Throw New Exception(fehler)
        End Try

    End Sub


End Module
