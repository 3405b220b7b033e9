' Writes a tab-separated monthly climate summary to a text file, then hands that file's name to
' onlyXstationSv. SetHorMaxComm first writes a header block. Two tables follow, each with thirteen
' rows (periods 0 to 12), and then a translated legend and unit lines. The shf flag picks the
' header suffix and which global and diffuse horizontal arrays fill the first table. shfgt5, styp
' and drynr pick the Sd and Bn source arrays in the second table. On any exception the file number
' is closed and a new Exception carrying only the original message is thrown.
Imports System.Data.SQLite
Imports System.Math
Imports mn7_dataconnection
Imports ModelData.globaldefinitions
Imports SelratorGUI
Partial Module OutPut3

#Region "Community"




    ''' <summary>
    ''' Most parameters are not used here but passed through to SetHorMaxComm and onlyXstationSv.
    ''' The monthly values come from module-level arrays indexed by period, so those arrays must
    ''' already hold 13 entries before this is called.
    ''' </summary>
    Public Sub output_test_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short,
                               ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal _
                               NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, _
                               ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, _
                               ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, _
                               ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, _
                               ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, _
                               ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, _
                               ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, _
                               ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, _
                               ByVal diffuse_model As Short, ByVal shfgt5 As Boolean)


        Dim fnr As Short
        Dim period As Short
        ' Every table column is separated by this tab character, so the output can be split on
        ' tabs.
        Dim tabSep As String = vbTab

        Try


            ' FreeFile returns an unused file number, and OpenMode.Output creates the file or
            ' overwrites an existing one.
            fnr = FreeFile()
            FileOpen(fnr, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default)

            ' The header block must be written after FileOpen and before the tables, because it
            ' writes to the same open file number.
            SetHorMaxComm(fnr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                          NStatSdFlag, NStatRdFlag, flneigdeg, flazideg,
                          nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' This runs before any table line is printed and receives the same four shf, shhf,
            ' shhif and ghmaxf flags that were passed to the header.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            ' monname(13) labels the first header column, and period rows use monname(0) to
            ' monname(12). Only the suffix on Gh and Dh changes with shf; the column order stays
            ' the same.
            If shf = True Then
                PrintLine(fnr, monname(13) & tabSep & "Ta" & tabSep & HeaderPrefix & "Gh" & HorizontalSuffix & tabSep & "Td" & tabSep & "RH" & tabSep & _
                HeaderPrefix & "Dh" & HorizontalSuffix & tabSep & "FF" & tabSep & "DD" & tabSep & "G_Lin" & tabSep & "PP")

            Else
                PrintLine(fnr, monname(13) & tabSep & "Ta" & tabSep & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tabSep & "Td" & tabSep & "RH" & tabSep & _
                    HeaderPrefix & "Dh" & _horizontalSuffixAlt & tabSep & "FF" & tabSep & "DD" & tabSep & "G_Lin" & tabSep & "PP")

            End If

            ' A blank line separates the header row from the data rows.
            PrintLine(fnr, "")

            For period = 0 To 12
                ' Period 12 is printed after an extra blank line, so rows 0 to 11 appear as one
                ' block and row 12 stands apart.
                If period = 12 Then PrintLine(fnr, "")
                ' With shf True, the Gh and Dh columns come from ghhmonth and dhhmonth instead of
                ' GlobalHorizontal and DhMonth. Values passed to Format with "0" are written as
                ' whole numbers.
                If shf = True Then
                    PrintLine(fnr, monname(period) & tabSep & KoTrm(AirTemperature(period), 1) & tabSep & KoTrm(ghhmonth(period), 1) & _
                     tabSep & KoTrm(tdi(period), 1) & tabSep & KoTrm(RelativeHumidity(period), 1) & tabSep & KoTrm(dhhmonth(period), 1) & _
                     tabSep & KoTrm(WindSpeed(period), 1) & tabSep & Format(DegreeDays(period), "0") & tabSep & Format(irdmon(period), "0") & _
                     tabSep & Format(PressureMonthly(period), "0"))

                Else
                    PrintLine(fnr, monname(period) & tabSep & KoTrm(AirTemperature(period), 1) & tabSep & KoTrm(GlobalHorizontal(period), 1) & _
                       tabSep & KoTrm(tdi(period), 1) & tabSep & KoTrm(RelativeHumidity(period), 1) & tabSep & KoTrm(DhMonth(period), 1) & _
                       tabSep & KoTrm(WindSpeed(period), 1) & tabSep & Format(DegreeDays(period), "0") & tabSep & Format(irdmon(period), "0") & _
                       tabSep & Format(PressureMonthly(period), "0"))

                End If

            Next

            ' Two blank lines separate the first table from the second.
            PrintLine(fnr, "")
            PrintLine(fnr, "")
            If shf = True Then
                PrintLine(fnr, monname(13) & tabSep & "Sd" & HorizontalSuffix & tabSep & "N" & tabSep & "TL" & tabSep & "Bn" & HorizontalSuffix & tabSep & "Ghmax" _
                & tabSep & HeaderPrefix & "Gex" & tabSep & "PAR" & HorizontalSuffix & tabSep & "Snd" & tabSep & "RR")

            Else
                PrintLine(fnr, monname(13) & tabSep & "Sd" & _horizontalSuffixAlt & tabSep & "N" & tabSep & "TL" & tabSep & "Bn" & _horizontalSuffixAlt & tabSep & "Ghmax" _
                  & tabSep & HeaderPrefix & "Gex" & tabSep & "PAR" & _horizontalSuffixAlt & tabSep & "Snd" & tabSep & "RR")

            End If
            PrintLine(fnr, "")
            For period = 0 To 12

                Dim pmonth As Short = DaysPM(period)

                ' The branches are tested in order, so shfgt5 takes precedence. It selects sdich
                ' and BmhMonth. Otherwise, styp = 1 with drynr below 23 selects sdi, and every
                ' other case selects sdic. For example, shfgt5 False, styp 1 and drynr 30 falls
                ' through to sdic.
                If shfgt5 = True Then
                    PrintLine(fnr, monname(period) & tabSep & Format(sdich(period), "0") & tabSep & Format(BeamIrradiance(period), "0") & _
                     tabSep & KoTrm(tli(period), 1) & tabSep & KoTrm(BmhMonth(period), 1) & tabSep & _
                    Format(gcsi(period), "0") & tabSep & Format(ghex(period), "0") & tabSep & KoTrm(ghparm(period), 1) & tabSep & _
                    KoTrm(snowmon(period), 1) & tabSep & Format(Precipitation(period), "0"))
                ElseIf styp = 1 And drynr < 23 Then

                    PrintLine(fnr, monname(period) & tabSep & Format(sdi(period), "0") & tabSep & Format(BeamIrradiance(period), "0") & _
                     tabSep & KoTrm(tli(period), 1) & tabSep & KoTrm(BmMonth(period), 1) & tabSep & _
                    Format(gcsi(period), "0") & tabSep & Format(ghex(period), "0") & tabSep & KoTrm(ghparm(period), 1) & tabSep & _
                    KoTrm(snowmon(period), 1) & tabSep & Format(Precipitation(period), "0"))
                Else

                    PrintLine(fnr, monname(period) & tabSep & Format(sdic(period), "0") & tabSep & Format(BeamIrradiance(period), "0") & _
                     tabSep & KoTrm(tli(period), 1) & tabSep & KoTrm(BmMonth(period), 1) & tabSep & _
                    Format(gcsi(period), "0") & tabSep & Format(ghex(period), "0") & tabSep & KoTrm(ghparm(period), 1) & tabSep & _
                    KoTrm(snowmon(period), 1) & tabSep & Format(Precipitation(period), "0"))
                End If
            Next

            PrintLine(fnr, "")
            PrintLine(fnr, "")
            ' Legend labels are looked up through translateX, so their text follows the current
            ' translation.
            PrintLine(fnr, translateX("Leg_Legende"))
            PrintLine(fnr, "")


            Dim feu1 As String = translateX("chk_Lufttemp")
            Dim feu2 As String = translateX("param_RR")
            Dim feu3 As String = translateX("param_Sd")

            Dim feu4 As String = translateX("chk_Windg")
            Dim feu5 As String = translateX("chk_RH")
            Dim feu6 As String = translateX("chk_RD")
            Dim feu7 As String = translateX("chk_lowEx")
            Dim feu8 As String = translateX("chk_highEx")
            Dim feu9 As String = translateX("param_MinTa")
            Dim feu10 As String = translateX("param_MaxTa")
            Dim feu11 As String = translateX("Astronom")

            Dim feu12 As String = translateX("chk_WindR")

            ' TAB(n) moves printing to column n, which lays the legend out in two fixed-width
            ' pairs: abbreviations at columns 0 and 40, and descriptions at columns 12 and 48.
            PrintLine(fnr, TAB(0), "Ta:", TAB(12), feu1, TAB(40), "RH:", TAB(48), feu5)
            PrintLine(fnr, TAB(0), "Ta min:", TAB(12), feu7 & " (approx.)", TAB(40), "Ta max:", TAB(48), feu8 & " (approx.)")
            PrintLine(fnr, TAB(0), "Ta dmin:", TAB(12), feu9, TAB(40), "Ta dmax:", TAB(48), feu10)
            PrintLine(fnr, TAB(0), "SD:", TAB(12), feu3, TAB(40), "RR:", TAB(48), feu2)
            PrintLine(fnr, TAB(0), "RD:", TAB(12), feu6, TAB(40), "FF:", TAB(48), feu4)
            ' This label combines the Sd text with the astronomical label, joined by a comma.
            PrintLine(fnr, TAB(0), "SD astr.:", TAB(12), feu3 & ", " & feu11, TAB(40), "DD:", TAB(48), feu12)
            PrintLine(fnr, TAB(0), "Snd:", TAB(12), translateX("Snow depth"))

            Dim feu13 As String = translateX("Leg_G_Gh")
            Dim feu14 As String = translateX("Leg_G_Dh")
            Dim feu15 As String = translateX("leg_par")


            PrintLine(fnr, TAB(0), "G_Gh:", TAB(12), feu13, TAB(40), "PAR:", TAB(48), feu15)
            ' Only the left pair is filled on this line.
            PrintLine(fnr, TAB(0), "G_Dh:", TAB(12), feu14, TAB(40))
            PrintLine(fnr, "")

            Dim str As String
            'temperatur
            str = "Temperaturin"
            ' The printed text is whatever str holds after Menue_Bezeichnung returns, and the unit
            ' is then appended to it.
            Menue_Bezeichnung(str)
            PrintLine(fnr, str & "  [°C]")
            'wind
            str = "Windgeschwin"
            Menue_Bezeichnung(str)
            PrintLine(fnr, str & "  [m/s]")

            'sunshine
            str = "SunShineDin"
            Menue_Bezeichnung(str)
            PrintLine(fnr, str)
            'strahlung
            str = "Strahlungin"
            Menue_Bezeichnung(str)
            PrintLine(fnr, str & "  [W/m²]")

            PrintLine(fnr, translateX("Snow depth") & " in [mm]")

            ' The file is closed before onlyXstationSv is called, so all lines are written out
            ' before that routine receives the same file name.
            FileClose(fnr)


            ' The leading 1 and stramonindex are passed along with the quality and trend values,
            ' which this method itself never reads.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, _
                               NStatRdFlag, imp_gh, UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, _
                               phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, _
                              tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)


        Catch ex As Exception

            ' The message is captured before closing, the file number is closed so it is not left
            ' open, and only the message text is rethrown. The original exception type and stack
            ' trace are not carried over.
            Dim feu As String = ex.Message
            FileClose(fnr)
            Throw New Exception(feu)
        End Try

    End Sub

#End Region


End Module
