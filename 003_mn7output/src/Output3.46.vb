' Writes two tab-separated text reports from the module's shared climate data. output_60minu works
' in two passes. It first copies three hourly channels into shared day-by-hour arrays for the
' whole year. It then averages each hour's 60 minute values, computing solar height,
' extraterrestrial and beam normal irradiance per minute, and interpolates the hourly TD and FF
' values to write one line per hour. CCM_Monsave writes two monthly tables from shared monthly
' arrays plus a translated legend, closes the file and hands its name to onlyXstationSv. On error,
' each closes what it opened and rethrows a new Exception holding only the original message.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Math
Imports ModelData.mnd_class1
Imports ModelData.Sonne
Imports ModelData.globaldefinitions

Partial Module OutPut3


    ''' <summary>
    ''' Expects minudat.fd to hold at least seven channels indexed (dofy*24+h)*60+minu, and
    ''' hordat.fd three channels indexed dofy*24+h, for every day listed by DaysPM. It also writes
    ''' the shared Trennz, dpm, dofy, Gh, td, ff, hs and sinhs, so these hold this run's values
    ''' afterwards.
    ''' </summary>
    Public Sub output_60minu(ByVal minusavename As String, ByVal sname As String, ByVal minudat As MinuteData, ByVal hordat As HourlyData)

        ' Purpose : saves hourly means of the minute data to minusave-name (60min values)

        Dim I0m As Single
        Dim minustr As String
        Dim tim As Double
        Dim mi, hr, dm, tr, mon_t As Short
        Dim vGh, vDh, vGk, vDk, vGcs, vPV, vTa, gBn As Single
        ' Running sums for the current hour. Each is divided by 60 at minute 59, written out, then
        ' reset, so no sum spans two hours.
        Dim vGh_S, vDh_S, vDk_S, vGcs_S, vPV_S, vTa_S, vGk_S, hs_S, gBn_S, G_ex_S As Single

        vGh_S = 0.0F
        vDh_S = 0.0F
        vDk_S = 0.0F
        vGcs_S = 0.0F
        vPV_S = 0.0F
        vTa_S = 0.0F
        vGk_S = 0.0F
        hs_S = 0.0F
        gBn_S = 0.0F
        G_ex_S = 0.0F

        ' Declared outside Try so the Catch block can close whichever of the two objects was
        ' created.
        Dim minusave As FileStream = Nothing
        Dim minusaveW As StreamWriter = Nothing
        Try
            ' FileMode.Create replaces an existing file of the same name.
            minusave = New FileStream(minusavename, FileMode.Create, FileAccess.Write, FileShare.Write)
            minusaveW = New StreamWriter(minusave)

            ' Trennz is shared state, set to a tab for the header; the data lines below use vbTab
            ' directly.
            Trennz = vbTab
            minustr = sname
            minusaveW.WriteLine(minustr)
            ' The same shared latitude, longitude, altitude, IZZone and IZRM written here are
            ' passed to Sonne.hs for every minute below.
            minustr = KoTrm(latitude, 3) + " [deg N], " + KoTrm(longitude, 3) + " [deg E], " + Format(altitude, "0") + " [m], " + Format(IZZone, "0") + " [timezone h], " + Format(IZRM, "0") + " [time ref. min]"
            minusaveW.WriteLine(minustr)
            minustr = "m" & Trennz & "dm" & Trennz & "dy" & Trennz & "h" & Trennz & "mi" & Trennz & "G_Gh" & HorizontalSuffix & Trennz & "hs" & Trennz _
            & "G_Gex" & Trennz & "G_Gh_hr" & Trennz & "G_Dh" & HorizontalSuffix & Trennz & "G_Gk" & HorizontalSuffix & Trennz _
            & "G_Dk" & HorizontalSuffix & Trennz & "G_Bn" & HorizontalSuffix & Trennz & "Ta" & Trennz & "FF" & Trennz _
            & "G_Gcs" & Trennz & "Td" & Trennz & "PVprod"
            minusaveW.WriteLine(minustr)

            ' First pass fills Gh, td and ff for the whole year before any output. This is needed
            ' because the second pass reads the following day's hour 0 when it interpolates hour
            ' 23.
            For mon As Short = 0 To 11
                dpm = DaysPM(mon)

                For day As Integer = 0 To dpm - 1
                    ' dofy serves as a zero-based day index: it selects hourly slot dofy*24+h and
                    ' is printed as dofy+1. Example: dofy=1, h=0 reads hourly slot 24.
                    dofy = CShort(day + tnr(mon + 1, sy(mon + 1)))

                    I0m = I0(dofy)

                    For h As Integer = 0 To 23
                        Gh(dofy, h) = hordat.fd(0, dofy * 24 + h)
                        td(dofy, h) = hordat.fd(1, dofy * 24 + h)
                        ff(dofy, h) = hordat.fd(2, dofy * 24 + h)
                    Next

                Next day
            Next mon

            ' Second pass: for each day and hour it finds the neighbouring hourly TD and FF
            ' values, then walks the 60 minutes and emits one averaged line per hour.
            For mon As Short = 0 To 11
                dpm = DaysPM(mon)

                For day As Integer = 0 To dpm - 1
                    dofy = CShort(day + tnr(mon + 1, sy(mon + 1)))
                    ' TD_A and FF_A take the previous hour's values, TD_N and FF_N the next
                    ' hour's. tm and ffx receive the interpolated values written under Td and FF.
                    Dim TD_A, TD_N, FF_A, FF_N, tm, ffx As Single
                    ' I0m is fetched once per day and multiplied by each minute's sinhs for the
                    ' G_Gex column.
                    I0m = I0(dofy)

                    ' Visual Basic identifiers are case-insensitive, so TD and FF here are the td
                    ' and ff arrays filled in the first pass.
                    For h As Integer = 0 To 23
                        If h < 23 Then
                            TD_N = TD(dofy, h + 1)
                            FF_N = FF(dofy, h + 1)
                        Else
                            ' True on every day except the last day of month index 11. On that day
                            ' hour 23 has no following day, so its own value serves as the next
                            ' value and the later interpolation toward it is flat.
                            If mon < 11 Or day < dpm - 1 Then
                                TD_N = TD(dofy + 1, 0)
                                FF_N = FF(dofy + 1, 0)
                            Else
                                TD_N = TD(dofy, h)
                                FF_N = FF(dofy, h)
                            End If
                        End If

                        If h > 0 Then
                            TD_A = TD(dofy, h - 1)
                            FF_A = FF(dofy, h - 1)
                        Else
                            ' Only dofy 0 lacks a previous day, so its hour 0 uses its own value
                            ' as the previous one.
                            If dofy > 0 Then
                                TD_A = TD(dofy - 1, 23)
                                FF_A = FF(dofy - 1, 23)
                            Else
                                TD_A = TD(dofy, h)
                                FF_A = FF(dofy, h)
                            End If
                        End If

                        For minu As Short = 0 To 59

                            ' Decimal local hour for Sonne.hs. Example: h=13, minu=30 gives 13.5.
                            tim = h + minu / 60
                            ' Minute index example: dofy=31, h=5, minu=10 gives (744+5)*60+10 =
                            ' 44950. Channels 0 to 6 feed the Gh, Dh, Gk, Dk, Gcs, PV and Ta sums
                            ' in that order.
                            vGh = minudat.fd(0, (dofy * 24 + h) * 60 + minu)
                            vDh = minudat.fd(1, (dofy * 24 + h) * 60 + minu)
                            vGk = minudat.fd(2, (dofy * 24 + h) * 60 + minu)
                            vDk = minudat.fd(3, (dofy * 24 + h) * 60 + minu)
                            vGcs = minudat.fd(4, (dofy * 24 + h) * 60 + minu)
                            vPV = minudat.fd(5, (dofy * 24 + h) * 60 + minu)
                            vTa = minudat.fd(6, (dofy * 24 + h) * 60 + minu)

                            ' The result goes into the shared hs and is treated as radians, both
                            ' by Sin and by the degree conversion below.
                            ModelData.globaldefinitions.hs = ModelData.Sonne.hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, tim, False)

                            ' Below the horizon sinhs is forced to 0. This keeps night-time
                            ' extraterrestrial input at zero and prevents division in gBn.
                            If ModelData.globaldefinitions.hs < 0 Then
                                sinhs = 0.0F
                            Else
                                sinhs = Sin(ModelData.globaldefinitions.hs)
                            End If

                            ' Beam normal is horizontal global minus diffuse, divided by the sine
                            ' of solar height. Example: vGh=500, vDh=200, sinhs=0.5 gives 600.
                            ' Minutes with no global value or with the sun below the horizon add 0
                            ' to the hourly mean.
                            If vGh > 0 And sinhs > 0 Then
                                gBn = (vGh - vDh) / sinhs
                            Else
                                gBn = 0.0F
                            End If

                            vGh_S = vGh_S + vGh
                            vDh_S = vDh_S + vDh
                            vGk_S = vGk_S + vGk
                            vDk_S = vDk_S + vDk
                            vPV_S = vPV_S + vPV
                            vGcs_S = vGcs_S + vGcs
                            vTa_S = vTa_S + vTa
                            gBn_S = gBn_S + gBn
                            ' Per-minute product of the daily I0m and sinhs; it adds zero while
                            ' the sun is below the horizon, because sinhs is then 0.
                            G_ex_S = G_ex_S + I0m * sinhs
                            ' 57.29577951 is 180/pi, so the hourly mean comes out in degrees.
                            ' Below-horizon minutes still add their negative heights.
                            hs_S = hs_S + ModelData.globaldefinitions.hs * 57.29577951

                            ' (minu + 1) Mod 60 = 0 holds only at minu = 59. Each sum therefore
                            ' covers exactly the 60 minutes of hour h. Example: 60 minutes of
                            ' vGh=300 sum to 18000, and 18000/60 = 300.
                            If (minu + 1) Mod 60 = 0 Then
                                vGh_S = vGh_S / 60
                                vDh_S = vDh_S / 60
                                vGk_S = vGk_S / 60
                                vDk_S = vDk_S / 60
                                vPV_S = vPV_S / 60
                                vGcs_S = vGcs_S / 60
                                vTa_S = vTa_S / 60
                                hs_S = hs_S / 60
                                gBn_S = gBn_S / 60
                                G_ex_S = G_ex_S / 60

                                ' The line is stamped with the end of the hour: minute 59 of hour
                                ' h is labelled hour h+1, minute 0. Example: h=13 prints hour 14.
                                If minu = 59 Then
                                    mi = 0
                                    hr = h + 1
                                    ' Day change. tr, dm and mon_t are assigned only here, so for
                                    ' hours 0 to 22 they keep the values set at the previous
                                    ' midnight, which are the current day's. On the first day they
                                    ' still hold their default 0 and print as month 1, day 1, day
                                    ' of year 1.
                                    If hr = 24 Then
                                        tr = dofy + 1
                                        dm = day + 1
                                        hr = 0
                                        ' dm beyond dpm-1 means the day was the last of its month,
                                        ' so the day of month restarts at 0 and mon_t advances.
                                        If dm > dpm - 1 Then
                                            dm = 0
                                            mon_t = mon + 1
                                            ' At year end no month 13 is created; the last hour is
                                            ' labelled hour 24 of the same day instead. Example:
                                            ' the last December day prints month 12, its own day
                                            ' numbers and hour 24.
                                            If mon_t > 11 Then
                                                mi = 0
                                                mon_t = mon
                                                hr = 24
                                                dm = day
                                                tr = dofy
                                            End If
                                        End If
                                    End If

                                    ' Each hourly TD and FF value is treated as sitting at minute
                                    ' 30 of its hour. From there it is interpolated linearly
                                    ' toward the next hour when minu >= 30, otherwise from the
                                    ' previous hour. At minu=59 the factor is 29/60; example:
                                    ' TD=10 and TD_N=16 give tm = 10 + (29/60)*6 = 12.9.
                                    If minu >= 30 Then
                                        tm = ((minu - 30) / 60) * (TD_N - TD(dofy, h)) + TD(dofy, h)
                                        ffx = ((minu - 30) / 60) * (FF_N - FF(dofy, h)) + FF(dofy, h)
                                    Else
                                        tm = ((minu - 30) / 60) * (TD(dofy, h) - TD_A) + TD(dofy, h)
                                        ffx = ((minu - 30) / 60) * (FF(dofy, h) - FF_A) + FF(dofy, h)
                                    End If

                                    ' vTa_S is written under the "Ta" column and tm under "Td".
                                    ' This caps the interpolated value at the hour mean of that
                                    ' column.
                                    If tm > vTa_S Then tm = vTa_S

                                    ' Field order follows the column header written above. The
                                    ' G_Gh_hr column takes the hourly input Gh(dofy, h), placed
                                    ' next to the minute-based mean vGh_S.
                                    minustr = Format(mon_t + 1, "0") & vbTab & _
                                    Format(dm + 1, "0") & vbTab & _
                                    Format(tr + 1, "0") & vbTab & _
                                    Format(hr, "0") & vbTab & _
                                    Format(mi, "0") & vbTab & _
                                    Format(vGh_S, "0") & vbTab & _
                                    KoTrm(hs_S, 1) & vbTab & _
                                    Format(G_ex_S, "0") & vbTab & _
                                    Format(Gh(dofy, h), "0") & vbTab & _
                                    Format(vDh_S, "0") & vbTab & _
                                    Format(vGk_S, "0") & vbTab & _
                                    Format(vDk_S, "0") & vbTab & _
                                    Format(gBn_S, "0") & vbTab & _
                                    KoTrm(vTa_S, 1) & vbTab & _
                                    KoTrm(ffx, 1) & vbTab & _
                                    Format(vGcs_S, "0") & vbTab & _
                                    KoTrm(tm, 1) & vbTab & _
                                    Format(vPV_S, "0")

                                Else
                                    If minu >= 30 Then
                                        tm = ((minu - 30) / 60) * (TD_N - TD(dofy, h)) + TD(dofy, h)
                                        ffx = ((minu - 30) / 60) * (FF_N - FF(dofy, h)) + FF(dofy, h)
                                    Else
                                        tm = ((minu - 30) / 60) * (TD(dofy, h) - TD_A) + TD(dofy, h)
                                        ffx = ((minu - 30) / 60) * (FF(dofy, h) - FF_A) + FF(dofy, h)
                                    End If

                                    If tm > vTa_S Then tm = vTa_S

                                    ' This variant labels the line with the current month, day of
                                    ' month, day of year and hour, and minu+1 as the minute,
                                    ' instead of rolled-over end-of-hour values.
                                    minustr = Format(mon + 1, "0") & vbTab & _
                                    Format(day + 1, "0") & vbTab & _
                                    Format(dofy + 1, "0") & vbTab & _
                                    Format(h, "0") & vbTab & _
                                    Format(minu + 1, "0") & vbTab & _
                                    Format(vGh_S, "0") & vbTab & _
                                    KoTrm(hs_S, 1) & vbTab & _
                                    Format(G_ex_S, "0") & vbTab & _
                                    Format(Gh(dofy, h), "0") & vbTab & _
                                    Format(vDh_S, "0") & vbTab & _
                                    Format(vGk_S, "0") & vbTab & _
                                    Format(vDk_S, "0") & vbTab & _
                                    Format(gBn_S, "0") & vbTab & _
                                    KoTrm(vTa_S, 1) & vbTab & _
                                    KoTrm(ffx, 1) & vbTab & _
                                    Format(vGcs_S, "0") & vbTab & _
                                    KoTrm(tm, 1) & vbTab & _
                                    Format(vPV_S, "0")
                                End If

                                ' One line per hour: after the three header lines, each day
                                ' contributes 24 lines.
                                minusaveW.WriteLine(minustr)

                                ' Reset so the next hour's sums start from zero.
                                vGh_S = 0
                                vDh_S = 0
                                vGk_S = 0
                                vDk_S = 0
                                vPV_S = 0
                                vGcs_S = 0
                                vTa_S = 0
                                gBn_S = 0.0F
                                G_ex_S = 0.0F
                                hs_S = 0

                            End If
                        Next minu
                    Next h


                Next day
            Next mon

            ' Closing the writer also closes the FileStream it wraps.
            minusaveW.Flush()
            minusaveW.Close()

        Catch ex As Exception
            ' The FileStream is closed directly only when the writer was never created, because
            ' closing the writer closes its stream too.
            If minusaveW IsNot Nothing Then
                minusaveW.Close()
            ElseIf minusave IsNot Nothing Then
                minusave.Close()
            End If
            ' Callers receive a plain Exception carrying only the message text.
            Throw New Exception(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the monthly report in this order: a comment header from SetHorMaxComm, a radiation,
    ''' temperature and humidity table, a cloud, wind and precipitation table, a translated legend
    ''' and unit lines. Most parameters are passed straight through to SetHorMaxComm and
    ''' onlyXstationSv.
    ''' </summary>
    Sub CCM_Monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        ' Purpose : saves monat_x-Data: month-averages of monruns to monsave-name

        ' Output-Head
        Dim monsavenum As Short

        Dim monstr As String
        Dim trennzm As String = vbTab
        Try
            ' FreeFile returns an unused legacy file number, and OpenMode.Output creates or
            ' overwrites the file.
            monsavenum = FreeFile()
            FileOpen(monsavenum, monsavename, OpenMode.Output)

            SetHorMaxComm(monsavenum, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, _
randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, _
shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, _
period_adaption, period_adaptionR)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) labels the first column of the header row, while monname(0) to
            ' monname(12) label the data rows.
            PrintLine(monsavenum, monname(13) + trennzm + "Ta" + trennzm + "RH" + trennzm + HeaderPrefix + "Bh" + HorizontalSuffixDh + trennzm + HeaderPrefix + "Dh" + HorizontalSuffix + trennzm + "Lin" + trennzm + "Lup")
            PrintLine(monsavenum, "")
            ' Writes thirteen rows, mon 0 to 12. The blank line printed before index 12 sets the
            ' last row apart from the first twelve.
            For mon As Short = 0 To 12
                If mon = 12 Then PrintLine(monsavenum, "")
                ' shf selects the monthly source arrays: ghhmonth and dhhmonth when set,
                ' GlobalHorizontal and DhMonth otherwise. The Bh column is derived as global minus
                ' diffuse; example: 120 and 45 give 75. The legend below switches its labels on
                ' the same flag.
                If shf Then
                    PrintLine(monsavenum, monname(mon) + trennzm + KoTrm(AirTemperature(mon), 1) + trennzm + KoTrm(RelativeHumidity(mon), 1) + trennzm + _
                    Format(ghhmonth(mon) - dhhmonth(mon), "0") + trennzm + Format(dhhmonth(mon), "0") + trennzm + Format(irdmon(mon), "0") + trennzm + Format(irumon(mon), "0"))

                Else
                    PrintLine(monsavenum, monname(mon) + trennzm + KoTrm(AirTemperature(mon), 1) + trennzm + KoTrm(RelativeHumidity(mon), 1) + trennzm + _
                    Format(GlobalHorizontal(mon) - DhMonth(mon), "0") + trennzm + Format(DhMonth(mon), "0") + trennzm + Format(irdmon(mon), "0") + trennzm + Format(irumon(mon), "0"))

                End If

            Next
            PrintLine(monsavenum, "")
            PrintLine(monsavenum, "-------------------------------------------------------------------------------")

            PrintLine(monsavenum, "")
            ' Second table, fed by BeamIrradiance, DegreeDays, WindSpeed and Precipitation, with
            ' the same thirteen-row layout.
            PrintLine(monsavenum, monname(13) + trennzm + "N" + trennzm + "DD" + trennzm + "FF" + trennzm + "RR")
            PrintLine(monsavenum, "")

            For mon As Short = 0 To 12
                If mon = 12 Then PrintLine(monsavenum, "")
                PrintLine(monsavenum, monname(mon) + trennzm + KoTrm(BeamIrradiance(mon), 1) + trennzm + Format(DegreeDays(mon), "0") + trennzm + KoTrm(WindSpeed(mon), 1) + trennzm + Format(Precipitation(mon), "0"))
            Next
            PrintLine(monsavenum, "")
            PrintLine(monsavenum, "================================================================================")
            PrintLine(monsavenum, "")

            PrintLine(monsavenum, translate("Leg_Legende"))

            ' translateX turns each key into display text, paired with the short column codes
            ' printed below.
            Dim Eg_Dh As String = translateX("Leg_G_Dh")
            Dim Eg_Dhhor As String = translateX("Leg_G_Dhhor")
            Dim Eg_Bh As String = translateX("Leg_G_Bh")
            Dim Eg_Bhhor As String = translateX("Leg_G_Bhhor")
            Dim V_WR As String = translateX("chk_WindR")
            Dim V_Wg As String = translateX("chk_Windg")
            Dim V_RH As String = translateX("chk_RH")
            Dim V_BEW As String = translateX("chk_BEW")
            Dim V_Ta As String = translateX("chk_Lufttemp")
            Dim Eg_Lin As String = translateX("Leg_G_Lin")
            Dim Eg_Lup As String = translateX("Leg_G_Lup")
            Dim Eg_RR As String = translateX("param_RR")

            ' TAB sets the output column, giving a two-column legend with codes at 0 and 40 and
            ' their texts at 12 and 48.
            PrintLine(monsavenum, TAB(0), "N:", TAB(12), V_BEW, TAB(40), "RR:", TAB(48), Eg_RR)
            PrintLine(monsavenum, TAB(0), "FF:", TAB(12), V_Wg, TAB(40), "DD:", TAB(48), V_WR)
            PrintLine(monsavenum, TAB(0), "Rh:", TAB(12), V_RH, TAB(40), "Ta:", TAB(48), V_Ta)
            PrintLine(monsavenum, "")

            If shf Then
                PrintLine(monsavenum, TAB(0), "G_Bhhor:", TAB(12), Eg_Bhhor)
                PrintLine(monsavenum, TAB(0), "G_Dhhor:", TAB(12), Eg_Dhhor)

            Else
                PrintLine(monsavenum, TAB(0), "G_Bh:", TAB(12), Eg_Bh)
                PrintLine(monsavenum, TAB(0), "G_Dh:", TAB(12), Eg_Dh)

            End If
            PrintLine(monsavenum, TAB(0), "Lin:", TAB(12), Eg_Lin)
            PrintLine(monsavenum, TAB(0), "Lup:", TAB(12), Eg_Lup)

            PrintLine(monsavenum, "")
            ' monstr is printed after the call, so each unit line shows whatever text
            ' Menue_Bezeichnung leaves in it for that key.
            monstr = "Strahlungin"
            Menue_Bezeichnung(monstr)
            PrintLine(monsavenum, monstr & "  [kWh/m²]")
            monstr = "Temperaturin"
            Menue_Bezeichnung(monstr)
            PrintLine(monsavenum, monstr & "  [°C]")
            monstr = "Windgeschwin"
            Menue_Bezeichnung(monstr)
            PrintLine(monsavenum, monstr & "  [m/s]")

            monstr = "Windgeschwin"
            monstr = "Niederschlin"
            Menue_Bezeichnung(monstr)
            PrintLine(monsavenum, monstr & "  [mm]")

            ' The file is closed before onlyXstationSv, which receives the same file name.
            FileClose(monsavenum)

            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, sindex, _
                flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, _
period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim errmessage As String
            errmessage = ex.Message()
            ' Closes the legacy file number before rethrowing, so callers receive only the message
            ' text.
            FileClose(monsavenum)
            Throw New Exception(errmessage)
        End Try

    End Sub


End Module
