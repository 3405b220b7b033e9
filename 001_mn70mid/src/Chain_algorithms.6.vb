' Reads a year of minute-resolution meteorological and PV results from get_meteo_min into shared
' module arrays and condenses them into hourly, daily, monthly and annual statistics.
' calculate_min passes global site and model settings to get_meteo_min, then walks the returned
' table with one flat counter. The minute stream must therefore be ordered month by month, day by
' day, with 60 entries per hour. Slot 12 of each monthly array holds the annual value, and row 8
' of the table also carries a block of summary and station values read by fixed offsets.
Imports System.Math
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1
Imports ModelData.MathHelpers
Imports system.string
Imports mn7_output.Constants
Imports mn7_output.WriteToFile

Partial Public Module Chain_algorithms


#Region "Get Minute values"
    ''' <summary>
    ''' Every input to get_meteo_min is read from module state, so the globals must be set before
    ''' this runs; IZRM and IZZone are also overwritten from the result.
    ''' </summary>
    Public Sub calculate_min()
        Dim hmi As f527043_11s = New f527043_11s

        Dim h_locname As String
        Dim i, mi As Int16
        Dim hd As Int64

        ' assign default value for horizon in case it is not defined
        If horiname.Length > 0 Then
            h_locname = horiname
        Else
            ' An empty horizon name is passed on as the placeholder "-999".
            h_locname = "-999"
        End If

        Dim scenesX As Int16 = scenX
        ' The scenario index is sent as 0 unless at least one adaption period is 2 or more; for
        ' example, 1 and 3 keep scenX.
        If Period_Adaption < 2 And Period_AdaptionR < 2 Then
            scenesX = 0
        End If

        hmi = get_meteo_min(SIndex, SName, latitude, longitude, altitude, IZZone, lokal, imp2, datadir, outputdir, timesys, SHHIF, FlNeigDeg, FlAziDeg, Fix_Albedo, STyp, Formattyp, TL_varied, tli, h_locname, scenesX, Period_Adaption, Period_AdaptionR, Tilt_model, diffuse_model, gen_variante, tempvariante, Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx, IZRM, "YOUR_PV_ID")
        ' The error code is assigned before the Try block, so it is set even if the loop below
        ' throws.
        errorcode = hmi.fd(0, 527041)

        ' Cumulative by month
        Try ' to write min values

            ' Slot 12 must start at zero because it is accumulated month by month below.
            ffi(12) = 0 ' daily mean wind speed, total month
            tti(12) = 0 ' daily mean temperature: total month
            ghi(12) = 0         'Irradiation sum of the month
            gkmonth(12) = 0
            DkMonth(12) = 0
            DhMonth(12) = 0
            BmMonth(12) = 0
            ghmonth(12) = 0
            pvm(12) = 0
            hd = 0
            For i = 0 To 11
                ffi(i) = 0 ' daily mean wind speed, total month
                tti(i) = 0 ' daily mean temperature: total month
                ghi(i) = 0
                BmMonth(i) = 0
                DhMonth(i) = 0
                gkmonth(i) = 0 ' June 2012
                DkMonth(i) = 0 ' June 2012
                ghmonth(i) = 0
                pvm(i) = 0
                ' dofy adds the day of the month to tnr(i+1, sy(i+1)) to give the index used by
                ' the daily arrays.
                dpm = DaysPM(i)
                Dim tamin, tamax As Single
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(i + 1, sy(i + 1))

                    taday(dofy) = 0
                    ghdm(dofy) = 0
                    ' The start values 50 and -40 are replaced by the first hourly temperature
                    ' below or above them.
                    tamin = 50
                    tamax = -40
                    pvd(dofy) = 0
                    For hi = 0 To 23
                        pv(dofy, hi) = 0
                        pvpa(dofy, hi) = 0
                        For mi = 0 To 59

                            ' hi*60+mi runs 0..1439 within a day, while hd advances once per
                            ' minute across the whole table, so the table order must match month,
                            ' day, hour, minute.
                            ghmi(dofy, hi * 60 + mi) = hmi.fd(0, hd)
                            hs = hmi.fd(1, hd)
                            dhmi(dofy, hi * 60 + mi) = hmi.fd(3, hd)
                            gkmi(dofy, hi * 60 + mi) = hmi.fd(4, hd)
                            dkmi(dofy, hi * 60 + mi) = hmi.fd(5, hd)
                            pvmi(dofy, hi * 60 + mi) = hmi.fd(6, hd)
                            tami(dofy, hi * 60 + mi) = hmi.fd(10, hd)

                            ' Hourly values are read only at the first minute of each hour, so the
                            ' monthly wind, temperature and irradiance sums add one value per
                            ' hour.
                            If mi = 0 Then
                                Gh(dofy, hi) = hmi.fd(2, hd)
                                ta(dofy, hi) = hmi.fd(7, hd)
                                ff(dofy, hi) = hmi.fd(8, hd)
                                ghmp(dofy, hi) = hmi.fd(9, hd)
                                ffi(i) += ff(dofy, hi)
                                tti(i) += ta(dofy, hi)
                                ghi(i) += Gh(dofy, hi)
                            End If
                            ' Beam normal is (global minus diffuse)/Sin(hs), with hs in radians;
                            ' for example, G=500, D=200 and hs=0.5236 give 300/0.5 = 600. Minutes
                            ' with no sun or no direct part add nothing.
                            If hs > 0 And ghmi(dofy, hi * 60 + mi) - dhmi(dofy, hi * 60 + mi) > 0 Then
                                BmMonth(i) += (ghmi(dofy, hi * 60 + mi) - dhmi(dofy, hi * 60 + mi)) / Sin(hs)
                            End If
                            DhMonth(i) += dhmi(dofy, hi * 60 + mi)
                            gkmonth(i) += gkmi(dofy, hi * 60 + mi)
                            DkMonth(i) += dkmi(dofy, hi * 60 + mi)
                            pv(dofy, hi) += pvmi(dofy, hi * 60 + mi)
                            pvpa(dofy, hi) += pvmi(dofy, hi * 60 + mi) * ModuleEfficiency

                            hd += 1
                        Next mi
                        ' Dividing by 60 turns minute sums into hourly means; pvpa is the same
                        ' mean scaled by ModuleEfficiency.
                        pv(dofy, hi) /= 60
                        pvpa(dofy, hi) /= 60
                        taday(dofy) += ta(dofy, hi)
                        ghdm(dofy) += Gh(dofy, hi)
                        pvd(dofy) += pv(dofy, hi)
                        If ta(dofy, hi) < tamin Then
                            tamin = ta(dofy, hi)
                        End If
                        If ta(dofy, hi) > tamax Then
                            tamax = ta(dofy, hi)
                        End If
                    Next hi
                    taminday(dofy) = tamin
                    tamaxday(dofy) = tamax

                    ' Daily values are means of the 24 hourly values.
                    taday(dofy) /= 24
                    ghdm(dofy) /= 24
                    pvd(dofy) /= 24

                    pvpad(dofy) = pvd(dofy) * ModuleEfficiency

                    pvm(i) += pvd(dofy)
                Next dofm

                ' These become means over dpm*24 hours; for example, a 31-day month gives 744.
                ffi(i) /= dpm * 24
                tti(i) /= dpm * 24
                ghi(i) /= dpm * 24

                ghmonth(i) = ghi(i)

                ' Dividing by every minute of the month makes night minutes count as zero in the
                ' mean.
                BmMonth(i) /= dpm * 24 * 60
                DhMonth(i) /= dpm * 24 * 60

                gkmonth(i) /= dpm * 24 * 60
                DkMonth(i) /= dpm * 24 * 60

                ' Monthly means are added unweighted and later divided by 12, so a 28-day month
                ' counts as much as a 31-day month.
                ffi(12) += ffi(i)
                tti(12) += tti(i)
                ghi(12) += ghi(i)
                BmMonth(12) += BmMonth(i)
                DhMonth(12) += DhMonth(i)

                gkmonth(12) += gkmonth(i)
                DkMonth(12) += DkMonth(i)


                ' The month's extremes are the lowest daily minimum and the highest daily maximum,
                ' while tamindm and tamaxdm average the daily extremes.
                tamin = 50
                tamax = -40
                tamindm(i) = 0
                tamaxdm(i) = 0

                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(i + 1, sy(i + 1))
                    If taminday(dofy) < tamin Then
                        tamin = taminday(dofy)
                    End If
                    If tamaxday(dofy) > tamax Then
                        tamax = tamaxday(dofy)
                    End If
                    tamindm(i) += taminday(dofy)
                    tamaxdm(i) += tamaxday(dofy)
                Next

                tamindm(i) /= dpm
                tamaxdm(i) /= dpm

                minti(i) = tamin
                maxti(i) = tamax

                ' pvm(i) holds a sum of daily means; dividing by dpm gives the mean day, which is
                ' passed to UnitkWh with the month index and day count.
                pvm(i) = UnitkWh(pvm(i) / dpm, i, dpm)

                pvpam(i) = pvm(i) * ModuleEfficiency

                pvm(12) += pvm(i)
            Next i
            ' durch Anzahl der Monate momentan 12
            ffi(12) /= 12
            tti(12) /= 12
            ghi(12) /= 12
            BmMonth(12) /= 12
            DhMonth(12) /= 12
            gkmonth(12) /= 12
            DkMonth(12) /= 12

            ghmonth(12) = ghi(12)

            For i = 0 To 12
                ' From index 10000 up, row 8 holds summary blocks of 13: ddi at 10000-10012 and
                ' rdi at 10013-10025.
                ddi(i) = hmi.fd(8, i + 10000)
                rdi(i) = hmi.fd(8, i + 13 + 10000)
            Next

            ghhmonth(12) = 0
            dhhmonth(12) = 0
            For i = 0 To 11
                ' Monthly values start at 10026 and 10039; their annual slot is the unweighted
                ' mean.
                ghhmonth(i) = hmi.fd(8, i + 26 + 10000)
                dhhmonth(i) = hmi.fd(8, i + 39 + 10000)
                ghhmonth(12) += ghhmonth(i)
                dhhmonth(12) += dhhmonth(i)
            Next
            ghhmonth(12) /= 12
            dhhmonth(12) /= 12

            For i = 0 To 12
                rri(i) = hmi.fd(8, i + 52 + 10000)
                sdi(i) = hmi.fd(8, i + 65 + 10000)
                sdic(i) = sdi(i)
            Next

            ' Division by 1 keeps the annual PV value as the sum of the twelve converted months,
            ' unlike the averaged annual slots.
            pvm(12) /= 1
            pvpam(12) = pvm(12) * ModuleEfficiency

            For i = 0 To 5
                NearestStationGh(i) = hmi.fd(8, i + 100 + 10000)
                NearestStationTa(i) = hmi.fd(8, i + 110 + 10000)
            Next
            ' The loop leaves i at 6, so the flags are read from 10206 and 10207.
            NStatGhFlag = hmi.fd(8, i + 200 + 10000)
            NStatTaFlag = hmi.fd(8, i + 201 + 10000)
            snowdaysMorning = hmi.fd(8, 10302)
            snmax = hmi.fd(8, 10303)
            IZRM = hmi.fd(8, 10304)
            IZZone = hmi.fd(8, 10305)

            gh_trendM = hmi.fd(8, 10400)
            gh_variabilityM = hmi.fd(8, 10401)
            gh_qualityM = hmi.fd(8, 10402)
            gh_endperiodM = hmi.fd(8, 10403)
            gh_durationM = hmi.fd(8, 10404)
            gh_dist_nearest_statsM = hmi.fd(8, 10405)
            tt_dist_nearest_statsM = hmi.fd(8, 10406)

            ' SHF is True only when the slot holds exactly -1.
            If hmi.fd(8, 10407) = -1 Then
                SHF = True
            Else
                SHF = False
            End If

        Catch ex As Exception
            ' The new exception keeps only the message, not the original type or stack trace.
            NotPossFlag = 0

            Throw New Exception(ex.Message)
        End Try

    End Sub
#End Region


End Module
