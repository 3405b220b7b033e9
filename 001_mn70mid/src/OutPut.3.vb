' Builds the monthly and design-day climate table held in phpp_array and writes it through
' output_x.output_prev. The climate calculation Calculate2 runs once, or five times with seeds 1
' to 5, and each run reduces its hourly results in the shared arrays to monthly means, cold-day
' and hot-day irradiance means, temperature statistics and day-of-year markers. These are added
' into phpp_array and then averaged over the runs. For STyp 1 codes ending in "DN", tabulated
' values from the sia_dry table can replace the computed monthly temperatures and irradiances
' before they are added.
Imports ModelData.globaldefinitions
Imports mn7_output
Imports mn7_dataconnection

Partial Module OutPut

    Sub phppPreCalc_2(ByVal snamex As String)

        Dim ii, i, TempStart, TempEnd, k, kk, anzT As Short
        Dim Tmittel As Single
        Dim MittelT_m(12), TabGk_phpp_sum(14) As Single
        Dim TabGk_k, TabGk_p, TabGk_hp As Boolean
        Dim Ageb As Short
        Dim snowdaysM As Single
        Dim SGHold, SGHold2 As Short
        Dim Tmittel_r, spaceheatday, heatdayssum, TTDayPer_c_sum, TTDayPer_k_sum As Single
        Dim monthPhase As Short
        Dim MittelT(12) As Single
        Dim fx As ModelData.mnd_class1.ParameterSet
        Dim MFT6westAbw, SDMaxM, SDMaxMH As Single
        Dim jj, Anzflag, Anz, Anz2 As Short
        Dim selectSQL, kuerzel, sort As String
        Dim dr As DataRow()
        Dim connection As System.Data.SQLite.SQLiteConnection
        Dim data As Object
        Dim ix As Integer

        ' phpp_array is a running sum across runs, so it must start at zero. Layer 1 of the third
        ' index holds the table that is averaged at the end. Layer 0 holds a few scalar sums.
        For ii = 0 To 15
            For k = 0 To 10
                For kk = 0 To 1
                    phpp_array(k, ii, kk) = 0.0#
                Next
            Next
        Next
        ' The run count is fixed here, before the loop, so setting RandomSeed inside the loop does
        ' not change it. With five runs RandomSeed is left at 5 afterwards, and that value is what
        ' output_prev receives.
        If STyp = 1 Or STyp = 6 Or RandomSeed > 0 Then
            phpp_runs = 1
        Else
            phpp_runs = 5
        End If
        snowdaysM = 0.0#

        ' ------------------------------------------------------
        ' Create sum over all runs and average later
        ' ------------------------------------------------------
        For ii = 1 To phpp_runs

            ' Each of the five runs gets a different seed (1 to 5), so Calculate2 gives a
            ' different realisation whose results are averaged below.
            If phpp_runs = 5 Then RandomSeed = ii
            Tmittel_r = 0.0# : spaceheatday = 0.0# : heatdayssum = 0.0# : TTDayPer_c_sum = 0.0# : TTDayPer_k_sum = 0.0#
            SGF = False
            ' Period_Adaption and Period_AdaptionR are put back after Calculate2. Each run
            ' therefore starts from the same values, and later code sees the values from before
            ' the loop.
            SGHold = Period_Adaption : SGHold2 = Period_AdaptionR ' Temporary Store helpers

            Call Calculate2(snamex)

            Period_Adaption = SGHold : Period_AdaptionR = SGHold2 ' restore values

            ' Variables for the whole year
            For k = 0 To 4
                JahrGkHel(k) = 0.0#
            Next
            For k = 0 To 14
                TabGk_phpp_sum(k) = 0.0#
            Next
            JahrDkHel = 0.0#
            JahrBeam = 0.0#
            ' MittelT_m(12) gathers the sum of the valid monthly means and becomes the annual mean
            ' after the month loop.
            MittelT_m(12) = 0.0#
            For i = 0 To 11 ' Monate

                ' monthPhase shifts the month so that the sine in the next line is -1 at i = 2
                ' (phase 9) and +1 at i = 8 (phase 3). At i = 0 the phase is 7, giving sin(7π/6) =
                ' -0.5. MittelT is then the annual value tti(12) plus 0.6 times half the tti(7) -
                ' tti(1) spread along that curve.
                If i < 5 Then
                    monthPhase = i + 7
                Else : monthPhase = i - 5
                End If
                ' Rule for Mittel temperature
                MittelT(i) = tti(12) + (tti(7) - tti(1)) / 2 * 0.6# * Math.Sin(Math.PI * monthPhase / 6)

                Tmittel = 0.0# : anzT = 0 : MittelT_m(i) = 0.0#
                MonGkHel(0, i) = 0.0# : MonGkHel(1, i) = 0.0# : MonGkHel(2, i) = 0.0#
                MonGkHel(3, i) = 0.0# : MonGkHel(4, i) = 0.0# : MonDkHel(i) = 0.0#
                MonBeam(i) = 0.0#
                For dofm = 0 To DaysPM(i) - 1
                    ' tnr(month, sy(month)) gives the day-of-year offset of the month's first day.
                    ' For example, if March begins at offset 59, its 10th day (dofm = 9) is dofy =
                    ' 68.
                    dofy = dofm + tnr(i + 1, sy(i + 1))
                    ' Check which kind of day is considered
                    TabGk_k = False
                    ' Each day is tested against the first nr_cold_days entries of two cold-day
                    ' lists and the first nr_hot_days entries of the hot-day list. A day may
                    ' belong to more than one list. If a count is 0, its flag stays False.
                    For k = 0 To nr_cold_days - 1
                        If dofy = days_phpps(k) Then
                            TabGk_k = True
                            Exit For
                        End If
                    Next
                    TabGk_p = False
                    For k = 0 To nr_cold_days - 1
                        If dofy = days_phppc(k) Then
                            TabGk_p = True
                            Exit For
                        End If
                    Next
                    TabGk_hp = False
                    For k = 0 To nr_hot_days - 1
                        If dofy = days_phpphot(k) Then
                            TabGk_hp = True
                            Exit For
                        End If
                    Next

                    ' Covers the 24 hours 0 to 23 of the day. Every hour adds to the monthly sums,
                    ' and hours on flagged days also add to the design-day sums.
                    hi = 0
                    Do
                        MonGkHel(0, i) = MonGkHel(0, i) + GkHel(0, dofy, hi)
                        MonGkHel(1, i) = MonGkHel(1, i) + GkHel(1, dofy, hi)
                        MonGkHel(2, i) = MonGkHel(2, i) + GkHel(2, dofy, hi)
                        MonGkHel(3, i) = MonGkHel(3, i) + GkHel(3, dofy, hi)
                        MonGkHel(4, i) = MonGkHel(4, i) + GkHel(4, dofy, hi)
                        MonDkHel(i) = MonDkHel(i) + DkHel(dofy, hi)
                        MonBeam(i) = MonBeam(i) + BnHel(dofy, hi)
                        ' Only irradiance values strictly between -100 and 500 count towards the
                        ' monthly mean temperature. anzT records how many hours were usable.
                        If ird(dofy, hi) > -100 And ird(dofy, hi) < 500 Then
                            ' Inverts the Stefan–Boltzmann law, T = (E/σ)^0.25 with σ = 5.67e-8,
                            ' and converts kelvin to °C. For example, E = 400 gives about 16.4 °C.
                            Tmittel = Tmittel + ((ird(dofy, hi) / 0.0000000567) ^ 0.25 - 273.15)
                            anzT = anzT + 1
                        End If
                        ' winter days phpp
                        If nr_cold_days > 0.5 Then
                            If TabGk_k Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k) = TabGk_phpp_sum(k) + GkHel(k, dofy, hi)
                                Next
                                TTDayPer_k_sum = TTDayPer_k_sum + MittelT(i)
                            End If
                            If TabGk_p Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k + 5) = TabGk_phpp_sum(k + 5) + GkHel(k, dofy, hi)
                                Next
                            End If
                        Else
                            TempStart = hours_phppstarts - 6
                            If TempStart < 0 Then TempStart = 0
                            TempEnd = hours_phppstarts + 5
                            If TempEnd < 23 Then TempEnd = 23
                            If TabGk_k = True And hi >= TempStart And hi <= TempEnd Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k) = TabGk_phpp_sum(k) + GkHel(k, dofy, hi)
                                Next
                            End If
                            TempStart = hours_phppstartc - 6
                            If TempStart < 0 Then TempStart = 0
                            TempEnd = hours_phppstartc + 5
                            If TempEnd < 23 Then TempEnd = 23
                            If TabGk_p = True And hi >= TempStart And hi <= TempEnd Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k + 5) = TabGk_phpp_sum(k + 5) + GkHel(k, dofy, hi)
                                Next
                            End If
                        End If

                        ' Hot days fill slots 10–14 in the same way. They also add the
                        ' Stefan–Boltzmann temperature for every hour, without the range check
                        ' used above, and the curve value MittelT(i).
                        If nr_hot_days > 0.5 Then
                            If TabGk_hp = True Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k + 10) = TabGk_phpp_sum(k + 10) + GkHel(k, dofy, hi)
                                Next
                                Tmittel_r = Tmittel_r + ((ird(dofy, hi) / 0.0000000567) ^ 0.25 - 273.15)
                                TTDayPer_c_sum = TTDayPer_c_sum + MittelT(i)
                            End If
                        Else
                            TempStart = hours_phppstarthot - 6
                            If TempStart < 0 Then TempStart = 0
                            TempEnd = hours_phppstarthot + 5
                            If TempEnd < 23 Then TempEnd = 23
                            If TabGk_hp = True And hi >= TempStart And hi <= TempEnd Then
                                For k = 0 To 4
                                    TabGk_phpp_sum(k + 10) = TabGk_phpp_sum(k + 10) + GkHel(k, dofy, hi)
                                Next
                            End If
                        End If

                        ' Sums heating degree-hours below 20 °C. An hour at 12 °C adds 8.
                        If ta(dofy, hi) < 20 Then
                            spaceheatday = spaceheatday + (20 - ta(dofy, hi))
                        End If
                        hi = hi + 1
                    Loop While hi <= 23
                    ' Counts the days whose daily temperature taday is below 20 °C. Over five runs
                    ' this adds up to five times the count, which is divided back later.
                    If taday(dofy) < 20 Then heatdayssum = heatdayssum + 1
                Next dofm

                ' Dividing by the month's hours turns each sum into the mean hourly value. A
                ' 31-day month divides by 744.
                MonGkHel(0, i) = MonGkHel(0, i) / (DaysPM(i) * 24)
                MonGkHel(1, i) = MonGkHel(1, i) / (DaysPM(i) * 24)
                MonGkHel(2, i) = MonGkHel(2, i) / (DaysPM(i) * 24)
                MonGkHel(3, i) = MonGkHel(3, i) / (DaysPM(i) * 24)
                MonGkHel(4, i) = MonGkHel(4, i) / (DaysPM(i) * 24)
                MonDkHel(i) = MonDkHel(i) / (DaysPM(i) * 24)
                MonBeam(i) = MonBeam(i) / (DaysPM(i) * 24)

                ' The month keeps a mean temperature only when more than half of its hours were
                ' usable (over 372 for 31 days). Otherwise it is flagged -999.
                If anzT > DaysPM(i) * 24 * 0.5# Then
                    MittelT_m(i) = Tmittel / anzT
                Else
                    MittelT_m(i) = -999.0#
                End If

                JahrGkHel(0) = JahrGkHel(0) + MonGkHel(0, i)
                JahrGkHel(1) = JahrGkHel(1) + MonGkHel(1, i)
                JahrGkHel(2) = JahrGkHel(2) + MonGkHel(2, i)
                JahrGkHel(3) = JahrGkHel(3) + MonGkHel(3, i)
                JahrGkHel(4) = JahrGkHel(4) + MonGkHel(4, i)
                JahrDkHel = JahrDkHel + MonDkHel(i)
                JahrBeam = JahrBeam + MonBeam(i)
                ' A flagged month is left out of the annual sum. The check on MittelT_m(12) stops
                ' further additions once the sum itself holds -999.
                If MittelT_m(i) > -999 And MittelT_m(12) > -999 Then
                    MittelT_m(12) = MittelT_m(12) + MittelT_m(i)
                Else
                    MittelT_m(i) = -999.0#
                End If
            Next i
            ' The annual figures are plain means of the twelve monthly means, so every month
            ' weighs the same whatever its length.
            JahrGkHel(0) = JahrGkHel(0) / 12
            JahrGkHel(1) = JahrGkHel(1) / 12
            JahrGkHel(2) = JahrGkHel(2) / 12
            JahrGkHel(3) = JahrGkHel(3) / 12
            JahrGkHel(4) = JahrGkHel(4) / 12
            JahrDkHel = JahrDkHel / 12
            JahrBeam = JahrBeam / 12
            If MittelT_m(12) > -999 Then
                MittelT_m(12) = MittelT_m(12) / 12
            Else
                MittelT_m(12) = -999.0#
            End If
            ' The cold-day and hot-day sums are turned into means per hour over all flagged days.
            ' For 4 cold days the divisor is 96. With a zero count the slots stay 0.
            If nr_cold_days > 0 Then
                For k = 0 To 9
                    TabGk_phpp_sum(k) = TabGk_phpp_sum(k) / (nr_cold_days * 24)
                Next
                TTDayPer_k_sum = TTDayPer_k_sum / (nr_cold_days * 24)
            End If
            If nr_hot_days > 0 Then
                For k = 10 To 14
                    TabGk_phpp_sum(k) = TabGk_phpp_sum(k) / (nr_hot_days * 24)
                Next
                Tmittel_r = Tmittel_r / (nr_hot_days * 24)

                TTDayPer_c_sum = TTDayPer_c_sum / (nr_hot_days * 24)
            End If

            ' jj counts months with tti above 24. SDMaxM and Anz record the warmest month and its
            ' index.
            jj = 0 : Anz = 0 : SDMaxM = -100.0#

            For i = 0 To 11
                If tti(i) > 24 Then jj = jj + 1
                If tti(i) > SDMaxM Then
                    SDMaxM = tti(i) : Anz = i
                End If
            Next

            Anzflag = 0 : MFT6westAbw = 0.0#

            ' With two or more months above 24, MFT6westAbw is the mean daily temperature range
            ' over all their days. Otherwise it is taken over the warmest month and the next
            ' warmer-than-others month.
            If jj >= 2 Then
                For i = 0 To 11
                    If tti(i) > 24 Then
                        For dofm = 0 To DaysPM(i) - 1
                            dofy = dofm + tnr(i + 1, sy(i + 1))
                            MFT6westAbw = MFT6westAbw + (tamaxday(dofy) - taminday(dofy))
                            Anzflag = Anzflag + 1
                        Next dofm
                    End If
                Next i
                MFT6westAbw = MFT6westAbw / Anzflag
            Else
                ' Two warmest months for period

                Anz2 = 0 : SDMaxMH = -100.0#
                ' Picks the warmest month strictly below SDMaxM. If every month equals the
                ' maximum, Anz2 stays 0.
                For i = 0 To 11
                    If tti(i) > SDMaxMH And tti(i) < SDMaxM Then
                        SDMaxMH = tti(i)
                        Anz2 = i
                    End If
                Next
                ' perform for first
                i = Anz
                ' The same day-of-year mapping as above walks every day of the warmest month, then
                ' of month Anz2, adding each daily max-min range. For example, 31 + 30 days gives
                ' Anzflag = 61.
                For dofm = 0 To DaysPM(i) - 1
                    dofy = dofm + tnr(i + 1, sy(i + 1))
                    MFT6westAbw = MFT6westAbw + (tamaxday(dofy) - taminday(dofy))
                    Anzflag = Anzflag + 1
                Next dofm
                i = Anz2
                For dofm = 0 To DaysPM(i) - 1
                    dofy = dofm + tnr(i + 1, sy(i + 1))
                    MFT6westAbw = MFT6westAbw + (tamaxday(dofy) - taminday(dofy))
                    Anzflag = Anzflag + 1
                Next dofm

                MFT6westAbw = MFT6westAbw / Anzflag

            End If


            ' For STyp 1 with a code ending in "DN" and no fixed albedo, tabulated values from
            ' sia_dry overwrite the computed temperatures and radiation. An exception puts the
            ' arrays back as they were, and the run continues.
            If STyp = 1 And Right(SKuerzel, 2) = "DN" And Fix_Albedo = -999 Then
                Dim savedTi As Array = CType(tti.Clone(), Array)
                Dim savedGhi As Array = CType(ghi.Clone(), Array)
                Dim savedGk As Array = CType(MonGkHel.Clone(), Array)
                Dim savedTab As Array = CType(TabGk_phpp_sum.Clone(), Array)
                Dim savedTaminS As Single = taminsiaS, savedTaminT As Single = taminsiaT
                Try
                    connection = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
                    connection.Open()
                    selectSQL = "SELECT * FROM sia_dry"
                    Dim da As New System.Data.SQLite.SQLiteDataAdapter(selectSQL, connection)
                    data = New DataTable("data")
                    da.Fill(data)

                    ' Doubling single quotes keeps the DataTable.Select filter well formed for
                    ' codes that contain an apostrophe.
                    kuerzel = "Kuerzel = '" & Replace(SKuerzel, "'", "''") & "'"
                    sort = "Kuerzel DESC"
                    ' Only the first row of the matching rows, sorted by Kuerzel descending, is
                    ' used.
                    dr = data.Select(kuerzel, sort, DataViewRowState.CurrentRows)
                    If dr.Length > 0 Then

                        'Set air temperature and radiation
                        For i = 0 To 12
                            ' Row layout: tti from column 2 (13 values: 12 months plus the annual
                            ' value), ghi from column 15, then five 12-month irradiance blocks at
                            ' offsets 13, 26, 39, 52 and 65. MonGkHel(0) and ghi read the same
                            ' columns.
                            tti(i) = dr(0)(2 + i)
                            ghi(i) = dr(0)(2 + i + 13)
                            If i < 12 Then
                                MonGkHel(0, i) = dr(0)(2 + i + 13)
                                MonGkHel(1, i) = dr(0)(2 + i + 26)
                                MonGkHel(2, i) = dr(0)(2 + i + 39)
                                MonGkHel(3, i) = dr(0)(2 + i + 52)
                                MonGkHel(4, i) = dr(0)(2 + i + 65)
                            End If
                        Next

                        ' The tabulated cold-day minima and irradiances are used only when four
                        ' cold days are configured. Their k/t column suffixes map onto slots 0–4
                        ' and 5–9, in the same order as the computed sums.
                        If nr_cold_days = 4 Then
                            taminsiaS = dr(0)("ttmink")
                            taminsiaT = dr(0)("ttmint")
                            TabGk_phpp_sum(4) = dr(0)("gknk") : TabGk_phpp_sum(9) = dr(0)("gknt")
                            TabGk_phpp_sum(1) = dr(0)("gkek") : TabGk_phpp_sum(6) = dr(0)("gket")
                            TabGk_phpp_sum(2) = dr(0)("gksk") : TabGk_phpp_sum(7) = dr(0)("gkst")
                            TabGk_phpp_sum(3) = dr(0)("gkwk") : TabGk_phpp_sum(8) = dr(0)("gkwt")
                            TabGk_phpp_sum(0) = dr(0)("gkhk") : TabGk_phpp_sum(5) = dr(0)("gkht")
                        End If ' nr_cold_days
                    End If ' dr
                Catch ex As Exception
                    ' Array.Copy over the whole Length also restores the two-dimensional MonGkHel
                    ' in row-major order.
                    Array.Copy(savedTi, tti, savedTi.Length)
                    Array.Copy(savedGhi, ghi, savedGhi.Length)
                    Array.Copy(savedGk, MonGkHel, savedGk.Length)
                    Array.Copy(savedTab, TabGk_phpp_sum, savedTab.Length)
                    taminsiaS = savedTaminS : taminsiaT = savedTaminT
                Finally
                    If connection IsNot Nothing Then connection.Close()
                End Try

            End If


            ' Row 0 holds location values plus the daily range from above, summed per run and
            ' averaged after the loop.
            phpp_array(0, 1, 1) = phpp_array(0, 1, 1) + latitude
            phpp_array(0, 3, 1) = phpp_array(0, 3, 1) + longitude
            phpp_array(0, 5, 1) = phpp_array(0, 5, 1) + altitude
            phpp_array(0, 9, 1) = phpp_array(0, 9, 1) + MFT6westAbw

            For k = 0 To 11

                phpp_array(1, k, 1) = phpp_array(1, k, 1) + tti(k)

            Next
            phpp_array(1, 12, 1) = phpp_array(1, 12, 1) + taminsiaS
            phpp_array(1, 13, 1) = phpp_array(1, 13, 1) + taminsiaT
            phpp_array(1, 14, 1) = phpp_array(1, 14, 1) + tamax_phpp

            ' Rows 2 to 6 each take one GkHel index: 12 monthly means in columns 0–11, then the
            ' first cold list, the second cold list and the hot-day mean in columns 12–14. Row 2
            ' uses index 4 (slots 4, 9, 14), and row 6 uses index 0 (slots 0, 5, 10).
            For k = 0 To 11
                phpp_array(2, k, 1) = phpp_array(2, k, 1) + MonGkHel(4, k)
            Next
            phpp_array(2, 12, 1) = phpp_array(2, 12, 1) + TabGk_phpp_sum(4)
            phpp_array(2, 13, 1) = phpp_array(2, 13, 1) + TabGk_phpp_sum(9)
            phpp_array(2, 14, 1) = phpp_array(2, 14, 1) + TabGk_phpp_sum(14)

            For k = 0 To 11
                phpp_array(3, k, 1) = phpp_array(3, k, 1) + MonGkHel(1, k)
            Next
            phpp_array(3, 12, 1) = phpp_array(3, 12, 1) + TabGk_phpp_sum(1)
            phpp_array(3, 13, 1) = phpp_array(3, 13, 1) + TabGk_phpp_sum(6)
            phpp_array(3, 14, 1) = phpp_array(3, 14, 1) + TabGk_phpp_sum(11)

            For k = 0 To 11
                phpp_array(4, k, 1) = phpp_array(4, k, 1) + MonGkHel(2, k)
            Next
            phpp_array(4, 12, 1) = phpp_array(4, 12, 1) + TabGk_phpp_sum(2)
            phpp_array(4, 13, 1) = phpp_array(4, 13, 1) + TabGk_phpp_sum(7)
            phpp_array(4, 14, 1) = phpp_array(4, 14, 1) + TabGk_phpp_sum(12)


            For k = 0 To 11
                phpp_array(5, k, 1) = phpp_array(5, k, 1) + MonGkHel(3, k)
            Next
            phpp_array(5, 12, 1) = phpp_array(5, 12, 1) + TabGk_phpp_sum(3)
            phpp_array(5, 13, 1) = phpp_array(5, 13, 1) + TabGk_phpp_sum(8)
            phpp_array(5, 14, 1) = phpp_array(5, 14, 1) + TabGk_phpp_sum(13)


            For k = 0 To 11
                phpp_array(6, k, 1) = phpp_array(6, k, 1) + MonGkHel(0, k)
            Next
            phpp_array(6, 12, 1) = phpp_array(6, 12, 1) + TabGk_phpp_sum(0)
            phpp_array(6, 13, 1) = phpp_array(6, 13, 1) + TabGk_phpp_sum(5)
            phpp_array(6, 14, 1) = phpp_array(6, 14, 1) + TabGk_phpp_sum(10)


            ' Row 7 takes the monthly tdi values, followed by the cold-day and hot-day counts.
            For k = 0 To 11
                phpp_array(7, k, 1) = phpp_array(7, k, 1) + tdi(k)
            Next
            phpp_array(7, 12, 1) = phpp_array(7, 12, 1) + nr_cold_days
            phpp_array(7, 13, 1) = phpp_array(7, 13, 1) + nr_cold_days
            phpp_array(7, 14, 1) = phpp_array(7, 14, 1) + nr_hot_days

            ' Row 8 holds the monthly means from the Stefan–Boltzmann temperature. A -999 flag is
            ' averaged like any other number.
            For k = 0 To 11
                phpp_array(8, k, 1) = phpp_array(8, k, 1) + MittelT_m(k)
            Next

            ' Days of year near the year end are stored as negative numbers so that averaging
            ' across runs does not split across New Year. In the north this applies to the minima;
            ' in the south it applies to dofyMax. For example, runs at 360, 362, 364, 2 and 4
            ' become -5, -3, -1, 2 and 4, with a mean of -0.6, which is restored to 364.4 after
            ' the loop.
            If latitude > 0 Then
                If dofyMin > 185 Then
                    phpp_array(8, 12, 1) = phpp_array(8, 12, 1) + (dofyMin - 365)
                Else
                    phpp_array(8, 12, 1) = phpp_array(8, 12, 1) + dofyMin
                End If
                ' temp min
                If dofyTMin > 185 Then
                    phpp_array(8, 13, 1) = phpp_array(8, 13, 1) + (dofyTMin - 365)
                Else
                    phpp_array(8, 13, 1) = phpp_array(8, 13, 1) + dofyTMin
                End If
                ' temp max
                phpp_array(8, 14, 1) = phpp_array(8, 14, 1) + dofyMax
            Else
                phpp_array(8, 12, 1) = phpp_array(8, 12, 1) + dofyMin
                phpp_array(8, 13, 1) = phpp_array(8, 13, 1) + dofyTMin ' temp min
                If dofyMax > 185 Then
                    phpp_array(8, 14, 1) = phpp_array(8, 14, 1) + (dofyMax - 365)
                Else
                    phpp_array(8, 14, 1) = phpp_array(8, 14, 1) + dofyMax
                End If
            End If

            phpp_array(9, 0, 1) = phpp_array(9, 0, 1) + DJh12(12)
            phpp_array(9, 2, 1) = phpp_array(9, 2, 1) + DJh24(12)
            phpp_array(9, 3, 1) = phpp_array(9, 3, 1) + t12min

            ' Gives percentages of the night-cooling counts. When there are no counts at all, -999
            ' is added so that no division by zero occurs.
            If nightcoolNotposs + nightcoolposs > 0 Then
                phpp_array(9, 4, 1) = phpp_array(9, 4, 1) + (100 * nightcoolposs) / (nightcoolNotposs + nightcoolposs)
                phpp_array(10, 4, 1) = phpp_array(10, 4, 1) + (100 * nightcoolNotposs2) / (nightcoolNotposs + nightcoolposs)
            Else
                phpp_array(9, 4, 1) = phpp_array(9, 4, 1) + (-999)
                phpp_array(10, 4, 1) = phpp_array(10, 4, 1) + (-999)
            End If
            snowdaysM = snowdaysM + snowdaysMorning
            ' Layer 0 collects the per-run scalars: the hot-day mean temperature, the heating
            ' degree-hours, the heating-day count and the two curve-temperature means.
            phpp_array(0, 0, 0) = phpp_array(0, 0, 0) + Tmittel_r
            phpp_array(1, 0, 0) = phpp_array(1, 0, 0) + spaceheatday
            phpp_array(2, 0, 0) = phpp_array(2, 0, 0) + heatdayssum
            phpp_array(3, 0, 0) = phpp_array(3, 0, 0) + TTDayPer_c_sum
            phpp_array(4, 0, 0) = phpp_array(4, 0, 0) + TTDayPer_k_sum
            phpp_array(10, 14, 0) = phpp_array(10, 14, 0) + tt_din
        Next

        ' phpp only
        For ii = 0 To 15
            ' Only layer 1, the 11 x 16 table, plus the layer-0 cells filled above are divided by
            ' the run count. Other layer-0 cells keep their values.
            For k = 0 To 10
                phpp_array(k, ii, 1) = phpp_array(k, ii, 1) / phpp_runs
            Next
        Next
        phpp_array(10, 14, 0) = phpp_array(10, 14, 0) / phpp_runs
        For ii = 0 To 4
            phpp_array(ii, 0, 0) = phpp_array(ii, 0, 0) / phpp_runs

        Next
        ' A negative averaged day of year is moved back into range, for example -0.6 becomes
        ' 364.4.
        If phpp_array(8, 12, 1) < 0 Then phpp_array(8, 12, 1) = phpp_array(8, 12, 1) + 365
        If phpp_array(8, 13, 1) < 0 Then phpp_array(8, 13, 1) = phpp_array(8, 13, 1) + 365
        If phpp_array(8, 14, 1) < 0 Then phpp_array(8, 14, 1) = phpp_array(8, 14, 1) + 365

        ' snowdaysMorning is overwritten by the mean over the runs, so output_prev receives the
        ' averaged value.
        snowdaysM = snowdaysM / phpp_runs
        snowdaysMorning = snowdaysM
        Ageb = 6
        ' Ageb is set to 6 just before, so only the STyp and code checks decide. Tabulated DN
        ' values and STyp 6 are left unscaled.
        If Not (STyp = 1 And Right(SKuerzel, 2) = "DN") And Not STyp = 6 And Ageb = 6 Then
            If nr_cold_days = 4 Then
                ' Linear corrections apply only for exactly 4 cold days and 2 hot days. For
                ' example, a cold minimum of -10 becomes 0.345 - 10.209 = -9.864, and a hot value
                ' of 30 becomes -3.16 + 31.221 = 28.061.
                phpp_array(1, 12, 1) = 0.345 + phpp_array(1, 12, 1) * 1.0209 ' temp correction for annual minimum
                phpp_array(1, 13, 1) = 2.09 + phpp_array(1, 13, 1) * 0.9133
            End If ' night cold days
            If nr_hot_days = 2 Then
                phpp_array(1, 14, 1) = -3.16 + phpp_array(1, 14, 1) * 1.0407
            End If ' day hot days
        End If

        ' ----------------------------------------
        ' New Style (f42)
        fx = New ModelData.mnd_class1.ParameterSet
        ' After Initialize, the 45 values ParamX(0) to ParamX(44) are copied into fx.fd, which is
        ' passed on to output_prev.
        fx.Initialize()
        For ix = 0 To 44
            fx.fd(ix) = ParamX(ix)
        Next

        ' Hands the averaged results and settings to output_prev, with the target file montemp.prn
        ' inside outputdir. Ta_extr appears twice in the argument list.
        Call output_x.output_prev(latitude, longitude, altitude, Formattyp, outputdir + "montemp.prn", DRYNr, StraMonIndex, TempIndex, SName, NStatGhFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSDFlag, NStatRDFlag, FlNeigDeg, FlAziDeg, nr_cold_days, nr_hot_days, phpp_means_hot, phpp_means_cold, Prn_Strahlungsregion, Ta_extr, gh_extr, RandomSeed, phpp_runs, imp_gh, imp_ta, SIndex, bn_quality, gh_quality_Ip, gh_qualityM, gh_variabilityM, gk_quality, tt_quality_Ip, gh_trendM, SHF, SHHF, SHHIF, GhMaxF, Fix_Albedo, STyp, Period_Adaption, Period_AdaptionR, Language, yearx, SHFGT5, lokal, snmax, snowdaysMorning, datadir, cdhcrit, hdhcrit_low, hdhcrit_up, phpp_type, Ta_extr, Ta_year, WindIndex, DruckIndex, useranz, fx, SKuerzel, taminsia, IZZone, IZRM)

    End Sub

End Module
