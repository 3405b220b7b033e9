' Writes climate results to three kinds of text file: a semicolon-separated monthly table with a
' translated legend, an hourly fixed-column file covering every hour of the year, and a
' tab-separated monthly beam and diffuse summary. In every routine the Boolean shf picks which of
' two sets of module arrays supplies the radiation columns. Each routine gets a number from
' FreeFile, opens its file for Output, which overwrites it, writes all lines with PrintLine and
' closes it. On any error it closes the handle and throws a plain Exception that carries only the
' original message text.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' Writes thirteen data rows, indices 0 to 12, each named from monname, with monname(13) as the
    ''' top-left header cell. With shf set, the Gh and Sd columns come from ghhmonth and sdich;
    ''' otherwise they come from GlobalHorizontal and either sdi or sdic.
    ''' </summary>
    Sub CHBasOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal styp As Short, ByVal drynr As Long)
        Dim hfile As Short

        Try

            ' hfile is declared outside the Try so the Catch block can close the same file number.
            hfile = FreeFile()
            FileOpen(hfile, monsavename, OpenMode.Output)

            ' Called before any header text is built from HeaderPrefix, HorizontalSuffix and
            ' _horizontalSuffixAlt.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' The two header variants differ only in the suffix after Gh and Sd. The Gh legend
            ' line further down makes the same choice, so the header and the legend agree.
            If shf Then
                PrintLine(hfile, monname(13), ";", "FFE", ";", "FFN", ";", "Ta", ";", "RH", ";", "p", ";", "RR", ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Sd" & HorizontalSuffix, ";", "FF", ";", "Td", ";", "Tp", ";", "N")
            Else
                PrintLine(hfile, monname(13), ";", "FFE", ";", "FFN", ";", "Ta", ";", "RH", ";", "p", ";", "RR", ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", "Sd" & _horizontalSuffixAlt, ";", "FF", ";", "Td", ";", "Tp", ";", "N")
            End If
            ' The units row leaves its first cell empty, so each unit sits under its column name.
            PrintLine(hfile, "", ";", "[m/s]", ";", "[m/s]", ";", "[C]", ";", "[%]", ";", "[hPa]", ";", "[mm]", ";", "[W/m2]", ";", "[h]", ";", "[m/s]", ";", "[C]", ";", "[C]", ";", "[octas]")

            For i As Short = 0 To 12
                ' When styp is 1 and drynr is below 23, the non-shf row takes sunshine from sdi;
                ' in every other case it takes it from sdic. With shf set, both branches write the
                ' same row from ghhmonth and sdich.
                If styp = 1 And drynr < 23 Then
                    If shf Then
                        ' Wind components, temperatures, precipitation and FF pass through KoTrm
                        ' with 1. Humidity, pressure, radiation, sunshine and N use Format "0",
                        ' which rounds to a whole number; for example, 1013.6 hPa is written as
                        ' 1014.
                        PrintLine(hfile, monname(i), ";", KoTrm(ffei(i), 1), ";", KoTrm(ffni(i), 1), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", KoTrm(Precipitation(i), 1), ";", Format(ghhmonth(i), "0"), ";", Format(sdich(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(tdi(i), 1), ";", KoTrm(tpsi(i), 1), ";", Format(BeamIrradiance(i), "0"))
                    Else
                        PrintLine(hfile, monname(i), ";", KoTrm(ffei(i), 1), ";", KoTrm(ffni(i), 1), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", KoTrm(Precipitation(i), 1), ";", Format(GlobalHorizontal(i), "0"), ";", Format(sdi(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(tdi(i), 1), ";", KoTrm(tpsi(i), 1), ";", Format(BeamIrradiance(i), "0"))
                    End If
                Else
                    If shf Then
                        PrintLine(hfile, monname(i), ";", KoTrm(ffei(i), 1), ";", KoTrm(ffni(i), 1), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", KoTrm(Precipitation(i), 1), ";", Format(ghhmonth(i), "0"), ";", Format(sdich(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(tdi(i), 1), ";", KoTrm(tpsi(i), 1), ";", Format(BeamIrradiance(i), "0"))
                    Else
                        PrintLine(hfile, monname(i), ";", KoTrm(ffei(i), 1), ";", KoTrm(ffni(i), 1), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", KoTrm(Precipitation(i), 1), ";", Format(GlobalHorizontal(i), "0"), ";", Format(sdic(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(tdi(i), 1), ";", KoTrm(tpsi(i), 1), ";", Format(BeamIrradiance(i), "0"))
                    End If
                End If
            Next

            ' A blank line separates the data table from the legend block.
            PrintLine(hfile, "")
            PrintLine(hfile, translateX("Leg_Legende"))

            ' Each label is fetched once through translateX with a fixed key and then printed next
            ' to its column code.
            Dim ffe As String, ffn As String, ta As String, rh As String, p As String, rr_s As String, gh_s As String, gh_plain_s As String, sd_s As String, ff_s As String, td As String, tps As String, bew As String
            ffe = translateX("param_FFE")
            ffn = translateX("param_FFN")
            ta = translateX("chk_Lufttemp")
            rh = translateX("chk_RH")
            p = translateX("chk_LuftDr")
            rr_s = translateX("param_RR")
            gh_s = translateX("Leg_H_Ghhor")
            gh_plain_s = translateX("Leg_H_Gh")
            sd_s = translateX("param_Sd")
            ff_s = translateX("chk_Windg")
            td = translateX("chk_TaupTemp")
            tps = translateX("chk_FeuchtTemp")
            bew = translateX("chk_BEW")

            PrintLine(hfile, "FFE:", ";", ffe)
            PrintLine(hfile, "FFN:", ";", ffn)
            PrintLine(hfile, "Ta:", ";", ta)
            PrintLine(hfile, "RH:", ";", rh)
            PrintLine(hfile, "p:", ";", p)
            PrintLine(hfile, "RR:", ";", rr_s)
            ' Uses the same suffix choice as the header. It picks the Leg_H_Ghhor text when shf is
            ' set and the Leg_H_Gh text otherwise.
            If shf Then
                PrintLine(hfile, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gh_s)
            Else
                PrintLine(hfile, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", gh_plain_s)
            End If
            PrintLine(hfile, "Sd:", ";", sd_s)
            PrintLine(hfile, "FF:", ";", ff_s)
            PrintLine(hfile, "Td:", ";", td)
            PrintLine(hfile, "Tp:", ";", tps)
            PrintLine(hfile, "N:", ";", bew)

            FileClose(hfile)
        Catch myerror As Exception
            ' Only the message survives; the type and stack trace of the original exception are
            ' not passed on to the caller.
            Dim s As String = myerror.Message
            FileClose(hfile)
            Throw New System.Exception(s)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one fixed-column line per hour, with day, month and hour (all 1-based) followed by
    ''' Bh, Dh, Ta, FF and RH. A year whose DaysPM values total 365 gives 8760 data lines after the
    ''' two header lines.
    ''' </summary>
    Sub TRNSYSOutput(ByVal hoursavename As String, ByVal shf As Boolean)
        Dim hfile As Short
        Dim line1 As String, line2a As String, line2b As String
        Try
            hfile = FreeFile()
            FileOpen(hfile, hoursavename, OpenMode.Output)
            PrintLine(hfile, " D  M  H    Bh     Dh    Ta    FF    RH")
            PrintLine(hfile, " -  -  -   W/m2   W/m2   °C    m/s    %")
            If shf Then
                For amonth As Short = 0 To 11
                    ' dofy is not declared here, so it is module state shared with other code. It
                    ' is recomputed for each day from tnr and sy and indexes the first dimension
                    ' of every hourly array.
                    For dayofmonth As Integer = 0 To DaysPM(amonth) - 1
                        dofy = dayofmonth + tnr(amonth + 1, sy(amonth + 1))
                        For ahour As Integer = 0 To 23
                            ' The day, month and hour numbers are each passed through LnTrm with
                            ' 2.
                            line1 = LnTrm(CStr(dayofmonth + 1), 2) & " " & LnTrm(CStr(amonth + 1), 2) & " " & LnTrm(CStr(ahour + 1), 2)
                            ' Bh is computed as global minus diffuse for the same hour; for
                            ' example, Gkh 512.4 and Dkh 130.0 give 382.4. Dh is the diffuse value
                            ' itself, and both are written with one decimal.
                            line2a = LnTrm(Format(Gkh(dofy, ahour) - Dkh(dofy, ahour), "0.0"), 6) & " " & LnTrm(Format(Dkh(dofy, ahour), "0.0"), 6)
                            ' Ta is written with one decimal, FF with two and RH as a whole
                            ' number, matching the header units.
                            line2b = LnTrm(Format(ta(dofy, ahour), "0.0"), 5) & " " & LnTrm(Format(ff(dofy, ahour), "0.00"), 6) & " " & LnTrm(Format(rh(dofy, ahour), "0"), 3)
                            ' TAB(0), TAB(10) and TAB(24) start the three groups at fixed print
                            ' columns, which the two header lines are laid out to match.
                            PrintLine(hfile, TAB(0), line1, TAB(10), line2a, TAB(24), line2b)
                        Next
                    Next
                Next
            Else
                ' This loop is identical to the shf loop except that it reads Gh and dh instead of
                ' Gkh and Dkh, so both variants have the same layout.
                For amonth As Short = 0 To 11
                    For dayofmonth As Integer = 0 To DaysPM(amonth) - 1
                        dofy = dayofmonth + tnr(amonth + 1, sy(amonth + 1))
                        For ahour As Integer = 0 To 23
                            line1 = LnTrm(CStr(dayofmonth + 1), 2) & " " & LnTrm(CStr(amonth + 1), 2) & " " & LnTrm(CStr(ahour + 1), 2)
                            line2a = LnTrm(Format(Gh(dofy, ahour) - dh(dofy, ahour), "0.0"), 6) & " " & LnTrm(Format(dh(dofy, ahour), "0.0"), 6)
                            line2b = LnTrm(Format(ta(dofy, ahour), "0.0"), 5) & " " & LnTrm(Format(ff(dofy, ahour), "0.00"), 6) & " " & LnTrm(Format(rh(dofy, ahour), "0"), 3)
                            PrintLine(hfile, TAB(0), line1, TAB(10), line2a, TAB(24), line2b)
                        Next
                    Next
                Next
            End If
            FileClose(hfile)
        Catch myerror As Exception
            Dim s As String = myerror.Message
            FileClose(hfile)
            Throw New System.Exception(s)
        End Try
    End Sub

    Sub TRNSYSMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, _
                                                     ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, _
                                                     ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, _
                                                     ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, _
                                                     ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        Dim hfile As Short
        Dim j As Short
        Dim s1, s2, s3, s4, s5, s6, s7, s8, s9 As String
        ' Tab-separated columns, unlike the semicolons used by CHBasOutMon.
        Dim sep As String = vbTab

        Try
            hfile = FreeFile()
            FileOpen(hfile, monsavename, OpenMode.Output)
            ' s1 starts as a key and is printed after Menue_Bezeichnung, so the text it holds
            ' after that call is what reaches the file. The three unit lines at the end use the
            ' same pattern.
            s1 = "prn_Auswertungstd"

            Menue_Bezeichnung(s1)
            PrintLine(hfile, "")
            PrintLine(hfile, s1)
            PrintLine(hfile, "")

            ' Receives the open file number and is called after the title and before the table.
            ' The imported-temperature setting comes from UseImportedTemperature via CShort rather
            ' than from the taimp parameter.
            SetHorMaxComm(hfile, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The header has six tab-separated columns: name, Bh, Dh, Ta, FF and RH.
            s2 = monname(13) & sep & HeaderPrefix & "Bh" & HorizontalSuffix & sep & HeaderPrefix & "Dh" & HorizontalSuffixDh & sep & "Ta" & sep & "FF" & sep & "RH"
            PrintLine(hfile, s2)
            PrintLine(hfile, "")
            If shf Then
                For j = 0 To 12
                    ' A blank line is printed before row 12, which sets that row apart from rows 0
                    ' to 11.
                    If j = 12 Then PrintLine(hfile, "")
                    ' Bh is the difference of the two monthly arrays, rounded to a whole number;
                    ' for example, ghhmonth 120 and dhhmonth 45 give 75.
                    s2 = monname(j) & sep & Format(ghhmonth(j) - dhhmonth(j), "0") & sep & Format(dhhmonth(j), "0") & sep & KoTrm(AirTemperature(j), 1) & sep & KoTrm(WindSpeed(j), 1) & sep & Format(RelativeHumidity(j), "0")
                    PrintLine(hfile, s2)
                Next
            Else
                For j = 0 To 12
                    If j = 12 Then PrintLine(hfile, "")
                    ' Same layout as the shf loop, with GlobalHorizontal and DhMonth as the global
                    ' and diffuse sources.
                    s2 = monname(j) & sep & Format(GlobalHorizontal(j) - DhMonth(j), "0") & sep & Format(DhMonth(j), "0") & sep & KoTrm(AirTemperature(j), 1) & sep & KoTrm(WindSpeed(j), 1) & sep & Format(RelativeHumidity(j), "0")
                    PrintLine(hfile, s2)
                Next
            End If
            PrintLine(hfile, "")
            PrintLine(hfile, "================================================================================")
            PrintLine(hfile, "")

            ' This heading goes through translate, while every other label here uses translateX.
            PrintLine(hfile, translate("Leg_Legende"))

            s4 = translateX("chk_Lufttemp")
            s5 = translateX("chk_Windg")
            s6 = translateX("Leg_G_Bh")
            s7 = translateX("Leg_G_Bhhor")
            s8 = translateX("chk_RH")
            s9 = translateX("Leg_G_Dhhor")
            s3 = translateX("Leg_G_Dh")

            PrintLine(hfile, TAB(1), "Ta:", TAB(8), s4)
            ' FF and RH share one legend line, at print columns 1 and 40.
            PrintLine(hfile, TAB(1), "FF:", TAB(8), s5, TAB(40), "RH:", TAB(48), s8)
            ' With shf set, the legend labels Bh and Dh with their horizontal texts. Otherwise the
            ' first code is printed as Bn with the Leg_G_Bh text.
            If shf Then
                PrintLine(hfile, TAB(1), HeaderPrefix & "Bh" & HorizontalSuffix & ":", TAB(12), s7)
                PrintLine(hfile, TAB(1), HeaderPrefix & "Dh" & HorizontalSuffix & ":", TAB(12), s9)
            Else
                PrintLine(hfile, TAB(1), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(12), s6)
                PrintLine(hfile, TAB(1), HeaderPrefix & "Dh" & HorizontalSuffix & ":", TAB(12), s3)
            End If
            PrintLine(hfile, "")

            s1 = "Strahlungin"
            Menue_Bezeichnung(s1)
            PrintLine(hfile, s1 & "  [W/m²]")
            s1 = "Temperaturin"
            Menue_Bezeichnung(s1)
            PrintLine(hfile, s1 & "  [°C]")
            s1 = "Windgeschwin"
            Menue_Bezeichnung(s1)
            PrintLine(hfile, s1 & "  [m/s]")
            ' The file is closed before its path is passed on, so everything written is on disk
            ' when onlyXstationSv runs.
            FileClose(hfile)

            ' Errors raised inside this call also reach the Catch below, which calls FileClose on
            ' hfile.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch myerror As Exception
            Dim s As String = myerror.Message
            FileClose(hfile)
            Throw New System.Exception(s)
        End Try
    End Sub


End Module
