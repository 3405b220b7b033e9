' Writes the climate data held in shared arrays to text files, and builds the header text that
' goes with them. Hourly rows go out with a day-of-year index `dofy` taken from `tnr` and `sy` for
' each month and day. `Gh`, `dh`, `Gkh`, `Dkh`, `BMh`, `Bm` and `ta` are read at `(dofy, hour)`,
' so they must be filled before any writer runs. `Standardoutput` and `Alrariooutput` stream one
' row per hour through a `StreamWriter`, and `Standardday` reduces each day to means through
' legacy file numbers. `SetBeginEndSign` only sets shared suffix and prefix strings. The two
' header routines print into a file number the caller has already opened.
Imports ModelData
Imports ModelData.globaldefinitions

Partial Module OutPut3

    ''' <summary>
    ''' Writes one tab-separated row per hour of the year with no header line. The columns are
    ''' month, day, hour (1–24), running hour number, five radiation values rounded to whole
    ''' numbers, and air temperature passed through `KoTrm` with 1.
    ''' </summary>
    Public Sub Standardoutput(ByVal savename As String, ByVal flneigdeg As Single, ByVal shf As Boolean)
        Try
            ' `FileMode.Create` replaces any existing file of that name. `FileShare.Write` still
            ' lets other writers open it while it is being written.
            Dim SW2 As New System.IO.FileStream(savename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)

            Dim SStreamWriter As New System.IO.StreamWriter(SW2)

            Dim line As String
            Dim msc As String
            Dim tagesZeitreihe As String
            Dim it As Short
            Dim tag As Integer
            Dim St As Short
            Dim stunde As Integer

            it = 0
            msc = vbTab

            For St = 0 To 11
                For tag = 0 To DaysPM(St) - 1
                    ' `dofy` is not declared here, so it is shared state that other code also
                    ' sees. Months are 0-based in `DaysPM` but 1-based in `tnr` and `sy`, hence
                    ' `St + 1`. For example, `St = 1`, `tag = 0` gives `tnr(2, sy(2))`, the offset
                    ' stored for February in the row chosen by `sy(2)`.
                    dofy = tag + tnr(St + 1, sy(St + 1))
                    tagesZeitreihe = St + 1 & msc & tag + 1 & msc
                    For stunde = 0 To 23
                        ' `it` counts hours across the whole year, 1, 2, 3 and so on, without
                        ' resetting per day. A `Short` holds it because one year's hour count
                        ' stays far below 32767.
                        it = it + 1
                        ' Amounts to `shf Or flneigdeg > 0`. With a horizon flag or a positive
                        ' tilt, the `Gkh`, `Dkh` and `BMh` arrays fill the last radiation columns.
                        If shf Or (Not shf And flneigdeg > 0) Then
                            line = tagesZeitreihe & stunde + 1 & msc & it & _
                                    msc & Format(Gh(dofy, stunde), "0") & _
                                    msc & Format(dh(dofy, stunde), "0") & _
                                    msc & Format(Gkh(dofy, stunde), "0") & _
                                    msc & Format(Dkh(dofy, stunde), "0") & _
                                    msc & Format(BMh(dofy, stunde), "0") & _
                                    msc & KoTrm(ta(dofy, stunde), 1)
                        Else
                            ' Otherwise the file keeps the same column layout by writing `Gh` and
                            ' `dh` a second time in the tilted-surface columns, with `Bm` taking
                            ' the place of `BMh`.
                            line = tagesZeitreihe & stunde + 1 & msc & it & _
                                    msc & Format(Gh(dofy, stunde), "0") & _
                                    msc & Format(dh(dofy, stunde), "0") & _
                                    msc & Format(Gh(dofy, stunde), "0") & _
                                    msc & Format(dh(dofy, stunde), "0") & _
                                    msc & Format(Bm(dofy, stunde), "0") & _
                                    msc & KoTrm(ta(dofy, stunde), 1)
                        End If

                        SStreamWriter.WriteLine(line)
                    Next stunde
                Next tag
            Next St
            ' `Flush` followed by `Close` writes any buffered rows and releases the file. This
            ' happens only when the loops finish without an exception.
            SStreamWriter.Flush()
            SStreamWriter.Close()

        Catch e As Exception
            ' Callers receive a plain `Exception` carrying only the original message, not the
            ' original exception type.
            Throw New Exception(e.Message)
        End Try


    End Sub


    ''' <summary>
    ''' Writes a semicolon-separated hourly table with one header row. Only three radiation columns
    ''' are written, plus temperature.
    ''' </summary>
    Public Sub Alrariooutput(ByVal savename As String, ByVal flneigdeg As Single, ByVal shf As Boolean)
        Try
            Dim SW2 As New System.IO.FileStream(savename, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)

            Dim SStreamWriter As New System.IO.StreamWriter(SW2)

            Dim line As String
            Dim msc As String
            Dim tagesZeitreihe As String
            Dim it As Short
            Dim tag As Integer
            Dim St As Short
            Dim stunde As Integer

            it = 0
            msc = ";"
            ' These header names stay the same whichever branch below supplies the values. With
            ' `shf` set, the `G_Gh`, `G_Dh` and `G_Bn` columns hold the `Gkh`, `Dkh` and `BMh`
            ' arrays.
            line = "m" & msc & "d" & msc & "h" & msc & "hy" & msc & "G_Gh" & msc _
                   & "G_Dh" & msc & "G_Bn" & msc & "Ta"
            SStreamWriter.WriteLine(line)
            For St = 0 To 11
                For tag = 0 To DaysPM(St) - 1
                    dofy = tag + tnr(St + 1, sy(St + 1))
                    tagesZeitreihe = St + 1 & msc & tag + 1 & msc
                    For stunde = 0 To 23
                        it = it + 1
                        ' Only `shf` decides the columns here. Unlike `Standardoutput`,
                        ' `flneigdeg` is not consulted.
                        If shf Then
                            line = tagesZeitreihe & stunde + 1 & msc & it & _
                                     msc & Format(Gkh(dofy, stunde), "0") & _
                                     msc & Format(Dkh(dofy, stunde), "0") & _
                                     msc & Format(BMh(dofy, stunde), "0") & _
                                     msc & KoTrm(ta(dofy, stunde), 1)
                        Else
                            line = tagesZeitreihe & stunde + 1 & msc & it & _
                                   msc & Format(Gh(dofy, stunde), "0") & _
                                   msc & Format(dh(dofy, stunde), "0") & _
                                   msc & Format(Bm(dofy, stunde), "0") & _
                                   msc & KoTrm(ta(dofy, stunde), 1)
                        End If

                        SStreamWriter.WriteLine(line)
                    Next stunde
                Next tag
            Next St
            SStreamWriter.Flush()
            SStreamWriter.Close()

        Catch e As Exception
            Throw New Exception(e.Message)
        End Try


    End Sub

    ''' <summary>
    ''' Writes one tab-separated line per day of the year with daily means. It uses the VB runtime's
    ''' numbered-file functions instead of a stream. Radiation columns are labelled kWh/m2day and
    ''' temperature °C.
    ''' </summary>
    Public Sub Standardday(ByVal DaySaveName As String, ByVal flneigdeg As Single, ByVal shf As Boolean)

        Dim TagesZeilekopf As String
        Dim msc As String
        Dim tagesZeitreihe As String
        Dim i As Integer
        Dim St As Short
        Dim tag As Integer

        Dim ghrDay As Single
        Dim dhrDay As Single
        Dim gkhrDay As Single
        Dim dkhrDay As Single
        Dim gmhDay As Single
        Dim TaDay As Single

        Dim fnumDayStr As Short
        Dim countGh As Short
        Dim countTa As Short

        Try
            ' `FreeFile` hands out an unused file number. The catch block closes the same number.
            fnumDayStr = FreeFile()
            FileOpen(fnumDayStr, DaySaveName, OpenMode.Output)

            'Tageswerte --> Datei
            HourIndex = 0
            msc = vbTab

            ' Two title lines, a blank line, then the column header come before the first data
            ' row.
            TagesZeilekopf = "H_Gh/H_Dh/H_Bn,... in [kWh/m2day]" & msc & "Ta in [°C]"
            PrintLine(fnumDayStr, TagesZeilekopf)
            PrintLine(fnumDayStr, "")
            TagesZeilekopf = "Mon" & msc & "day" & msc & "H_Gh" & msc & "H_Dh" & msc & "H_Gk" & msc & "H_Dk" & msc & "H_Bn" & msc & "Ta"
            PrintLine(fnumDayStr, TagesZeilekopf)

            'Stunden von 00 bis 23 werden zu Tagen (day) zusammenkopiert (+=)
            For St = 0 To 11
                For tag = 0 To DaysPM(St) - 1
                    dofy = tag + tnr(St + 1, sy(St + 1))
                    tagesZeitreihe = St + 1 & msc & tag + 1 & msc
                    ' Sums and counters restart for every day, so each output line reflects only
                    ' that day's 24 hours.
                    ghrDay = 0
                    dhrDay = 0
                    gkhrDay = 0
                    dkhrDay = 0
                    gmhDay = 0
                    TaDay = 0
                    countGh = 0
                    countTa = 0
                    For i = 0 To 23
                        If shf Or (Not shf And flneigdeg > 0) Then
                            ' Once the running `Gh` sum has dropped to -10 or below, later hours
                            ' are no longer added. For example, if the first negative flag value
                            ' appears at hour 3, `countGh` stops at 4 and the day fails the test
                            ' further down.
                            If ghrDay > -10 Then
                                ghrDay = ghrDay + Gh(dofy, i)
                                dhrDay = dhrDay + dh(dofy, i)
                                gkhrDay = gkhrDay + Gkh(dofy, i)
                                dkhrDay = dkhrDay + Dkh(dofy, i)
                                gmhDay = gmhDay + BMh(dofy, i)
                                countGh = countGh + 1
                            End If
                        Else
                            If ghrDay > -10 Then
                                ghrDay = ghrDay + Gh(dofy, i)
                                dhrDay = dhrDay + dh(dofy, i)
                                gkhrDay = gkhrDay + Gh(dofy, i)
                                dkhrDay = dkhrDay + dh(dofy, i)
                                gmhDay = gmhDay + Bm(dofy, i)
                                countGh = countGh + 1
                            End If
                        End If

                        ' Temperature is filtered hour by hour instead. Each hour with `ta` above
                        ' -100 is added and counted on its own, whatever the neighbouring hours
                        ' hold.
                        If ta(dofy, i) > -100 Then
                            TaDay = TaDay + ta(dofy, i)
                            countTa = countTa + 1
                        End If

                    Next i
                    ' A day needs at least 19 counted hours for its radiation values. The mean
                    ' hourly value is passed through `MathHelpers.Unitkwhd`. Otherwise all five
                    ' radiation columns become -999.
                    If countGh > 18 Then
                        ghrDay = MathHelpers.Unitkwhd(ghrDay / countGh)
                        dhrDay = MathHelpers.Unitkwhd(dhrDay / countGh)
                        gkhrDay = MathHelpers.Unitkwhd(gkhrDay / countGh)
                        dkhrDay = MathHelpers.Unitkwhd(dkhrDay / countGh)
                        gmhDay = MathHelpers.Unitkwhd(gmhDay / countGh)
                    Else
                        ghrDay = -999
                        dhrDay = -999
                        gkhrDay = -999
                        dkhrDay = -999
                        gmhDay = -999
                    End If
                    ' The temperature mean divides by the number of valid hours. For example, 20
                    ' valid hours summing to 240 give 12.0. Only 18 valid hours give -999.
                    If countTa > 18 Then
                        TaDay = TaDay / countTa
                    Else
                        TaDay = -999
                    End If
                    ' Radiation is printed through `KoTrm` with 2 and temperature with 1, after
                    ' the month and day prefix built earlier.
                    TagesZeilekopf = tagesZeitreihe & KoTrm(ghrDay, 2) & msc _
                                      & KoTrm(dhrDay, 2) & msc & KoTrm(gkhrDay, 2) _
                                      & msc & KoTrm(dkhrDay, 2) & msc & KoTrm(gmhDay, 2) _
                                      & msc & KoTrm(TaDay, 1)

                    PrintLine(fnumDayStr, TagesZeilekopf)

                Next tag


            Next St


            FileClose(fnumDayStr)


        Catch Error1 As Exception
            Dim FehlerText As String = Error1.Message
            ' The file number is closed before the message is rethrown, so the handle is not left
            ' open after a failure.
            FileClose(fnumDayStr)
            Throw New Exception(FehlerText)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the shared suffix and prefix strings from the horizon and maximum flags and
    ''' `stramonindex`. It writes nothing to a file.
    ''' </summary>
    Public Sub SetBeginEndSign(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxF As Boolean)

        ' `shf` takes priority over `ghmaxF`. With both true, `HorizontalSuffix` is "hor" even
        ' though the maximum flag is set.
        If shf Or (shhf And Not shhif And Not ghmaxF) Then
            HorizontalSuffix = "hor"
        ElseIf ghmaxF Then
            HorizontalSuffix = "max"
        Else
            HorizontalSuffix = ""
        End If

        ' `_horizontalSuffixAlt` ignores `shf`. For example, `shf = True` and `ghmaxF = True` give
        ' "hor" above but "max" here.
        If shhf And Not shhif And Not ghmaxF Then
            _horizontalSuffixAlt = "hor"
        ElseIf ghmaxF Then
            _horizontalSuffixAlt = "max"
        Else
            _horizontalSuffixAlt = ""
        End If

        ' For diffuse radiation a "max" suffix becomes "min", and any other suffix is copied
        ' unchanged. In the example above this gives `DhSuffix = "min"` and `HorizontalSuffixDh =
        ' "hor"`.
        If _horizontalSuffixAlt = "max" Then
            DhSuffix = "min"
        Else
            DhSuffix = _horizontalSuffixAlt
        End If
        If HorizontalSuffix = "max" Then
            HorizontalSuffixDh = "min"
        Else
            HorizontalSuffixDh = HorizontalSuffix
        End If


        ' Index 1 or 4 selects the "H_" prefix, and every other index selects "G_".
        If (stramonindex = 1 Or stramonindex = 4) Then
            HeaderPrefix = "H_"
        Else
            HeaderPrefix = "G_"
        End If

    End Sub
    ''' <summary>
    ''' Prints a block of descriptive lines to the already open file `fnum`. The block covers
    ''' location, horizon and maximum options, extreme-value settings, random seed, albedo, data
    ''' source, generation models, and the source periods for radiation and temperature. It ends
    ''' with a blank line.
    ''' </summary>
    Public Sub SetHorMaxComm(ByVal fnum As Short, ByVal sname As String, ByVal nstaghflag As Short, ByVal NStatTaFlag As Short, _
                ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, _
                ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, _
                ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal Prn_Strahlungsregion As String, _
                ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, _
                ByVal imp_gh As Short, ByVal taimp As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                ByVal ghmaxF As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, _
                ByVal diffuse_model As Short, ByVal styp As Short, ByVal Period_Adaption As Short, ByVal period_adaptionR As Short)
        Dim forml As String
        ' Format 35 skips the name, coordinates and region lines. All other formats get them
        ' first.
        If formattyp <> 35 Then
            PrintLine(fnum, Sprache_output.translate("lbl_sname") & " = " & sname)
            PrintLine(fnum, Sprache_output.translate("lbl_GeoBreDeg") & " = " & Format(latitude, "0.000") & _
                      ", " & Sprache_output.translate("lbl_GeoLaDeg") & " = " & Format(longitude, "0.000") & _
                      ", " & Sprache_output.translate("lbl_altitude") & " = " & Format(altitude, "0"))
            PrintLine(fnum, Sprache_output.translate("lbl_Region") & " = " & Prn_Strahlungsregion)
            PrintLine(fnum, "")
        End If

        forml = "Horizontbelastet"
        ' Both horizon lines use `shf Or (shhf And Not shhif)`. Unlike `SetBeginEndSign`, `ghmaxF`
        ' does not suppress them, so horizon and maximum lines can both appear.
        If shf Or (shhf And Not shhif) Then
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml)
        End If

        forml = "MitHori"
        If shf Or (shhf And Not shhif) Then
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml)
        End If

        If ghmaxF Then
            forml = "GhMaxDaten"
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml)
            forml = "MitGhmax"
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml)
        End If


        ' `gh_extra = 1` picks a minimum, yearly when `Gh_year = 0`. Higher values pick a maximum
        ' or mixed extremes. For example, `gh_extra = 3` with `Gh_year = 1` prints the
        ' summer/winter extremes text, while `gh_extra = 2` with `Gh_year = 1` prints the monthly
        ' maximum text.
        If gh_extra > 0 Then
            If gh_extra = 1 Then
                If Gh_year = 0 Then
                    forml = translateX("10 y yearly minimum")
                Else
                    forml = translateX("10 y monthly minimum")
                End If

            Else
                If Gh_year = 2 Then
                    forml = translateX("10 y yearly maximum")
                ElseIf (Gh_year = 1 And gh_extra <> 2) Then
                    forml = translateX("10 y monthly extremes (summer/winter different)")
                Else
                    forml = translateX("10 y monthly maximum")
                End If
            End If
            PrintLine(fnum, "Gh = " & forml)
        End If
        ' Temperature extremes follow the same selection as radiation, using `ta_extra` and
        ' `Ta_year`.
        If ta_extra > 0 Then
            If ta_extra = 1 Then
                If Ta_year = 0 Then
                    forml = translateX("10 y yearly minimum")
                Else
                    forml = translateX("10 y monthly minimum")
                End If

            Else
                If Ta_year = 2 Then
                    forml = translateX("10 y yearly maximum")
                ElseIf (Ta_year = 1 And ta_extra <> 2) Then
                    forml = translateX("10 y monthly extremes (summer/winter different)")
                Else
                    forml = translateX("10 y monthly maximum")
                End If
            End If
            PrintLine(fnum, "Ta = " & forml)
        End If
        ' A seed of 0 or 1 prints nothing. Formats 24 and 36 with five runs print the range "1-5"
        ' instead of the single seed value.
        If randomseed > 1 Then
            If (formattyp = 24 Or formattyp = 36) And phpp_runs = 5 Then
                PrintLine(fnum, "Random Seed = 1-5")
            Else
                PrintLine(fnum, "Random Seed = " & CStr(randomseed))
            End If
        End If
        ' -999 serves as the "no fixed albedo" value. Any larger value is printed.
        If fix_albedo > -999 Then PrintLine(fnum, "Albedo = " & CStr(fix_albedo))
        If DataSource = DataSourceType.ImportedHourlyData Then
            forml = "cmd_actual"
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml & " = " & translate("Imported hourly data"))
        End If
        If DataSource = DataSourceType.ImportedMonthlyData Then
            forml = "cmd_actual"
            Menue_Bezeichnung(forml)
            PrintLine(fnum, forml & " = " & translate("Imported monthly data"))
        End If


        forml = translate("lbl_rad_generation") & " = "
        ' Only the listed `gen_variante` values append a model name. Any other value leaves the
        ' line as just the label and " = ". The same holds for `tempvariante`.
        Select Case gen_variante
            Case 1
                forml = forml & translate("lbl_default")
            Case 2
                forml = forml & translate("lbl_minute") & " (Aguiar & Collares-Pereira)"
            Case 3
                forml = forml & "clear sky"
            Case 4
                forml = forml & translate("variable months")
            Case 7
                forml = forml & translate("lbl_minute") & " (Skartveit & Olseth)"
            Case 11
                forml = forml & translate("lbl_minute") & " (Hofmann)"
        End Select
        forml = forml & "; " & translate("lbl_temp_generation") & " = "
        Select Case tempvariante
            Case 0
                forml = forml & translate("lbl_default")
            Case 1
                forml = forml & translate("lbl_temp_extreme")
        End Select
        PrintLine(fnum, forml)

        Select Case diffuse_model
            Case 0
                forml = translate("lbl_default") & " (Perez)"
            Case 1
                forml = "BRL"
        End Select
        PrintLine(fnum, translate("lbl_diff_generation") & " = " & forml)

        ' The tilt-model line is printed for every format except 3, 4, 6–9, 12, 13, 15, 16, 19,
        ' 21, 22, 90 and 101.
        If Not (formattyp = 3 Or formattyp = 4 Or (formattyp >= 6 And formattyp <= 9) Or formattyp = 12 Or formattyp = 13 _
                    Or formattyp = 15 Or formattyp = 16 Or formattyp = 19 Or formattyp = 21 Or formattyp = 22 Or formattyp = 90 Or formattyp = 101) Then
            Select Case Tilt_model
                Case 0
                    forml = translate("lbl_default") & " (Perez)"
                Case 1
                    forml = "Hay"
                Case 2
                    forml = "Gueymard"
                Case 3
                    forml = "Skartveit & Olseth"
            End Select
            PrintLine(fnum, translate("lbl_tilt_generation") & " = " & forml)
        End If


        ' `imp_gh` is a `Short` used as a condition, so any nonzero value selects the
        ' imported-data text. After that, the order is: future scenario (year 2020 or later with
        ' `scenX > 0`), then measured period for `styp` 1, 3 or 10, then the fixed reference
        ' period.
        If imp_gh Then
            forml = translate("lbl_Strahlung") & ": " & translate("lbl_imported_data") & " = " & translate(ImportDataPeriodLocalized)

        Else

            If yearx >= 2020 And scenX > 0 Then

                If scenX = 1 Then
                    forml = translate("lbl_Strahlung") & ": scenario B1, year " & Format(yearx, "0")
                End If
                If scenX = 2 Then
                    forml = translate("lbl_Strahlung") & ": scenario A1B, year " & Format(yearx, "0")
                End If
                If scenX = 3 Then
                    forml = translate("lbl_Strahlung") & ": scenario A2, year " & Format(yearx, "0")
                End If
            ElseIf styp = 1 Or styp = 3 Or styp = 10 Then
                ' Station types 1, 3 and 10 show the measurement period stored in
                ' `MeasurementPeriodGlobalRadiation` rather than a fixed range.
                forml = translate("lbl_Strahlung") & ": " & MeasurementPeriodGlobalRadiation
            Else
                If period_adaptionR = 0 Then
                    forml = translate("lbl_Strahlung") & ": " & translate("lbl_period_old") & " = 1981-90"
                Else
                    forml = translate("lbl_Strahlung") & ": " & translate("lbl_period_new") & " = 1991-2010"
                End If

            End If
        End If

        PrintLine(fnum, forml)
        ' Temperature follows the same order as radiation. Imported data comes first, then
        ' scenarios, where the scenario model chooses between the B1/A1B/A2 names and the RCP
        ' 4.5/8.5 names.
        If UseImportedTemperature Then
            forml = translate("csLabel2") & ": " & translate("lbl_imported_data") & " = " & translate(ImportDataPeriodLocalized)

        Else
            If yearx >= 2020 And scenX > 0 Then
                If FutureScenarioModel = FutureScenarioModelType.ipcc Then
                    If scenX = 1 Then
                        forml = translate("csLabel2") & ": scenario B1, year " & Format(yearx, "0")
                    End If
                    If scenX = 2 Then
                        forml = translate("csLabel2") & ": scenario A1B, year " & Format(yearx, "0")
                    End If
                    If scenX = 3 Then
                        forml = translate("csLabel2") & ": scenario A2, year " & Format(yearx, "0")
                    End If


                Else
                    ' Outside the `ipcc` model only `scenX` 2 and 3 have texts here, RCP 4.5 and
                    ' RCP 8.5.
                    If scenX = 2 Then
                        forml = translate("csLabel2") & ": scenario climate-fit.city RCP 4.5, year " & Format(yearx, "0")
                    End If
                    If scenX = 3 Then
                        forml = translate("csLabel2") & ": scenario climate-fit.city RCP 8.5, year " & Format(yearx, "0")
                    End If
                End If

            ElseIf styp = 1 Or styp = 3 Or styp = 10 Then
                forml = translate("csLabel2") & ": " & MeasurementPeriodTemperature
            Else
                ' `Period_Adaption = 0` selects the older 1961–90 temperature period. Any other
                ' value selects 2000–2009.
                If Period_Adaption = 0 Then
                    forml = translate("csLabel2") & ": " & translate("lbl_period_old") & " = 1961-90"
                Else
                    forml = translate("csLabel2") & ": " & translate("lbl_period_new") & " = 2000-2009"
                End If

            End If

        End If


        PrintLine(fnum, forml)

        ' The trailing blank line separates this block from whatever the caller writes next.
        PrintLine(fnum, "")

    End Sub
    ''' <summary>
    ''' Prints only the name, coordinates and region lines and a blank line. This is the same block
    ''' `SetHorMaxComm` prints when `formattyp` is not 35, but here it is printed unconditionally.
    ''' </summary>
    Public Sub SetHorMaxComm1(ByVal fnum As Short, ByVal sname As String, ByVal nstaghflag As Short, ByVal NStatTaFlag As Short, _
                ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, _
                ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, _
                ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal Prn_Strahlungsregion As String, _
                ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, _
                ByVal imp_gh As Short, ByVal taimp As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                ByVal ghmaxF As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, _
                ByVal diffuse_model As Short, ByVal styp As Short, ByVal Period_Adaption As Short, ByVal period_adaptionR As Short)
        PrintLine(fnum, Sprache_output.translate("lbl_sname") & " = " & sname)
        PrintLine(fnum, Sprache_output.translate("lbl_GeoBreDeg") & " = " & Format(latitude, "0.000") & _
                  ", " & Sprache_output.translate("lbl_GeoLaDeg") & " = " & Format(longitude, "0.000") & _
                  ", " & Sprache_output.translate("lbl_altitude") & " = " & Format(altitude, "0"))
        PrintLine(fnum, Sprache_output.translate("lbl_Region") & " = " & Prn_Strahlungsregion)
        PrintLine(fnum, "")
    End Sub



End Module
