' Derives climate summaries from the shared model state imported from ModelData and writes them
' back into global arrays and scalars instead of returning values. Even loop counters such as
' dofy, dofm, hi, hs and ts are globals, so calling these routines overwrites them. GeoKoord2_main
' and chkoord2_main convert between latitude/longitude in degrees and the LaKoX/LaKoY grid values.
' The latitude and longitude that chkoord2_main sets are the ones the Sonne calls read in
' addup_galnelio and calc_dynbil_monthlymeans. Every monthly loop maps a day of the month to a
' day-of-year index as the day plus tnr(month+1, sy(month+1)).
Imports System.Math
Imports ModelData
Imports ModelData.globaldefinitions
Imports System.Array

Module mn_main_calc

    ''' <summary>
    ''' Builds a histogram over gkmi classes for the minutes when the sun is above the horizon. The
    ''' count goes into column spalte, and column 165 holds a sum whose matching count is in column
    ''' 166, so the caller can divide 165 by 166 to get a mean.
    ''' </summary>
    Public Sub addup_galnelio(ByVal spalte As Short)
        Try

            Dim m As Short
            Dim d As Short
            Dim h As Short
            Dim mm As Short
            Dim gki As Short
            Dim idm As Short

            For m = 0 To 11

                For d = 0 To (DaysPM(m) - 1)

                    idm = d + tnr(m + 1, sy(m + 1))

                    For h = 0 To 23
                        For mm = 0 To 59
                            ' The time passed to get_hs is a decimal hour, so h=10 and mm=30 give
                            ' 10.5.
                            hs = Sonne.get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, idm, h + mm / 60, False)

                            If hs > 0 Then
                                ' gkmi values start at 1, so the class index is the value minus
                                ' one, clamped to 0..1229. For example, 500 goes to bin 499, and
                                ' anything above 1230 goes to bin 1229.
                                gki = gkmi(idm, h * 60 + mm) - 1
                                If gki < 0 Then gki = 0
                                If gki > 1229 Then gki = 1229

                                hist_schmiede(spalte, gki) += 1
                                ' ta is hourly, so all 60 minutes of an hour use the same ta. For
                                ' example, gkmi=500 adds ta + 15.
                                hist_schmiede(165, gki) += ta(idm, h) + (30 * gkmi(idm, h * 60 + mm)) / 1000
                                hist_schmiede(166, gki) += 1
                            End If
                        Next
                    Next

                Next d

            Next m

        Catch ex As Exception
            ' The message is rewrapped and the original is kept as the inner exception.
            Throw New Exception(ex.Message, ex)
        End Try

    End Sub

Public Sub GeoKoord2_main()
    Dim xm, ym As Double
    ' Degrees are turned into arc-seconds, shifted by a reference value and scaled by 10000. At
    ' the reference point both xm and ym are 0, which gives LaKoY = 200.14707 and LaKoX =
    ' 600.07237 after the division by 1000.
    ym = (latitude * 3600 - 169028.66) / 10000
    xm = (longitude * 3600 - 26782.5) / 10000

    LaKoY = 200147.07 + 308807.95 * ym + 3745.25 * xm ^ 2 + 76.63 * ym ^ 2 - 194.56 * xm ^ 2 * ym + _
            119.79 * ym ^ 3
    ' LaKoX and LaKoY are kept divided by 1000; chkoord2_main multiplies its inputs by 1000 to
    ' undo this.
    LaKoY /= 1000

    LaKoX = 600072.37 + 211455.93 * xm - 10938.51 * xm * ym - 0.36 * xm * ym ^ 2 - _
                                                                   44.54 * xm ^ 3
    LaKoX /= 1000

End Sub

''' <summary>
''' The parameters have no declared type, so any numeric value converts at run time. The results go
''' only into the plane globals and are not returned.
''' </summary>
Public Sub SetPlane_main(ByVal BetaDeg, ByVal GammaDeg)

    Dim BetaRad As Single
    Dim GammaRad As Single
    BetaRad = 0.01745329 * BetaDeg          ' conversion from degrees to radiants
    If BetaDeg > 89.9 Then
        cosflneig = 0                           ' This special case avoids a programs stop in the case of vertical wall.
    Else
        cosflneig = Cos(BetaRad)                ' cosinus of inclination angle
    End If
    sinflneig = Sin(BetaRad)                ' sinus of inclination angle
    GammaRad = 0.01745329 * GammaDeg
    flazi = GammaRad                        ' flazi is measured from S, positive to E, negative to W [formula: Gammaplane =Gammaglobal -180]
    ' VB's / is floating-point division, so 1 / 2 is 0.5 here. A horizontal plane (cos = 1) gives
    ' rdiso = 1 and rriso = 0, and a vertical one gives 0.5 and 0.5.
    rdiso = 1 / 2 * (1 + cosflneig)               ' ratio of isotropy
    rriso = 1 / 2 * (1 - cosflneig)               ' ratio of rest isotropy

End Sub
    ''' <summary>
    ''' Computes monthly degree-day counts and sums in indices 0..11 and annual totals in index 12.
    ''' It also computes annual mean temperatures and mean daily irradiance components over the days
    ''' that qualify for each threshold. Any month holding an invalid day is marked -999 throughout
    ''' and is left out of the annual figures.
    ''' </summary>
    Public Sub heating_degree_days()

        Dim ic As Short
        Dim im As Short
        Dim i9 As Short
        Dim mbad As Boolean
        Dim mt10, mt12, mt14, mth12, mth24 As Double
        Dim mg10(4), mg12(4), mg14(4) As Double

        Try
            ' Averages hourly GkHel over 24 hours for each of the five components. Negative hours
            ' are left out of the sum but still count in the divisor. GkHel component 4 is stored
            ' as gkheld component 0, and components 0..3 move up by one.
            For i9 = 0 To 4
                ic = i9 + 1
                If (ic = 5) Then ic = 0 ' 0 + Diffuse
                For dofy = 0 To 365
                    gkheld(ic, dofy) = 0
                    For hi = 0 To 23

                        If GkHel(i9, dofy, hi) >= 0 Then gkheld(ic, dofy) += GkHel(i9, dofy, hi)

                    Next hi

                    gkheld(ic, dofy) /= 24
                Next dofy
            Next i9


            ' Index 12 holds the annual total and is zeroed before the month loop adds to it.
            JC10(12) = 0
            DJ10(12) = 0
            JC12(12) = 0
            DJ12(12) = 0
            JC14(12) = 0
            DJ14(12) = 0
            JC18h(12) = 0
            DJ18h(12) = 0
            JC18c(12) = 0
            DJ18c(12) = 0
            JCh12(12) = 0
            DJh12(12) = 0
            JCh24(12) = 0
            DJh24(12) = 0
            For im = 0 To 11
                JC10(im) = 0
                DJ10(im) = 0
                JC12(im) = 0
                DJ12(im) = 0
                JC14(im) = 0
                DJ14(im) = 0
                JC18h(im) = 0
                DJ18h(im) = 0
                JC18c(im) = 0
                DJ18c(im) = 0
                JCh24(im) = 0
                DJh24(im) = 0
                JCh12(im) = 0
                DJh12(im) = 0
                dpm = DaysPM(im)
                mbad = False
                ' tij10, tij12, tij14, tijh12, tijh24 and GkvJ are not zeroed in this routine, so
                ' their sums start from whatever value they hold on entry.
                mt10 = 0 : mt12 = 0 : mt14 = 0 : mth12 = 0 : mth24 = 0
                For ic = 0 To 4
                    mg10(ic) = 0 : mg12(ic) = 0 : mg14(ic) = 0
                Next

                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(im + 1, sy(im + 1))
                    taday(dofy) = 0
                    i9 = 0
                    For hi = 0 To 23
                        ' Only hourly temperatures strictly between -100 and 100 count as valid.
                        ' The hourly degree sums use hdhcrit_up as the base, while hdhcrit_low
                        ' decides which hours count.
                        If ta(dofy, hi) > -100 And ta(dofy, hi) < 100 Then
                            i9 += 1
                            taday(dofy) += ta(dofy, hi)
                            If ta(dofy, hi) <= hdhcrit_low Then
                                JCh12(im) += 1
                                DJh12(im) += hdhcrit_up - ta(dofy, hi)

                                mth12 = mth12 + ta(dofy, hi)
                            End If
                            If ta(dofy, hi) > cdhcrit Then
                                JCh24(im) += 1
                                DJh24(im) += ta(dofy, hi) - cdhcrit

                                mth24 = mth24 + ta(dofy, hi)
                            End If
                        End If
                    Next hi
                    ' A day needs at least 19 valid hours; otherwise its daily mean becomes -999
                    ' and the whole month is flagged.
                    If i9 > 18 Then
                        taday(dofy) /= i9
                        ' The 10/12/14 thresholds overlap. For example, a mean of 11 counts toward
                        ' JC12 and JC14 but not JC10, and adds 9 to DJ12 and 11 to DJ14.
                        If taday(dofy) <= 10 Then
                            JC10(im) += 1
                            DJ10(im) += 18 - taday(dofy)

                            mt10 = mt10 + taday(dofy)
                            For ic = 0 To 4
                                mg10(ic) += gkheld(ic, dofy)
                            Next
                        End If
                        If taday(dofy) <= 12 Then
                            JC12(im) += 1
                            DJ12(im) += 20 - taday(dofy)

                            mt12 = mt12 + taday(dofy)
                            For ic = 0 To 4
                                mg12(ic) += gkheld(ic, dofy)
                            Next
                        End If
                        If taday(dofy) <= 14 Then
                            JC14(im) += 1
                            DJ14(im) += 22 - taday(dofy)

                            mt14 = mt14 + taday(dofy)
                            For ic = 0 To 4
                                mg14(ic) += gkheld(ic, dofy)
                            Next
                        End If
                        ' The 18-degree split sorts each valid day into exactly one of the heating
                        ' or cooling buckets.
                        If taday(dofy) >= 18 Then
                            JC18c(im) += 1
                            DJ18c(im) += taday(dofy) - 18
                        End If
                        If taday(dofy) < 18 Then
                            JC18h(im) += 1
                            DJ18h(im) += 18 - taday(dofy)
                        End If
                    Else
                        taday(dofy) = -999
                        mbad = True
                    End If
                Next dofm
                If mbad Then
                    JC10(im) = -999
                    DJ10(im) = -999
                    JC12(im) = -999
                    DJ12(im) = -999
                    JC14(im) = -999
                    DJ14(im) = -999
                    JC18h(im) = -999
                    DJ18h(im) = -999
                    JC18c(im) = -999
                    DJ18c(im) = -999
                    JCh12(im) = -999
                    DJh12(im) = -999
                    JCh24(im) = -999
                    DJh24(im) = -999
                Else
                    ' The temperature and irradiance sums come only from unflagged months. This
                    ' matches the annual counts, because -999 months fail the >= 0 tests below.
                    tij10 += mt10 : tij12 += mt12 : tij14 += mt14
                    tijh12 += mth12 : tijh24 += mth24
                    For ic = 0 To 4
                        GkvJ10(ic) += mg10(ic)
                        GkvJ12(ic) += mg12(ic)
                        GkvJ14(ic) += mg14(ic)
                    Next
                End If
                If JC10(im) >= 0 Then JC10(12) += JC10(im)
                If DJ10(im) >= 0 Then DJ10(12) += DJ10(im)
                If JC12(im) >= 0 Then JC12(12) += JC12(im)
                If DJ12(im) >= 0 Then DJ12(12) += DJ12(im)
                If JC14(im) >= 0 Then JC14(12) += JC14(im)
                If DJ14(im) >= 0 Then DJ14(12) += DJ14(im)
                If JC18h(im) >= 0 Then JC18h(12) += JC18h(im)
                If JC18c(im) >= 0 Then JC18c(12) += JC18c(im)
                If DJ18h(im) >= 0 Then DJ18h(12) += DJ18h(im)
                If DJ18c(im) >= 0 Then DJ18c(12) += DJ18c(im)
                If JCh12(im) >= 0 Then JCh12(12) += JCh12(im)
                If DJh12(im) >= 0 Then DJh12(12) += DJh12(im)
                If JCh24(im) >= 0 Then JCh24(12) += JCh24(im)
                If DJh24(im) >= 0 Then DJh24(12) += DJh24(im)

            Next im

            ' Dividing by the annual day count turns the sums into means over the qualifying days;
            ' -999 marks the case where no day qualified.
            If JC10(12) > 0 Then
                tij10 /= JC10(12)
                For ic = 0 To 4
                    GkvJ10(ic) = GkvJ10(ic) / JC10(12)
                Next
            Else
                tij10 = -999
                For ic = 0 To 4
                    GkvJ10(ic) = -999
                Next
            End If
            If JC12(12) > 0 Then
                tij12 /= JC12(12)
                For ic = 0 To 4
                    GkvJ12(ic) = GkvJ12(ic) / JC12(12)
                Next
            Else
                tij12 = -999
                For ic = 0 To 4
                    GkvJ12(ic) = -999
                Next
            End If
            If JC14(12) > 0 Then
                tij14 /= JC14(12)
                For ic = 0 To 4
                    GkvJ14(ic) = GkvJ14(ic) / JC14(12)
                Next
            Else
                tij14 = -999
                For ic = 0 To 4
                    GkvJ14(ic) = -999
                Next
            End If
            If JCh12(12) > 0 Then
                tijh12 /= JCh12(12)
            Else
                tijh12 = -999
            End If
            If JCh24(12) > 0 Then
                tijh24 /= JCh24(12)
            Else
                tijh24 = -999
            End If


        Catch
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Inverts GeoKoord2_main, taking grid values in the same divided-by-1000 scale. For example,
    ''' LaKoXx=600 and LaKoYx=200 give xm = ym = 0, so latitude is about 46.951 and longitude is
    ''' about 7.4386.
    ''' </summary>
    Friend Sub chkoord2_main(ByVal LaKoXx As Single, ByVal LaKoYx As Single)
        Dim xm, ym As Double

        xm = (LaKoXx * 1000 - 600000) / 1000000
        ym = (LaKoYx * 1000 - 200000) / 1000000

        Dim longitudes As Double
        ' The polynomial works in units of 10000 arc-seconds, and 100/36 (= 10000/3600) converts
        ' to degrees.
        latitude = (16.9023892 + 3.238272 * ym - 0.270978 * xm ^ 2 - 0.002528 * ym ^ 2 - _
                                 0.0447 * xm ^ 2 * ym - 0.014 * ym ^ 3) * 100 / 36
        longitudes = 2.6779094 + 4.728982 * xm + 0.791484 * xm * ym + 0.1306 * xm * ym ^ 2 - _
                                  0.0436 * xm ^ 3
        longitude = longitudes * 100 / 36
        ' latrad and lonrad are kept in step with the degree values so later code can use radians.
        latrad = latitude * 0.01745329
        lonrad = longitude * 0.01745329

    End Sub

    ''' <summary>
    ''' Computes the monthly and annual means of the direct-beam vector. x and y are the horizontal
    ''' components split by hour angle, and z is the vertical component.
    ''' </summary>
    Public Sub calc_dynbil_monthlymeans()
        Dim Nx As Short
        bm_dirx(12) = 0 : bm_diry(12) = 0 : bm_dirz(12) = 0
        For Nx = 0 To 11
            bm_dirx(Nx) = 0
            bm_diry(Nx) = 0
            bm_dirz(Nx) = 0
            For dofm = 0 To DaysPM(Nx) - 1

                dofy = dofm + tnr(Nx + 1, sy(Nx + 1))
                For hi = 0 To 23
                    hs = Sonne.get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True)
                    ts = Sonne.get_ts(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True)
                    ' An hour angle of pi/12 per hour from solar noon; for example, ts=15 gives
                    ' about 0.785.
                    ws = (ts - 12) * 0.2617996F    ' min => WS solar time [-PI...+PI]
                    If hs > 0 Then
                        ' draw only the direct radiation on the ground
                        If SHF Then

                            ' SHF selects BMh as the beam source instead of Bm; in both cases only
                            ' positive values add to the sums.
                            If BMh(dofy, hi) > 0 Then
                                bm_diry(Nx) += BMh(dofy, hi) * Cos(hs) * Sin(ws)
                                bm_dirx(Nx) += BMh(dofy, hi) * Cos(hs) * Cos(ws)
                                bm_dirz(Nx) += BMh(dofy, hi) * Sin(hs)
                            End If
                        Else
                            If Bm(dofy, hi) > 0 Then
                                bm_diry(Nx) += Bm(dofy, hi) * Cos(hs) * Sin(ws)
                                bm_dirx(Nx) += Bm(dofy, hi) * Cos(hs) * Cos(ws)
                                bm_dirz(Nx) += Bm(dofy, hi) * Sin(hs)
                            End If
                        End If
                    End If

                Next hi
            Next dofm
            ' Dividing by every hour of the month, night included, gives an all-hours mean rather
            ' than a daylight mean.
            bm_dirx(Nx) /= (DaysPM(Nx) * 24)
            bm_diry(Nx) /= (DaysPM(Nx) * 24)
            bm_dirz(Nx) /= (DaysPM(Nx) * 24)

            bm_dirx(12) += bm_dirx(Nx)
            bm_diry(12) += bm_diry(Nx)
            bm_dirz(12) += bm_dirz(Nx)

        Next Nx
        ' The annual value is the plain average of the 12 monthly means, not weighted by month
        ' length.
        bm_dirx(12) /= 12
        bm_diry(12) /= 12
        bm_dirz(12) /= 12

    End Sub

End Module
