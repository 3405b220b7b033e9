' Fetches an hourly weather and UV series for the current site from get_meteo_spectral and copies
' it into shared per-day, per-hour module arrays, then derives monthly means, daily and monthly
' temperature extremes and a yearly element at index 12. The returned fd table is read by row:
' rows 0 to 18 carry hourly values, read with one running column index across the whole year,
' while row 20 holds an error code, monthly summaries, nearest-station identifiers and quality
' figures at fixed column offsets. Each month is reset, filled and averaged in one pass, and the
' yearly element is the plain mean of the twelve monthly means.
Option Strict Off
Option Explicit On

Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1
Imports ModelData.mnd_module2
Imports System.Data.SQLite
Imports System.IO.MemoryMappedFiles
Imports System.Math

Partial Public Module Chain_algorithms
    Sub calculate_h_spectral()

        ' This instance is replaced by the object that get_meteo_spectral returns below.
        Dim spectrale_monatswerte As f8784_21s = New f8784_21s

        Dim i As Short
        Dim j As Short

        Dim a As Single
        Dim b As Single

        Dim h_locname As String
        ' An empty horizon name is passed on as "-999".
        If horiname.Length > 0 Then
            h_locname = horiname
        Else
            h_locname = "-999"
        End If

        ' The scenario is passed as 0 unless at least one adaption period is 2 or more; for
        ' example Period_Adaption = 1 and Period_AdaptionR = 0 give 0, while Period_Adaption = 2
        ' keeps scenX.
        Dim ScenXchain As Short = scenX
        If Period_Adaption < 2 And Period_AdaptionR < 2 Then 'wird nur für Liste gebraucht
            ScenXchain = 0
        End If

        ' Tilt and azimuth are converted with CShort, so fractional degrees are rounded to whole
        ' degrees before the call.
        spectrale_monatswerte = mnd_module2.get_meteo_spectral(CStr(SIndex), SName, latitude, longitude, altitude, IZZone, lokal, imp2, datadir, outputdir, timesys, SHHIF, CShort(FlNeigDeg), CShort(FlAziDeg), Fix_Albedo, STyp, Formattyp, TL_varied, tli, h_locname, ScenXchain, Period_Adaption, Period_AdaptionR, Tilt_model, diffuse_model, gen_variante, tempvariante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx, CSng(IZRM), "d7febd49-f742-4912-990b-055a7180f4e5")
        ' The error code sits in row 20, column 0; the routine goes on reading the table whatever
        ' its value.
        errorcode = CShort(spectrale_monatswerte.fd(20, 0))

        ' Index 12 is the yearly element; it starts at zero because it adds up the twelve monthly
        ' means below.
        ffi(12) = 0
        tti(12) = 0
        tdi(12) = 0
        ghi(12) = 0
        ffi(12) = 0
        bgi(12) = 0
        DhMonth(12) = 0
        BmMonth(12) = 0
        gkmonth(12) = 0
        DkMonth(12) = 0

        gcuvam(12) = 0
        gcuvbm(12) = 0
        gcuvem(12) = 0
        Guvam(12) = 0
        guvbm(12) = 0
        guvem(12) = 0
        Guvim(12) = 0
        duvam(12) = 0
        ghparm(12) = 0

        ' i is not reset per month, so it counts hours from the start of the year; with a 31-day
        ' first month, the first hour of the second month reads column 744.
        i = 0
        For j = 0 To 11

            ffi(j) = 0
            tti(j) = 0
            tdi(j) = 0
            ghi(j) = 0
            ffi(j) = 0
            bgi(j) = 0
            BmMonth(j) = 0
            DhMonth(j) = 0
            gkmonth(j) = 0

            gcuvam(j) = 0
            gcuvbm(j) = 0
            gcuvem(j) = 0
            Guvam(j) = 0
            guvbm(j) = 0
            guvem(j) = 0
            Guvim(j) = 0
            duvam(j) = 0
            ghparm(j) = 0

            dpm = DaysPM(j)
            For dofm = 0 To dpm - 1
                ' The day of year is the month's start offset from tnr plus the day within the
                ' month.
                dofy = CShort(dofm + tnr(j + 1, sy(j + 1)))
                taday(dofy) = 0
                ghdm(dofy) = 0
                ' The daily minimum and maximum start from 50 and -40, so a day whose hours all
                ' stay at or above 50 keeps a minimum of 50, and a day whose hours all stay at or
                ' below -40 keeps a maximum of -40.
                a = 50.0
                b = -40.0
                For hi = 0 To 23
                    ' Rows 0 to 18 of fd map one-to-one onto the hourly arrays; row 6 is not read
                    ' here.
                    Gh(dofy, hi) = spectrale_monatswerte.fd(0, i)
                    Bm(dofy, hi) = spectrale_monatswerte.fd(1, i)
                    dh(dofy, hi) = spectrale_monatswerte.fd(2, i)
                    ta(dofy, hi) = spectrale_monatswerte.fd(3, i)
                    td(dofy, hi) = spectrale_monatswerte.fd(4, i)
                    bew(dofy, hi) = spectrale_monatswerte.fd(5, i)

                    gcuva(dofy, hi) = spectrale_monatswerte.fd(7, i)
                    gcuvb(dofy, hi) = spectrale_monatswerte.fd(8, i)
                    gcuve(dofy, hi) = spectrale_monatswerte.fd(9, i)
                    Guva(dofy, hi) = spectrale_monatswerte.fd(10, i)
                    guvb(dofy, hi) = spectrale_monatswerte.fd(11, i)
                    guve(dofy, hi) = spectrale_monatswerte.fd(12, i)

                    dd(dofy, hi) = spectrale_monatswerte.fd(13, i)
                    ff(dofy, hi) = spectrale_monatswerte.fd(14, i)
                    ghpar(dofy, hi) = spectrale_monatswerte.fd(15, i)
                    duva(dofy, hi) = spectrale_monatswerte.fd(16, i)
                    guvi(dofy, hi) = spectrale_monatswerte.fd(17, i)

                    Gkh(dofy, hi) = spectrale_monatswerte.fd(18, i)

                    ' Advancing i before the sums has no effect on them, because the sums index by
                    ' day and hour rather than by i.
                    i = i + 1
                    ffi(j) += ff(dofy, hi)
                    tti(j) += (ta(dofy, hi))
                    tdi(j) += (td(dofy, hi))

                    ghi(j) += (Gh(dofy, hi))
                    bgi(j) += (bew(dofy, hi))
                    BmMonth(j) += (Bm(dofy, hi))
                    DhMonth(j) += (dh(dofy, hi))

                    gkmonth(j) += (Gkh(dofy, hi))

                    gcuvam(j) += (gcuva(dofy, hi))
                    gcuvbm(j) += (gcuvb(dofy, hi))
                    gcuvem(j) += (gcuve(dofy, hi))

                    Guvam(j) += (Guva(dofy, hi))
                    guvbm(j) += (guvb(dofy, hi))
                    guvem(j) += (guve(dofy, hi))

                    Guvim(j) += (guvi(dofy, hi))
                    duvam(j) += (duva(dofy, hi))

                    ghparm(j) += (ghpar(dofy, hi))
                    taday(dofy) += (ta(dofy, hi))
                    ghdm(dofy) += (Gh(dofy, hi))
                    If ta(dofy, hi) < a Then
                        a = ta(dofy, hi)
                    End If
                    If ta(dofy, hi) > b Then
                        b = ta(dofy, hi)
                    End If
                Next
                taminday(dofy) = a
                tamaxday(dofy) = b
                ' Daily mean temperature and irradiance are the sums over 24 hours divided by 24.
                taday(dofy) /= 24
                ghdm(dofy) /= 24
            Next
            ' Monthly means divide by the month's hour count; for example, 30 days give 720 hours.
            ffi(j) /= CShort(dpm * 24)
            tti(j) /= CShort(dpm * 24)
            tdi(j) /= CShort(dpm * 24)
            ghi(j) /= CShort(dpm * 24)
            bgi(j) /= CShort(dpm * 24)
            BmMonth(j) /= CShort(dpm * 24)
            DhMonth(j) /= dpm * 24
            gkmonth(j) /= dpm * 24

            gcuvam(j) /= dpm * 24
            gcuvbm(j) /= CShort(dpm * 24)
            gcuvem(j) /= CShort(dpm * 24)

            Guvam(j) /= CShort(dpm * 24)
            guvbm(j) /= CShort(dpm * 24)
            guvem(j) /= CShort(dpm * 24)

            Guvim(j) /= CShort(dpm * 24)
            duvam(j) /= CShort(dpm * 24)

            ghparm(j) /= CShort(dpm * 24)

            ' The monthly means are summed unweighted, so after the division by 12 below each
            ' month counts equally, whatever its length.
            ffi(12) += ffi(j)
            tti(12) += tti(j)

            tdi(12) += tdi(j)
            ghi(12) += ghi(j)
            bgi(12) += bgi(j)
            BmMonth(12) += BmMonth(j)
            DhMonth(12) += DhMonth(j)
            gkmonth(12) += gkmonth(j)


            gcuvam(12) += gcuvam(j)
            gcuvbm(12) += gcuvbm(j)
            gcuvem(12) += gcuvem(j)

            Guvam(12) += Guvam(j)
            guvbm(12) += guvbm(j)
            guvem(12) += guvem(j)

            Guvim(12) += Guvim(j)
            duvam(12) += duvam(j)
            ghparm(12) += ghparm(j)

            ' The sentinels are reset so the month's extremes come from its daily minima and
            ' maxima.
            a = 50.0
            b = -40.0
            tamindm(j) = 0
            tamaxdm(j) = 0
            For dofm = 0 To dpm - 1
                dofy = CShort(dofm + tnr(j + 1, sy(j + 1)))
                If taminday(dofy) < a Then
                    a = taminday(dofy)
                End If
                If tamaxday(dofy) > b Then
                    b = tamaxday(dofy)
                End If
                tamindm(j) += taminday(dofy)
                tamaxdm(j) += tamaxday(dofy)
            Next
            ' tamindm and tamaxdm are the month's average daily minimum and maximum, while minti
            ' and maxti hold its lowest daily minimum and highest daily maximum.
            tamindm(j) /= dpm
            tamaxdm(j) /= dpm
            minti(j) = a
            maxti(j) = b
        Next
        ffi(12) /= 12
        tti(12) /= 12
        tdi(12) /= 12
        ghi(12) /= 12
        bgi(12) /= 12
        BmMonth(12) /= 12
        DhMonth(12) /= 12
        gkmonth(12) /= 12

        gcuvam(12) /= 12
        gcuvbm(12) /= 12
        gcuvem(12) /= 12

        Guvam(12) /= 12
        guvbm(12) /= 12
        guvem(12) /= 12

        Guvim(12) /= 12
        duvam(12) /= 12
        ghparm(12) /= 12

        ' Row 20 stores thirteen-value blocks (twelve months plus the year) starting at columns
        ' 10, 23, 36 and so on up to 127; after this loop DhMonth and ffi hold these returned
        ' values instead of the hourly averages computed above.
        For j = 0 To 12
            ddi(j) = CShort(spectrale_monatswerte.fd(20, 10 + j))
            rdi(j) = spectrale_monatswerte.fd(20, 23 + j)
            ghmonth(j) = spectrale_monatswerte.fd(20, 36 + j)
            DhMonth(j) = spectrale_monatswerte.fd(20, 49 + j)
            rri(j) = CShort(spectrale_monatswerte.fd(20, 62 + j))
            sdi(j) = CShort(spectrale_monatswerte.fd(20, 75 + j))
            ffi(j) = spectrale_monatswerte.fd(20, 88 + j)
            Guvemm(j) = spectrale_monatswerte.fd(20, 101 + j)
            ghhmonth(j) = spectrale_monatswerte.fd(20, 114 + j)
            dhhmonth(j) = spectrale_monatswerte.fd(20, 127 + j)
        Next
        ' Six nearest-station identifiers for irradiance come from columns 200 to 205 and six for
        ' temperature from columns 206 to 211, each converted from its numeric cell to a string.
        For j = 0 To 5
            NearestStationGh(j) = CStr(spectrale_monatswerte.fd(20, 200 + j))
            NearestStationTa(j) = CStr(spectrale_monatswerte.fd(20, 206 + j))
        Next
        ' Station flags and snow figures follow at columns 300 to 303, and the irradiance trend
        ' and quality block at columns 400 to 407.
        NStatGhFlag = CShort(spectrale_monatswerte.fd(20, 300))
        NStatTaFlag = CShort(spectrale_monatswerte.fd(20, 301))

        snowdaysMorning = CShort(spectrale_monatswerte.fd(20, 302))
        snmax = spectrale_monatswerte.fd(20, 303)

        gh_trendM = spectrale_monatswerte.fd(20, 400)
        gh_variabilityM = spectrale_monatswerte.fd(20, 401)
        gh_qualityM = spectrale_monatswerte.fd(20, 402)
        gh_endperiodM = CShort(spectrale_monatswerte.fd(20, 403))
        gh_durationM = CShort(spectrale_monatswerte.fd(20, 404))
        gh_dist_nearest_statsM = spectrale_monatswerte.fd(20, 405)
        tt_dist_nearest_statsM = spectrale_monatswerte.fd(20, 406)
        ' SHF is set only when column 407 holds exactly -1; any other value clears it.
        If spectrale_monatswerte.fd(20, 407) = -1 Then
            SHF = True
        Else
            SHF = False
        End If

    End Sub
End Module
