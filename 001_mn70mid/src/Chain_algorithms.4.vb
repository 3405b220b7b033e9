' Turns generated weather series into the module's shared per-hour, per-day and per-month arrays,
' along with monthly and annual means and temperature extremes. calculate_h_etu fetches a data
' block whose fd rows each hold one variable and whose columns run in time order. It walks those
' columns with a running counter, month by month, day by day and hour by hour. When gen_variante
' is 8 it processes three consecutive years of hourly data and logs every hour to a text file,
' then reads three years of monthly values into the monthly arrays and logs those too; otherwise
' it processes one year of hourly data without logging. Index 12 of each monthly array serves as
' the annual slot.
Imports System.Data.SQLite
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports SelratorGUI
Imports ModelData
Imports ModelData.mnd_class1
Imports System.IO.File

Partial Public Module Chain_algorithms

    ''' <summary>
    ''' The hourly loops consume one fd column per hour, in month, day and hour order, so the
    ''' columns read per year equal 24 times the sum of DaysPM over the twelve months, and fd must
    ''' be laid out in that same order.
    ''' </summary>
    Sub calculate_h_etu()
        Try
            Dim counter1 As Int16
            Dim meteoss_de As f26282_17s
            Dim meteoss_1y As f8762_17s
            Dim meteosm_de As f39_16s
            Dim TaMin As Single
            Dim Tamax As Single
            Dim fnr As Int16


            Dim counter, f, mth, yrind As Int16


            If horiname.Length > 0 Then
                f = 0
            End If


            ' Index 12 is the annual slot; it is cleared here because the one-year branch adds
            ' monthly means into it with no other reset.
            ffi(12) = 0
            tti(12) = 0
            tdi(12) = 0
            rhi(12) = 0
            ppi(12) = 0
            ghi(12) = 0
            ffi(12) = 0
            bgi(12) = 0
            irumon(12) = 0
            irdmon(12) = 0
            ' Mode 8 handles the hourly block first and the monthly block second; the monthly part
            ' overwrites ffi, tti, rhi, ppi, ghi, bgi, irumon and irdmon, so after the call those
            ' arrays hold the last year of the monthly block, not hourly means.
            If gen_variante = 8 Then
                meteoss_de = get_meteo_etu3(latitude, longitude, altitude, IZZone, _
                                                lokal, datadir, outputdir, "auto", _
                                                Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, _
                                                Ta_year, Gh_year)
                counter1 = meteoss_de.fd.GetLength(1)

                ' Row 14 otherwise carries snta values; its final column marks SHF with -1, which
                ' the monthly part below uses to pick dhhmonth or DhMonth. If DaysPM sums to 365,
                ' the three years read columns 0 to 26279, so the marker column is never read as
                ' data.
                If meteoss_de.fd(14, 26281) = -1 Then
                    SHF = True
                Else
                    SHF = False
                End If
                counter = 0
                fnr = FreeFile()
                FileOpen(fnr, outputdir & "test_3y_etu.txt", OpenMode.Output)

                yrind = 0
                ' counter is not reset between years, so year 2 starts at the column after year
                ' 1's last hour; the hourly and per-day arrays are indexed only by day of year and
                ' hour, so each year overwrites the previous one and only the third year remains
                ' in them.
                Do While (yrind < 3)
                    ' Each year's annual values are summed from zero.
                    For Each annual In {ffi, tti, tdi, rhi, ppi, ghi, bgi, irumon, irdmon}
                        annual(12) = 0
                    Next
                    mth = 0
                    Do While (mth < 12)
                        ffi(mth) = 0
                        tti(mth) = 0
                        tdi(mth) = 0
                        rhi(mth) = 0
                        ppi(mth) = 0
                        ghi(mth) = 0
                        ffi(mth) = 0
                        bgi(mth) = 0
                        irumon(mth) = 0
                        irdmon(mth) = 0

                        dpm = DaysPM(mth) 'Anzahl Tage pro Monat
                        f = dpm - 1
                        dofm = 0
                        Do While dofm <= f
                            ' dofy adds dofm to the tnr entry for this month and gives the
                            ' day-of-year slot used by every per-day and per-hour array.
                            dofy = dofm + tnr(mth + 1, sy(mth + 1))
                            taday(dofy) = 0
                            ghdm(dofy) = 0
                            ' These are sentinels. Any hour below 50 replaces TaMin and any hour
                            ' above -40 replaces Tamax, so TaMin ends as the daily minimum and
                            ' Tamax as the daily maximum. A day whose hours all stay at or above
                            ' 50 keeps 50.
                            TaMin = 50
                            Tamax = -40
                            hi = 0
                            Do While (hi <= 23)
                                bew(dofy, hi) = meteoss_de.fd(0, counter)
                                dd(dofy, hi) = meteoss_de.fd(1, counter)
                                ff(dofy, hi) = meteoss_de.fd(2, counter)
                                td(dofy, hi) = meteoss_de.fd(3, counter)
                                ppt(dofy, hi) = meteoss_de.fd(5, counter)
                                prs(dofy, hi) = meteoss_de.fd(6, counter)
                                ta(dofy, hi) = meteoss_de.fd(7, counter)
                                rh(dofy, hi) = meteoss_de.fd(8, counter)
                                bkz(dofy, hi) = meteoss_de.fd(9, counter)
                                dh(dofy, hi) = meteoss_de.fd(10, counter)


                                ' Gh is not read from a row of its own but formed as the row 10
                                ' value plus the row 9 value, and the daily and monthly Gh means
                                ' below are built from this sum.
                                Gh(dofy, hi) = dh(dofy, hi) + bkz(dofy, hi)
                                ghlum(dofy, hi) = meteoss_de.fd(11, counter)
                                iru(dofy, hi) = meteoss_de.fd(12, counter)
                                ird(dofy, hi) = meteoss_de.fd(13, counter)
                                snta(dofy, hi) = meteoss_de.fd(14, counter)
                                ' counter is the only link between the loops and fd, so it must
                                ' advance exactly once per hour; dd, ppt and ghlum are copied but
                                ' enter no sum.
                                counter = counter + 1

                                ' The monthly slots collect raw sums here and become means after
                                ' the day loop; taday and ghdm do the same for each day.
                                ffi(mth) += ff(dofy, hi)
                                tti(mth) += ta(dofy, hi)
                                tdi(mth) += td(dofy, hi)
                                rhi(mth) += rh(dofy, hi)
                                ppi(mth) += prs(dofy, hi)
                                ghi(mth) += Gh(dofy, hi)
                                bgi(mth) += bew(dofy, hi)
                                irumon(mth) += iru(dofy, hi)
                                irdmon(mth) += ird(dofy, hi)
                                taday(dofy) += ta(dofy, hi)
                                ghdm(dofy) += Gh(dofy, hi)


                                If ta(dofy, hi) < TaMin Then
                                    TaMin = ta(dofy, hi)
                                End If
                                If ta(dofy, hi) > Tamax Then
                                    Tamax = ta(dofy, hi)
                                End If
                                ' Each hour becomes one line: year 1 to 3, month 1 to 12, day of
                                ' year plus 1, hour 1 to 24, then Gh with no decimals and ta, rh
                                ' and snta with one decimal.
                                PrintLine(fnr, yrind + 1, mth + 1, dofy + 1, hi + 1, Format(Gh(dofy, hi), "0"), Format(ta(dofy, hi), "0.0"), Format(rh(dofy, hi), "0.0"), Format(snta(dofy, hi), "0.0"))
                                hi += 1
                            Loop
                            ' TaMin holds the lowest hour of the day and Tamax the highest.
                            taminday(dofy) = TaMin
                            tamaxday(dofy) = Tamax
                            ' Every day has exactly 24 hours in this loop, so hours summing to 120
                            ' give a taday of 5.
                            taday(dofy) /= 24
                            ghdm(dofy) = ghdm(dofy) / 24
                            dofm += 1
                        Loop

                        ' Monthly means divide by the hours in the month: January with dpm 31
                        ' divides by 744, so hourly ta summing to -744 gives tti(0) = -1.
                        ffi(mth) /= dpm * 24
                        tti(mth) /= dpm * 24
                        tdi(mth) /= dpm * 24
                        rhi(mth) /= dpm * 24
                        ppi(mth) /= dpm * 24
                        ghi(mth) /= dpm * 24
                        bgi(mth) /= dpm * 24
                        irumon(mth) = irumon(mth) / (dpm * 24)
                        irdmon(mth) = irdmon(mth) / (dpm * 24)
                        ' The annual slot collects monthly means, not hourly sums, so each month
                        ' counts equally in the division by 12 below; a 28-day month weighs as
                        ' much as a 31-day one.
                        ffi(12) += ffi(mth)
                        tti(12) += tti(mth)
                        tdi(12) += tdi(mth)
                        rhi(12) += rhi(mth)
                        ppi(12) += ppi(mth)
                        ghi(12) += ghi(mth)
                        bgi(12) += bgi(mth)

                        irumon(12) += irumon(mth)
                        irdmon(12) += irdmon(mth)

                        ' The same sentinels work at month level. TaMin becomes the lowest daily
                        ' minimum and Tamax the highest daily maximum, and these go to minti and
                        ' maxti.
                        TaMin = 50
                        Tamax = -40
                        ' tamindm and tamaxdm sum the daily minima and maxima and are divided by
                        ' dpm after the loop, giving the mean daily minimum and maximum of the
                        ' month; daily minima of 2, 4 and 6 over three days would give 4.
                        tamindm(mth) = 0
                        tamaxdm(mth) = 0
                        f = dpm - 1
                        dofm = 0
                        Do While dofm <= f
                            dofy = dofm + tnr(mth + 1, sy(mth + 1))
                            If taminday(dofy) < TaMin Then
                                TaMin = taminday(dofy)
                            End If
                            If tamaxday(dofy) > Tamax Then
                                Tamax = tamaxday(dofy)
                            End If

                            tamindm(mth) += taminday(dofy)
                            tamaxdm(mth) += tamaxday(dofy)

                            dofm += 1
                        Loop

                        tamindm(mth) /= dpm
                        tamaxdm(mth) /= dpm

                        minti(mth) = TaMin
                        maxti(mth) = Tamax


                        mth += 1
                    Loop

                    ' Dividing the sum of twelve monthly means by 12 gives the annual mean;
                    ' because each year replaces the annual slots, only the third year's values
                    ' remain after the loop.
                    ffi(12) /= 12
                    tti(12) /= 12
                    tdi(12) /= 12
                    rhi(12) /= 12
                    ppi(12) /= 12
                    ghi(12) /= 12
                    bgi(12) /= 12

                    irumon(12) /= 12
                    irdmon(12) /= 12

                    yrind += 1

                Loop

                ' The hourly log is closed before the monthly log is opened under a new file
                ' number.
                FileClose(fnr)

                ' The monthly block uses the same arguments and one column per month. Its rows map
                ' almost as in the hourly block, but row 5 goes to ppi and row 6 to rri, and row 3
                ' is not read.
                meteosm_de = get_meteo_etu3_m(latitude, longitude, altitude, IZZone, _
                                                                 lokal, datadir, outputdir, "auto", _
                                                                 Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, _
                                                                  Ta_year, Gh_year)
                counter1 = meteosm_de.fd.GetLength(1)

                ' The SHF marker sits in row 14 at column 3 * 12 + 2 = 38, two columns past the 36
                ' monthly columns that are read.
                If meteosm_de.fd(14, 3 * 12 + 2) = -1 Then
                    SHF = True
                Else
                    SHF = False
                End If

                counter = 0
                fnr = FreeFile()
                FileOpen(fnr, outputdir & "test_3y_etu_mon.txt", OpenMode.Output)

                ' Starting at -1, with the increment at the top of the month loop, makes the first
                ' month read column 0, so the 36 months read columns 0 to 35.
                counter = -1


                yrind = 0
                Do While yrind < 3
                    ' Each year's annual values are summed from zero, not from the hourly part's.
                    For Each annual In {ffi, tti, tdi, rhi, ppi, ghi, bgi, irumon, irdmon}
                        annual(12) = 0
                    Next
                    mth = 0
                    Do While mth < 12

                        counter += 1
                        bgi(mth) = meteosm_de.fd(0, counter)
                        ddi(mth) = meteosm_de.fd(1, counter)
                        ffi(mth) = meteosm_de.fd(2, counter)
                        ppi(mth) = meteosm_de.fd(5, counter)
                        rri(mth) = meteosm_de.fd(6, counter)
                        tti(mth) = meteosm_de.fd(7, counter)
                        rhi(mth) = meteosm_de.fd(8, counter)
                        bkmonth(mth) = meteosm_de.fd(9, counter)
                        ' With SHF set, row 10 goes to dhhmonth, otherwise to DhMonth; either way
                        ' ghi is that value plus bkmonth, the same way Gh is formed from rows 10
                        ' and 9 hourly.
                        If SHF = True Then
                            dhhmonth(mth) = meteosm_de.fd(10, counter)
                            ghi(mth) = dhhmonth(mth) + bkmonth(mth)
                        Else
                            DhMonth(mth) = meteosm_de.fd(10, counter)
                            ghi(mth) = DhMonth(mth) + bkmonth(mth)

                        End If

                        ghlumm(mth) = meteosm_de.fd(11, counter)
                        irumon(mth) = meteosm_de.fd(12, counter)
                        irdmon(mth) = meteosm_de.fd(13, counter)
                        snowmon(mth) = meteosm_de.fd(14, counter)
                        ' The monthly log has the same columns as the hourly log, but its day and
                        ' hour fields print the dofy and hi left over from the hourly loops, so
                        ' those two fields are the same on every line.
                        PrintLine(fnr, yrind + 1, mth + 1, dofy + 1, hi + 1, Format(ghi(mth), "0"), Format(tti(mth), "0.0"), Format(rhi(mth), "0.0"), Format(snowmon(mth), "0.0"))
                        ' tdi is not read from the monthly block, so tdi(mth) still holds the mean
                        ' from the last hourly year when it is added here.
                        ffi(12) += ffi(mth)
                        tti(12) += tti(mth)
                        tdi(12) += tdi(mth)
                        rhi(12) += rhi(mth)
                        ppi(12) += ppi(mth)
                        ghi(12) += ghi(mth)

                        bgi(12) += bgi(mth)
                        irumon(12) += irumon(mth)
                        irdmon(12) += irdmon(mth)

                        mth += 1
                    Loop

                    ffi(12) /= 12
                    tti(12) /= 12
                    tdi(12) /= 12
                    rhi(12) /= 12
                    ppi(12) /= 12
                    ghi(12) /= 12
                    bgi(12) /= 12

                    irumon(12) /= 12
                    irdmon(12) /= 12

                    yrind += 1

                Loop
                FileClose(fnr)
            Else

                ' Without mode 8 a single year is generated, and RandomSeed is passed to the
                ' generator; the hourly walk matches the three-year one but has no year loop and
                ' no log file.
                meteoss_1y = get_meteo_etu(latitude, longitude, altitude, IZZone, _
                                              lokal, datadir, outputdir, "auto", _
                                              Period_Adaption, Period_AdaptionR, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, _
                                              Ta_year, Gh_year, RandomSeed)
                counter1 = meteoss_1y.fd.GetLength(1)

                ' As in the three-year mode, the last column (8761) of row 14 is the SHF flag.
                If meteoss_1y.fd(14, 8761) = -1 Then
                    SHF = True
                Else
                    SHF = False
                End If
                ' If DaysPM sums to 365, this walk reads columns 0 to 8759, and the SHF marker
                ' column 8761 stays outside the data.
                counter = 0

                mth = 0
                Do While (mth < 12)
                    ffi(mth) = 0
                    tti(mth) = 0
                    tdi(mth) = 0
                    rhi(mth) = 0
                    ppi(mth) = 0
                    ghi(mth) = 0
                    ffi(mth) = 0
                    bgi(mth) = 0
                    irumon(mth) = 0
                    irdmon(mth) = 0

                    dpm = DaysPM(mth) 'Anzahl Tage pro Monat
                    f = dpm - 1
                    dofm = 0
                    Do While dofm <= f
                        dofy = dofm + tnr(mth + 1, sy(mth + 1))
                        taday(dofy) = 0
                        ghdm(dofy) = 0
                        TaMin = 50
                        Tamax = -40
                        hi = 0
                        Do While (hi <= 23)
                            bew(dofy, hi) = meteoss_1y.fd(0, counter)
                            dd(dofy, hi) = meteoss_1y.fd(1, counter)
                            ff(dofy, hi) = meteoss_1y.fd(2, counter)
                            td(dofy, hi) = meteoss_1y.fd(3, counter)
                            ppt(dofy, hi) = meteoss_1y.fd(5, counter)
                            prs(dofy, hi) = meteoss_1y.fd(6, counter)
                            ta(dofy, hi) = meteoss_1y.fd(7, counter)
                            rh(dofy, hi) = meteoss_1y.fd(8, counter)
                            bkz(dofy, hi) = meteoss_1y.fd(9, counter)
                            dh(dofy, hi) = meteoss_1y.fd(10, counter)


                            Gh(dofy, hi) = dh(dofy, hi) + bkz(dofy, hi)
                            ghlum(dofy, hi) = meteoss_1y.fd(11, counter)
                            iru(dofy, hi) = meteoss_1y.fd(12, counter)
                            ird(dofy, hi) = meteoss_1y.fd(13, counter)
                            snta(dofy, hi) = meteoss_1y.fd(14, counter)
                            counter = counter + 1

                            ffi(mth) += ff(dofy, hi)
                            tti(mth) += ta(dofy, hi)
                            tdi(mth) += td(dofy, hi)
                            rhi(mth) += rh(dofy, hi)
                            ppi(mth) += prs(dofy, hi)
                            ghi(mth) += Gh(dofy, hi)
                            bgi(mth) += bew(dofy, hi)
                            irumon(mth) += iru(dofy, hi)
                            irdmon(mth) += ird(dofy, hi)
                            taday(dofy) += ta(dofy, hi)
                            ghdm(dofy) += Gh(dofy, hi)


                            If ta(dofy, hi) < TaMin Then
                                TaMin = ta(dofy, hi)
                            End If
                            If ta(dofy, hi) > Tamax Then
                                Tamax = ta(dofy, hi)
                            End If
                            hi += 1
                        Loop
                        taminday(dofy) = TaMin
                        tamaxday(dofy) = Tamax
                        taday(dofy) /= 24
                        ghdm(dofy) = ghdm(dofy) / 24
                        dofm += 1
                    Loop

                    ' As in the three-year mode, each monthly mean divides by dpm * 24 and then
                    ' feeds the annual slot as one equally weighted month.
                    ffi(mth) /= dpm * 24
                    tti(mth) /= dpm * 24
                    tdi(mth) /= dpm * 24
                    rhi(mth) /= dpm * 24
                    ppi(mth) /= dpm * 24
                    ghi(mth) /= dpm * 24
                    bgi(mth) /= dpm * 24
                    irumon(mth) = irumon(mth) / (dpm * 24)
                    irdmon(mth) = irdmon(mth) / (dpm * 24)
                    ffi(12) += ffi(mth)
                    tti(12) += tti(mth)
                    tdi(12) += tdi(mth)
                    rhi(12) += rhi(mth)
                    ppi(12) += ppi(mth)
                    ghi(12) += ghi(mth)
                    bgi(12) += bgi(mth)

                    irumon(12) += irumon(mth)
                    irdmon(12) += irdmon(mth)

                    TaMin = 50
                    Tamax = -40
                    tamindm(mth) = 0
                    tamaxdm(mth) = 0
                    f = dpm - 1
                    dofm = 0
                    Do While dofm <= f
                        dofy = dofm + tnr(mth + 1, sy(mth + 1))
                        If taminday(dofy) < TaMin Then
                            TaMin = taminday(dofy)
                        End If
                        If tamaxday(dofy) > Tamax Then
                            Tamax = tamaxday(dofy)
                        End If

                        tamindm(mth) += taminday(dofy)
                        tamaxdm(mth) += tamaxday(dofy)

                        dofm += 1
                    Loop

                    tamindm(mth) /= dpm
                    tamaxdm(mth) /= dpm

                    minti(mth) = TaMin
                    maxti(mth) = Tamax

                    mth += 1
                Loop

                ' These annual slots build on the zeros set near the top of the method, so each
                ' call starts its annual means from zero.
                ffi(12) /= 12
                tti(12) /= 12
                tdi(12) /= 12
                rhi(12) /= 12
                ppi(12) /= 12
                ghi(12) /= 12
                bgi(12) /= 12

                irumon(12) /= 12
                irdmon(12) /= 12

            End If
        Catch ex As Exception
            ' Any failure, including an index past the end of fd when the block is shorter than
            ' the loops expect, is rethrown as a plain Exception carrying only the message, so
            ' callers see neither the original exception type nor its stack trace.
            Throw New Exception(ex.Message)
        End Try


    End Sub

End Module
