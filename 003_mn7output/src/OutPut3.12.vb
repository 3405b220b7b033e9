' Writes one station's monthly climate summary as a tab-separated text file. It writes a
' translated title, then the station settings through SetHorMaxComm and SetBeginEndSign. Next come
' a temperature and humidity table and a radiation, sunshine, precipitation and wind table, then
' snow and wind load lines and a translated legend. Month rows read module-level arrays at indexes
' 0 to 11, index 12 holds the annual row, and monname(13) labels the header cell. Snow and wind
' loads are chosen from a nation code and a test for nearness to CH. Once the file is closed, its
' name and the station settings go to onlyXstationSv.
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports ModelData.Sonne
Imports ModelData.InterPolation

Partial Module OutPut3

#Region "Travail par mois"

    ''' <summary>
    ''' Most parameters are only forwarded to SetHorMaxComm, SetBeginEndSign or onlyXstationSv. The
    ''' tables themselves come from module-level arrays and from latitude, longitude and altitude.
    ''' shf selects which radiation and sunshine arrays are printed, and styp with drynr only
    ''' changes the sunshine-sum column of the month rows.
    ''' </summary>
    Public Sub TravMonSave(ByVal monsavename As String, _
                           ByVal drynr As Long, _
                            ByVal stramonindex As Short, _
                           ByVal tempindex As Short, _
                           ByVal sname As String, _
                           ByVal NStatghFlag As Short, _
                           ByVal NStatTaFlag As Short, _
                           ByVal NStatTdFlag As Short, _
                           ByVal NStatRRFlag As Short, _
                           ByVal NStatFFFlag As Short, _
                           ByVal NStatSdFlag As Short, _
                           ByVal NStatRdFlag As Short, _
                           ByVal flneigdeg As Short, _
                           ByVal flazideg As Short, _
                           ByVal nr_cold_days As Short, _
                           ByVal nr_hot_days As Short, _
                           ByVal phpp_means_hot As Short, _
                           ByVal phpp_means_cold As Short, _
                           ByVal Prn_Strahlungsregion As String, _
                           ByVal ta_extra As Short, _
                           ByVal gh_extra As Short, _
                           ByVal randomseed As Short, _
                           ByVal phpp_runs As Short, _
                           ByVal imp_gh As Short, _
                           ByVal taimp As Short, _
                           ByVal sindex As String, _
                           ByVal bn_quality As Single, _
                           ByVal gh_quality_Ip As Single, _
                           ByVal gh_qualityM As Single, _
                           ByVal gh_variability As Single, _
                           ByVal gk_quality As Single, _
                           ByVal tt_quality_Ip As Single, _
                           ByVal gh_trendM As Single, _
                           ByVal shf As Boolean, _
                           ByVal shhf As Boolean, _
                           ByVal shhif As Boolean, _
                           ByVal ghmaxf As Boolean, _
                           ByVal fix_albedo As Short, _
                           ByVal formattyp As Short, _
                           ByVal styp As Short, _
                           ByVal period_adaption As Short, _
                           ByVal period_adaptionR As Short, _
                           ByVal gen_variante As Short, _
                           ByVal tempvariante As Short, _
                           ByVal diffuse_model As Short, _
                           ByVal lokal As Short, _
                           ByVal snmax As Single, _
                           ByVal snowdaysmorning As Single, _
                           ByVal datadir As String)

        ' Declared outside the Try so that the Catch block can close the same file number.
        Dim ffm As Short

        Dim wssunrad As Single
        Dim sh As Single

        ' Every table cell is separated by a tab so the rows split into spreadsheet columns.
        Dim h As String = vbTab


        Try

            ffm = FreeFile()

            ' open the time series file
            ' the sequence of output modules over the station in turn is important.
            FileOpen(ffm, monsavename, OpenMode.Output)

            Dim monats_kopf As String
            Dim n, monatsschl As Short
            Dim MN_windlast As Single
            Dim MN_sn As Single

            ' set the header of the file

            Dim bez As String = "prn_Auswertungstd"
            ' The same variable first holds the lookup key handed to Menue_Bezeichnung and is then
            ' printed as the title line.
            Menue_Bezeichnung(bez)

            PrintLine(ffm, " ")
            PrintLine(ffm, bez)
            PrintLine(ffm, " ")



            ' write the station properties
            SetHorMaxComm(ffm, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, _
                          NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, _
                          nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, _
                          ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, _
                          fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, _
                          styp, period_adaption, period_adaptionR)

            ' write the begin with st + zone
            ' write the end sign for the station

            SetBeginEndSign(stramonindex, _
                            shf, shhf, shhif, ghmaxf)


            ' -999 marks "no load available"; it is printed as is whenever no national rule below
            ' sets a value.
            MN_sn = -999

            MN_windlast = -999

            Dim nation As Short = nation_europe(latitude, longitude, datadir)

            ' Codes 41 and 423 take the CH snow and wind load routines directly, with no geometry
            ' test.
            If nation = 41 Or nation = 423 Then
                MN_sn = snowlast_ch(datadir, latitude, longitude, altitude)
                MN_windlast = windlast_ch(datadir, latitude, longitude, altitude)

            ElseIf NearCH(longitude, latitude) Then
                ' GeoKoord2 must run first because it fills LaKoX and LaKoY, which InOutCH reads
                ' next.
                GeoKoord2()
                ' The parentheses around LaKoX and LaKoY make VB pass copies, so InOutCH cannot
                ' change the module values.
                If InOutCH((LaKoX), (LaKoY), datadir) Then
                    MN_sn = snowlast_ch(datadir, latitude, longitude, altitude)
                    MN_windlast = windlast_ch(datadir, latitude, longitude, altitude)
                Else
                    ' A point near CH that lies outside it falls back to the same national rules
                    ' as the final Else branch.
                    Select Case nation
                        Case 43 ' at
                            MN_sn = snowlast_at(datadir, latitude, longitude, altitude)
                        Case 33 ' fr
                            MN_sn = snowlast_fr(datadir, latitude, longitude, altitude)
                        ' Only code 49 also gets a wind load. For 43 and 33, MN_windlast stays -999.
                        Case 49
                            MN_sn = snowlast_de(datadir, latitude, longitude, altitude)
                            MN_windlast = windlast_de(datadir, latitude, longitude, altitude, lokal)
                    End Select
                End If

            Else

                ' Any nation code other than 43, 33 or 49 leaves both loads at -999.
                Select Case nation
                    Case 43 ' at
                        MN_sn = snowlast_at(datadir, latitude, longitude, altitude)
                    Case 33 ' fr
                        MN_sn = snowlast_fr(datadir, latitude, longitude, altitude)
                    Case 49
                        MN_sn = snowlast_de(datadir, latitude, longitude, altitude)
                        MN_windlast = windlast_de(datadir, latitude, longitude, altitude, lokal)
                End Select

            End If

            'span kopfzeile
            monats_kopf = monname(13) & h & "Ta" & h & "Ta min" & h & "Ta dmin" & _
            h & "Ta dmx" & h & "Ta max" & h & "RH"


            ' monname(13) supplies the label for the first header cell.
            PrintLine(ffm, monats_kopf)
            PrintLine(ffm)

            monatsschl = 0


            ' The loop prints months 0 to 11 and exits with monatsschl equal to 12, which is the
            ' annual index used right after it.
            Do


                ' RH is rounded to a whole number by the "0" format, while the temperatures go
                ' through KoTrm with one decimal place.
                monats_kopf = monname(monatsschl) & h & KoTrm(AirTemperature(monatsschl), 1) & _
                        h & KoTrm(minti(monatsschl), 1) & _
                       h & KoTrm(tamindm(monatsschl), 1) & _
                       h & KoTrm(tamaxdm(monatsschl), 1) & _
                       h & KoTrm(maxti(monatsschl), 1) & _
                       h & Format(RelativeHumidity(monatsschl), "0")

                PrintLine(ffm, monats_kopf)

                monatsschl = monatsschl + 1

            Loop Until monatsschl = 12


            'full line spaces
            PrintLine(ffm)


            ' The annual row has only the mean temperature and RH; the four min/max cells hold a
            ' space so RH stays in its column.
            monats_kopf = monname(monatsschl) & h & KoTrm(AirTemperature(monatsschl), 1) & _
                   h & " " & _
                  h & " " & _
                  h & " " & _
                  h & " " & _
                  h & Format(RelativeHumidity(monatsschl), "0")

            PrintLine(ffm, monats_kopf)

            'full line spaces
            PrintLine(ffm)
            PrintLine(ffm)
            PrintLine(ffm)


            monats_kopf = monname(13) & h & HeaderPrefix & "Gh" & HorizontalSuffix & h & "SDm" & HorizontalSuffix & _
                    h & "SDd" & HorizontalSuffix & h & "SDastr" & h & "RR" & h & "RD" & h & "FF" & h & "DD"

            PrintLine(ffm, monats_kopf)

            PrintLine(ffm)

            monatsschl = 0

            Do


                ' n is the month's day count, used below to turn the monthly sunshine sum into a
                ' mean per day.
                n = DaysPM(monatsschl)
                ' The day of year used for the sun geometry is 15 added to what tnr returns for
                ' the 1-based month number and sy's value for it.
                dofy = CShort(15 + tnr(monatsschl + 1, sy(monatsschl + 1)))

                ' wssunrad is used below as an angle in radians, where π corresponds to 24 hours
                ' of daylight.
                wssunrad = get_wss(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)
                d = get_declination(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)

                ' And binds tighter than Or, so this reads as two groups: declination and latitude
                ' with the same sign and a zero angle. For such a case the code sets 24 hours
                ' instead of computing zero.
                If d > 0 And latitude > 0 And wssunrad = 0 Or d < 0 And latitude < 0 And wssunrad = 0 Then
                    sh = 24.0
                Else

                    ' Day length in hours is 24·ws/π; for example ws = π/2 gives 24 × 0.5 = 12.0
                    ' hours.
                    sh = CSng(24.0 * (wssunrad / Math.PI))

                End If


                ' print monthly sums day and month, if saved as day data

                If shf = False Then


                    ' With styp 1 and drynr below 34 the sunshine-sum cell prints sdi. The per-day
                    ' mean in the next cell is still sdic/n in both cases.
                    If styp = 1 And drynr < 34 Then

                        ' Global radiation passes through UnitkWh together with the month index
                        ' and its day count before being rounded to a whole number.
                        monats_kopf = (monname(monatsschl) & h & Format(UnitkWh(GlobalHorizontal(monatsschl), monatsschl, CShort(DaysPM(monatsschl))), "0")) & h & Format(sdi(monatsschl), "0") & h & KoTrm((sdic(monatsschl) / n), 1) & _
                        h & KoTrm(sh, 1) & h & _
                        Format(Precipitation(monatsschl), "0") & h & KoTrm(rdi(monatsschl), 1) & h & _
                        KoTrm(WindSpeed(monatsschl), 1) & h & Format(DegreeDays(monatsschl), "0")

                    Else

                        monats_kopf = (monname(monatsschl) & h & Format(UnitkWh(GlobalHorizontal(monatsschl), monatsschl, CShort(DaysPM(monatsschl))), "0")) & h & Format(sdic(monatsschl), "0") & h & KoTrm((sdic(monatsschl) / n), 1) & _
                                 h & KoTrm(sh, 1) & h & _
                                 Format(Precipitation(monatsschl), "0") & h & KoTrm(rdi(monatsschl), 1) & h & _
                                 KoTrm(WindSpeed(monatsschl), 1) & h & Format(DegreeDays(monatsschl), "0")

                    End If

                Else

                    ' When shf is True the horizontal-variant arrays ghhmonth and sdich replace
                    ' GlobalHorizontal and sdic in every radiation and sunshine cell.
                    monats_kopf = (monname(monatsschl) & h & Format(UnitkWh(ghhmonth(monatsschl), monatsschl, CShort(DaysPM(monatsschl))), "0")) & h & Format(sdich(monatsschl), "0") & h & KoTrm((sdich(monatsschl) / n), 1) & _
                       h & KoTrm(sh, 1) & h & _
                       Format(Precipitation(monatsschl), "0") & h & KoTrm(rdi(monatsschl), 1) & h & _
                       KoTrm(WindSpeed(monatsschl), 1) & h & Format(DegreeDays(monatsschl), "0")

                End If

                PrintLine(ffm, monats_kopf)

                monatsschl = monatsschl + 1

            Loop Until monatsschl = 12

            'full line space
            PrintLine(ffm)

            ' The annual sunshine mean always divides by 365. The doubled tab leaves the SDastr
            ' cell empty, because no day length is computed for the year.
            If shf = False Then

                monats_kopf = (monname(monatsschl) & h & Format(UnitkWh(GlobalHorizontal(monatsschl), monatsschl, CShort(DaysPM(monatsschl))), "0")) & h & Format(sdic(monatsschl), "0") & h & _
                        KoTrm(sdic(monatsschl) / 365.0, 1) & h & _
                         h & Format(Precipitation(monatsschl), "0") & h & KoTrm(rdi(monatsschl), 1) & h & _
                         KoTrm(WindSpeed(monatsschl), 1) & h & Format(DegreeDays(monatsschl), "0")

            Else

                monats_kopf = (monname(monatsschl) & h & Format(UnitkWh(ghhmonth(monatsschl), monatsschl, CShort(DaysPM(monatsschl))), "0")) & h & Format(sdich(monatsschl), "0") & h & _
                         KoTrm(sdich(monatsschl) / 365, 1) & h & _
                         h & Format(Precipitation(monatsschl), "0") & h & KoTrm(rdi(monatsschl), 1) & h & _
                         KoTrm(WindSpeed(monatsschl), 1) & h & Format(DegreeDays(monatsschl), "0")

            End If


            PrintLine(ffm, monats_kopf)

            'neue Zeile --> leerzeile
            PrintLine(ffm)

            'statistische last
            PrintLine(ffm, translate("Snow load") & " (DE/AT/CH/FR):", TAB(30), _
                      KoTrm(MN_sn, 2) & " [kN/m2]", TAB(46), translate("days with snow") & ": ", TAB(66), Format(snowdaysmorning, "0") & " [" & translate("days") & "]")

            'Windlast DE oder CH ohne Windzone !
            PrintLine(ffm, translate("Wind load") & " (DE/CH)" & ":", TAB(30), _
                    KoTrm(MN_windlast, 2) & " [kN/m2]")

            ' This note is always printed, even when both loads are still -999.
            PrintLine(ffm, translate("Approximate data of snow and wind loads data based on national legislation"))

            PrintLine(ffm)
            ' The rule line separates the data tables from the legend.
            PrintLine(ffm, "================================================================================")
            PrintLine(ffm)

            'new excel column: header
            PrintLine(ffm, translateX("Leg_Legende"))

            'new excel column: text

            PrintLine(ffm)

            ' Each legend text is looked up by key through translateX, so the legend follows the
            ' chosen language.
            Dim prnTa As String = translateX("chk_Lufttemp")

            Dim prnRH As String = translateX("chk_RH")

            Dim prnRR As String = translateX("param_RR")

            Dim prnSD As String = translateX("param_Sd")

            Dim prnFF As String = translateX("chk_Windg")

            Dim prnRD As String = translateX("chk_RD")

            Dim prnTsoll As String = translateX("chk_lowEx")

            Dim prnTmax As String = translateX("chk_highEx")

            Dim prnTadmin As String = translateX("param_MinTa")

            Dim prnTadmax As String = translateX("param_MaxTa")

            Dim prnSDastr As String = translateX("Astronom")

            Dim prnDD As String = translateX("chk_WindR")

            ' Each legend line holds two entries, with labels at columns 0 and 44 and their texts
            ' at 10 and 54.
            PrintLine(ffm, TAB(0), "Ta:", TAB(10), prnTa, TAB(44), "RH:", TAB(54), prnRH)

            PrintLine(ffm, TAB(0), "Ta min:", TAB(10), prnTsoll & " (approx.)", TAB(44), "Ta max:", TAB(54), prnTmax & " (approx.)")

            PrintLine(ffm, TAB(0), "Ta dmin:", TAB(10), prnTadmin, TAB(44), "Ta dmax:", TAB(54), prnTadmax)

            PrintLine(ffm, TAB(0), "SD:", TAB(10), prnSD, TAB(44), "RR:", TAB(54), prnRR)

            PrintLine(ffm, TAB(0), "RD:", TAB(10), prnRD, TAB(44), "FF:", TAB(54), prnFF)

            ' The astronomical sunshine entry reuses the sunshine text and appends the translated
            ' "Astronom" wording.
            PrintLine(ffm, TAB(0), "SD astr.:", TAB(10), prnSD & ", " & prnSDastr, TAB(44), "DD:", TAB(54), prnDD)

            Dim Ghh As String = translateX("Leg_H_Gh")

            ' H_Gh is given its own legend line with no second entry beside it.
            PrintLine(ffm, TAB(0), "H_Gh:", TAB(10), Ghh)


            PrintLine(ffm)

            ' bez is reused as a key for each unit line, and Menue_Bezeichnung runs before each
            ' print, as it did for the title.
            bez = "Temperaturin"
            Menue_Bezeichnung(bez)

            PrintLine(ffm, bez & "  [°C]")

            bez = "Windgeschwin"
            Menue_Bezeichnung(bez)

            PrintLine(ffm, bez & "  [m/s]")

            bez = "SunShineDin"
            Menue_Bezeichnung(bez)

            PrintLine(ffm, bez)

            bez = "Strahlungin"
            Menue_Bezeichnung(bez)

            PrintLine(ffm, bez & "  [kWh/m²]")


            ' save and close the data
            FileClose(ffm)

            ' This runs only after the file is closed and only if nothing before it threw. The
            ' first argument is fixed at 1, and stramonindex is passed along again.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, _
                           flneigdeg, flazideg, nr_cold_days, phpp_runs, _
                           phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, _
                           gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, _
                           styp, period_adaption, period_adaptionR, stramonindex)


        Catch ex As Exception

            ' The message is copied before FileClose so it survives if closing the file also
            ' fails.
            Dim tempcat As String = ex.Message
            FileClose(ffm)
            ' Callers receive a plain Exception carrying only the message text, not the original
            ' exception type.
            Throw New Exception(tempcat)

        End Try

    End Sub

#End Region


End Module
