' Writes three text exports of climate data held in module-level arrays such as AirTemperature,
' GlobalHorizontal, ghhmonth and DaysPM, with index 12 holding the annual value. PleiCom_monsave
' writes a tab-separated monthly table with a legend. GalneLio_Output writes a semicolon-separated
' site header followed by hourly rows taken from an HourlyDataSet. GalneLio_MonSave computes
' monthly means from hourly sun-position, diffuse and albedo functions, writes them as a table and
' then calls onlyXstationSv with the same file name. Both monthly writers call SetHorMaxComm and
' then SetBeginEndSign before writing their column headers.
Option Strict Off
Option Explicit On

Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.Sonne

Partial Module OutPut3

''' <summary>
''' Writes rows 0 to 12 of the monthly arrays as tab-separated text, followed by a translated
''' legend. shf selects the horizontal-set arrays ghhmonth, dhhmonth, BmhMonth and sdich, together
''' with HorizontalSuffix and HorizontalSuffixDh. Otherwise the method uses GlobalHorizontal,
''' DhMonth and BmMonth, plus sdi or sdic, with _horizontalSuffixAlt and DhSuffix.
''' </summary>
Public Sub PleiCom_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
    Dim n As Short
    Dim SpTrenn As String
    Dim i As Short

    ' A tab between columns lets the file open as a table in a spreadsheet.
    SpTrenn = Chr(9) 'Tabulator-Separator

    Try

        ' FreeFile returns an unused file number, and Output mode creates monsavename or
        ' overwrites it.
        i = FreeFile()
        FileOpen(i, monsavename, OpenMode.Output)

        ' The imported-temperature flag comes from the module-level UseImportedTemperature, not
        ' from the taimp parameter. The open file number is passed in, ahead of the column header.
        SetHorMaxComm(i, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
        SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

        If shf Then
            ' The header suffixes chosen here must match the ones the legend uses further down, so
            ' both branches test the same shf flag.
            PrintLine(i, monname(13) & SpTrenn & "Ta" & SpTrenn & HeaderPrefix & "Gh" & HorizontalSuffix & SpTrenn & HeaderPrefix & "Dh" & HorizontalSuffixDh & SpTrenn & HeaderPrefix & "Bn" & HorizontalSuffix & SpTrenn & "Sd" & HorizontalSuffix & SpTrenn & "Rh" & SpTrenn & "FF")
        Else
            PrintLine(i, monname(13) & SpTrenn & "Ta" & SpTrenn & HeaderPrefix & "Gh" & _horizontalSuffixAlt & SpTrenn & HeaderPrefix & "Dh" & DhSuffix & SpTrenn & HeaderPrefix & "Bn" & _horizontalSuffixAlt & SpTrenn & "Sd" & _horizontalSuffixAlt & SpTrenn & "Rh" & SpTrenn & "FF")
        End If
        ' The units row leaves the first column empty, under the month header. Radiation is in
        ' kWh/m2, sunshine in hours, humidity in percent and wind in m/s.
        PrintLine(i, SpTrenn & "[C]" & SpTrenn & "[kWh/m2]" & SpTrenn & "[kWh/m2]" & SpTrenn & "[kWh/m2]" & SpTrenn & "[h]" & SpTrenn & "[%]" & SpTrenn & "[m/s]")
        PrintLine(i, "")
        ' Indices 0 to 11 are the months and index 12 is the annual row. The header itself uses
        ' monname(13).
        For n = 0 To 12
            If shf Then
                ' Each radiation value goes through UniGX with the month index, stramonindex and
                ' that month's day count. Sunshine hours are rounded to whole numbers by the "0"
                ' format.
                PrintLine(i, monname(n) & SpTrenn & KoTrm(AirTemperature(n), 1) & SpTrenn & MathHelpers.UniGX(ghhmonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(dhhmonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(BmhMonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & Format(sdich(n), "0") & SpTrenn & KoTrm(RelativeHumidity(n), 1) & SpTrenn & KoTrm(WindSpeed(n), 1))
            Else
                ' Sunshine comes from sdi only when styp = 1 and drynr < 23. For example, styp = 1
                ' with drynr = 30 uses sdic instead.
                If (styp = 1 And drynr < 23) Then
                    PrintLine(i, monname(n) & SpTrenn & KoTrm(AirTemperature(n), 1) & SpTrenn & MathHelpers.UniGX(GlobalHorizontal(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(DhMonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(BmMonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & Format(sdi(n), "0") & SpTrenn & KoTrm(RelativeHumidity(n), 1) & SpTrenn & KoTrm(WindSpeed(n), 1))
                Else
                    PrintLine(i, monname(n) & SpTrenn & KoTrm(AirTemperature(n), 1) & SpTrenn & MathHelpers.UniGX(GlobalHorizontal(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(DhMonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & MathHelpers.UniGX(BmMonth(n), n, stramonindex, DaysPM(n)) & SpTrenn & Format(sdic(n), "0") & SpTrenn & KoTrm(RelativeHumidity(n), 1) & SpTrenn & KoTrm(WindSpeed(n), 1))
                End If
            End If
            ' The blank line after index 11 sets the annual row apart from the months.
            If n = 11 Then PrintLine(i, "")
        Next

        PrintLine(i, "")
        ' Legend texts come from translateX by resource key, so they follow the selected output
        ' language.
        PrintLine(i, Sprache_output.translateX("Leg_Legende"))
        PrintLine(i, "")

        Dim ta As String = Sprache_output.translateX("chk_Lufttemp")

        Dim Gmhor As String = Sprache_output.translateX("Leg_H_Ghhor")
        Dim Dmhor As String = Sprache_output.translateX("Leg_H_Dhhor")
        Dim Gm As String = Sprache_output.translateX("Leg_H_Gh")
        Dim Dm As String = Sprache_output.translateX("Leg_H_Dh")
        Dim Bm As String = Sprache_output.translateX("Leg_H_Bnhor")
        Dim Bnm As String = Sprache_output.translateX("Leg_H_Bn")
        Dim SD As String = Sprache_output.translateX("param_Sd")
        Dim FF As String = Sprache_output.translateX("chk_Windg")
        Dim RH As String = Sprache_output.translateX("chk_RH")

        If shf Then
            ' TAB(10) starts every description in column 10, and the labels repeat the header
            ' names chosen by shf.
            PrintLine(i, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), Gmhor)
            PrintLine(i, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), Dmhor)
            PrintLine(i, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), Bm)

        Else
            PrintLine(i, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), Gm)
            PrintLine(i, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(10), Dm)
            PrintLine(i, TAB(0), HeaderPrefix & "Bn" & _horizontalSuffixAlt & ":", TAB(10), Bnm)
        End If

        ' Each of these two lines carries two label pairs, with the second pair placed at columns
        ' 40 and 48.
        PrintLine(i, TAB(0), "Ta:", TAB(10), ta, TAB(40), "FF:", TAB(48), FF)
        PrintLine(i, TAB(0), "Rh:", TAB(10), RH, TAB(40), "SD:", TAB(48), SD)
        FileClose(i)

    Catch ex As Exception
        Dim ErrorMessage As String = ex.Message
        ' The file is closed on failure too. The rethrown exception carries only the message, not
        ' the original type or stack trace.
        FileClose(i)
        Throw New Exception(ErrorMessage)
    End Try  ' ----File monat
End Sub


''' <summary>
''' Writes 12 header lines, each a value, a semicolon and a tab-padded '#' note, then 1230 data rows
''' from hsdata.fd. A row holds fields 0 to 164 rounded to integers, then fd(165, j) / fd(166, j)
''' rounded. For example, 500 and 4 give 125.
''' </summary>
Public Sub GalneLio_Output(ByVal hoursavename As String, ByVal stramonindex As Short, ByVal hsdata As ModelData.mnd_class1.HourlyDataSet)
    Dim fs As System.IO.FileStream = Nothing
    Dim sw As System.IO.StreamWriter = Nothing
    Try
        Dim i As Short

        Dim j As Short
        Dim helps As String

        ' FileMode.Create truncates an existing file, and FileShare.Write lets other writers open
        ' it at the same time.
        fs = New System.IO.FileStream(hoursavename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)
        sw = New System.IO.StreamWriter(fs)


        ' Schreiben des Dateiheaders

        helps = "TypMETEONORM6_VAR01;" & Chr(9) & "# 01 -> Typ der Standortdatei, METEONORM6 Variante"
        sw.WriteLine(helps)
        helps = "0;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 02 -> ID Kontinent"
        sw.WriteLine(helps)
        helps = "00;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 03 -> ID Land"
        sw.WriteLine(helps)
        helps = "000;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 04 -> ID Region / Bundesland"
        sw.WriteLine(helps)
        helps = "0000;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 05 -> ID Ort"
        sw.WriteLine(helps)
        helps = "-10" & ";" & "70" & ";" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 06 -> min. / max. Modultemp. in Grad C"
        sw.WriteLine(helps)
        helps = "1;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 07 -> Regelschneelastzone"
        sw.WriteLine(helps)
        helps = "1;" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 08 -> Windlastzone"
        sw.WriteLine(helps)
        helps = Format(altitude, "0") & ";" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 09 -> Hoehe ueber NN in m"
        sw.WriteLine(helps)
        helps = Format((longitude), "0.00") & ";" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 10 -> geographische Laenge in Grad"
        sw.WriteLine(helps)
        helps = Format((latitude), "0.00") & ";" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 11 -> geographische Breite in Grad"
        sw.WriteLine(helps)
        ' Index 12 of GlobalHorizontal is the annual value, passed through the same UniGX
        ' conversion as the monthly tables.
        helps = MathHelpers.UniGX(GlobalHorizontal(12), 12, stramonindex, DaysPM(12)) & ";" & Chr(9) & Chr(9) & Chr(9) & Chr(9) & "# 12 -> Jahressumme der Einstrahlung in kWh/m2"
        sw.WriteLine(helps)
        ' hsdata.fd needs first-dimension indices up to 166 and second-dimension indices up to
        ' 1229. Anything smaller raises an out-of-range error, which the catch block rethrows.
        For j = 0 To 1229
            helps = ""
            For i = 0 To 164
                helps = helps & Format(hsdata.fd(i, j), "0") & ";"
            Next
            ' When the divisor is zero or negative the row ends with -999 instead, which avoids a
            ' division by zero.
            If hsdata.fd(166, j) > 0 Then
                helps = helps & Format(Math.Round(hsdata.fd(165, j) / hsdata.fd(166, j)), "0")
            Else
                helps = helps & "-999"
            End If

            sw.WriteLine(helps)
        Next
        ' Closing the StreamWriter also closes the FileStream underneath it.
        sw.Flush()
        sw.Close()

    Catch ex As Exception
        Dim ErrorMessage As String = ex.Message
        ' Errors while closing are swallowed, so the message from the first failure is the one
        ' rethrown.
        Try
            If sw IsNot Nothing Then sw.Close()
            If fs IsNot Nothing Then fs.Close()
        Catch
        End Try
        Throw New Exception(ErrorMessage)
    End Try

End Sub


''' <summary>
''' Writes a semicolon table with one row per month and an annual row. hs is the sun elevation in
''' degrees averaged over daylight hours. kt is the monthly global radiation over ghex. rho is the
''' daily mean of rhody. Dhcs is the mean of gdif over all 24 hours, and Bhcs is gcsi minus that
''' mean. Ta, TL, Bh, Dh and Gh come directly from the monthly arrays.
''' </summary>
Public Sub GalneLio_MonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

    Dim spTrenn As String = ";"
    Dim titleText As String
    Dim i As Short
    Dim h1 As String
    Dim j As Short


    ' Each array has 13 slots: 0 to 11 for the months and 12 for the annual mean.
    Dim V2mean As Single() = New Single(12) {}
    Dim V0mean As Single() = New Single(12) {}
    Dim V1mean As Single() = New Single(12) {}
    Dim V5mean As Single() = New Single(12) {}



    Try

        j = FreeFile()
        FileOpen(j, monsavename, OpenMode.Output)

        ' The title printed is whatever titleText holds after Menue_Bezeichnung.
        titleText = "prn_Auswertungstd"
        Sprache_output.Menue_Bezeichnung(titleText)
        h1 = ""
        PrintLine(j, h1)
        PrintLine(j, titleText)
        PrintLine(j, h1)
        SetHorMaxComm(j, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
        SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

        ' Tabellenkopf
        h1 = monname(13) & spTrenn & "hs " & spTrenn & "kt" & spTrenn & "rho" & spTrenn & "Ta" & spTrenn & "TL" & spTrenn & HeaderPrefix & "Bhcs" & spTrenn & HeaderPrefix & "Bh" & spTrenn & HeaderPrefix & "Dhcs" & spTrenn & HeaderPrefix & "Dh" & spTrenn & HeaderPrefix & "Gh"
        PrintLine(j, h1)
        'Einzelangaben
        h1 = spTrenn & "[°]" & spTrenn & "[-]" & spTrenn & "[-]" & spTrenn & "[°C]" & spTrenn & "[-]" & spTrenn & "[W/m2]" & spTrenn & "[W/m2]" & spTrenn & "[W/m2]" & spTrenn & "[W/m2]" & spTrenn & "[W/m2]"
        PrintLine(j, h1)
        h1 = ""
        PrintLine(j, h1)

        ' The annual slots start at zero because each month adds its value into them.
        V2mean(12) = 0
        V5mean(12) = 0
        V1mean(12) = 0
        V0mean(12) = 0


        For i = 0 To 12
            If i < 12 Then
                ' dpm and dofy are declared outside this method, so this loop overwrites shared
                ' values.
                dpm = DaysPM(i)
                V2mean(i) = 0
                Dim sunHours As Single = 0
                V5mean(i) = 0
                V1mean(i) = 0
                V0mean(i) = 0

                For k As Integer = 0 To dpm - 1
                    ' The day of year is the day index plus an offset from tnr, indexed by month
                    ' number i + 1 and sy(i + 1).
                    dofy = k + tnr(i + 1, sy(i + 1))

                    For h2 As Integer = 0 To 23

                        ' A positive result means the sun is above the horizon. The factor
                        ' 57.29577951 (180/π) converts the returned radians to degrees.
                        If hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, h2, True) > 0 Then
                            V2mean(i) += hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, h2, True) * 57.29577951
                            ' sunHours counts daylight hours, so the elevation mean covers daylight
                            ' only.
                            sunHours += 1
                            ' gdif is summed only for daylight hours but divided by dpm * 24
                            ' below, giving a mean over all hours. For example, a sum of 31000
                            ' over 31 days gives 31000 / 744 ≈ 41.7.
                            V1mean(i) += gdif(dofy, h2)
                        End If

                    Next

                    ' rhody is added once per day and divided by dpm, giving a daily mean.
                    V5mean(i) += rhody(dofy)

                Next

                V5mean(i) = V5mean(i) / dpm
                V1mean(i) = V1mean(i) / (dpm * 24)

                ' A month with no daylight hours would divide by zero, so its elevation mean is
                ' set to 0.
                If sunHours > 0 Then
                    V2mean(i) = V2mean(i) / sunHours
                Else
                    V2mean(i) = 0
                End If

                ' If ghex is zero or negative, kt is 0 rather than a division by zero.
                If ghex(i) > 0 Then
                    If shf = True Then
                        V0mean(i) = ghhmonth(i) / ghex(i)
                    Else
                        V0mean(i) = GlobalHorizontal(i) / ghex(i)
                    End If
                Else
                    V0mean(i) = 0
                End If

                ' These sums become the annual row once index 12 is reached.
                V2mean(12) += V2mean(i)
                V0mean(12) += V0mean(i)
                V5mean(12) += V5mean(i)
                V1mean(12) += V1mean(i)

            Else
                h1 = ""
                PrintLine(j, h1)
                ' The annual row is a plain mean of the twelve monthly values, not weighted by the
                ' number of days in each month.
                V2mean(12) = V2mean(12) / 12
                V0mean(12) = V0mean(12) / 12
                V5mean(12) = V5mean(12) / 12
                V1mean(12) = V1mean(12) / 12
            End If


            If shf = True Then

                ' Only the last two columns depend on shf: dhhmonth and ghhmonth, or DhMonth and
                ' GlobalHorizontal.
                h1 = monname(i) & spTrenn & KoTrm(V2mean(i), 1) & spTrenn & KoTrm(V0mean(i), 3) _
                & spTrenn & KoTrm(V5mean(i), 3) & spTrenn & KoTrm(AirTemperature(i), 1) _
                & spTrenn & KoTrm(tli(i), 1) & spTrenn & _
                KoTrm((gcsi(i) - V1mean(i)), 1) & spTrenn & _
                KoTrm(bkmonth(i), 1) & spTrenn & KoTrm(V1mean(i), 1) & spTrenn & KoTrm(dhhmonth(i), 1) & spTrenn & KoTrm(ghhmonth(i), 1)

            Else

                h1 = monname(i) & spTrenn & KoTrm(V2mean(i), 1) & spTrenn & KoTrm(V0mean(i), 3) _
               & spTrenn & KoTrm(V5mean(i), 3) & spTrenn & KoTrm(AirTemperature(i), 1) _
               & spTrenn & KoTrm(tli(i), 1) & spTrenn & _
               KoTrm((gcsi(i) - V1mean(i)), 1) & spTrenn & _
               KoTrm(bkmonth(i), 1) & spTrenn & KoTrm(V1mean(i), 1) & spTrenn & KoTrm(DhMonth(i), 1) & spTrenn & KoTrm(GlobalHorizontal(i), 1)

            End If

            PrintLine(j, h1)

        Next


        h1 = ""
        PrintLine(j, h1)
        h1 = "================================================================================"
        PrintLine(j, h1)
        h1 = ""
        PrintLine(j, h1)

        PrintLine(j, Sprache_output.translateX("Leg_Legende"))

        Dim ta As String = Sprache_output.translateX("chk_Lufttemp")

        Dim Gm As String = Sprache_output.translateX("Leg_G_Gh")
        Dim Dm As String = Sprache_output.translateX("Leg_G_Dh")
        Dim Bm As String = Sprache_output.translateX("Leg_H_Bh")
        Dim Gcs As String = Sprache_output.translateX("lbl_clearsky")

        h1 = ""
        PrintLine(j, h1)

        PrintLine(j, TAB(0), "G_Gh:", TAB(10), Gm)
        PrintLine(j, TAB(0), "G_Gcs:", TAB(10), Gcs)
        PrintLine(j, TAB(0), "G_Dh:", TAB(10), Dm)
        PrintLine(j, TAB(0), "G_Bh:", TAB(10), Bm)
        PrintLine(j, TAB(0), "Ta:", TAB(10), ta)
        PrintLine(j, TAB(0), "rho:", TAB(10), "Albedo")
        PrintLine(j, TAB(0), "TL:", TAB(10), "Linke turbidity")


        ' The file is closed before onlyXstationSv is called, and that call receives the same file
        ' name.
        FileClose(j)
        onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

    Catch ex As Exception
        Dim ErrorMessage As String = ex.Message
        FileClose(j)
        Throw New Exception(ErrorMessage)
    End Try

End Sub


End Module
