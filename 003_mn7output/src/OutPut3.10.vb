' Writes two text outputs from module-level results. TMY2MonSave writes a tab-separated monthly
' summary with a header, a radiation table, a meteorology table, a legend and units, then hands
' the closed file to onlyXstationSv. TMY2Output writes a station header line followed by one
' fixed-width record per hour of the year, with value and flag pairs. Both read arrays and
' location values kept outside the procedures (latitude, longitude, altitude, IZZone, yearx), so
' these must be filled before either is called. In both, the shf flag picks which set of radiation
' arrays is written.
Imports ModelData
Imports ModelData.globaldefinitions

Partial Module OutPut3

    ''' <summary>
    ''' Writes the monthly summary to monsavename, overwriting it. Most arguments are used only to
    ''' pass through to SetHorMaxComm and onlyXstationSv.
    ''' </summary>
    Public Sub TMY2MonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, _
                                      ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short,
                            ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short,
                            ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short,
                            ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, _
                                      ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short,
                                      ByVal sindex As String,
                            ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single,
                            ByVal gk_quality As Single, ByVal tt_quality_Ip As Single,
                                      ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                            ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short,
                                      ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        'Speichern der Monatsdaten
        Dim fileNum As Short
        Dim row As String
        Dim sh As String = vbTab

        Dim strHeading As String


        Try
            ' FreeFile supplies an unused legacy file number. Every PrintLine below and the Catch
            ' block share fileNum.
            fileNum = FreeFile()
            FileOpen(fileNum, monsavename, OpenMode.Output)

            strHeading = "prn_Auswertungstd"
            ' Menue_Bezeichnung is given the key in strHeading, and the same variable is printed
            ' right after, so it is expected to come back holding the display text.
            Menue_Bezeichnung(strHeading)
            PrintLine(fileNum, " ")
            PrintLine(fileNum, strHeading)
            PrintLine(fileNum, " ")

            SetHorMaxComm(fileNum, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag,
                          NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days,
                          phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed,
                          phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante,
                          tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Called just before the header row, whose HeaderPrefix and HorizontalSuffix parts are
            ' read from outside this procedure.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            PrintLine(fileNum, " ")
            ' monname(13) heads the label column. Each radiation column name is built from
            ' HeaderPrefix and a suffix, and Dh uses its own HorizontalSuffixDh.
            row = monname(13) & sh & HeaderPrefix & "Gh" & HorizontalSuffix & sh & HeaderPrefix & "Bn" & HorizontalSuffix & sh & HeaderPrefix & "Dh" & HorizontalSuffixDh _
                & sh & "Lg" & sh & "Ld" & sh & "N"
            PrintLine(fileNum, row)
            PrintLine(fileNum, " ")
            ' Thirteen rows, indices 0 to 12. The row at index 12 gets a blank line before it so
            ' it stands apart from the first twelve.
            For im As Short = 0 To 12
                If im = 12 Then PrintLine(fileNum, "")
                ' shf selects ghhmonth/BmhMonth/dhhmonth instead of
                ' GlobalHorizontal/BmMonth/DhMonth; the luminance and N columns come from the same
                ' arrays either way. Format with "0" rounds to whole numbers, so 123.6 becomes
                ' 124.
                If shf Then
                    row = monname(im) + sh + Format(ghhmonth(im), "0") + sh + Format(BmhMonth(im), "0") _
                          + sh + Format(dhhmonth(im), "0") + sh + Format(ghlumm(im), "0") + sh +
                          Format(dhlumm(im), "0") + sh + Format(BeamIrradiance(im), "0")
                    PrintLine(fileNum, row)
                Else
                    row = monname(im) + sh + Format(GlobalHorizontal(im), "0") + sh + Format(BmMonth(im), "0") _
                          + sh + Format(DhMonth(im), "0") + sh + Format(ghlumm(im), "0") + sh +
                          Format(dhlumm(im), "0") + sh + Format(BeamIrradiance(im), "0")
                    PrintLine(fileNum, row)
                End If
            Next
            PrintLine(fileNum, "")
            PrintLine(fileNum, "-------------------------------------------------------------------------------")
            PrintLine(fileNum, "")
            row = monname(13) & sh & "Ta" & sh & "Td" & sh & "RH" & sh & "p" & sh & "DD" & sh & "FF" & sh & "Snd"
            PrintLine(fileNum, row)
            PrintLine(fileNum, "")
            For im As Short = 0 To 12
                If im = 12 Then PrintLine(fileNum, "")
                ' Temperatures, wind and snow go through KoTrm with one decimal, while RH,
                ' pressure and DegreeDays are rounded to integers.
                row = monname(im) + sh + KoTrm(AirTemperature(im), 1) + sh + KoTrm(tdi(im), 1) + sh + _
                    Format(RelativeHumidity(im), "0") + sh + Format(PressureMonthly(im), "0") + sh + Format(DegreeDays(im), "0") + sh + KoTrm(WindSpeed(im), 1) + sh + KoTrm(snowmon(im), 1)
                PrintLine(fileNum, row)
            Next
            PrintLine(fileNum, "")
            PrintLine(fileNum, "================================================================================")
            PrintLine(fileNum, "")
            PrintLine(fileNum, translate("Leg_Legende"))
            Dim sGh As String = translateX("Leg_G_Gh")
            Dim sGhhor As String = translateX("Leg_G_Ghhor")
            Dim sDh As String = translateX("Leg_G_Dh")
            Dim sDhhor As String = translateX("Leg_G_Dhhor")
            Dim sBn As String = translateX("Leg_G_Bn")
            Dim sBnhor As String = translateX("Leg_G_Bnhor")
            Dim sFF As String
            Dim sDD As String = translateX("chk_WindR")
            sFF = translateX("chk_Windg")
            Dim sTd As String = translateX("chk_TaupTemp")
            Dim sRH As String = translateX("chk_RH")
            Dim sN As String = translateX("chk_BEW")
            Dim sP As String = translateX("chk_LuftDr")
            Dim sTa As String
            sTa = translateX("chk_Lufttemp")
            Dim sGhLum As String = translateX("chk_GHlum")
            Dim sDhLum As String = translateX("chk_DHlum")
            ' The legend labels follow the same shf choice as the radiation table, so the names
            ' match the columns written.
            If shf Then
                PrintLine(fileNum, TAB(1), "Ghhor:", TAB(12), sGhhor)
                PrintLine(fileNum, TAB(1), "Bhhor:", TAB(12), sBnhor)
                PrintLine(fileNum, TAB(1), "Dhhor:", TAB(12), sDhhor)
            Else
                PrintLine(fileNum, TAB(1), "Gh:", TAB(12), sGh)
                PrintLine(fileNum, TAB(1), "Bn:", TAB(12), sBn)
                PrintLine(fileNum, TAB(1), "Dh:", TAB(12), sDh)
            End If
            PrintLine(fileNum, TAB(1), "N:", TAB(12), sN)
            PrintLine(fileNum, TAB(1), "Lg:", TAB(12), sGhLum, TAB(40), "Ld:", TAB(48), sDhLum)
            PrintLine(fileNum, "")
            PrintLine(fileNum, TAB(1), "Ta:", TAB(12), sTa, TAB(40), "RH:", TAB(48), sRH)
            PrintLine(fileNum, TAB(1), "Td:", TAB(12), sTd, TAB(40), "DD:", TAB(48), sDD)
            PrintLine(fileNum, TAB(1), "FF:", TAB(12), sFF, TAB(40), "p:", TAB(48), sP)
            PrintLine(fileNum, TAB(1), "Snd:", TAB(12), translateX("Snow depth"))

            ' For each unit line, the key is translated through Menue_Bezeichnung before the unit
            ' is appended. The snow line uses translateX directly.
            PrintLine(fileNum, "")
            strHeading = "Strahlungin"
            Menue_Bezeichnung(strHeading)
            PrintLine(fileNum, strHeading & "  [W/m²]")
            strHeading = "Temperaturin"
            Menue_Bezeichnung(strHeading)
            PrintLine(fileNum, strHeading & "  [°C]")
            strHeading = "Druckin"
            Menue_Bezeichnung(strHeading)
            PrintLine(fileNum, strHeading & "  [hPa]")
            strHeading = "Windgeschwin"
            Menue_Bezeichnung(strHeading)
            PrintLine(fileNum, strHeading & "  [m/s]")
            strHeading = "Windgeschwin"
            PrintLine(fileNum, translateX("Snow depth") & " in [mm]")

            ' The file is closed before onlyXstationSv, which is given the same path.
            FileClose(fileNum)

            ' Passes the constant 1 and stramonindex, along with the quality and trend values this
            ' procedure does not print itself.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag,
                           NStatSdFlag, NStatRdFlag, imp_gh,
                           CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold,
                           phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability,
                           gk_quality, tt_quality_Ip,
                           gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            ' The message is kept and the file number released. A new exception carrying only that
            ' message is then thrown to the caller.
            Dim Message As String = ex.Message
            FileClose(fileNum)
            Throw New Exception(Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every hour of the year as one fixed-width line after a station header line.
    ''' </summary>
    Public Sub TMY2Output(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short,
                          ByVal sname As String, flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short,
                          ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short, ByVal styp As Short,
                          ByVal SIndex As String, SKuerzel As String)
        'Speichern der Stundenwerte
        Dim uIndex, StationCode As String
        Dim line, line2 As String
        Dim ZName As String
        Dim IZan As String

        Dim m As Short
        Dim d, hh As Integer

        Dim NB As Double
        Dim Rs, NU As String
        Dim ta2, td2, rh2, dd2, pre2, ff2, precw2, aod, Sls2 As String
        Dim tas2str, rhs2str As String
        Dim tag, monat, stunden As String
        Dim Gh2, BMh2, Dkh2, Gkhoh2, Knr, Strahlung As String
        Dim laenge2, laenge4, breite1, breite3, Hoehe3, Hoehe As String

        Dim nh2, num As String

        ' For styp 1, 4, 5, 6 or 7, the code is the first six characters of SKuerzel, but only for
        ' styp 1 with SIndex above 270 (compared after implicit numeric conversion); otherwise it
        ' is " 999". Any other styp gives a space plus the first seven characters of SIndex.
        If styp = 1 Or styp = 4 Or styp = 5 Or styp = 6 Or styp = 7 Then
            If styp = 1 And SIndex > 270 Then
                StationCode = Left(SKuerzel, 6)
            Else
                StationCode = " 999"
            End If
        Else
            StationCode = " " & Left(SIndex, 7)
        End If

        ' FileMode.Create replaces an existing file. The StreamWriter wraps this stream and is
        ' closed in Finally.
        Dim fs As New System.IO.FileStream(hoursavename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)
        Dim file As New System.IO.StreamWriter(fs)

        Try

            ' A trailing two-character suffix separated by a space is split off sname into ZName,
            ' so "Station XY" gives ZName "XY" and sname "Station". Otherwise ZName stays empty.
            ZName = Right(sname, 3)
            If Left(ZName, 1) = " " Then
                ZName = Right(ZName, 2)
                sname = Left(sname, Len(sname) - 3)
            Else
                ZName = ""
            End If
            sname = MathHelpers.clear_specialsigns((sname))
            ' Keeping sname to at most 21 characters leaves Space(23 - sname.Length) at two or
            ' more blanks.
            If Len(sname) > 21 Then sname = Left(sname, 21)
            ' A latitude of zero is written as S, and a longitude of zero as W.
            If latitude > 0 Then nh2 = "N" Else nh2 = "S"

            If longitude > 0 Then
                num = "E"
            Else
                num = "W"
            End If
            ' Degrees and minutes: the fractional degree times 100 times 0.6 is that fraction
            ' times 60, so 7.45 gives 7 degrees and 27 minutes. A one-digit minute such as 3 is
            ' padded to " 3".
            laenge2 = Fix(Math.Abs(longitude))
            laenge2 = MathHelpers.LnTrm(laenge2, 3)
            laenge4 = Fix(Math.Round(100 * (Math.Abs(longitude) - Fix(Math.Abs(longitude))) * 0.6))
            If laenge4.Length = 1 Then laenge4 = " " & laenge4

            breite1 = Fix(Math.Abs(latitude))
            breite1 = MathHelpers.LnTrm(breite1, 2)
            breite3 = Fix(Math.Round(100 * (Math.Abs(latitude) - Fix(Math.Abs(latitude))) * 0.6))
            If breite3.Length = 1 Then breite3 = " " & breite3
            ' Altitude is truncated toward zero to whole units before LnTrm with width 4.
            Hoehe3 = Fix(altitude)
            Hoehe3 = MathHelpers.LnTrm(Hoehe3, 4)
            Hoehe = nh2 & " " & breite1 & " " & breite3 & " " & num & " " & laenge2 & " " & laenge4 & "  " & Hoehe3
            ' Codes longer than seven characters are trimmed and then cut to seven, so Space(7 -
            ' StationCode.Length) below never gets a negative count.
            If StationCode.Length > 7 Then
                StationCode = StationCode.Trim
                If StationCode.Length > 7 Then
                    StationCode = StationCode.Substring(0, 7)
                End If
            End If
            ' The header has two layouts, chosen by the width of the formatted time zone. A
            ' three-character value such as -10 is followed by one space after a three-column zone
            ' name. Shorter ones such as 1 come after a four-column zone name and are padded to
            ' three columns.
            IZan = Format(IZZone, "0")
            If IZan.Length = 3 Then
                line = RTrim(StationCode & Space(7 - StationCode.Length) & sname & Space(23 - sname.Length) & ZName & Space(3 - ZName.Length) & IZan & Space(1) & Hoehe)
            Else
                line = RTrim(StationCode & Space(7 - StationCode.Length) & sname & Space(23 - sname.Length) & ZName & Space(4 - ZName.Length) & IZan & Space(3 - IZan.Length) & Hoehe)
            End If


            file.WriteLine(line)

            ' tas2str follows the meteorology fields and valid cloud values. rhs2str follows each
            ' radiation value and the two cloud fields when they are missing.
            tas2str = "E7"
            rhs2str = "?4"

            For m = 0 To 11
                ' The turbidity routines run once per month with the station location, before that
                ' month's hours are written.
                Call Turbidity.aot_scs(datadir, m, latitude, longitude, altitude)
                Call Turbidity.TLxx_scs(datadir, m, latitude, longitude, altitude)
                For d = 0 To DaysPM(m) - 1
                    ' dofy offsets the day within the month by tnr for month m+1 and its sy entry,
                    ' and it indexes every hourly array below.
                    dofy = d + tnr(m + 1, sy(m + 1))
                    For hh = 0 To 23
                        ' hs is the sun height for this hour. It is compared with zero and passed
                        ' to Math.Sin, so it is in radians.
                        hs = Sonne.hs(latitude, longitude, altitude, IZZone, IZRM, _
                                      yearx, dofy, hh, True)

                        ' Temperature and dew point are written in tenths, so 12.3 becomes 123,
                        ' then passed through LnTrm0 with width 4. RH uses width 3 and pressure
                        ' width 4.
                        ta2 = MathHelpers.LnTrm0(Format(10 * ta(dofy, hh), "0"), 4)
                        rh2 = MathHelpers.LnTrm0(Format(rh(dofy, hh), "0"), 3)
                        td2 = MathHelpers.LnTrm0(Format(10 * td(dofy, hh), "0"), 4)
                        dd2 = Format(dd(dofy, hh), "0")
                        pre2 = MathHelpers.LnTrm0(Format(prs(dofy, hh), "0"), 4)


                        ' A cloud value below -990 marks missing data: both cover fields become
                        ' -9, each followed by "?4".
                        If bew(dofy, hh) < -990 Then
                            Rs = "-9"
                            NU = "-9"

                            line = Rs & rhs2str & NU & rhs2str & ta2 & tas2str & td2 & tas2str _
                            & rh2 & tas2str _
                            & pre2 & tas2str

                        Else
                            ' Total cover is scaled by 1.25, so 8 becomes 10, and the result goes
                            ' through LnTrm0 with width 2.
                            Rs = MathHelpers.LnTrm0(Format(bew(dofy, hh) * 1.25, "0"), 2)


                            ' The second cover field comes from bew by a linear formula chosen by
                            ' RH band: above 80, above 5 up to 80, or 5 and below. With bew 8 and
                            ' rh 90, NB is 7.533, which scales to 9.42 and is written as 9.
                            If rh(dofy, hh) > 80 Then
                                NB = bew(dofy, hh) * 0.965 - 0.187
                            ElseIf rh(dofy, hh) > 5 Then
                                NB = bew(dofy, hh) * 0.858 + 0.012
                            Else
                                NB = bew(dofy, hh) * 0.8995 - 0.061

                            End If

                            ' Negative results from the small offsets are clamped to zero.
                            If NB < 0 Then NB = 0
                            NU = MathHelpers.LnTrm0(Format(NB * 1.25, "0"), 2)

                            line = Rs & tas2str & NU & tas2str & ta2 & tas2str _
                                   & td2 & tas2str & rh2 & tas2str _
                                   & pre2 & tas2str
                        End If
                        precw2 = MathHelpers.LnTrm0(Format(precw(dofy, hh), "0"), 3)
                        dd2 = MathHelpers.LnTrm0(dd2, 3)
                        ' Wind speed is written in tenths and the daily aot_daily value in
                        ' thousandths. Snow is snta/10 plus dsls. The literal block between wind
                        ' and precipitation is written unchanged for every hour.
                        ff2 = MathHelpers.LnTrm0(Format(10 * ff(dofy, hh), "0"), 3)
                        aod = MathHelpers.LnTrm0(Format(1000 * aot_daily(dofy), "0"), 3)

                        Sls2 = MathHelpers.LnTrm0(Format(snta(dofy, hh) / 10, "0"), 3) & tas2str _
                               & MathHelpers.LnTrm0(Format(dsls(dofy, hh), "0"), 2)

                        line = line & dd2 & tas2str & ff2 & tas2str & "9999?099999?09999999999" _
                               & precw2 & tas2str & aod & tas2str _
                               & Sls2 & tas2str

                        ' Month, day and hour are zero-padded to two digits, and the hour runs
                        ' from 1 to 24. For example, m=0, d=4, hh=13 gives 01, 05, 14 after the
                        ' two-digit year.
                        monat = CStr(m + 1)
                        If Len(Trim(monat)) < 2 Then monat = "0" & monat
                        tag = CStr(d + 1)
                        If Len(Trim(tag)) < 2 Then tag = "0" & tag
                        stunden = CStr(hh + 1)
                        If Len(Trim(stunden)) < 2 Then stunden = "0" & stunden

                        uIndex = " " & Right(CStr(yearx), 2) & monat & tag & stunden
                        ' shf switches to the Gkh/BMh/Dkh arrays, matching the monthly choice in
                        ' TMY2MonSave.
                        If shf Then
                            Gh2 = Format(Gkh(dofy, hh), "0")
                            BMh2 = Format(BMh(dofy, hh), "0")
                            Dkh2 = Format(Dkh(dofy, hh), "0")

                        Else

                            Gh2 = Format(Gh(dofy, hh), "0")
                            BMh2 = Format(Bm(dofy, hh), "0")
                            Dkh2 = Format(dh(dofy, hh), "0")
                        End If
                        Gh2 = MathHelpers.LnTrm0(Gh2, 4)
                        BMh2 = MathHelpers.LnTrm0(BMh2, 4)
                        Dkh2 = MathHelpers.LnTrm0(Dkh2, 4)

                        ' With the sun up, g0h and Sonne.I0 for the day fill two 4-wide fields.
                        ' Otherwise both are zero.
                        If hs > 0 Then
                            Gkhoh2 = MathHelpers.LnTrm0(Format(g0h(dofy, hh), "0"), 4)
                            Gkhoh2 = Gkhoh2 + MathHelpers.LnTrm0(Format(Sonne.I0(dofy), "0"), 4)

                            ' Direct luminance on a normal surface is (ghlum - dhlum) / sin(hs),
                            ' divided by 100. A difference of 30000 at hs 0.5236 (sin 0.5) gives
                            ' 600. It is zero when diffuse is not below global.
                            If ghlum(dofy, hh) > dhlum(dofy, hh) Then
                                Knr = MathHelpers.LnTrm0(Format((ghlum(dofy, hh) - dhlum(dofy, hh)) / (Math.Sin(hs) * 100), "0"), 4)
                            Else
                                Knr = "0000"
                            End If
                        Else
                            Gkhoh2 = "00000000"
                            Knr = "0000"
                        End If

                        Strahlung = Gh2 & rhs2str & BMh2 & rhs2str & Dkh2 & rhs2str

                        ' Global and diffuse luminance are also written divided by 100, and each
                        ' field is followed by "I4".
                        line2 = MathHelpers.LnTrm0(Format(ghlum(dofy, hh) / 100, "0"), 4) & "I4" & Knr & "I4" & MathHelpers.LnTrm0(Format(dhlum(dofy, hh) / 100, "0"), 4) & "I49999?0"

                        ' The record runs in this order: date index, extraterrestrial pair,
                        ' radiation, luminance, then the meteorology fields built above.
                        line = uIndex & Gkhoh2 & Strahlung & line2 & line

                        file.WriteLine(line)

                    Next
                Next
            Next
            ' The Close in Finally runs after this explicit Close too. Closing an already closed
            ' StreamWriter again has no effect.
            file.Flush()
            file.Close()

        Catch
            Throw
        Finally
            file.Close()
        End Try

    End Sub

End Module
