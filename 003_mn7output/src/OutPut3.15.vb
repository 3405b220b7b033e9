' Writes climate data for a station as tab-separated text files, one with monthly tables and one
' with hourly rows. Both methods read arrays kept at module level and by the output helpers, so
' those arrays must be filled before either is called. sia2028_monsave writes its own file. It
' then hands the closed file's name to onlyXstationSv. sia2028_Output writes one row per hour for
' months 0–11, finding each day's row in the day-indexed arrays. It also resets and advances the
' shared HourIndex and dofy. On failure, each method closes what it opened and rethrows an
' exception that carries only the original message.
Imports System.IO
Imports ModelData

Partial Module OutPut3

    ''' <summary>
    ''' Builds the monthly file in a fixed order: comment header, climate table, radiation table,
    ''' then legend. Each table has a name row and a unit row, followed by 13 month rows (indices
    ''' 0–12) taken from the module-level monthly arrays.
    ''' </summary>
    Public Sub sia2028_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        Dim Monat, fnr As Short

        Dim tx, gx, dx, bx As String
        Dim gvx, linx, lvx, ehx, rhx, windx, westx As String
        Dim tdx, tfx, mxx, rrx, ppx, nx As String

        Dim strT As String = ChrW(9)
        Try
            ' FreeFile returns an unused file number. That number is the handle for every later
            ' PrintLine and FileClose call in this method.
            fnr = CShort(FreeFile())
            FileOpen(fnr, monsavename, OpenMode.Output)

            ' The imported-temperature flag passed here is the module-level
            ' UseImportedTemperature, not the taimp argument. phpp_means_cold is not passed to
            ' this header writer, although it is passed to onlyXstationSv below.
            SetHorMaxComm(fnr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Runs before either table is printed, using the same unit index and radiation flags
            ' that the radiation table uses.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            ' monname(13) labels the first column of the header. The month rows use indices 0–12,
            ' so index 13 never appears as a data row.
            PrintLine(fnr, (monname(13) & strT & "Ta" & strT & "Tf" & strT & "Td" & strT & "mx" & strT & "RR" & strT & "PP" & strT & "RH" & strT & "FF" & strT & "DD" & strT & "N"))
            PrintLine(fnr, (strT & "C" & strT & "C" & strT & "C" & strT & "g/kg" & strT & "mm" & strT & "hPa" & strT & "%" & strT & "m/s" & strT & "grad" & strT & "octas"))
            PrintLine(fnr, (""))
            For Monat = 0 To 12
                ' An empty line sets row 12 apart from the twelve month rows above it.
                If Monat = 12 Then PrintLine(fnr, (""))
                ' Temperatures go through UniTX with tempindex. The other columns use KoTrm with
                ' fixed decimals: mixing ratio 2, precipitation and degree days 0, the rest 1. The
                ' last column, labelled N, is filled from BeamIrradiance.
                PrintLine(fnr, (monname(Monat) & strT & UniTX(AirTemperature(Monat), tempindex) & strT & UniTX(tpsi(Monat), tempindex) & strT & UniTX(tdi(Monat), tempindex) & strT & KoTrm(mxmon(Monat), 2) & strT & KoTrm(Precipitation(Monat), 0) & strT & KoTrm(PressureMonthly(Monat), 1) & strT & KoTrm(RelativeHumidity(Monat), 1) & strT & KoTrm(WindSpeed(Monat), 1) & strT & KoTrm(DegreeDays(Monat), 0) & strT & KoTrm(BeamIrradiance(Monat), 1)))
            Next Monat
            PrintLine(fnr, (""))
            PrintLine(fnr, (monname(13) & strT & HeaderPrefix & "Gh" & _horizontalSuffixAlt & strT & HeaderPrefix & "Dh" & DhSuffix & strT & HeaderPrefix & "Bn" & HorizontalSuffix & strT & "GvE" & strT & "GvS" & strT & "GvW" & strT & "GvN" & strT & "Lin" & strT & "Lv" & strT & "eh"))
            PrintLine(fnr, (strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "kWh/m2" & strT & "-"))
            For Monat = 0 To 12
                ' When shf is set, the Gh, Dh and Bn columns come from ghhmonth, dhhmonth and
                ' BmhMonth. Otherwise they come from GlobalHorizontal, DhMonth and BmMonth. The
                ' vertical columns, the IR columns and eh are the same in both branches.
                If shf Then
                    ' Each radiation value goes to UniGX with its month index, the unit index
                    ' stramonindex and that month's day count from DaysPM. eh is formatted on its
                    ' own to two decimals.
                    PrintLine(fnr, (monname(Monat) & strT & UniGX(ghhmonth(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(dhhmonth(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(BmhMonth(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(1, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(2, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(3, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(4, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(irdmon(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(irvmon(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & Format(moneh(Monat), "0.00")))
                Else
                    PrintLine(fnr, (monname(Monat) & strT & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(DhMonth(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(BmMonth(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(1, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(2, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(3, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(MonthlyGkValues(4, Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(irdmon(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & UniGX(irvmon(Monat), Monat, stramonindex, CShort(DaysPM(Monat))) & strT & Format(moneh(Monat), "0.00")))
                End If
            Next Monat

            PrintLine(fnr, (""))
            PrintLine(fnr, (translateX("Leg_Legende")))
            PrintLine(fnr, (""))
            tx = translateX("chk_Lufttemp")
            gx = translateX("Leg_G_Gh")
            dx = translateX("Leg_G_Dh")
            bx = translateX("Leg_H_Bn")

            gx = translateX("Leg_G_Gh")
            gvx = translateX("Leg_G_Gv")
            linx = translateX("Leg_G_Lin")
            lvx = translateX("Leg_G_Lv")
            ehx = translateX("chk_EH")

            rhx = translateX("chk_RH")
            windx = translateX("chk_Windg")
            westx = translateX("Westen")
            tdx = translateX("chk_TaupTemp")
            tfx = translateX("chk_FeuchtTemp")

            mxx = translateX("chk_Mx")
            rrx = translateX("param_RR")
            ppx = translateX("chk_LuftDr")
            nx = translateX("chk_BEW")

            ' TAB(10), TAB(40) and TAB(48) fix the legend columns. Lines with two entries hold a
            ' code and its text on the left and a second pair starting at column 40.
            PrintLine(fnr, ("Ta:"), TAB(10), tx, TAB(40), "Td:", TAB(48), tdx)
            PrintLine(fnr, ("Tf:"), TAB(10), tfx, TAB(40), "mx:", TAB(48), mxx)
            PrintLine(fnr, ("RH:"), TAB(10), rhx, TAB(40), "RR:", TAB(48), rrx)
            PrintLine(fnr, ("FF:"), TAB(10), windx, TAB(40), "DD:", TAB(48), translateX("chk_WindR"))
            PrintLine(fnr, ("PP:"), TAB(10), ppx, TAB(40), "N:", TAB(48), nx)
            PrintLine(fnr, ("G_Gh:"), TAB(10), gx)
            PrintLine(fnr, ("G_Dh:"), TAB(10), dx)
            PrintLine(fnr, ("G_Bn:"), TAB(10), bx)
            PrintLine(fnr, ("GvE:"), TAB(10), gvx & " E")
            PrintLine(fnr, ("GvS:"), TAB(10), gvx & " S")
            PrintLine(fnr, ("GvW:"), TAB(10), gvx & westx)
            PrintLine(fnr, ("GvN:"), TAB(10), gvx & " N")
            PrintLine(fnr, ("G_Lin:"), TAB(10), linx)
            PrintLine(fnr, ("G_Lv:"), TAB(10), lvx)
            PrintLine(fnr, ("eh:"), TAB(10), ehx)

            ' The file is closed before onlyXstationSv receives its name, so all printed lines are
            ' written out by then.
            FileClose(fnr)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            ' Only the message survives. The rethrown exception has a new type and stack trace,
            ' and the file number is closed first.
            Dim msg As String = ex.Message
            FileClose(fnr)
            Throw New Exception(msg)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one line per hour: a header line, then 24 lines for each day of months 0–11. Each
    ''' data line has 29 tab-separated fields that match the header by position. Fields whose values
    ''' fall below their validity threshold are written as NA.
    ''' </summary>
    Public Sub sia2028_Output(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As mnd_class1.ParameterSet, ByVal strahlindex As Short, ByVal styp As Short, ByVal SIndex As String, ByVal SKuerzel As String)

        Dim y As Short
        Dim s, j As Integer
        Dim timeanswer As Short
        Dim lz As String
        Dim svObj As FileStream

        Dim svString As StreamWriter

        Try

            ' FileMode.Create replaces any existing file with the same name.
            svObj = New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)

            svString = New StreamWriter(svObj)

            ' HourIndex counts written hours across the whole run. If DaysPM(0..11) sums to 365,
            ' it ends at 365 × 24 = 8760.
            HourIndex = 0

            Dim strT As String = ChrW(9)
            ' The user is asked once, before the loop, and the answer applies to every row. Yes
            ' writes hours 0–23; any other answer writes 1–24.
            timeanswer = CShort(MsgBox(translate("msg_time_sma"), MsgBoxStyle.YesNo, msgtitle))
            ' Column order must stay in step with the field order built below. For example, the
            ' fields written under bodenemissivitaet come from ehx scaled by 100.
            lz = "stn" & strT & "time.yy" & strT & "time.mm" & strT & "time.dd" & strT & "time.hh" & strT &
                         "tre200h0" & strT & "prestahs" & strT & "ture200h0" & strT & "rre150h0" & strT & "fkl010h0" & strT & "fkl010h1" & strT & "dkl010h0" & strT & "tso100hs" & strT & "nto000sw" & strT & "gls" & strT & "str.diffus" & strT & "str.direkt" & strT &
                         "str.vert.E" & strT & "str.vert.S" & strT & "str.vert.W" & strT & "str.vert.N" & strT & "bodenalbedo" & strT & "ir.horizontal" & strT & "ir.vertikal.S" & strT & "bodenemissivitaet" & strT & "dewpt" & strT & "enthalpy" & strT & "mixratio" & strT & "wetbulb"

            svString.WriteLine(lz)

            For y = 0 To 11

                For s = 0 To DaysPM(y) - 1
                    ' The day-array row is the day within the month plus the offset tnr returns
                    ' for month y+1 and sy(y+1). dofy is module-level, so its last value remains
                    ' after the loop.
                    dofy = CShort(s + tnr(y + 1, sy(y + 1)))
                    For j = 0 To 23

                        HourIndex += 1

                        If timeanswer = MsgBoxResult.Yes Then
                            ' The station code is cut to its first three characters. Month, day
                            ' and hour are passed through LnTrm0 with width 2, and the year comes
                            ' from ydry(y). This branch and the next differ only in the hour, j
                            ' versus j+1.
                            lz = Left(SKuerzel, 3) & strT & Format(ydry(y), 0) & strT & (LnTrm0(CStr(y + 1), 2)) & strT & (LnTrm0(CStr(s + 1), 2)) & strT & (LnTrm0(CStr(j), 2)) & strT
                        Else
                            lz = Left(SKuerzel, 3) & strT & Format(ydry(y), 0) & strT & (LnTrm0(CStr(y + 1), 2)) & strT & (LnTrm0(CStr(s + 1), 2)) & strT & (LnTrm0(CStr(j + 1), 2)) & strT
                        End If

                        ' Each measured field has its own missing-value limit. Air temperature
                        ' counts as valid from -99, ground temperature from -100, IR only above
                        ' -990, and the other fields from 0. Anything below its limit is written
                        ' as NA.
                        If ta(dofy, j) >= -99 Then
                            lz += KoTrm(ta(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        If prs(dofy, j) >= 0.0 Then
                            lz += KoTrm(prs(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT   'luftdruck hPA
                        End If

                        If rh(dofy, j) >= 0.0 Then
                            lz += KoTrm(rh(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        If ppt(dofy, j) >= 0.0 Then
                            lz += KoTrm(ppt(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT   'niederschlag mm
                        End If

                        If ff(dofy, j) >= 0.0 Then
                            lz += KoTrm(ff(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT     'mittlere windgeschwindigkeit  ms
                        End If

                        If ffx(dofy, j) >= 0.0 Then
                            lz += KoTrm(ffx(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        If dd(dofy, j) >= 0.0 Then
                            ' Wind direction is written with no decimals, unlike the neighbouring
                            ' wind and pressure fields.
                            lz += Format(dd(dofy, j), "0") & strT
                        Else
                            lz += "NA" & strT    'windrichtung windrose
                        End If

                        If tgrd(dofy, j) >= -100 Then
                            lz += KoTrm(tgrd(dofy, j), 1) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        If bew(dofy, j) >= 0.0 Then
                            lz += KoTrm(bew(dofy, j), 0) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        ' The condition reduces to shf Or flneigdeg > 0. A positive tilt therefore
                        ' selects the Gkh, Dkh and BMh arrays even when shf is False, which
                        ' differs from the monthly method, where only shf decides. The four GkHel
                        ' columns are the same in both branches, and no NA check applies to
                        ' radiation.
                        If shf Or (shf = False And flneigdeg > 0.0) Then
                            lz += LnTrm(Format(Gkh(dofy, j), "0"), 3) & strT & LnTrm(Format(Dkh(dofy, j), "0"), 3) & strT & LnTrm(Format(BMh(dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(1, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(2, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(3, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(4, dofy, j), "0"), 3) & strT
                        Else
                            lz += LnTrm(Format(Gh(dofy, j), "0"), 3) & strT & LnTrm(Format(dh(dofy, j), "0"), 3) & strT & LnTrm(Format(Bm(dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(1, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(2, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(3, dofy, j), "0"), 3) & strT & LnTrm(Format(GkHel(4, dofy, j), "0"), 3) & strT
                        End If

                        ' For styp 1, 11 or 12, the albedo comes from the hourly albedo array.
                        ' Otherwise the daily rhody value repeats for all 24 hours of the day.
                        ' Either way it is scaled by 100 and rounded, so 0.23 is written as 23.
                        If styp = 1 Or styp = 11 Or styp = 12 Then

                            lz += KoTrm(albedo(dofy, j) * 100, 0) & strT
                        Else

                            lz += KoTrm(rhody(dofy) * 100, 0) & strT
                        End If


                        If ird(dofy, j) > -990 Then
                            lz += KoTrm((ird(dofy, j)), 0) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        If irv(dofy, j) > -990 Then
                            lz += KoTrm((irv(dofy, j)), 0) & strT
                        Else
                            lz += "NA" & strT
                        End If

                        ' Here ehx is the day-and-hour array, not the legend string in the method
                        ' above. These five fields have no NA check. ehx is scaled by 100 like the
                        ' albedo, and the mixing ratio keeps 2 decimals.
                        lz += (KoTrm(ehx(dofy, j) * 100, 0)) & strT & KoTrm(td(dofy, j), 1) & strT & KoTrm(epy(dofy, j), 1) & strT & KoTrm(mx(dofy, j), 2) & strT & (KoTrm(tatf(dofy, j), 1))

                        svString.WriteLine(lz)

                    Next
                Next s

            Next y

            svString.Flush()
            ' Closing the writer also closes the FileStream it wraps, so svObj needs no separate
            ' close on success.
            svString.Close()

        Catch ex As Exception
            ' svObj is Nothing if the FileStream constructor itself failed, so the check avoids a
            ' second exception. Only the message is carried into the rethrown exception.
            If svObj IsNot Nothing Then svObj.Close()
            Throw New Exception(ex.Message)
        End Try

    End Sub
End Module
