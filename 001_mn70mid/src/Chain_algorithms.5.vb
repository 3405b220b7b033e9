' Loads a year of hourly weather data for the current site into shared module arrays, then derives
' daily and monthly statistics from it. calculate_h_pvd gets a record from get_meteo_pvd and
' copies six hourly channels into the day-by-hour arrays, adding up monthly means as it goes.
' calculate_h_standard calls get_meteo_h, then reads ta and Gh as they stand and skips readings of
' -999. Both find each day of the year through tnr and sy, and both store the mean of the twelve
' monthly values in slot 12.
Imports ModelData.mnd_class1
Imports ModelData.mnd_module2
Imports ModelData.mnd_module1
Imports ModelData.globaldefinitions

Partial Public Module Chain_algorithms

#Region "Test_Reference"

    Public Sub calculate_h_pvd()
        Try

            Dim h_locname As String

            Dim is_usa As Boolean

            If horiname.Length > 0 Then
                h_locname = horiname

            End If

            ' Slot 12 is built up with += inside the month loop, so it must start at zero or a
            ' repeated call would add onto the previous result.
            ghi(12) = 0
            BmMonth(12) = 0
            DhMonth(12) = 0
            tti(12) = 0
            ffi(12) = 0
            rho(12) = 0

            ' A plain longitude/latitude box sets the flag passed on to get_meteo_pvd; for
            ' example, longitude -100 and latitude 40 give True, and the flag stays False
            ' otherwise.
            If longitude > (-125) And longitude < (-65) And latitude > 25 And latitude < 48 Then
                is_usa = True
            End If

            Dim meteo_tmys As f8762_6s = New f8762_6s


            ' The seed is reset to 1 before every fetch, so each call hands get_meteo_pvd the same
            ' seed.
            RandomSeed = 1
            meteo_tmys = get_meteo_pvd(latitude, longitude, altitude, IZZone, lokal, datadir, is_usa, RandomSeed, "PVD-ACCESS-KEY-PLACEHOLDER")


            Dim p As Integer
            Dim llp As Single
            Dim m As Short

            llp = meteo_tmys.fd(0, 8761)

            ' p is the running hour index into the flat record and only ever increases, so the
            ' record must run in calendar order from the first hour of January; it ends at 24
            ' times the sum of DaysPM.
            p = 0
            For m = 0 To 11
                ghi(m) = 0
                BmMonth(m) = 0
                DhMonth(m) = 0
                tti(m) = 0
                ffi(m) = 0
                rho(m) = 0

                dpm = DaysPM(m)
                For dofm = 0 To dpm - 1

                    dofy = dofm + tnr(m + 1, sy(m + 1))
                    taday(dofy) = 0
                    ghdm(dofy) = 0

                    ' Sentinel start values for the daily extremes; a day whose readings all lie
                    ' above 50 would still report 50 as its minimum.
                    taminT = 50
                    tamaxT = -40

                    For hi = 0 To 23
                        Gh(dofy, hi) = meteo_tmys.fd(0, p)
                        Bm(dofy, hi) = meteo_tmys.fd(1, p)
                        dh(dofy, hi) = meteo_tmys.fd(2, p)
                        ta(dofy, hi) = meteo_tmys.fd(3, p)
                        ff(dofy, hi) = meteo_tmys.fd(4, p)
                        albedo(dofy, hi) = meteo_tmys.fd(5, p)
                        p += 1

                        ghi(m) += Gh(dofy, hi)


                        BmMonth(m) += Bm(dofy, hi)
                        DhMonth(m) += dh(dofy, hi)
                        tti(m) += ta(dofy, hi)
                        ffi(m) += ff(dofy, hi)
                        rho(m) += albedo(dofy, hi)

                        taday(dofy) += ta(dofy, hi)
                        ghdm(dofy) += Gh(dofy, hi)

                        If ta(dofy, hi) < taminT Then taminT = ta(dofy, hi)
                        If ta(dofy, hi) > tamaxT Then tamaxT = ta(dofy, hi)
                    Next hi
                    taminday(dofy) = taminT
                    tamaxday(dofy) = tamaxT

                    taday(dofy) = taday(dofy) / 24
                    ghdm(dofy) = ghdm(dofy) / 24
                Next dofm

                ' Dividing the summed hours by the month's hour count gives an hourly mean, e.g.
                ' 31 days give a divisor of 744.
                ghi(m) = ghi(m) / (dpm * 24)
                BmMonth(m) = BmMonth(m) / (dpm * 24)
                DhMonth(m) = DhMonth(m) / (dpm * 24)
                tti(m) = tti(m) / (dpm * 24)
                ffi(m) = ffi(m) / (dpm * 24)
                rho(m) = rho(m) / (dpm * 24)

                ghi(12) += ghi(m)
                BmMonth(12) += BmMonth(m)
                DhMonth(12) += DhMonth(m)
                tti(12) += tti(m)
                ffi(12) += ffi(m)
                rho(12) += rho(m)


                ' Month extremes come from the daily extremes just stored, while tamindm and
                ' tamaxdm average those daily minima and maxima over the month.
                taminT = 50
                tamaxT = -40


                tamindm(m) = 0
                tamaxdm(m) = 0
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(m + 1, sy(m + 1))
                    If taminday(dofy) < taminT Then taminT = taminday(dofy)
                    If tamaxday(dofy) > tamaxT Then tamaxT = tamaxday(dofy)
                    tamindm(m) += taminday(dofy)
                    tamaxdm(m) += tamaxday(dofy)

                Next dofm

                tamindm(m) /= dpm
                tamaxdm(m) /= dpm
                minti(m) = taminT
                maxti(m) = tamaxT
            Next m

            ' Slot 12 is an unweighted mean of the monthly means, so a 28-day month counts as much
            ' as a 31-day one.
            ghi(12) /= 12
            BmMonth(12) /= 12
            DhMonth(12) /= 12
            tti(12) /= 12
            ffi(12) /= 12
            rho(12) /= 12

        Catch ex As Exception
            ' Only the message is kept; the original exception type and stack trace are lost to
            ' callers.
            Throw New Exception(ex.Message)
        End Try

    End Sub

#End Region


    Public Sub calculate_h_standard()

        Try
            Dim h_locname As String
            ' With no site name, "-999" is passed to get_meteo_h as the location name.
            If horiname.Length > 0 Then
                h_locname = horiname
            Else
                h_locname = "-999"
            End If


            Dim scena As Short

            scena = scenX
            ' The scenario is forced to 0 unless at least one of the two adaption periods is 2 or
            ' more.
            If Period_Adaption < 2 And Period_AdaptionR < 2 Then
                scena = 0
            End If

            errorcode = get_meteo_h(SIndex, SName, latitude, longitude, altitude, IZZone, lokal, imp2, datadir, outputdir, timesys, SHHIF, FlNeigDeg, FlAziDeg, Fix_Albedo, STyp, Formattyp, TL_varied, tli, h_locname, scena, Period_Adaption, Period_AdaptionR, Tilt_model, diffuse_model, gen_variante, tempvariante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx, IZRM, "STANDARD-ACCESS-KEY-PLACEHOLDER")


            Dim m As Short
            Dim ni As Short

            Dim minta, maxta As Single

            For m = 0 To 11
                dpm = DaysPM(m)
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(m + 1, sy(m + 1))
                    taday(dofy) = 0
                    ghdm(dofy) = 0
                    minta = 50
                    maxta = -40
                    ni = 0

                    For hi = 0 To 23
                        ' Temperatures of -999 are treated as missing and left out of the mean,
                        ' minimum and maximum, but Gh is summed for all 24 hours regardless.
                        If ta(dofy, hi) > -999 Then
                            taday(dofy) += ta(dofy, hi)
                            If ta(dofy, hi) < minta Then minta = ta(dofy, hi)
                            If ta(dofy, hi) > maxta Then maxta = ta(dofy, hi)

                            ni += 1
                        End If
                        ghdm(dofy) += Gh(dofy, hi)
                    Next
                    ' If no hour was valid, the sentinels are still in place and the day is marked
                    ' -999.
                    If minta < 50 Then
                        taminday(dofy) = minta
                    Else
                        taminday(dofy) = -999
                    End If
                    If maxta > -40 Then
                        tamaxday(dofy) = maxta
                    Else
                        tamaxday(dofy) = -999
                    End If
                    ' A daily mean needs at least 13 valid hours; with 12, for example, the day
                    ' gets -999.
                    If ni > 12 Then
                        taday(dofy) /= ni
                    Else
                        taday(dofy) = -999
                    End If
                    ghdm(dofy) /= 24
                Next dofm
                minta = 50
                maxta = -40

                tamindm(m) = 0
                tamaxdm(m) = 0
                ni = 0
                Dim o As Short
                o = 0
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(m + 1, sy(m + 1))

                    If taminday(dofy) < minta And taminday(dofy) > -999 Then minta = taminday(dofy)
                    If tamaxday(dofy) > maxta And tamaxday(dofy) > -999 Then maxta = tamaxday(dofy)

                    If taminday(dofy) > -999 Then tamindm(m) += taminday(dofy) : ni += 1
                    If tamaxday(dofy) > -999 Then tamaxdm(m) += tamaxday(dofy) : o += 1
                Next dofm

                ' Minima and maxima are counted separately, so either monthly mean can become -999
                ' on its own when 10 or fewer days had a value.
                If ni > 10 Then
                    tamindm(m) /= ni
                Else
                    tamindm(m) = -999
                End If

                If o > 10 Then
                    tamaxdm(m) /= o
                Else
                    tamaxdm(m) = -999
                End If

                ' When no day in the month was valid, these keep the sentinels 50 and -40 rather
                ' than -999.
                minti(m) = minta
                maxti(m) = maxta
            Next m


            For m = 0 To 12
                sdic(m) = sdi(m)
            Next

            ' Converts IZRM to hours by dividing by 60, e.g. 90 gives 1.5.
            IZRS = IZRM / 60


        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Sub

End Module
