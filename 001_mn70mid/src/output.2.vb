Imports ModelData
Imports ModelData.globaldefinitions
Imports mn7_dataconnection
Imports mn7_output

Partial Module OutPut

    ''' <summary>
    ''' Averages several generated weather years into monthly and design-day climate figures for
    ''' phpp_array. Column 0 holds the generated-only pass and column 1 the pass that may use
    ''' reference values, before both are handed to output_prev.
    ''' </summary>
    Public Sub phppPreCalc(ByVal snamex As String)

        ' Loop counters and day indices are Short. dofm, dofy and hi, used below, are not declared
        ' in this method, so the values they hold live outside it and are assigned here.
        Dim monat, helio, messstelle, year, counter, counter2, dofyx As Short
        Dim tref As Single
        ' tmonref holds thirteen sky temperatures: months 0 to 11, with the annual mean at index
        ' 12. kline holds fifteen design-day irradiances, three sets of five orientations.
        Dim tmonref(12), kline(14) As Single
        ' Eleven rows by sixteen columns for both passes are cleared, because every later step
        ' adds into them with +=.
        For monat = 0 To 15
            ' The bounds match every write below: rows 0 to 10, columns 0 to 15, and index 0 or 1
            ' for the pass.
            For counter = 0 To 10
                For counter2 = 0 To 1
                    phpp_array(counter, monat, counter2) = 0
                Next
            Next
        Next
        ' Station types 1 and 6, or a fixed seed, give a single run; otherwise five seeded years
        ' are averaged. phpp_runs is fixed here, so changing RandomSeed inside the loops does not
        ' change the run count.
        If (STyp = 1 Or STyp = 6 Or RandomSeed > 0) Then
            ' phpp_runs is also the divisor that turns the run sums into means in both columns,
            ' and it is passed on to output_prev.
            phpp_runs = 1
        Else
            phpp_runs = 5
        End If


        ' SGHold and SGHold2 keep Period_Adaption and Period_AdaptionR so they can be put back
        ' after each Calculate2 call in either pass.
        Dim SGHold, SGHold2 As Short
        ' bearbflaec marks a day of the first cold set. Its partners bearbflaek and bearbflah are
        ' declared per day inside the loops below.
        Dim bearbflaec As Boolean
        Dim anzz As Short

        ' The first pass fills column 0 of phpp_array from generated data only. Station types 1
        ' and 6 skip it, so their column 0 stays zero.
        If Not (STyp = 1 Or STyp = 6) Then


            ' Hemisphere-dependent settings for the first pass only. The southern case swaps the 0
            ' and 2 values; the second pass uses the values set after the first loop.
            If latitude > 0 Then
                Ta_WiMo = 0
                Ta_SoMo = 2
                Gh_WiMo = 0
                Gh_SoMo = 2
                Ta_extr = 3
                gh_extr = 3
                Ta_year = 1
                Gh_year = 1
            Else
                Ta_WiMo = 2
                Ta_SoMo = 0
                Gh_WiMo = 2
                Gh_SoMo = 0
                Ta_extr = 3
                gh_extr = 3
                Ta_year = 1
                Gh_year = 1
            End If

            ' Each run regenerates a year, reduces it to monthly, annual and design-day figures,
            ' and adds them into column 0. The division by phpp_runs happens once, after the loop.
            For year = 1 To phpp_runs

                ' Seeds 1 to phpp_runs make every run reproducible. The second pass reseeds with
                ' the same values, so both passes average the same generated years.
                If phpp_runs = 5 Then RandomSeed = year
                ' SGF is cleared before each Calculate2 call, here and in the second pass.
                SGF = False

                ' Period_Adaption and Period_AdaptionR are saved and restored around Calculate2,
                ' so every run starts from the same settings.
                SGHold = Period_Adaption
                SGHold2 = Period_AdaptionR
                ' GkHel, DkHel, BnHel, ird, tti, tdi, tamaxday, taminday and the other values
                ' reduced below are read only after this call. Each run's reduction therefore
                ' works on whatever state this call leaves.
                Calculate2(snamex)

                Period_Adaption = SGHold
                Period_AdaptionR = SGHold2

                ' The annual, design-day and monthly accumulators are reset at the start of every
                ' run because each is built with +=. Without this, sums from earlier runs would
                ' carry over into later ones.
                For helio = 0 To 4
                    JahrGkHel(helio) = 0
                Next
                For helio = 0 To 14
                    kline(helio) = 0
                Next
                JahrDkHel = 0
                JahrBeam = 0
                ' tmonref(12) starts at 0 so it can collect the sum of the valid monthly sky
                ' temperatures.
                tmonref(12) = 0
                For monat = 0 To 11
                    ' tref sums sky temperatures and messstelle counts the usable hours. Both
                    ' start again for each month.
                    tref = 0
                    messstelle = 0
                    tmonref(monat) = 0
                    MonGkHel(0, monat) = 0
                    MonGkHel(1, monat) = 0
                    MonGkHel(2, monat) = 0
                    MonGkHel(3, monat) = 0
                    MonGkHel(4, monat) = 0
                    MonDkHel(monat) = 0
                    MonBeam(monat) = 0
                    ' dofy offsets the day within the month by the tnr entry for the one-based
                    ' month number monat + 1. dofy then indexes every daily and hourly array
                    ' below.
                    For dofm = 0 To (DaysPM(monat) - 1)
                        dofy = dofm + tnr(monat + 1, sy(monat + 1))
                        ' bearbflaec is declared outside the day loop, so it has to be reset
                        ' explicitly for each day.
                        bearbflaec = False

                        ' A day belongs to a design set if it appears in the first nr_cold_days
                        ' entries of days_phpps or days_phppc, or the first nr_hot_days entries of
                        ' days_phpphot. CShort rounds the count, and a count below one gives an
                        ' empty scan.
                        For dofyx = 0 To (CShort(nr_cold_days - 1))
                            ' The match is exact on the day index, so a day listed more than once
                            ' in days_phpps still only sets the flag.
                            If (dofy = days_phpps(dofyx)) Then
                                bearbflaec = True
                                Exit For
                            End If
                        Next

                        ' Because it is declared with an initializer inside the loop, VB resets it
                        ' to False on every day. A Dim without an initializer would keep the
                        ' previous day's value.
                        Dim bearbflaek As Boolean = False
                        For dofyx = 0 To (CShort(nr_cold_days - 1))
                            If (dofy = days_phppc(dofyx)) Then
                                bearbflaek = True
                                Exit For
                            End If
                        Next

                        Dim bearbflah As Boolean = False
                        For dofyx = 0 To (CShort(nr_hot_days - 1))
                            If (dofy = days_phpphot(dofyx)) Then
                                bearbflah = True
                                Exit For
                            End If
                        Next

                        ' Daily sums are cleared before the hourly loop adds into them, and they
                        ' are divided by 24 after it.
                        DayGkHel(0, dofy) = 0
                        DayGkHel(1, dofy) = 0
                        DayGkHel(2, dofy) = 0
                        DayGkHel(3, dofy) = 0
                        DayGkHel(4, dofy) = 0
                        DayDkHel(dofy) = 0
                        DayBeam(dofy) = 0

                        ' All 24 hours feed the monthly and daily sums, whatever the design-day
                        ' selection.
                        For hi = 0 To 23
                            ' Five orientations, indices 0 to 4, are summed side by side with
                            ' diffuse and beam irradiance.
                            MonGkHel(0, monat) += GkHel(0, dofy, hi)
                            MonGkHel(1, monat) += GkHel(1, dofy, hi)
                            MonGkHel(2, monat) += GkHel(2, dofy, hi)
                            MonGkHel(3, monat) += GkHel(3, dofy, hi)
                            MonGkHel(4, monat) += GkHel(4, dofy, hi)
                            MonDkHel(monat) += DkHel(dofy, hi)
                            MonBeam(monat) += BnHel(dofy, hi)

                            DayGkHel(0, dofy) += GkHel(0, dofy, hi)
                            DayGkHel(1, dofy) += GkHel(1, dofy, hi)
                            DayGkHel(2, dofy) += GkHel(2, dofy, hi)
                            DayGkHel(3, dofy) += GkHel(3, dofy, hi)
                            DayGkHel(4, dofy) += GkHel(4, dofy, hi)
                            DayDkHel(dofy) += DkHel(dofy, hi)
                            DayBeam(dofy) += BnHel(dofy, hi)

                            If ((ird(dofy, hi) > -100.0F) And (ird(dofy, hi) < 500.0F)) Then
                                ' Sky temperature from longwave irradiance by inverting
                                ' Stefan-Boltzmann, T = (L / 5.67E-08)^0.25 - 273.15. For example,
                                ' 300 W/m² gives about 269.7 K, which is -3.45 °C. Only readings
                                ' strictly between -100 and 500 are counted.
                                tref += ((ird(dofy, hi) / 5.67E-08) ^ 0.25 - 273.15)
                                messstelle += 1
                            End If

                            ' With calendar design days, all 24 hours of each chosen day are
                            ' summed. Entries 0 to 4 hold the first cold set, 5 to 9 the second,
                            ' and 10 to 14 the hot set, one per orientation.
                            If nr_cold_days > 0.5 Then       'We have days from the calendar
                                ' Calendar mode takes every hour of a selected day. The hour
                                ' window below is used only when nr_cold_days is 0.5 or less.
                                If (bearbflaec) Then
                                    For helio = 0 To 4
                                        kline(helio) += GkHel(helio, dofy, hi)
                                    Next
                                End If
                                If (bearbflaek) Then
                                    For helio = 0 To 4
                                        kline(helio + 5) += GkHel(helio, dofy, hi)
                                    Next
                                End If
                            Else

                                ' In window mode, p1 is the start hour less six, floored at 0. A
                                ' start of 3 gives p1 = 0, and a start of 10 gives p1 = 4.
                                Dim p1, p2 As Short
                                p1 = CShort(hours_phppstarts - 6)
                                If p1 < 0 Then p1 = 0
                                p2 = CShort(hours_phppstarts + 5)
                                If p2 < 23 Then p2 = 23

                                ' A selected day adds only its hours from p1 to p2. A day that is
                                ' not selected never adds anything to kline.
                                If (bearbflaec And (hi >= p1) And (hi <= p2)) Then
                                    For helio = 0 To 4
                                        kline(helio) += GkHel(helio, dofy, hi)
                                    Next
                                End If


                                ' The second cold set gets its own window, built from
                                ' hours_phppstartc in the same way.
                                p1 = CShort(hours_phppstartc - 6)
                                If p1 < 0 Then p1 = 0
                                p2 = CShort(hours_phppstartc + 5)
                                If p2 < 23 Then p2 = 23

                                If (bearbflaek And (hi >= p1) And (hi <= p2)) Then
                                    For helio = 0 To 4
                                        kline(helio + 5) += GkHel(helio, dofy, hi)
                                    Next
                                End If

                            End If


                            ' The hot set chooses between calendar and window mode by nr_hot_days
                            ' alone, independent of the cold setting.
                            If nr_hot_days > 0.5 Then       'We have days from the calendar
                                If (bearbflah) Then
                                    For helio = 0 To 4
                                        kline(helio + 10) += GkHel(helio, dofy, hi)
                                    Next
                                End If
                            Else

                                Dim p1, p2 As Short
                                ' The hot-set window starts from hours_phppstarthot, with the same
                                ' six-hour lead and the same floor at 0.
                                p1 = CShort(hours_phppstarthot - 6)
                                If p1 < 0 Then p1 = 0
                                p2 = CShort(hours_phppstarthot + 5)
                                If p2 < 23 Then p2 = 23

                                If (bearbflah And (hi >= p1) And (hi <= p2)) Then
                                    For helio = 0 To 4
                                        kline(helio + 10) += GkHel(helio, dofy, hi)
                                    Next
                                End If
                            End If



                        Next


                        ' Dividing by 24 turns each daily sum into the mean hourly irradiance of
                        ' that day.
                        DayGkHel(0, dofy) /= 24
                        DayGkHel(1, dofy) /= 24
                        DayGkHel(2, dofy) /= 24
                        DayGkHel(3, dofy) /= 24
                        DayGkHel(4, dofy) /= 24
                        DayDkHel(dofy) /= 24
                        DayBeam(dofy) /= 24

                    Next


                    ' The hourly sum divided by all hours of the month gives the mean irradiance.
                    ' For example, January divides by 31 × 24 = 744.
                    MonGkHel(0, monat) /= DaysPM(monat) * 24
                    MonGkHel(1, monat) /= DaysPM(monat) * 24
                    MonGkHel(2, monat) /= DaysPM(monat) * 24
                    MonGkHel(3, monat) /= DaysPM(monat) * 24
                    MonGkHel(4, monat) /= DaysPM(monat) * 24
                    MonDkHel(monat) /= DaysPM(monat) * 24
                    MonBeam(monat) /= DaysPM(monat) * 24

                    ' A month gets a sky temperature only if more than half its hours were usable.
                    ' For a 31-day month that is more than 372 of 744 hours; otherwise the month
                    ' is marked -999.
                    If messstelle > (DaysPM(monat) * 24 * 0.5) Then
                        ' For example, 400 usable hours summing to -2000 give a monthly sky
                        ' temperature of -5 °C.
                        tmonref(monat) = tref / messstelle
                    Else
                        tmonref(monat) = -999
                    End If
                    ' The annual sums take the monthly means that were already averaged, so each
                    ' month counts once regardless of its length.
                    JahrGkHel(0) += MonGkHel(0, monat)
                    JahrGkHel(1) += MonGkHel(1, monat)
                    JahrGkHel(2) += MonGkHel(2, monat)
                    JahrGkHel(3) += MonGkHel(3, monat)
                    JahrGkHel(4) += MonGkHel(4, monat)
                    JahrDkHel += MonDkHel(monat)
                    JahrBeam += MonBeam(monat)
                    ' Only a valid month is added to the annual sky-temperature sum. A month
                    ' marked -999 stays out of the sum and keeps its marker.
                    If (tmonref(monat) > -999) And (tmonref(12) > -999) Then
                        tmonref(12) += tmonref(monat)
                    Else
                        tmonref(monat) = -999
                    End If

                Next


                ' The annual figure is the plain mean of the twelve monthly means and is not
                ' weighted by month length.
                JahrGkHel(0) /= 12
                JahrGkHel(1) /= 12
                JahrGkHel(2) /= 12
                JahrGkHel(3) /= 12
                JahrGkHel(4) /= 12
                JahrDkHel /= 12
                JahrBeam /= 12
                ' The running total is divided only when it is above -999; otherwise the annual
                ' value is marked missing.
                If (tmonref(12) > -999) Then
                    tmonref(12) /= 12
                Else
                    tmonref(12) = -999
                End If
                For counter = 0 To 9
                    ' Design-day sums become mean hourly irradiance over all hours of the selected
                    ' days. For example, four cold days divide by 96.
                    kline(counter) /= nr_cold_days * 24
                Next
                ' For example, two hot days divide each hot-set sum by 48.
                For counter = 10 To 14
                    kline(counter) /= nr_hot_days * 24
                Next

                ' wwarm starts at -100, so the first month warmer than that becomes the warmest
                ' month.
                Dim mounthswaerme As Short = 0
                Dim warmmonx As Short = 0
                Dim wwarm As Single = -100
                ' Counts months with a mean above 24 °C and finds the warmest month. A tie keeps
                ' the earlier month.
                For monat = 0 To 11
                    ' The test is strict, so a month at exactly 24 °C is not counted.
                    If tti(monat) > 24 Then mounthswaerme += 1
                    If (tti(monat) > wwarm) Then
                        wwarm = tti(monat)
                        warmmonx = monat
                    End If
                Next

                ' tagedif counts the days whose range went into temp_s, and it becomes the divisor
                ' afterward.
                Dim tagedif As Short = 0
                Dim temp_s As Single = 0
                ' temp_s is the mean daily range (max minus min) over all days of months above 24
                ' °C. With fewer than two such months, the warmest and next warmest months are
                ' used instead.
                If mounthswaerme >= 2 Then
                    For monat = 0 To 11
                        If tti(monat) > 24 Then
                            For dofm = 0 To (DaysPM(monat) - 1)
                                dofy = dofm + tnr(monat + 1, sy(monat + 1))
                                temp_s += tamaxday(dofy) - taminday(dofy)
                                tagedif += 1
                            Next
                        End If
                    Next
                    ' With two or more qualifying months, tagedif is at least the total day count
                    ' of those months, so the divisor is not zero.
                    temp_s = temp_s / tagedif
                Else
                    Dim warmmenx As Short = 0
                    Dim dwarm As Single = -100
                    For monat = 0 To 11
                        ' The next warmest month must be strictly cooler than the warmest. If no
                        ' month qualifies, warmmenx stays 0 and January is used.
                        If (tti(monat) > dwarm) And (tti(monat) < wwarm) Then
                            dwarm = tti(monat)
                            warmmenx = monat
                        End If
                    Next
                    ' monat is reused to pick the chosen months, so the month loop variable is
                    ' overwritten here.
                    monat = warmmonx
                    For dofm = 0 To (DaysPM(monat) - 1)
                        dofy = dofm + tnr(monat + 1, sy(monat + 1))
                        temp_s += tamaxday(dofy) - taminday(dofy)
                        tagedif += 1
                    Next
                    ' If no month was strictly cooler than the warmest, warmmenx stays 0. When the
                    ' warmest month is also January, January's days are counted twice, which
                    ' leaves the mean unchanged.
                    monat = warmmenx

                    For dofm = 0 To (DaysPM(monat) - 1)
                        dofy = dofm + tnr(monat + 1, sy(monat + 1))
                        temp_s += tamaxday(dofy) - taminday(dofy)
                        tagedif += 1
                    Next
                    temp_s = temp_s / tagedif
                End If

                ' This call comes after this run's monthly and design figures are computed, and
                ' before rowX_hi, rowX_low and the other values below are copied into phpp_array.
                calc_phpp8_cooling_loads()

                ' Row 0 carries the location and the summer daily range. Like every cell, it is
                ' summed over the runs and divided by phpp_runs, so a value that is the same in
                ' each run comes back unchanged.
                phpp_array(0, 1, 0) += latitude
                phpp_array(0, 3, 0) += longitude
                phpp_array(0, 5, 0) += altitude
                phpp_array(0, 9, 0) += temp_s
                For monat = 0 To 11
                    ' Row 1 holds the monthly mean temperatures in columns 0 to 11 and the design
                    ' temperatures in columns 12 to 15.
                    phpp_array(1, monat, 0) += tti(monat)
                Next
                ' Column 12 takes the first-set design minimum and column 13 the second-set
                ' minimum.
                phpp_array(1, 12, 0) += taminsiaS
                phpp_array(1, 13, 0) += taminsiaT
                ' In format 24, column 14 holds the hot design maximum, and column 15 of this row
                ' stays at zero from the clear at the start.
                If (Formattyp = 24) Then
                    phpp_array(1, 14, 0) += tamax_phpp
                Else
                    ' Outside format 24, columns 14 and 15 carry the rowX_hi and rowX_low value
                    ' for this row instead of a hot-day figure.
                    phpp_array(1, 14, 0) += rowX_hi(0)
                    phpp_array(1, 15, 0) += rowX_low(0)
                End If


                ' Rows 2 to 6 take orientations 4, 1, 2, 3 and 0 in that order. The hot, cold and
                ' first cold design values follow the same mapping with offsets 10, 5 and 0.
                For monat = 0 To 11
                    ' Row 2's monthly values come from orientation 4. Columns 12 to 14 take
                    ' kline(4), kline(9) and kline(14), which is the same orientation in each of
                    ' the three design sets.
                    phpp_array(2, monat, 0) += MonGkHel(4, monat)
                Next
                phpp_array(2, 12, 0) += kline(4)
                phpp_array(2, 13, 0) += kline(9)
                If (Formattyp = 24) Then
                    phpp_array(2, 14, 0) += kline(14)
                Else
                    phpp_array(2, 14, 0) += rowX_hi(1)
                    phpp_array(2, 15, 0) += rowX_low(1)
                End If
                For monat = 0 To 11
                    phpp_array(3, monat, 0) += MonGkHel(1, monat)
                Next
                phpp_array(3, 12, 0) += kline(1)
                phpp_array(3, 13, 0) += kline(6)
                If (Formattyp = 24) Then
                    phpp_array(3, 14, 0) += kline(11)
                Else
                    phpp_array(3, 14, 0) += rowX_hi(2)
                    phpp_array(3, 15, 0) += rowX_low(2)
                End If


                For monat = 0 To 11
                    phpp_array(4, monat, 0) += MonGkHel(2, monat)
                Next
                phpp_array(4, 12, 0) += kline(2)
                phpp_array(4, 13, 0) += kline(7)
                If (Formattyp = 24) Then
                    phpp_array(4, 14, 0) += kline(12)
                Else
                    phpp_array(4, 14, 0) += rowX_hi(3)
                    phpp_array(4, 15, 0) += rowX_low(3)
                End If

                For monat = 0 To 11
                    phpp_array(5, monat, 0) += MonGkHel(3, monat)
                Next
                phpp_array(5, 12, 0) += kline(3)
                phpp_array(5, 13, 0) += kline(8)
                If (Formattyp = 24) Then
                    phpp_array(5, 14, 0) += kline(13)
                Else
                    phpp_array(5, 14, 0) += rowX_hi(4)
                    phpp_array(5, 15, 0) += rowX_low(4)
                End If


                For monat = 0 To 11
                    phpp_array(6, monat, 0) += MonGkHel(0, monat)
                Next
                phpp_array(6, 12, 0) += kline(0)
                phpp_array(6, 13, 0) += kline(5)
                If (Formattyp = 24) Then
                    phpp_array(6, 14, 0) += kline(10)
                Else
                    phpp_array(6, 14, 0) += rowX_hi(5)
                    phpp_array(6, 15, 0) += rowX_low(5)
                End If

                ' Row 7 holds tdi for each month and the design-day counts in the design columns.
                For monat = 0 To 11
                    phpp_array(7, monat, 0) += tdi(monat)
                Next
                ' Both cold design columns record the same day count.
                phpp_array(7, 12, 0) += nr_cold_days
                phpp_array(7, 13, 0) += nr_cold_days
                If (Formattyp = 24) Then
                    phpp_array(7, 14, 0) += nr_hot_days
                Else
                    phpp_array(7, 14, 0) += rowX_hi(6)
                    phpp_array(7, 15, 0) += rowX_low(6)
                End If

                ' Row 8 takes the monthly sky temperatures, -999 markers included, and the days of
                ' year of the extremes in columns 12 to 14.
                For monat = 0 To 11
                    phpp_array(8, monat, 0) += tmonref(monat)
                Next
                If (latitude > 0) Then
                    ' Northern winter minima can fall on either side of the new year, so late
                    ' dates are shifted negative before summing across runs. For example, runs on
                    ' day 358 and day 10 become -7 and 10, which average to 1.5 instead of 184.
                    ' The sign is undone after averaging.
                    If dofyMin > 185 Then
                        phpp_array(8, 12, 0) += (dofyMin - 365)
                    Else
                        phpp_array(8, 12, 0) += dofyMin
                    End If
                    If dofyTMin > 185 Then
                        phpp_array(8, 13, 0) += (dofyTMin - 365)
                    Else
                        phpp_array(8, 13, 0) += dofyTMin
                    End If
                    ' In the north, the day of the maximum is summed unshifted. The southern
                    ' branch instead shifts the maximum and leaves both minima unshifted.
                    phpp_array(8, 14, 0) += dofyMax
                Else
                    phpp_array(8, 12, 0) += dofyMin
                    phpp_array(8, 13, 0) += dofyTMin
                    If dofyMax > 185 Then
                        phpp_array(8, 14, 0) += (dofyMax - 365)
                    Else
                        phpp_array(8, 14, 0) += dofyMax
                    End If
                End If

FinishOutput:
                ' Row 9 takes the annual entries at index 12 of DJh12 and DJh24, and t12min, in
                ' columns 0, 2 and 3.
                phpp_array(9, 0, 0) += DJh12(12)
                phpp_array(9, 2, 0) += DJh24(12)
                phpp_array(9, 3, 0) += t12min
                If (nightcoolNotposs + nightcoolposs) > 0 Then
                    ' Share of nights in percent. For example, 30 possible and 10 not possible
                    ' gives 75. Both shares use the same denominator, and -999 marks the case with
                    ' no counted nights.
                    phpp_array(9, 4, 0) += CSng(100 * nightcoolposs / (nightcoolNotposs + nightcoolposs))
                    ' Row 10, column 4 puts nightcoolNotposs2 over the same total, so it need not
                    ' add up to 100 with the row 9 value.
                    phpp_array(10, 4, 0) += CSng(100 * nightcoolNotposs2 / (nightcoolNotposs + nightcoolposs))
                Else
                    phpp_array(9, 4, 0) += -999
                    phpp_array(10, 4, 0) += -999
                End If
                ' Row 10, column 14 carries tt_din, averaged over the runs like every other cell.
                phpp_array(10, 14, 0) += tt_din

            Next

            ' Turns the run sums into means. A -999 marker keeps its value only if every run
            ' produced it.
            For monat = 0 To 15
                ' Every cell of column 0 is divided, including cells never written, which simply
                ' stay at 0.
                For counter = 0 To 10
                    phpp_array(counter, monat, 0) /= phpp_runs
                Next
            Next

            ' Restores a day of year after the shifted averaging; a negative mean lies in the
            ' previous year's end. For example, -4 becomes 361.
            If (phpp_array(8, 12, 0) < 0) Then phpp_array(8, 12, 0) += 365
            If (phpp_array(8, 13, 0) < 0) Then phpp_array(8, 13, 0) += 365
            If (phpp_array(8, 14, 0) < 0) Then phpp_array(8, 14, 0) += 365


            ' anzz gets its value just before the adjustment test that reads it.
            anzz = 6

            ' anzz is always 6 here. Inside this block STyp is never 1 or 6, so only the
            ' design-day counts decide whether the adjustment applies.
            If (Not (STyp = 1 And Right(SKuerzel, 2) = "DN") And STyp <> 6 And anzz = 6) Then
                If (nr_cold_days = 4) Then
                    ' Linear adjustment of the averaged four-day minima. For example, -10 becomes
                    ' 0.345 - 10.209 = -9.864, and in the next line -10 becomes 2.09 - 9.133 =
                    ' -7.043.
                    phpp_array(1, 12, 0) = 0.345 + phpp_array(1, 12, 0) * 1.0209
                    phpp_array(1, 13, 0) = 2.09 + phpp_array(1, 13, 0) * 0.9133
                End If
                If (nr_hot_days = 2) Then
                    ' Linear adjustment of the averaged two-day maximum. For example, 30 becomes
                    ' -3.16 + 31.221 = 28.061.
                    phpp_array(1, 14, 0) = -3.16 + phpp_array(1, 14, 0) * 1.0407
                End If
            End If

            ' Settings used by the second pass and handed to the report writer.
            Ta_WiMo = 1
            Ta_SoMo = 1
            Gh_WiMo = 1
            Gh_SoMo = 1
            Ta_extr = 0
            gh_extr = 0
            Ta_year = 1
            Gh_year = 1

        End If

        ' snowdays collects snowdaysMorning during the second pass only.
        Dim snowdays As Single = 0

        ' Second pass: the same per-run reduction as above, written to column 1 of phpp_array,
        ' with optional reference values and snow days added.
        For year = 1 To phpp_runs

            ' The reseeding matches the first pass. After five runs, RandomSeed is left at 5, and
            ' that value reaches output_prev. For station types 1 and 6, the hemisphere settings
            ' were never set in this method, so these runs use the values they had on entry.
            If phpp_runs = 5 Then RandomSeed = year
            SGF = False
            ' The same save and restore around Calculate2 as in the first pass.
            SGHold = Period_Adaption
            SGHold2 = Period_AdaptionR
            Calculate2(snamex)
            Period_Adaption = SGHold
            Period_AdaptionR = SGHold2


            ' The accumulators are reset for every run, as in the first pass, because each is
            ' built with +=.
            For helio = 0 To 4
                JahrGkHel(helio) = 0
            Next
            For helio = 0 To 14
                kline(helio) = 0
            Next
            JahrDkHel = 0
            JahrBeam = 0
            tmonref(12) = 0
            For monat = 0 To 11
                tref = 0
                messstelle = 0
                tmonref(monat) = 0
                MonGkHel(0, monat) = 0
                MonGkHel(1, monat) = 0
                MonGkHel(2, monat) = 0
                MonGkHel(3, monat) = 0
                MonGkHel(4, monat) = 0
                MonDkHel(monat) = 0
                MonBeam(monat) = 0
                ' This day loop repeats the first pass step for step, so both columns are reduced
                ' the same way from the generated data.
                For dofm = 0 To (DaysPM(monat) - 1)
                    dofy = dofm + tnr(monat + 1, sy(monat + 1))
                    bearbflaec = False

                    ' nr_cold_days and nr_hot_days drive the same membership scans as above.
                    For dofyx = 0 To (CShort(nr_cold_days - 1))
                        If (dofy = days_phpps(dofyx)) Then
                            bearbflaec = True
                            Exit For
                        End If
                    Next

                    ' Declared with an initializer, so it is reset to False for each day.
                    Dim bearbflaek As Boolean = False
                    For dofyx = 0 To (CShort(nr_cold_days - 1))
                        If (dofy = days_phppc(dofyx)) Then
                            bearbflaek = True
                            Exit For
                        End If
                    Next

                    Dim bearbflah As Boolean = False
                    For dofyx = 0 To (CShort(nr_hot_days - 1))
                        If (dofy = days_phpphot(dofyx)) Then
                            bearbflah = True
                            Exit For
                        End If
                    Next

                    DayGkHel(0, dofy) = 0
                    DayGkHel(1, dofy) = 0
                    DayGkHel(2, dofy) = 0
                    DayGkHel(3, dofy) = 0
                    DayGkHel(4, dofy) = 0
                    DayDkHel(dofy) = 0
                    DayBeam(dofy) = 0

                    For hi = 0 To 23
                        MonGkHel(0, monat) += GkHel(0, dofy, hi)
                        MonGkHel(1, monat) += GkHel(1, dofy, hi)
                        MonGkHel(2, monat) += GkHel(2, dofy, hi)
                        MonGkHel(3, monat) += GkHel(3, dofy, hi)
                        MonGkHel(4, monat) += GkHel(4, dofy, hi)
                        MonDkHel(monat) += DkHel(dofy, hi)
                        MonBeam(monat) += BnHel(dofy, hi)

                        DayGkHel(0, dofy) += GkHel(0, dofy, hi)
                        DayGkHel(1, dofy) += GkHel(1, dofy, hi)
                        DayGkHel(2, dofy) += GkHel(2, dofy, hi)
                        DayGkHel(3, dofy) += GkHel(3, dofy, hi)
                        DayGkHel(4, dofy) += GkHel(4, dofy, hi)
                        DayDkHel(dofy) += DkHel(dofy, hi)
                        DayBeam(dofy) += BnHel(dofy, hi)


                        ' The same sky-temperature filter applies: only readings strictly between
                        ' -100 and 500 are counted.
                        If ((ird(dofy, hi) > -100.0F) And (ird(dofy, hi) < 500.0F)) Then
                            tref += ((ird(dofy, hi) / 5.67E-08) ^ 0.25 - 273.15)
                            messstelle += 1
                        End If

                        ' Calendar or window mode is chosen by the same threshold as in the first
                        ' pass.
                        If nr_cold_days > 0.5 Then       'We have days from the calendar
                            If (bearbflaec) Then
                                For helio = 0 To 4
                                    kline(helio) += GkHel(helio, dofy, hi)
                                Next
                            End If
                            If (bearbflaek) Then
                                For helio = 0 To 4
                                    kline(helio + 5) += GkHel(helio, dofy, hi)
                                Next
                            End If
                        Else

                            Dim p1, p2 As Short
                            p1 = CShort(hours_phppstarts - 6)
                            If p1 < 0 Then p1 = 0
                            p2 = CShort(hours_phppstarts + 5)
                            If p2 < 23 Then p2 = 23

                            If (bearbflaec And (hi >= p1) And (hi <= p2)) Then
                                For helio = 0 To 4
                                    kline(helio) += GkHel(helio, dofy, hi)
                                Next
                            End If


                            ' The second cold window is built from hours_phppstartc, with p1
                            ' floored at 0.
                            p1 = CShort(hours_phppstartc - 6)
                            If p1 < 0 Then p1 = 0
                            p2 = CShort(hours_phppstartc + 5)
                            If p2 < 23 Then p2 = 23

                            If (bearbflaek And (hi >= p1) And (hi <= p2)) Then
                                For helio = 0 To 4
                                    kline(helio + 5) += GkHel(helio, dofy, hi)
                                Next
                            End If

                        End If


                        If nr_hot_days > 0.5 Then       'We have days from the calendar
                            If (bearbflah) Then
                                For helio = 0 To 4
                                    kline(helio + 10) += GkHel(helio, dofy, hi)
                                Next
                            End If
                        Else

                            Dim p1, p2 As Short
                            p1 = CShort(hours_phppstarthot - 6)
                            If p1 < 0 Then p1 = 0
                            p2 = CShort(hours_phppstarthot + 5)
                            If p2 < 23 Then p2 = 23

                            If (bearbflah And (hi >= p1) And (hi <= p2)) Then
                                For helio = 0 To 4
                                    kline(helio + 10) += GkHel(helio, dofy, hi)
                                Next
                            End If
                        End If

                    Next


                    ' Each daily sum becomes the mean hourly value of that day.
                    DayGkHel(0, dofy) /= 24
                    DayGkHel(1, dofy) /= 24
                    DayGkHel(2, dofy) /= 24
                    DayGkHel(3, dofy) /= 24
                    DayGkHel(4, dofy) /= 24
                    DayDkHel(dofy) /= 24
                    DayBeam(dofy) /= 24
                Next

                MonGkHel(0, monat) /= DaysPM(monat) * 24
                MonGkHel(1, monat) /= DaysPM(monat) * 24
                MonGkHel(2, monat) /= DaysPM(monat) * 24
                MonGkHel(3, monat) /= DaysPM(monat) * 24
                MonGkHel(4, monat) /= DaysPM(monat) * 24
                MonDkHel(monat) /= DaysPM(monat) * 24
                MonBeam(monat) /= DaysPM(monat) * 24

                ' The same rule applies: more than half the month's hours must be usable.
                If messstelle > (DaysPM(monat) * 24 * 0.5) Then
                    tmonref(monat) = tref / messstelle
                Else
                    tmonref(monat) = -999
                End If
                JahrGkHel(0) += MonGkHel(0, monat)
                JahrGkHel(1) += MonGkHel(1, monat)
                JahrGkHel(2) += MonGkHel(2, monat)
                JahrGkHel(3) += MonGkHel(3, monat)
                JahrGkHel(4) += MonGkHel(4, monat)
                JahrDkHel += MonDkHel(monat)
                JahrBeam += MonBeam(monat)
                If (tmonref(monat) > -999) And (tmonref(12) > -999) Then
                    tmonref(12) += tmonref(monat)
                Else
                    tmonref(monat) = -999
                End If

            Next


            JahrGkHel(0) /= 12
            JahrGkHel(1) /= 12
            JahrGkHel(2) /= 12
            JahrGkHel(3) /= 12
            JahrGkHel(4) /= 12
            JahrDkHel /= 12
            JahrBeam /= 12
            If (tmonref(12) > -999) Then
                tmonref(12) /= 12
            Else
                tmonref(12) = -999
            End If
            ' The same normalization applies; for example, four cold days divide by 96.
            For counter = 0 To 9
                kline(counter) /= nr_cold_days * 24
            Next
            For counter = 10 To 14
                kline(counter) /= nr_hot_days * 24
            Next

            Dim mounthswaerme As Short = 0
            Dim warmmonx As Short = 0
            Dim wwarm As Single = -100
            For monat = 0 To 11
                If tti(monat) > 24 Then mounthswaerme += 1
                If (tti(monat) > wwarm) Then
                    wwarm = tti(monat)
                    warmmonx = monat
                End If
            Next

            Dim tagedif As Short = 0
            Dim temp_s As Single = 0
            ' The summer daily range is computed exactly as in the first pass.
            If mounthswaerme >= 2 Then
                For monat = 0 To 11
                    If tti(monat) > 24 Then
                        For dofm = 0 To (DaysPM(monat) - 1)
                            dofy = dofm + tnr(monat + 1, sy(monat + 1))
                            temp_s += tamaxday(dofy) - taminday(dofy)
                            tagedif += 1
                        Next
                    End If
                Next
                temp_s = temp_s / tagedif
            Else
                Dim warmmenx As Short = 0
                Dim dwarm As Single = -100
                For monat = 0 To 11
                    If (tti(monat) > dwarm) And (tti(monat) < wwarm) Then
                        dwarm = tti(monat)
                        warmmenx = monat
                    End If
                Next
                monat = warmmonx
                For dofm = 0 To (DaysPM(monat) - 1)
                    dofy = dofm + tnr(monat + 1, sy(monat + 1))
                    temp_s += tamaxday(dofy) - taminday(dofy)
                    tagedif += 1
                Next
                monat = warmmenx

                For dofm = 0 To (DaysPM(monat) - 1)
                    dofy = dofm + tnr(monat + 1, sy(monat + 1))
                    temp_s += tamaxday(dofy) - taminday(dofy)
                    tagedif += 1
                Next
                temp_s = temp_s / tagedif
            End If

            ' conn is declared without a value; the Finally block closes it only when it is not
            ' Nothing.
            Dim conn As SQLite.SQLiteConnection
            Dim da As SQLite.SQLiteDataAdapter
            Dim dt As Object
            Dim rows() As DataRow

            ' Only database stations of type 1 with a "DN" code and no fixed albedo take tabulated
            ' reference values. Every other station keeps the generated figures.
            If STyp = 1 And Right(SKuerzel, 2) = "DN" And Fix_Albedo = -999 Then
                ' Clone makes new arrays, so these copies are untouched by the writes in the Try
                ' block and can restore tti, ghi, MonGkHel and kline if any step fails.
                Dim savedTi As Array = CType(tti.Clone(), Array)
                Dim savedGhi As Array = CType(ghi.Clone(), Array)
                Dim savedGk As Array = CType(MonGkHel.Clone(), Array)
                Dim savedKline As Array = CType(kline.Clone(), Array)
                ' Both design minima are saved as well, since the four-day branch overwrites them.
                Dim savedTaminS As Single = taminsiaS, savedTaminT As Single = taminsiaT
                Try
                    ' This opens the database under datadir. Any failure from here on goes to the
                    ' Catch block.
                    conn = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
                    conn.Open()
                    ' The whole sia_dry table is loaded, then filtered in memory with
                    ' DataTable.Select.
                    Dim selectSQL As String = "SELECT * FROM sia_dry"
                    da = New SQLite.SQLiteDataAdapter(selectSQL, conn)
                    dt = New DataTable("data")
                    da.Fill(dt)
                    ' Single quotes are doubled because the code is embedded in a DataTable.Select
                    ' filter expression.
                    Dim sel As String = "Kuerzel = '" & Replace(SKuerzel, "'", "''") & "'"
                    Dim sOrder As String = "Kuerzel DESC"
                    ' Matching rows are sorted by code, descending, and only rows(0) is read.
                    rows = dt.Select(sel, sOrder, DataViewRowState.CurrentRows)

                    ' With no matching row, nothing is overwritten and the generated values stay
                    ' in place.
                    If rows.Length > 0 Then
                        ' Column layout of sia_dry: from column 2 there are 13 temperatures, with
                        ' index 12 the annual value, then five blocks of 13 radiation values. The
                        ' first radiation block fills both ghi and orientation 0.
                        For monat = 0 To 12
                            ' For example, monat = 3 gives tti from column 5, ghi and MonGkHel(0)
                            ' from column 18, and MonGkHel(1) to MonGkHel(4) from columns 31, 44,
                            ' 57 and 70. For monat = 12, only tti and ghi are written, from
                            ' columns 14 and 27.
                            tti(monat) = rows(0)(monat + 2)
                            ghi(monat) = rows(0)(monat + 2 + 13)
                            If monat < 12 Then
                                MonGkHel(0, monat) = rows(0)(monat + 2 + 13)
                                MonGkHel(1, monat) = rows(0)(monat + 2 + 26)
                                MonGkHel(2, monat) = rows(0)(monat + 2 + 39)
                                MonGkHel(3, monat) = rows(0)(monat + 2 + 52)
                                MonGkHel(4, monat) = rows(0)(monat + 2 + 65)
                            End If
                        Next

                        ' The tabulated design-day values are used only for the four-day setting.
                        ' Otherwise kline keeps the generated averages.
                        If (nr_cold_days = 4) Then
                            ' The named columns fill both design minima and the ten cold design
                            ' irradiances. The hot set, kline(10) to kline(14), keeps its
                            ' generated values.
                            taminsiaS = rows(0)("ttmink")
                            taminsiaT = rows(0)("ttmint")
                            kline(4) = rows(0)("gknk")
                            kline(9) = rows(0)("gknt")
                            kline(1) = rows(0)("gkek")
                            kline(6) = rows(0)("gket")
                            kline(2) = rows(0)("gksk")
                            kline(7) = rows(0)("gkst")
                            kline(3) = rows(0)("gkwk")
                            kline(8) = rows(0)("gkwt")
                            kline(0) = rows(0)("gkhk")
                            kline(5) = rows(0)("gkht")

                        End If
                    End If

                Catch ex As Exception
                    ' The exception is handled here and not rethrown. Every saved array and both
                    ' minima are copied back, so the run continues with the generated figures.
                    Array.Copy(savedTi, tti, savedTi.Length)
                    Array.Copy(savedGhi, ghi, savedGhi.Length)
                    Array.Copy(savedGk, MonGkHel, savedGk.Length)
                    Array.Copy(savedKline, kline, savedKline.Length)
                    taminsiaS = savedTaminS : taminsiaT = savedTaminT
                Finally
                    ' Finally closes the connection both after a successful read and after a
                    ' caught failure.
                    If conn IsNot Nothing Then conn.Close()
                End Try

            End If

            ' Called after the reference values are copied in. Moving it above the lookup would
            ' change the state it works from.
            calc_phpp8_cooling_loads()

            ' Column 1 repeats column 0's layout row for row, with any reference values now in
            ' tti, MonGkHel, kline and the design minima.
            phpp_array(0, 1, 1) += latitude
            phpp_array(0, 3, 1) += longitude
            phpp_array(0, 5, 1) += altitude
            phpp_array(0, 9, 1) += temp_s
            For monat = 0 To 11
                phpp_array(1, monat, 1) += tti(monat)
            Next
            ' For a reference station with four cold days, these are the tabulated minima rather
            ' than generated ones.
            phpp_array(1, 12, 1) += taminsiaS
            phpp_array(1, 13, 1) += taminsiaT
            If (Formattyp = 24) Then
                phpp_array(1, 14, 1) += tamax_phpp
            Else
                phpp_array(1, 14, 1) += rowX_hi(0)
                phpp_array(1, 15, 1) += rowX_low(0)
            End If


            For monat = 0 To 11
                phpp_array(2, monat, 1) += MonGkHel(4, monat)
            Next
            phpp_array(2, 12, 1) += kline(4)
            phpp_array(2, 13, 1) += kline(9)
            If (Formattyp = 24) Then
                phpp_array(2, 14, 1) += kline(14)
            Else
                phpp_array(2, 14, 1) += rowX_hi(1)
                phpp_array(2, 15, 1) += rowX_low(1)
            End If
            For monat = 0 To 11
                phpp_array(3, monat, 1) += MonGkHel(1, monat)
            Next
            phpp_array(3, 12, 1) += kline(1)
            phpp_array(3, 13, 1) += kline(6)
            If (Formattyp = 24) Then
                phpp_array(3, 14, 1) += kline(11)
            Else
                phpp_array(3, 14, 1) += rowX_hi(2)
                phpp_array(3, 15, 1) += rowX_low(2)
            End If


            For monat = 0 To 11
                phpp_array(4, monat, 1) += MonGkHel(2, monat)
            Next
            phpp_array(4, 12, 1) += kline(2)
            phpp_array(4, 13, 1) += kline(7)
            If (Formattyp = 24) Then
                phpp_array(4, 14, 1) += kline(12)
            Else
                phpp_array(4, 14, 1) += rowX_hi(3)
                phpp_array(4, 15, 1) += rowX_low(3)
            End If
            For monat = 0 To 11
                phpp_array(5, monat, 1) += MonGkHel(3, monat)
            Next
            phpp_array(5, 12, 1) += kline(3)
            phpp_array(5, 13, 1) += kline(8)
            If (Formattyp = 24) Then
                phpp_array(5, 14, 1) += kline(13)
            Else
                phpp_array(5, 14, 1) += rowX_hi(4)
                phpp_array(5, 15, 1) += rowX_low(4)
            End If


            For monat = 0 To 11
                phpp_array(6, monat, 1) += MonGkHel(0, monat)
            Next
            phpp_array(6, 12, 1) += kline(0)
            phpp_array(6, 13, 1) += kline(5)
            If (Formattyp = 24) Then
                phpp_array(6, 14, 1) += kline(10)
            Else
                phpp_array(6, 14, 1) += rowX_hi(5)
                phpp_array(6, 15, 1) += rowX_low(5)
            End If


            For monat = 0 To 11
                phpp_array(7, monat, 1) += tdi(monat)
            Next
            phpp_array(7, 12, 1) += nr_cold_days
            phpp_array(7, 13, 1) += nr_cold_days
            If (Formattyp = 24) Then
                phpp_array(7, 14, 1) += nr_hot_days
            Else
                phpp_array(7, 14, 1) += rowX_hi(6)
                phpp_array(7, 15, 1) += rowX_low(6)
            End If

            For monat = 0 To 11
                phpp_array(8, monat, 1) += tmonref(monat)
            Next

            ' The same day-of-year shift as in the first pass, undone after the averaging below.
            If (latitude > 0) Then
                If dofyMin > 185 Then
                    phpp_array(8, 12, 1) += (dofyMin - 365)
                Else
                    phpp_array(8, 12, 1) += dofyMin
                End If
                If dofyTMin > 185 Then
                    phpp_array(8, 13, 1) += (dofyTMin - 365)
                Else
                    phpp_array(8, 13, 1) += dofyTMin
                End If
                phpp_array(8, 14, 1) += dofyMax
            Else
                phpp_array(8, 12, 1) += dofyMin
                phpp_array(8, 13, 1) += dofyTMin
                If dofyMax > 185 Then
                    phpp_array(8, 14, 1) += (dofyMax - 365)
                Else
                    phpp_array(8, 14, 1) += dofyMax
                End If
            End If

            phpp_array(9, 0, 1) += DJh12(12)
            phpp_array(9, 2, 1) += DJh24(12)
            phpp_array(9, 3, 1) += t12min
            If (nightcoolNotposs + nightcoolposs) > 0 Then
                ' The same percentage rule applies, with -999 when no nights were counted.
                phpp_array(9, 4, 1) += CSng(100 * nightcoolposs / (nightcoolNotposs + nightcoolposs))
                phpp_array(10, 4, 1) += CSng(100 * nightcoolNotposs2 / (nightcoolNotposs + nightcoolposs))
            Else
                phpp_array(9, 4, 1) += -999
                phpp_array(10, 4, 1) += -999
            End If
            phpp_array(10, 14, 1) += tt_din

            ' Snow days are summed per run and divided by phpp_runs after the loop.
            snowdays += snowdaysMorning
        Next

        ' Column 1 is averaged over the same number of runs as column 0.
        For monat = 0 To 15
            For counter = 0 To 10
                phpp_array(counter, monat, 1) /= phpp_runs
            Next
        Next


        If (phpp_array(8, 12, 1) < 0) Then phpp_array(8, 12, 1) += 365
        If (phpp_array(8, 13, 1) < 0) Then phpp_array(8, 13, 1) += 365
        If (phpp_array(8, 14, 1) < 0) Then phpp_array(8, 14, 1) += 365

        ' snowdays becomes a mean per run before it is passed to output_prev.
        snowdays /= phpp_runs

        anzz = 6
        ' Unlike in the first pass, STyp can be 1 or 6 here. Type 6, and type 1 with a code ending
        ' in "DN", skip the adjustment. Type 1 with any other code, for example one ending in
        ' "XY", gets it.
        If (Not (STyp = 1 And Right(SKuerzel, 2) = "DN") And STyp <> 6 And anzz = 6) Then
            ' The same linear adjustments as in the first pass, applied to column 1.
            If (nr_cold_days = 4) Then
                phpp_array(1, 12, 1) = 0.345 + phpp_array(1, 12, 1) * 1.0209
                phpp_array(1, 13, 1) = 2.09 + phpp_array(1, 13, 1) * 0.9133
            End If
            If (nr_hot_days = 2) Then
                phpp_array(1, 14, 1) = -3.16 + phpp_array(1, 14, 1) * 1.0407
            End If
        End If

Endxp:
        messstelle = 0
        ' Initialize is called on aparam before any fd entry is written.
        Dim aparam As mnd_class1.ParameterSet
        aparam.Initialize()

        ' The first 45 entries of ParamX are handed to the report writer.
        For counter = 0 To 44
            ' Any fd entries from 45 upward keep whatever Initialize left in them.
            aparam.fd(counter) = ParamX(counter)
        Next

        ' The report path is outputdir joined with montemp.prn, and Ta_extr appears twice in the
        ' argument list. Ta_extr and gh_extr arrive as 0 after the first pass, or at their entry
        ' values for station types 1 and 6.
        Call output_x.output_prev(latitude, longitude, altitude, Formattyp, outputdir & "montemp.prn", DRYNr, StraMonIndex, TempIndex,
                                SName, NStatGhFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSDFlag, NStatRDFlag,
                                FlNeigDeg, FlAziDeg, nr_cold_days, nr_hot_days, phpp_means_hot, phpp_means_cold, Prn_Strahlungsregion,
                                Ta_extr, gh_extr, RandomSeed, phpp_runs, imp_gh, imp_ta, SIndex, bn_quality, gh_quality_Ip,
                                gh_qualityM, gh_variabilityM, gk_quality, tt_quality_Ip, gh_trendM, SHF, SHHF, SHHIF, GhMaxF,
                                Fix_Albedo, STyp, Period_Adaption, Period_AdaptionR, Language, yearx, SHFGT5, lokal,
                                snmax, snowdays, datadir, cdhcrit, hdhcrit_low, hdhcrit_up, phpp_type, Ta_extr, Ta_year,
                                WindIndex, DruckIndex, useranz, aparam, SKuerzel, taminsia, IZZone, IZRM)

    End Sub

End Module
