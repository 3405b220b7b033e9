' Loads one generated hourly series into the module's shared arrays and derives daily, monthly and
' annual statistics from them. calculate_h_short resets the control settings, calls
' get_meteo_short, copies rows 0 to 2 of its result into Gh, dh and ta by day of year and hour,
' and builds daily means and extremes, then monthly means and monthly extremes. calc_gkhel reads
' the hourly GkHel, DkHel, BnHel, ehx and, for one case, dh and Bm arrays, so these must be filled
' before it runs. Slot 12 of each monthly array ends up as the plain mean of the twelve monthly
' values.
Imports System.Data.SqlClient
Imports ModelData.mnd_module2
Imports ModelData.mnd_class1

Imports ModelData.globaldefinitions
Partial Public Module Chain_algorithms

    Public Sub calculate_h_short()


        Dim meteo_short As New f8764_4s
        Dim impo As New impdata

        Dim TMINTYS, TMAXTYS As Single
        Dim TMINDYS, TMAXDYS As Single

        impo.Initialize()
        Dim shortb As Short
        Dim shortaktm As Short
        Try

            ' Each of the 11 by 12 slots in the input table is set to -End0 before the table is
            ' passed to get_meteo_short.
            For shortb = 0 To 10
                For shortaktm = 0 To 11
                    impo.fd(shortb, shortaktm) = -End0
                Next
            Next

            Dim h_locname As String
            h_locname = "-999"
            Dim scenXshort As Short

            ' These are module-level settings passed to get_meteo_short, so each call resets them
            ' to the same defaults.
            Period_Adaption = 1
            Period_AdaptionR = 1
            lokal = 0

            timesys = 0


            Randomize()
            '----------------------------
            ' controlvariables default
            '----------------------------

            '----------------------------
            SHHIF = False
            '**********************
            SHF = False
            SIF = 0
            '**********************
            ' TL_modell
            TL_varied = True
            TL_nearest = False
            '**********************
            ' Himmelstyp
            STyp = 5     '---- Typ 5 = CCEWeb-1
            ' Formattyp
            Formattyp = 1  '=15min
            Tilt_model = 0   ' 1=Erbs, 0 = Ruud
            gen_variante = 1
            tempvariante = 0
            '----------------------------
            Ta_WiMo = 1
            Ta_SoMo = 1
            Gh_WiMo = 1
            Gh_SoMo = 1
            Ta_extr = 0
            gh_extr = 0
            Ta_year = 1
            Gh_year = 1


            ' IZRS is divided by 60; for example, IZRS = 900 gives IZRM = 15.
            IZRM = IZRS / 60


            Fix_Albedo = -End0

            meteo_short = get_meteo_short("999", "ivtsite", latitude, longitude, altitude, IZZone, lokal, impo, datadir, outputdir, timesys, SHHIF, FlNeigDeg, FlAziDeg, Fix_Albedo, STyp, Formattyp, TL_varied, tli, h_locname, scenXshort, Period_Adaption, Period_AdaptionR, Tilt_model, 0, gen_variante, tempvariante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, "", yearx, IZRM, "00000000-0000-0000-0000-000000000000")

            ' Row 3, column 0 of the result is stored as the status code. The copy loop below runs
            ' whatever its value.
            errorcode = meteo_short.fd(3, 0)

            tti(12) = 0
            ghi(12) = 0
            DhMonth(12) = 0
            ' shortaktm is a single running column index for the whole year and is not reset per
            ' month. This means the series is read in month order and hour order, with 24 columns
            ' for each day.
            shortaktm = 0
            For shortb = 0 To 11
                tti(shortb) = 0
                ghi(shortb) = 0
                DhMonth(shortb) = 0
                dpm = DaysPM(shortb)

                For dofm = 0 To dpm - 1
                    ' The tnr offset for the month, chosen by sy, turns the day of the month into
                    ' the day of the year used as the first index of every daily and hourly array.
                    dofy = dofm + tnr(shortb + 1, sy(shortb + 1))


                    taday(dofy) = 0
                    ghdm(dofy) = 0

                    ' The start values 50 and -40 are replaced by the first hour's temperature in
                    ' most cases. A day whose hourly values all lie above 50 or all below -40
                    ' keeps that start value in the matching slot.
                    TMINDYS = 50
                    TMAXDYS = -40

                    For hi = 0 To 23

                        Gh(dofy, hi) = meteo_short.fd(0, shortaktm)
                        dh(dofy, hi) = meteo_short.fd(1, shortaktm)
                        ta(dofy, hi) = meteo_short.fd(2, shortaktm)
                        shortaktm = shortaktm + 1
                        tti(shortb) += ta(dofy, hi)
                        ghi(shortb) = ghi(shortb) + Gh(dofy, hi)
                        DhMonth(shortb) = DhMonth(shortb) + dh(dofy, hi)

                        taday(dofy) += ta(dofy, hi)
                        ghdm(dofy) += Gh(dofy, hi)

                        If ta(dofy, hi) < TMINDYS Then
                            TMINDYS = ta(dofy, hi)
                        End If
                        If ta(dofy, hi) > TMAXDYS Then
                            TMAXDYS = ta(dofy, hi)
                        End If
                    Next

                    taminday(dofy) = TMINDYS
                    tamaxday(dofy) = TMAXDYS

                    ' The daily sums of 24 hourly values become daily means here.
                    taday(dofy) /= 24
                    ghdm(dofy) /= 24
                Next
                ' The monthly sums are divided by the number of hours in the month; for example,
                ' 31 days give 744.
                tti(shortb) /= dpm * 24
                ghi(shortb) /= dpm * 24
                DhMonth(shortb) /= dpm * 24

                ' Slot 12 collects the monthly means. After the division by 12 it is an unweighted
                ' mean of months, so a 28-day month counts as much as a 31-day month.
                tti(12) = tti(12) + tti(shortb)
                ghi(12) = ghi(12) + ghi(shortb)
                DhMonth(12) = DhMonth(12) + DhMonth(shortb)

                TMINTYS = 50
                TMAXTYS = -40

                ' tamindm and tamaxdm average the daily minima and maxima. minti and maxti keep
                ' the lowest daily minimum and the highest daily maximum of the month.
                tamindm(shortb) = 0
                tamaxdm(shortb) = 0
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(shortb + 1, sy(shortb + 1))

                    If taminday(dofy) < TMINTYS Then
                        TMINTYS = taminday(dofy)
                    End If
                    If tamaxday(dofy) > TMAXTYS Then
                        TMAXTYS = tamaxday(dofy)
                    End If

                    tamindm(shortb) += taminday(dofy)
                    tamaxdm(shortb) += tamaxday(dofy)
                Next
                tamindm(shortb) /= dpm
                tamaxdm(shortb) /= dpm

                minti(shortb) = TMINTYS
                maxti(shortb) = TMAXTYS
            Next
            tti(12) /= 12
            ghi(12) /= 12
            DhMonth(12) /= 12

        Catch ex As Exception
            ' Only the message is carried into the new exception; the original exception type is
            ' not kept.
            Throw New Exception(ex.Message)
        End Try

    End Sub


    Public Sub calc_gkhel()


        ' The annual slots are cleared first because each month's mean is added to them below.
        MonGkHel(0, 12) = 0
        MonGkHel(1, 12) = 0
        MonGkHel(2, 12) = 0
        MonGkHel(3, 12) = 0
        MonGkHel(4, 12) = 0
        MonDkHel(12) = 0
        MonBeam(12) = 0
        moneh(12) = 0

        For shortb As Short = 0 To 11

            MonGkHel(0, shortb) = 0
            MonGkHel(1, shortb) = 0
            MonGkHel(2, shortb) = 0
            MonGkHel(3, shortb) = 0
            MonGkHel(4, shortb) = 0
            MonDkHel(shortb) = 0
            MonBeam(shortb) = 0
            moneh(shortb) = 0
            For dofm = 0 To DaysPM(shortb) - 1
                dofy = dofm + tnr(shortb + 1, sy(shortb + 1))
                For hi = 0 To 23
                    MonGkHel(0, shortb) += GkHel(0, dofy, hi)
                    MonGkHel(1, shortb) += GkHel(1, dofy, hi)
                    MonGkHel(2, shortb) += GkHel(2, dofy, hi)
                    MonGkHel(3, shortb) += GkHel(3, dofy, hi)
                    MonGkHel(4, shortb) += GkHel(4, dofy, hi)
                    ' If STyp is 1 and SHF is False, diffuse and beam come from dh and Bm. In
                    ' every other case they come from DkHel and BnHel.
                    If STyp = 1 And Not SHF Then
                        MonDkHel(shortb) += dh(dofy, hi)
                        MonBeam(shortb) += Bm(dofy, hi)
                    Else
                        MonDkHel(shortb) += DkHel(dofy, hi)
                        MonBeam(shortb) += BnHel(dofy, hi)
                    End If
                    moneh(shortb) += ehx(dofy, hi)
                Next
            Next
            ' Each monthly sum is divided by the hours in that month; for example, 30 days give
            ' 720.
            MonGkHel(0, shortb) /= DaysPM(shortb) * 24
            MonGkHel(1, shortb) /= DaysPM(shortb) * 24
            MonGkHel(2, shortb) /= DaysPM(shortb) * 24
            MonGkHel(3, shortb) /= DaysPM(shortb) * 24
            MonGkHel(4, shortb) /= DaysPM(shortb) * 24
            MonDkHel(shortb) /= DaysPM(shortb) * 24
            MonBeam(shortb) /= DaysPM(shortb) * 24
            moneh(shortb) /= DaysPM(shortb) * 24

            MonGkHel(0, 12) += MonGkHel(0, shortb)
            MonGkHel(1, 12) += MonGkHel(1, shortb)
            MonGkHel(2, 12) += MonGkHel(2, shortb)
            MonGkHel(3, 12) += MonGkHel(3, shortb)
            MonGkHel(4, 12) += MonGkHel(4, shortb)
            MonDkHel(12) += MonDkHel(shortb)
            MonBeam(12) += MonBeam(shortb)
            moneh(12) += moneh(shortb)
        Next
        ' The annual values are the unweighted mean of the twelve monthly means, the same as in
        ' calculate_h_short.
        MonGkHel(0, 12) /= 12
        MonGkHel(1, 12) /= 12
        MonGkHel(2, 12) /= 12
        MonGkHel(3, 12) /= 12
        MonGkHel(4, 12) /= 12
        MonDkHel(12) /= 12
        MonBeam(12) /= 12
        moneh(12) /= 12

    End Sub

End Module
