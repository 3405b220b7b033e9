' Writes weather data held in module-level arrays to text files in three layouts: a tab-separated
' monthly summary with a localized legend, a tab-separated hourly series, and a
' semicolon-separated monthly table with units and legend. In every routine the flag shf chooses
' which of two array sets feeds the radiation columns, and the legend follows the same choice.
' Each routine opens its file on a FreeFile number, writes it in one pass and closes it. On error
' it closes the number and throws a new exception carrying only the original message. The two
' monthly writers call SetBeginEndSign before building column titles from HeaderPrefix,
' HorizontalSuffix and HorizontalSuffixDh.
Imports ModelData.mnd_class1
Imports ModelData.globaldefinitions

Partial Module OutPut3


    ''' <summary>
    ''' Writes the monthly summary: a title, a station header from SetHorMaxComm, thirteen data
    ''' rows, a legend and unit lines. It then hands the file name to onlyXstationSv. Most
    ''' parameters are passed on unchanged to SetHorMaxComm and onlyXstationSv rather than used
    ''' here.
    ''' </summary>
    Public Sub PvSystMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String,
                             ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short,
                             ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        Dim i As Short
        Dim x As String
        Dim bez As String
        Dim trenner As String
        Dim frnr As Short
        ' The column header and data rows are tab-delimited, while the legend further down is
        ' aligned with TAB() print columns instead.
        trenner = Chr(9)

        Try
            ' frnr is declared before the Try so the Catch can close the same file number.
            frnr = FreeFile()
            FileOpen(frnr, monsavename, OpenMode.Output, OpenAccess.Default)

            ' bez starts as a lookup key, is given to Menue_Bezeichnung, and is then printed
            ' between blank lines as the file title.
            bez = "prn_Auswertungstd"
            Menue_Bezeichnung(bez)
            x = ""
            PrintLine(frnr, x)
            PrintLine(frnr, bez)
            PrintLine(frnr, x)

            'Header Monat
            SetHorMaxComm(frnr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' Must run before any title text is built from HeaderPrefix and the suffix variables;
            ' TMY2OutMon keeps the same order.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) fills the cell above the month names, followed by four titles matching
            ' the four values of each data row.
            x = monname(13) & trenner & HeaderPrefix & "Gh" & HorizontalSuffix & trenner & HeaderPrefix & "Dh" & HorizontalSuffixDh & trenner & "Ta" & trenner & "FF"

            PrintLine(frnr, x)

            x = ""
            PrintLine(frnr, x)
            ' For months 0 to 11, shf selects ghhmonth/dhhmonth instead of
            ' GlobalHorizontal/DhMonth. Format "0" rounds radiation to whole numbers, while
            ' temperature and wind go through KoTrm with argument 1.
            For i = 0 To 11
                If (shf = True) Then
                    x = monname(i) & trenner & Format(ghhmonth(i), "0") & trenner & Format(dhhmonth(i), "0") & trenner & KoTrm(AirTemperature(i), 1) & trenner & KoTrm(WindSpeed(i), 1)
                Else
                    x = monname(i) & trenner & Format(GlobalHorizontal(i), "0") & trenner & Format(DhMonth(i), "0") & trenner & KoTrm(AirTemperature(i), 1) & trenner & KoTrm(WindSpeed(i), 1)
                End If

                PrintLine(frnr, x)
            Next

            x = ""
            PrintLine(frnr, x)

            ' Entry 12 is written separately after a blank line. The arrays therefore need 13
            ' entries, and monname needs at least 14 because entry 13 serves as the header cell.
            i = 12
            If (shf = True) Then
                x = monname(i) & trenner & Format(ghhmonth(i), "0") & trenner & Format(dhhmonth(i), "0") & trenner & KoTrm(AirTemperature(i), 1) & trenner & KoTrm(WindSpeed(i), 1)
                PrintLine(frnr, x)
            Else
                x = monname(i) & trenner & Format(GlobalHorizontal(i), "0") & trenner & Format(DhMonth(i), "0") & trenner & KoTrm(AirTemperature(i), 1) & trenner & KoTrm(WindSpeed(i), 1)
                PrintLine(frnr, x)
            End If

            x = ""
            PrintLine(frnr, x)
            x = "================================================================================"
            PrintLine(frnr, x)
            x = ""
            PrintLine(frnr, x)


            PrintLine(frnr, translate("Leg_Legende"))
            Dim G_Gh As String
            Dim G_Ghhor As String
            Dim G_Dh As String
            Dim G_Dhhor As String
            Dim Lufttemp As String
            Dim Windg As String
            Dim RH As String

            G_Gh = translateX("Leg_G_Gh")
            G_Ghhor = translateX("Leg_G_Ghhor")
            G_Dh = translateX("Leg_G_Dh")
            G_Dhhor = translateX("Leg_G_Dhhor")

            Lufttemp = translateX("chk_Lufttemp")
            Windg = translateX("chk_Windg")
            RH = translateX("chk_RH")

            x = ""
            PrintLine(frnr, x)

            ' TAB(n) moves output to print column n, so labels start at column 0 and descriptions
            ' at column 10; the RH pair shares the Ta line starting at column 44.
            PrintLine(frnr, TAB(0), "Ta:", TAB(10), Lufttemp, TAB(44), "RH:", TAB(54), RH)
            PrintLine(frnr, TAB(0), "FF:", TAB(10), Windg)
            If (shf = True) Then
                PrintLine(frnr, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), G_Ghhor)
                PrintLine(frnr, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), G_Dhhor)

            Else
                PrintLine(frnr, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), G_Gh)
                PrintLine(frnr, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), G_Dh)
            End If


            x = ""
            PrintLine(frnr, x)


            ' Each unit key is resolved through Menue_Bezeichnung and printed with its unit in
            ' brackets.
            bez = "Strahlungin"
            Menue_Bezeichnung(bez)
            PrintLine(frnr, bez & "  [W/m²]")
            bez = "Temperaturin"
            Menue_Bezeichnung(bez)
            PrintLine(frnr, bez & "  [°C]")
            bez = "Windgeschwin"
            Menue_Bezeichnung(bez)
            PrintLine(frnr, bez & "  [m/s]")

            ' The file is closed before onlyXstationSv receives the same path, so everything
            ' written above is flushed by then.
            FileClose(frnr)

            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch e As Exception
            ' Only e.Message survives the rethrow, so callers lose the original exception type and
            ' stack.
            Dim frenrx As String
            frenrx = e.Message
            FileClose(frnr)
            Throw New Exception(frenrx)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the hourly file: Header first, then one tab-separated line of global, diffuse, Ta and
    ''' FF for each hour, month by month and day by day. If DaysPM sums to 365, the file holds 8760
    ''' data lines.
    ''' </summary>
    Public Sub PVSYSTOutput(ByVal hoursavename As String,
                            ByVal shf As Boolean,
                            ByVal formattyp As Short,
                            ByVal sname As String,
                            ByVal flneigdeg As Single,
                            ByVal flazideg As Single,
                            ByVal useranz As Short, ByVal paramx As ParameterSet,
                            ByVal strahlindex As Short)

        Dim x As String
        Dim frnr As Short
        Dim i As Short
        Dim tgnr As Integer
        Dim j As Integer
        Dim trenner As String
        trenner = Chr(9)
        Try
            frnr = FreeFile()
            FileOpen(frnr, hoursavename, OpenMode.Output, OpenAccess.Default)

            Call Header(frnr, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' shf selects Gkh/Dkh over Gh/dh for the two radiation columns; ta and ff are used in
            ' both branches.
            If (shf = True) Then ' stündl
                For i = 0 To 11
                    For tgnr = 0 To DaysPM(i) - 1
                        ' dofy is not declared locally, so this loop overwrites the module-level
                        ' variable. The month index is 0-based for DaysPM but 1-based for tnr and
                        ' sy. Example: if tnr(i+1, sy(i+1)) is 31, the third day (tgnr 2) maps to
                        ' dofy 33.
                        dofy = tgnr + tnr(i + 1, sy(i + 1))
                        ' Each day adds 24 lines for hours 0 to 23 with no timestamp, so a line's
                        ' position alone places it in time.
                        For j = 0 To 23
                            x = Format(Gkh(dofy, j), "0") & trenner & Format(Dkh(dofy, j), "0") & trenner & KoTrm(ta(dofy, j), 1) & trenner & KoTrm(ff(dofy, j), 1)
                            PrintLine(frnr, x)
                        Next
                    Next
                Next
            Else
                For i = 0 To 11
                    For tgnr = 0 To DaysPM(i) - 1
                        dofy = tgnr + tnr(i + 1, sy(i + 1))
                        For j = 0 To 23
                            x = Format(Gh(dofy, j), "0") & trenner & Format(dh(dofy, j), "0") & trenner & KoTrm(ta(dofy, j), 1) & trenner & KoTrm(ff(dofy, j), 1)
                            PrintLine(frnr, x)
                        Next
                    Next
                Next
            End If

            FileClose(frnr)
        Catch e As Exception
            ' Closes the number before rethrowing; as in the monthly writers, only the message is
            ' kept.
            FileClose(frnr)
            Throw New Exception(e.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Writes a semicolon-separated monthly table: a 14-field title row (month plus 13 values), a
    ''' units row, 13 data rows and a legend. Unlike PvSystMonSave, it writes no station header and
    ''' calls nothing after closing.
    ''' </summary>
    Public Sub TMY2OutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

        Dim frnr As Short
        Dim mnr As Short
        Try
            frnr = FreeFile()
            FileOpen(frnr, monsavename, OpenMode.Output, OpenAccess.Default)


            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Each field is its own PrintLine argument, with a literal ";" placed between fields.
            PrintLine(frnr, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lg", ";", "Ld", ";", "N", ";", "Ta", ";", "Td", ";", "RH", ";", "p", ";", "DD", ";", "FF", ";", "Snd")

            ' The units row lines up field for field with the title row; its first field stays
            ' empty under the month column.
            PrintLine(frnr, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[lux]", ";", "[lux]", ";", "[octas]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[hPa]", ";", "[deg]", ";", "[m/s]", ";", "[mm]")


            ' Entries 0 to 12 are written without a gap, unlike PvSystMonSave. shf swaps ghhmonth,
            ' BmhMonth and dhhmonth in for GlobalHorizontal, BmMonth and DhMonth, and every other
            ' column reads the same arrays either way.
            If (shf = True) Then
                For mnr = 0 To 12
                    PrintLine(frnr, monname(mnr), ";", Format(ghhmonth(mnr), "0"), ";", Format(BmhMonth(mnr), "0"), ";", Format(dhhmonth(mnr), "0"), ";", Format(ghlumm(mnr), "0"), ";", Format(dhlumm(mnr), "0"), ";", Format(BeamIrradiance(mnr), "0"), ";", KoTrm(AirTemperature(mnr), 1), ";", KoTrm(tdi(mnr), 1), ";", Format(RelativeHumidity(mnr), "0"), ";", Format(PressureMonthly(mnr), "0"), ";", Format(DegreeDays(mnr), "0"), ";", KoTrm(WindSpeed(mnr), 1), ";", KoTrm(snowmon(mnr), 1))
                Next
            Else
                For mnr = 0 To 12
                    PrintLine(frnr, monname(mnr), ";", Format(GlobalHorizontal(mnr), "0"), ";", Format(BmMonth(mnr), "0"), ";", Format(DhMonth(mnr), "0"), ";", Format(ghlumm(mnr), "0"), ";", Format(dhlumm(mnr), "0"), ";", Format(BeamIrradiance(mnr), "0"), ";", KoTrm(AirTemperature(mnr), 1), ";", KoTrm(tdi(mnr), 1), ";", Format(RelativeHumidity(mnr), "0"), ";", Format(PressureMonthly(mnr), "0"), ";", Format(DegreeDays(mnr), "0"), ";", KoTrm(WindSpeed(mnr), 1), ";", KoTrm(snowmon(mnr), 1))
                Next
            End If

            PrintLine(frnr, "")

            PrintLine(frnr, translateX("Leg_Legende"))

            Dim G_Gh As String
            Dim G_Ghhor As String
            Dim G_Dh As String
            Dim G_Dhhor As String
            G_Gh = translateX("Leg_G_Gh")
            G_Ghhor = translateX("Leg_G_Ghhor")
            G_Dh = translateX("Leg_G_Dh")
            G_Dhhor = translateX("Leg_G_Dhhor")

            Dim G_Bn As String
            Dim G_Bnhor As String
            G_Bn = translateX("Leg_G_Bn")
            G_Bnhor = translateX("Leg_G_Bnhor")


            Dim DD As String
            Dim FF As String
            Dim Td As String
            Dim Lufttemp As String
            Dim RH As String
            Dim EW As String
            Dim p As String
            Dim GHLum As String

            DD = translateX("chk_WindR")
            FF = translateX("chk_Windg")
            Td = translateX("chk_TaupTemp")
            RH = translateX("chk_RH")
            EW = translateX("chk_BEW")
            p = translateX("chk_LuftDr")
            Lufttemp = translateX("chk_Lufttemp")
            GHLum = translateX("chk_GHlum")

            ' These legend labels are fixed strings that follow shf; they do not depend on
            ' HeaderPrefix or the suffixes used in the title row.
            If (shf = True) Then

                PrintLine(frnr, "Ghhor:", ";", G_Ghhor)
                PrintLine(frnr, "Bhhor:", ";", G_Bnhor)
                PrintLine(frnr, "Dhhor:", ";", G_Dhhor)

            Else
                PrintLine(frnr, "Gh:", ";", G_Gh)
                PrintLine(frnr, "Bn:", ";", G_Bn)
                PrintLine(frnr, "Dh:", ";", G_Dh)
            End If

            PrintLine(frnr, "N:", ";", EW)
            PrintLine(frnr, "Lg:", ";", GHLum)
            PrintLine(frnr, "Ta:", ";", Lufttemp)
            PrintLine(frnr, "RH:", ";", RH)
            PrintLine(frnr, "Td:", ";", Td)
            PrintLine(frnr, "DD:", ";", DD)
            PrintLine(frnr, "FF:", ";", FF)
            PrintLine(frnr, "p:", ";", p)
            ' Its description is translated from the key "Snow depth" rather than a chk_ key.
            PrintLine(frnr, "Snd", ";", translateX("Snow depth"))


            FileClose(frnr)

        Catch e As Exception
            ' As in PvSystMonSave, the number is closed and only the message is rethrown.
            Dim frenrx As String
            frenrx = e.Message
            FileClose(frnr)
            Throw New Exception(frenrx)
        End Try

    End Sub
End Module
