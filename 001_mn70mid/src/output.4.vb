' Finds the design cold and hot periods of a year from daily and hourly weather arrays held in
' shared module state, and publishes the results back to that state. phpp_lastwerte first pads the
' daily series past day 364 so that multi-day windows can wrap into the start of the year. It then
' computes running means for windows of 1 to 10 days. It keeps the coldest window in a sunnier and
' a duller radiation group, and uses sorted index arrays to find extreme days. Finally it computes
' a trailing hourly mean minimum, counts night hours by cooling condition, and fills the cold and
' hot day lists.
Imports System.Math
Imports ModelData.globaldefinitions

Partial Module OutPut

    Public Sub phpp_lastwerte()
        Dim i As Short

        Dim tamin_1t, tamin_1 As Single
        Dim tad(364) As Single
        Dim tam1(364) As Single
        Dim tamin_2t, tamin_2 As Single
        Dim tad2(364) As Single
        Dim tam2(364) As Single
        Dim tamin_3t, tamin_3 As Single
        Dim tad3(364) As Single
        Dim tam3(364) As Single
        Dim tamin_4t, tamin_4 As Single
        Dim tad4(364) As Single
        Dim tam4(364) As Single
        Dim tamin_5t, tamin_5 As Single
        Dim tad5(364) As Single
        Dim tam5(364) As Single
        Dim tamin_6t, tamin_6 As Single
        Dim tad6(364) As Single
        Dim tam6(364) As Single
        Dim tamin_7t, tamin_7, ddm1, ddm2, ddm3, ddm4, ddm5, ddm6 As Single

        Dim ghdm1(364) As Single
        Dim ghdm2(364) As Single
        Dim ghdm3(364) As Single
        Dim ghdm4(364) As Single
        Dim ghdm5(364) As Single
        Dim ghdm6(364) As Single

        Dim tad7(364) As Single
        Dim tad8(364) As Single
        Dim tad9(364) As Single
        Dim tam7(364) As Single
        Dim tam8(364) As Single
        Dim tam9(364) As Single

        Dim tada(375) As Single
        Dim tama(375) As Single

        Dim ghamd(371) As Single
        Dim ghdmd3(371) As Single

        Dim tamin_1t_date, tamin_1_date, tamin_2t_date, tamin_2_date, tamin_3t_date, tamin_3_date, tamin_4t_date, tamin_4_date As Short
        Dim tamin_5t_date, tamin_5_date, tamin_6t_date, tamin_6_date, tamin_7t_date, tamin_7_date As Short

        Dim tamind(364), tamind2(364), ghdmin(364), ghdmin2(364) As Single
        Dim Ixtad(364) As Short
        Dim Ixghdm(364) As Short
        Dim Ixtadx(364) As Short


        ' Builds a daily radiation ratio of ghdm over GHmaxDy, set to 0 when GHmaxDy is 0 or
        ' negative. A zero ratio never lets a single day qualify in either filtered group below,
        ' because both need a ratio above 0.
        dofy = 0
        Do
            If GHmaxDy(dofy) > 0 Then
                ghdmd3(dofy) = ghdm(dofy) / GHmaxDy(dofy)
            Else
                ghdmd3(dofy) = 0
            End If
            dofy = dofy + 1
        Loop Until dofy = 365
        ' Copies the first days of each series after index 364 so that a window starting near year
        ' end wraps to the start. For example, a 7-day window at day 364 reads indices 364 to 370,
        ' where 365 to 370 hold days 0 to 5. tada and tama get 10 copies because the 10-day means
        ' reach offset 9.
        dofy = 0
        Do
            ghdmd3(365 + dofy) = ghdmd3(dofy)
            dofy = dofy + 1
        Loop Until dofy = 7
        dofy = 0
        Do
            tada(dofy) = taday(dofy)
            dofy = dofy + 1
        Loop Until dofy = 365
        dofy = 0
        Do
            tada(365 + dofy) = taday(dofy)
            dofy = dofy + 1
        Loop Until dofy = 10
        dofy = 0
        Do
            tama(dofy) = tamaxday(dofy)
            dofy = dofy + 1
        Loop Until dofy = 365
        dofy = 0
        Do
            tama(365 + dofy) = tamaxday(dofy)
            dofy = dofy + 1
        Loop Until dofy = 10
        dofy = 0
        Do
            ghamd(dofy) = ghdm(dofy)
            dofy = dofy + 1
        Loop Until dofy = 365
        dofy = 0
        Do
            ghamd(365 + dofy) = ghdm(dofy)
            dofy = dofy + 1
        Loop Until dofy = 7

        ' 50 acts as a sentinel above any expected mean, and each update needs a strict "<". If no
        ' day qualifies, the value stays 50 and its date stays at the default 0. With equal means,
        ' the earliest day wins.
        tamin_1 = 50
        tamin_1t = 50
        tamin_2 = 50
        tamin_2t = 50
        tamin_3 = 50
        tamin_3t = 50
        tamin_4 = 50
        tamin_4t = 50
        tamin_5 = 50
        tamin_5t = 50
        tamin_6 = 50
        tamin_6t = 50
        tamin_7 = 50
        tamin_7t = 50

        ' For each start day, the 1-day pair tracks the lowest daily mean whose ratio lies in
        ' (0.45, 1), or in (0, 0.45) for the "t" variant. Means at or below -100 are ignored.
        dofy = 0
        Do
            '#####################################################################################
            '1.Tag
            If taday(dofy) < tamin_1 And taday(dofy) > -100 And ghdmd3(dofy) > 0.45 And ghdmd3(dofy) < 1 Then
                tamin_1 = taday(dofy)
                tamin_1_date = dofy
            End If
            ' A ratio of exactly 0.45 falls in neither group, so that day is skipped by both 1-day
            ' checks.
            If taday(dofy) < tamin_1t And taday(dofy) > -100 And ghdmd3(dofy) > 0 And ghdmd3(dofy) < 0.45 Then
                tamin_1t = taday(dofy)
                tamin_1t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag
            tad(dofy) = (tada(dofy) + tada(dofy + 1)) / 2
            ' tada equals taday for the first 365 days, so using tada(dofy) or taday(dofy) as the
            ' first term gives the same sum.
            tam1(dofy) = (tama(dofy) + tama(dofy + 1)) / 2
            ghdm1(dofy) = (ghamd(dofy) + ghamd(dofy + 1)) / 2
            ddm1 = (ghdmd3(dofy) + ghdmd3(dofy + 1)) / 2
            ' Windows of two or more days need the mean ratio in (0.45, 1) with every day above
            ' 0.35, or for "t" a mean in (0, 0.45) with every day below 0.55, and a mean
            ' temperature above -60. For example, ratios 0.6 and 0.4 average 0.5 and both exceed
            ' 0.35, so the window joins the first group. Ratios 0.5 and 0.4 average exactly 0.45
            ' and join neither group.
            If tad(dofy) < tamin_2 And tad(dofy) > -60 And ddm1 > 0.45 And ddm1 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35) Then
                tamin_2 = tad(dofy)
                tamin_2_date = dofy
            End If
            If tad(dofy) < tamin_2t And tad(dofy) > -60 And ddm1 > 0 And ddm1 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55) Then
                tamin_2t = tad(dofy)
                tamin_2t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag
            tad2(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2)) / 3
            tam2(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2)) / 3
            ghdm2(dofy) = (ghamd(dofy) + ghamd(dofy + 1) + ghamd(dofy + 2)) / 3
            ddm2 = (ghdmd3(dofy) + ghdmd3(dofy + 1) + ghdmd3(dofy + 2)) / 3
            ' The 3- to 7-day blocks repeat the 2-day rules with longer windows; each window
            ' starts at dofy and covers the following days.
            If tad2(dofy) < tamin_3 And tad2(dofy) > -60 And ddm2 > 0.45 And ddm2 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35 And ghdmd3(dofy + 2) > 0.35) Then
                tamin_3 = tad2(dofy)
                tamin_3_date = dofy
            End If
            If tad2(dofy) < tamin_3t And tad2(dofy) > -60 And ddm2 > 0 And ddm2 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55 And ghdmd3(dofy + 2) < 0.55) Then
                tamin_3t = tad2(dofy)
                tamin_3t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag 4.Tag
            tad3(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3)) / 4
            tam3(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3)) / 4
            ghdm3(dofy) = (ghamd(dofy) + ghamd(dofy + 1) + ghamd(dofy + 2) + ghamd(dofy + 3)) / 4
            ddm3 = (ghdmd3(dofy) + ghdmd3(dofy + 1) + ghdmd3(dofy + 2) + ghdmd3(dofy + 3)) / 4
            If tad3(dofy) < tamin_4 And tad3(dofy) > -60 And ddm3 > 0.45 And ddm3 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35 And ghdmd3(dofy + 2) > 0.35 And ghdmd3(dofy + 3) > 0.35) Then
                tamin_4 = tad3(dofy)
                tamin_4_date = dofy
            End If
            If tad3(dofy) < tamin_4t And tad3(dofy) > -60 And ddm3 > 0 And ddm3 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55 And ghdmd3(dofy + 2) < 0.55 And ghdmd3(dofy + 3) < 0.55) Then
                tamin_4t = tad3(dofy)
                tamin_4t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag 4.Tag 5. Tag
            tad4(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4)) / 5
            tam4(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4)) / 5
            ghdm4(dofy) = (ghamd(dofy) + ghamd(dofy + 1) + ghamd(dofy + 2) + ghamd(dofy + 3) + ghamd(dofy + 4)) / 5
            ddm4 = (ghdmd3(dofy) + ghdmd3(dofy + 1) + ghdmd3(dofy + 2) + ghdmd3(dofy + 3) + ghdmd3(dofy + 4)) / 5
            If tad4(dofy) < tamin_5 And tad4(dofy) > -60 And ddm4 > 0.45 And ddm4 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35 And ghdmd3(dofy + 2) > 0.35 And ghdmd3(dofy + 3) > 0.35 And ghdmd3(dofy + 4) > 0.35) Then
                tamin_5 = tad4(dofy)
                tamin_5_date = dofy
            End If
            If tad4(dofy) < tamin_5t And tad4(dofy) > -60 And ddm4 > 0 And ddm4 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55 And ghdmd3(dofy + 2) < 0.55 And ghdmd3(dofy + 3) < 0.55 And ghdmd3(dofy + 4) < 0.55) Then
                tamin_5t = tad4(dofy)
                tamin_5t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag 4.Tag 5.Tag 6.Tag
            tad5(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4) + tada(dofy + 5)) / 6
            tam5(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4) + tama(dofy + 5)) / 6
            ghdm5(dofy) = (ghamd(dofy) + ghamd(dofy + 1) + ghamd(dofy + 2) + ghamd(dofy + 3) + ghamd(dofy + 4) + ghamd(dofy + 5)) / 6
            ddm5 = (ghdmd3(dofy) + ghdmd3(dofy + 1) + ghdmd3(dofy + 2) + ghdmd3(dofy + 3) + ghdmd3(dofy + 4) + ghdmd3(dofy + 5)) / 6
            If tad5(dofy) < tamin_6 And tad5(dofy) > -60 And ddm5 > 0.45 And ddm5 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35 And ghdmd3(dofy + 2) > 0.35 And ghdmd3(dofy + 3) > 0.35 And ghdmd3(dofy + 4) > 0.35 And ghdmd3(dofy + 5) > 0.35) Then
                tamin_6 = tad5(dofy)
                tamin_6_date = dofy
            End If
            If tad5(dofy) < tamin_6t And tad5(dofy) > -60 And ddm5 > 0 And ddm5 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55 And ghdmd3(dofy + 2) < 0.55 And ghdmd3(dofy + 3) < 0.55 And ghdmd3(dofy + 4) < 0.55 And ghdmd3(dofy + 5) < 0.55) Then
                tamin_6t = tad5(dofy)
                tamin_6t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag 4.Tag 5.Tag 6.Tag 7.Tag
            tad6(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4) + tada(dofy + 5) + tada(dofy + 6)) / 7
            tam6(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4) + tama(dofy + 5) + tama(dofy + 6)) / 7
            ghdm6(dofy) = (ghamd(dofy) + ghamd(dofy + 1) + ghamd(dofy + 2) + ghamd(dofy + 3) + ghamd(dofy + 4) + ghamd(dofy + 5) + ghamd(dofy + 6)) / 7
            ddm6 = (ghdmd3(dofy) + ghdmd3(dofy + 1) + ghdmd3(dofy + 2) + ghdmd3(dofy + 3) + ghdmd3(dofy + 4) + ghdmd3(dofy + 5) + ghdmd3(dofy + 6)) / 7
            If tad6(dofy) < tamin_7 And tad6(dofy) > -60 And ddm6 > 0.45 And ddm6 < 1 And (ghdmd3(dofy) > 0.35 And ghdmd3(dofy + 1) > 0.35 And ghdmd3(dofy + 2) > 0.35 And ghdmd3(dofy + 3) > 0.35 And ghdmd3(dofy + 4) > 0.35 And ghdmd3(dofy + 5) > 0.35 And ghdmd3(dofy + 6) > 0.35) Then
                tamin_7 = tad6(dofy)
                tamin_7_date = dofy
            End If
            If tad6(dofy) < tamin_7t And tad6(dofy) > -60 And ddm6 > 0 And ddm6 < 0.45 And (ghdmd3(dofy) < 0.55 And ghdmd3(dofy + 1) < 0.55 And ghdmd3(dofy + 2) < 0.55 And ghdmd3(dofy + 3) < 0.55 And ghdmd3(dofy + 4) < 0.55 And ghdmd3(dofy + 5) < 0.55 And ghdmd3(dofy + 6) < 0.55) Then
                tamin_7t = tad6(dofy)
                tamin_7t_date = dofy
            End If

            '#####################################################################################
            '1.Tag 2.Tag 3.Tag 4.Tag 5.Tag 6.Tag 7.Tag 8.Tag 9.Tag 10.Tag
            tad7(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4) + tada(dofy + 5) + tada(dofy + 6) + tada(dofy + 7)) / 8
            ' The 8- to 10-day means feed only the hot-period selection below; no filtered minimum
            ' is kept for them.
            tad8(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4) + tada(dofy + 5) + tada(dofy + 6) + tada(dofy + 7) + tada(dofy + 8)) / 9
            tad9(dofy) = (taday(dofy) + tada(dofy + 1) + tada(dofy + 2) + tada(dofy + 3) + tada(dofy + 4) + tada(dofy + 5) + tada(dofy + 6) + tada(dofy + 7) + tada(dofy + 8) + tada(dofy + 9)) / 10
            tam7(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4) + tama(dofy + 5) + tama(dofy + 6) + tama(dofy + 7)) / 8
            tam8(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4) + tama(dofy + 5) + tama(dofy + 6) + tama(dofy + 7) + tama(dofy + 8)) / 9
            tam9(dofy) = (tama(dofy) + tama(dofy + 1) + tama(dofy + 2) + tama(dofy + 3) + tama(dofy + 4) + tama(dofy + 5) + tama(dofy + 6) + tama(dofy + 7) + tama(dofy + 8) + tama(dofy + 9)) / 10

            dofy = dofy + 1
        Loop Until dofy = 365

        dofy = 0
        Do
            ' The index arrays start as the identity 0 to 364, so that after Array.Sort(keys,
            ' items) each slot holds the day its sorted key came from.
            Ixtad(dofy) = dofy
            Ixghdm(dofy) = dofy
            Ixtadx(dofy) = dofy
            dofy = dofy + 1
        Loop Until dofy = 365

        '----------------------------------------------------------------------------------------------------
        'PHPP COLD
        '----------------------------------------------------------------------------------------------------

        Array.Copy(tad3, tamind, 365)
        ' Array.Sort moves Ixtad along with the keys, so index 0 of both arrays refers to the
        ' coldest 4-day window.
        Array.Sort(tamind, Ixtad)

        ' taminsia always comes from the 4-day means, whatever nr_cold_days is.
        taminsia = Round(tamind(0), 1)

        dofy = 0
        Do
            ' This reset is needed because the sort above permuted Ixtad; without it, the later
            ' lookups would return wrong days.
            Ixtad(dofy) = dofy
            dofy = dofy + 1
        Loop Until dofy = 365

        Dim stp As Short
        Dim tamin As Single = 50
        stp = 0
        Do
            ' tamin becomes the lowest of the 12 minti values, or stays 50 if all of them are 50
            ' or higher.
            If tamin > minti(stp) Then
                tamin = minti(stp)
            End If
            stp = stp + 1
        Loop Until stp = 12
        ' For example, taminsia = -10 and tamin = -15 give -6.003 - 7.11 - 4.26 = -17.373.
        tt_din = -6.003 + 0.711 * taminsia + 0.284 * tamin

        Dim hour_back As Short

        ' tamind and tamind2 get the same nr_cold_days-day means. tamind is sorted next, while
        ' tamind2 stays in day order so that it can be read by original day index at the selection
        ' below.
        Select Case nr_cold_days

            'Also use 3 * daily mean temperature to sort and select, so that it will have more priority for the days close to the coldest day.
            Case 1

                Array.Copy(taday, tamind, 365)
                Array.Copy(taday, tamind2, 365)
                Array.Copy(ghdm, ghdmin, 365)

            Case 2

                Array.Copy(tad, tamind, 365)
                Array.Copy(tad, tamind2, 365)
                Array.Copy(ghdm1, ghdmin, 365)

            Case 3

                Array.Copy(tad2, tamind, 365)
                Array.Copy(tad2, tamind2, 365)
                Array.Copy(ghdm2, ghdmin, 365)

            Case 4

                Array.Copy(tad3, tamind, 365)
                Array.Copy(tad3, tamind2, 365)
                Array.Copy(ghdm3, ghdmin, 365)

            Case 5

                Array.Copy(tad4, tamind, 365)
                Array.Copy(tad4, tamind2, 365)
                Array.Copy(ghdm4, ghdmin, 365)

            Case 6

                Array.Copy(tad5, tamind, 365)
                Array.Copy(tad5, tamind2, 365)
                Array.Copy(ghdm5, ghdmin, 365)

            Case 7

                Array.Copy(tad6, tamind, 365)
                Array.Copy(tad6, tamind2, 365)
                Array.Copy(ghdm6, ghdmin, 365)


        End Select

        dofy = 0
        Do
            ' The combined score weighs temperature three times against radiation. For example, a
            ' mean of -5 with radiation 40 scores 25, and -8 with 60 scores 36, so the first day
            ' ranks lower.
            ghdmin2(dofy) = 3 * tamind(dofy) + ghdmin(dofy)
            dofy = dofy + 1
        Loop Until dofy = 365

        ' Three independent orderings result: Ixtad by temperature, Ixghdm by radiation alone and
        ' Ixtadx by the combined score. Index 0 of each gives the start day of the lowest window.
        Array.Sort(tamind, Ixtad)

        Array.Sort(ghdmin, Ixghdm)

        Array.Sort(ghdmin2, Ixtadx)

        If phpp_type = 1 Or phpp_type = 2 Then

            ' Types 1 and 2 take the S value as the plain lowest window mean, with no radiation
            ' filter.
            taminsiaS = Round(tamind(0), 1)
            dofyMin = Ixtad(0)

            If phpp_type = 1 Then
                ' tamind2 is unsorted, so indexing it with the best-scoring day returns that
                ' window's own mean temperature.
                taminsiaT = Round(tamind2(Ixtadx(0)), 1)
                dofyTMin = Ixtadx(0)
            Else
                taminsiaT = Round(tamind2(Ixghdm(0)), 1)
                dofyTMin = Ixghdm(0)
            End If

        Else

            Select Case nr_cold_days

                Case 1

                    ' Other types use the radiation-filtered minima from the main loop. If nothing
                    ' qualified, this yields 50 and day 0.
                    taminsiaS = Round(tamin_1, 1)
                    taminsiaT = Round(tamin_1t, 1)
                    dofyMin = tamin_1_date
                    dofyTMin = tamin_1t_date

                Case 2

                    taminsiaS = Round(tamin_2, 1)
                    taminsiaT = Round(tamin_2t, 1)
                    dofyMin = tamin_2_date
                    dofyTMin = tamin_2t_date

                Case 3

                    taminsiaS = Round(tamin_3, 1)
                    taminsiaT = Round(tamin_3t, 1)
                    dofyMin = tamin_3_date
                    dofyTMin = tamin_3t_date

                Case 4

                    taminsiaS = Round(tamin_4, 1)
                    taminsiaT = Round(tamin_4t, 1)
                    dofyMin = tamin_4_date
                    dofyTMin = tamin_4t_date

                Case 5

                    taminsiaS = Round(tamin_5, 1)
                    taminsiaT = Round(tamin_5t, 1)
                    dofyMin = tamin_5_date
                    dofyTMin = tamin_5t_date

                Case 6

                    taminsiaS = Round(tamin_6, 1)
                    taminsiaT = Round(tamin_6t, 1)
                    dofyMin = tamin_6_date
                    dofyTMin = tamin_6t_date

                Case 7

                    taminsiaS = Round(tamin_7, 1)
                    taminsiaT = Round(tamin_7t, 1)
                    dofyMin = tamin_7_date
                    dofyTMin = tamin_7t_date

            End Select

        End If


        For i = 0 To 14
            ' All 15 slots start at -999, which marks slots beyond the selected period.
            days_phpps(i) = -999
            days_phppc(i) = -999
        Next

        For i = 0 To nr_cold_days - 1

            ' Consecutive days wrap past 364 to the year start. For example, dofyMin = 362 with 4
            ' cold days gives 362, 363, 364 and 0.
            days_phpps(i) = dofyMin + i
            If days_phpps(i) > 364 Then
                days_phpps(i) -= 365
            End If

            days_phppc(i) = dofyTMin + i
            If days_phppc(i) > 364 Then
                days_phppc(i) -= 365
            End If

        Next


        ' Both arrays hold 8761 elements, but only indices 0 to 8759 are written; element 8760
        ' stays 0.
        Dim moving_average_temp(8760) As Single
        i = 0
        Dim moving_average_hour(8760) As Single

        For dofy = 0 To 364
            For hi = 0 To 23
                ' Flattens the hourly grid so that hour hi of day dofy lands at index dofy * 24 +
                ' hi.
                moving_average_hour(i) = ta(dofy, hi)
                i = i + 1
            Next
        Next
        ' Each entry is the mean of the Timeperiod_coldest hours ending at i. For example, with
        ' 12, entry 11 averages hours 0 to 11. Hours never wrap across the year end.
        For i = Timeperiod_coldest - 1 To 8759
            moving_average_temp(i) = 0
            For hour_back = 0 To Timeperiod_coldest - 1
                moving_average_temp(i) += moving_average_hour(i - hour_back)
            Next
            moving_average_temp(i) /= Timeperiod_coldest
        Next
        For i = 0 To Timeperiod_coldest - 2
            ' The first incomplete windows copy the first full window, so they do not add
            ' artificial lows to the sort.
            moving_average_temp(i) = moving_average_temp(Timeperiod_coldest - 1)
        Next
        ' The unwritten 0 at index 8760 takes part in the sort. When every real mean is positive,
        ' it sorts first and the next element is taken instead.
        Array.Sort(moving_average_temp)
        If moving_average_temp(0) = 0 And moving_average_temp(1) <> 0 Then
            t12min = moving_average_temp(1)
        Else
            t12min = moving_average_temp(0)
        End If

        ' The three counters are reset here and then only incremented, so their sum equals the
        ' number of hours examined.
        nightcoolposs = 0 : nightcoolNotposs = 0
        nightcoolNotposs2 = 0


        'andere berechnungsmethode...

        If latitude > 0 Then
            ' With latitude above 0, DaysPM entries 5 to 7 are scanned; a latitude of exactly 0
            ' takes the other branch. tnr supplies the first day index of each period.
            For stp = 5 To 7
                dpm = DaysPM(stp)
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(stp + 1, sy(stp + 1))
                    For hi = 0 To 23
                        ' An hour counts as possible when it is below the temperature limit, not
                        ' at or below the -999 marker, below the humidity limit, and has Gh in
                        ' (-10, 0]. The same hour with humidity at or above the limit goes to
                        ' nightcoolNotposs2. Every other hour, including daylight, warm or missing
                        ' hours, goes to nightcoolNotposs.
                        If ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) < nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolposs = nightcoolposs + 1
                        ElseIf ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) >= nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolNotposs2 = nightcoolNotposs2 + 1
                        Else
                            nightcoolNotposs = nightcoolNotposs + 1
                        End If
                    Next
                Next
            Next
        Else
            ' The other branch scans entry 11 and then entries 0 and 1, a period that runs across
            ' the end of the index range. Its classification is the same as in the first branch.
            For stp = 11 To 11
                dpm = DaysPM(stp)
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(stp + 1, sy(stp + 1))
                    For hi = 0 To 23
                        If ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) < nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolposs = nightcoolposs + 1
                        ElseIf ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) >= nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolNotposs2 = nightcoolNotposs2 + 1
                        Else
                            nightcoolNotposs = nightcoolNotposs + 1
                        End If
                    Next
                Next
            Next
            For stp = 0 To 1
                dpm = DaysPM(stp)
                For dofm = 0 To dpm - 1
                    dofy = dofm + tnr(stp + 1, sy(stp + 1))

                    For hi = 0 To 23
                        If ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) < nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolposs = nightcoolposs + 1
                        ElseIf ta(dofy, hi) < nighttimecooling_tempmax And ta(dofy, hi) > -999 And mx(dofy, hi) >= nighttimecooling_humidmax And Gh(dofy, hi) <= 0 And Gh(dofy, hi) > -10 Then
                            nightcoolNotposs2 = nightcoolNotposs2 + 1
                        Else
                            nightcoolNotposs = nightcoolNotposs + 1
                        End If
                    Next
                Next
            Next
        End If

        '----------------------------------------------------------------------------------------------------
        'PHPP HOT
        '----------------------------------------------------------------------------------------------------

        'How many periods are selected and processed

        If phpp_means_hot Then


            ' With phpp_means_hot, hot windows use daily mean temperatures; otherwise they use
            ' daily maxima through tamaxday and tam1 to tam9. nr_hot_days selects window lengths 1
            ' to 10.
            Select Case nr_hot_days

                Case 1

                    Array.Copy(taday, tamind, 365)

                Case 2

                    Array.Copy(tad, tamind, 365)

                Case 3

                    Array.Copy(tad2, tamind, 365)

                Case 4

                    Array.Copy(tad3, tamind, 365)

                Case 5

                    Array.Copy(tad4, tamind, 365)

                Case 6

                    Array.Copy(tad5, tamind, 365)

                Case 7

                    Array.Copy(tad6, tamind, 365)

                Case 8

                    Array.Copy(tad7, tamind, 365)

                Case 9

                    Array.Copy(tad8, tamind, 365)

                Case 10

                    Array.Copy(tad9, tamind, 365)

            End Select

        Else

            Select Case nr_hot_days

                Case 1

                    Array.Copy(tamaxday, tamind, 365)

                Case 2

                    Array.Copy(tam1, tamind, 365)

                Case 3

                    Array.Copy(tam2, tamind, 365)

                Case 4

                    Array.Copy(tam3, tamind, 365)

                Case 5

                    Array.Copy(tam4, tamind, 365)

                Case 6

                    Array.Copy(tam5, tamind, 365)

                Case 7

                    Array.Copy(tam6, tamind, 365)

                Case 8

                    Array.Copy(tam7, tamind, 365)

                Case 9

                    Array.Copy(tam8, tamind, 365)

                Case 10

                    Array.Copy(tam9, tamind, 365)

            End Select

        End If


        dofy = 0
        Do
            ' Ixtad was permuted by the cold sort, so it is reset to the identity before reuse.
            Ixtad(dofy) = dofy
            dofy = dofy + 1
        Loop Until (dofy = 365)


        ' The sort is ascending, so the last element holds the warmest window. Array.Sort is not
        ' stable, so among equal means which day ends up last is not defined.
        Array.Sort(tamind, Ixtad)

        tamax_phpp = Round(tamind(365 - 1), 1)
        dofyMax = Ixtad(365 - 1)


        For i = 0 To 14
            ' These 15 slots are cleared to -999 and filled with wrapping consecutive days, the
            ' same way as the cold lists.
            days_phpphot(i) = -999
        Next

        For i = 0 To nr_hot_days - 1

            days_phpphot(i) = dofyMax + i
            If days_phpphot(i) > 364 Then
                days_phpphot(i) -= 365
            End If

        Next


    End Sub

End Module
