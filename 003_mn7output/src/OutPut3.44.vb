' Writes monthly and minute-resolution climate result tables to text files. Output_minu_MonSave
' writes a tab-separated monthly report to monsavename, with a settings header from SetHorMaxComm,
' thirteen data rows and a translated legend, then passes the closed file's name to
' onlyXstationSv. output_minu_OutMon writes the same monthly values, semicolon-separated, to
' montemp.prn in outputdir. Both read the shared monthly arrays (GlobalHorizontal, ghhmonth, pvm
' and others), which must be filled before they run, and both call SetBeginEndSign before building
' column names from HeaderPrefix and HorizontalSuffix. output_minu first copies hourly data into
' the shared Gh, td and ff arrays, then writes one row for each minute of the year.
Imports System.IO
Imports MeteoDatenLib
Imports System.Math

Imports ModelData.Date_Time

Imports ModelData.globaldefinitions
Imports ModelData.Sonne
Imports ModelData.mnd_class1
Imports ModelData.MathHelpers


Imports SelratorGUI.Sprache_output

Imports SelratorGUI.TricksSelrator
Imports ModelData

Partial Module OutPut3

    ''' <summary>
    ''' Builds the tab-separated monthly report and its legend. Most parameters are only passed on
    ''' to SetHorMaxComm or onlyXstationSv. Both calls receive CShort(UseImportedTemperature) for
    ''' the imported-temperature setting, not a parameter of this method.
    ''' </summary>
    Public Sub Output_minu_MonSave(ByVal monsavename As String, ByVal drynr As Long, _
                                ByVal stramonindex As Short, ByVal tempindex As Short, _
                                ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, _
                                ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, _
                                ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, _
                                ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, _
                                ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, _
                                ByVal ta_extra As Short, _
                                ByVal gh_extra As Short, _
                                ByVal randomseed As Short, ByVal phpp_runs As Short, _
                                ByVal imp_gh As Short, _
                                ByVal taimp As Short, _
                                ByVal sindex As String, _
                                ByVal bn_quality As Single, _
                                ByVal gh_quality_Ip As Single, _
                                ByVal gh_qualityM As Single, _
                                ByVal gh_variability As Single, _
                                ByVal gk_quality As Single, _
                                ByVal tt_quality_Ip As Single, _
                                ByVal gh_trendM As Single,
                                ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                                ByVal fix_albedo As Short,
                                ByVal formattyp As Short, ByVal styp As Short,
                                ByVal period_adaption As Short, ByVal period_adaptionR As Short,
                                ByVal gen_variante As Short, ByVal tempvariante As Short, _
                                ByVal diffuse_model As Short)

#Region "Variablendefinitionen"
        Dim s As String, s1 As String
        Dim sep As String = vbTab
        Dim dd As Short
        Dim pcamon As Short
#End Region

        Try

            ' FreeFile gives an unused file number, and OpenMode.Output replaces any existing file
            ' with that name.
            pcamon = FreeFile() ' für Aufruf aus Einzelgebiet
            FileOpen(pcamon, monsavename, OpenMode.Output)

            ' s starts as a text key and is passed to Menue_Bezeichnung; whatever s holds
            ' afterwards is printed as the report title between two empty lines.
            s = "prn_Auswertungstd"
            Menue_Bezeichnung(s)

            s1 = ""
            PrintLine(pcamon, s1)
            PrintLine(pcamon, s)
            PrintLine(pcamon, s1)

            ' The station and run settings header goes to the same open file number, so it appears
            ' above the monthly table.
            SetHorMaxComm(pcamon, sname, _
                            NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                            flneigdeg, flazideg, _
                            nr_cold_days, nr_hot_days, phpp_means_hot, _
                              Prn_Strahlungsregion, ta_extra, gh_extra, _
                              randomseed, phpp_runs, _
                              imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)


            ' Must come before the column header below, which reads HeaderPrefix and
            ' HorizontalSuffix.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Eleven columns: the monname(13) heading over the row labels, then ten values. The
            ' order must match the value order in both branches of the loop below.
            s1 = monname(13) & sep & HeaderPrefix & "Gh" & HorizontalSuffix & sep & HeaderPrefix & "Dh" & HorizontalSuffix & sep _
                 & HeaderPrefix & "Gk" & HorizontalSuffix & sep & HeaderPrefix & "Dk" & HorizontalSuffix & sep & HeaderPrefix & "Bn" & HorizontalSuffix & sep _
                 & "Ta" & sep & "FF" & sep & "H_Gcs" & sep & "Td" & sep & "PVProd"
            PrintLine(pcamon, s1)

            ' The leading sep leaves the label column empty, so each unit sits under its own value
            ' column.
            s1 = sep & "[kWh/m2]" & sep & "[kWh/m2]" & sep & "[kWh/m2]" & sep _
                        & "[kWh/m2]" & sep & "[kWh/m2]" & sep & "[°C]" & sep _
                        & "[m/s]" & sep & "[kWh/m2]" & sep & "[°C]" & sep & "[kWh/kWp]"
            PrintLine(pcamon, s1)

            s1 = ""
            PrintLine(pcamon, s1)


            ' Indexes 0 to 11 are the twelve months, and index 12 is a thirteenth row separated
            ' from them by a blank line. Every row passes DaysPM(dd) to UniGX, so DaysPM needs an
            ' entry for index 12 as well.
            For dd = 0 To 12
                If dd = 12 Then PrintLine(pcamon, "")
                ' shf selects the ghhmonth, dhhmonth and BmhMonth arrays for the Gh, Dh and Bn
                ' columns. Otherwise GlobalHorizontal, DhMonth and BmMonth are used. The other
                ' seven columns are the same in both branches.
                If shf Then
                    ' Irradiation columns are formatted by UniGX using the month index,
                    ' stramonindex and that month's day count. Ta, FF and Td go through KoTrm with
                    ' 1 as the second argument, and PV output is rounded to a whole number.
                    s1 = monname(dd) & sep _
                                & UniGX(ghhmonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(dhhmonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(gkmonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(DkMonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(BmhMonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & KoTrm(AirTemperature(dd), 1) & sep _
                                    & KoTrm(WindSpeed(dd), 1) & sep _
                                    & UniGX(gcsi(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & KoTrm(tdi(dd), 1) & sep _
                                    & Format(pvm(dd), "0")
                Else
                    s1 = monname(dd) & sep _
                                & UniGX(GlobalHorizontal(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(DhMonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(gkmonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(DkMonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & UniGX(BmMonth(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & KoTrm(AirTemperature(dd), 1) & sep _
                                    & KoTrm(WindSpeed(dd), 1) & sep _
                                    & UniGX(gcsi(dd), dd, stramonindex, DaysPM(dd)) & sep _
                                    & KoTrm(tdi(dd), 1) & sep _
                                    & Format(pvm(dd), "0")
                End If
                PrintLine(pcamon, s1)
            Next dd

            s1 = ""
            PrintLine(pcamon, s1)

            ' An 80-character rule closes the table before the legend.
            s1 = "================================================================================"
            PrintLine(pcamon, s1)

            PrintLine(pcamon, "")


            PrintLine(pcamon, translateX("Leg_Legende"))

            ' Legend texts are looked up through translateX by key, so the explanations follow the
            ' current language, while the column labels printed beside them stay fixed.
            Dim s3, s4, s5, s6 As String

            s6 = translateX("chk_Lufttemp")
            s5 = translateX("chk_TaupTemp")


            s3 = translateX("Leg_G_Gh")
            s4 = translateX("Leg_G_Dh")
            Dim s7 As String = translateX("Leg_G_Gk")
            Dim s8 As String = translateX("Leg_G_Bn")
            Dim s9 As String = translateX("chk_Windg")
            Dim s10 As String = translateX("Leg_H_Dk")
            Dim sc As String = translateX("lbl_clearsky")

            s1 = "" : PrintLine(pcamon, s1)

            ' TAB(0) starts the label at the beginning of the line and TAB(10) aligns every
            ' explanation in one column, as long as labels stay shorter than that position.
            PrintLine(pcamon, TAB(0), "H_Gh:", TAB(10), s3)
            PrintLine(pcamon, TAB(0), "H_Dh:", TAB(10), s4)
            PrintLine(pcamon, TAB(0), "H_Gk:", TAB(10), s7)
            PrintLine(pcamon, TAB(0), "H_Dk:", TAB(10), s10)
            PrintLine(pcamon, TAB(0), "H_Bn:", TAB(10), s8)
            PrintLine(pcamon, TAB(0), "Ta:", TAB(10), s6)
            PrintLine(pcamon, TAB(0), "FF:", TAB(10), s9)
            PrintLine(pcamon, TAB(0), "H_Gcs:", TAB(10), sc)
            PrintLine(pcamon, TAB(0), "Td:", TAB(10), s5)
            ' The PVprod explanation is a fixed English text, not a translated key.
            PrintLine(pcamon, TAB(0), "PVprod:", TAB(10), "PV output")

            PrintLine(pcamon, "")
            ' The file is closed before onlyXstationSv receives its name, so everything written
            ' here is on disk when that routine opens it.
            FileClose(pcamon)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, _
              NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, _
              flneigdeg, flazideg, nr_cold_days, _
              phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            ' Only the message is carried into the new exception, so the original exception type
            ' and stack trace are not passed on to the caller.
            Dim exs As String = ex.Message
            FileClose(pcamon)
            Throw New Exception(exs)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the monthly table with ";" as the field separator to outputdir &amp; "montemp.prn".
    ''' Unlike Output_minu_MonSave, air temperature goes through UniTX with tempindex, and no
    ''' settings header or rule line is written.
    ''' </summary>
    Public Sub output_minu_OutMon(ByVal stramonindex As Short, ByVal shf As Boolean, _
                        ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                        ByVal monsavename As String, ByVal tempindex As Short)

        Const sep As String = ";"
        Dim dd As Short
        Dim pcatemp As Short

        Try

            pcatemp = FreeFile() ' für Auswertung wird normale Temperatur verwendet
            FileOpen(pcatemp, outputdir & "montemp.prn", OpenMode.Output)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Header fields alternate with sep arguments. The Gcs column is named HeaderPrefix &
            ' "Gcs" here, where the tab report uses a literal "H_Gcs".
            PrintLine(pcatemp, monname(13), sep, HeaderPrefix & "Gh" & HorizontalSuffix, sep, HeaderPrefix & "Dh" & HorizontalSuffix, _
                 sep, HeaderPrefix & "Gk" & HorizontalSuffix, sep, HeaderPrefix & "Dk" & HorizontalSuffix, sep, HeaderPrefix & "Bn" & HorizontalSuffix, sep, _
                 "Ta", sep, "FF", sep, HeaderPrefix & "Gcs", sep, "Td", sep, "PVProd")

            ' The first field is empty, so the units line up under the value columns. Temperatures
            ' are marked "C" without the degree sign.
            PrintLine(pcatemp, "", sep, "kWh/m2", sep, "kWh/m2", sep, "kWh/m2", sep, _
                            "kWh/m2", sep, "kWh/m2", sep, "C", sep, "m/s", sep, "kWh/m2", sep, _
                            "C", sep, "kWh/kWp")

            For dd = 0 To 12
                ' Same row layout and shf selection as in Output_minu_MonSave. The thirteenth row
                ' (dd = 12) again follows an empty line.
                If dd = 12 Then PrintLine(pcatemp, "")
                If shf Then
                    PrintLine(pcatemp, monname(dd), sep, _
                                UniGX(ghhmonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(dhhmonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(gkmonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(DkMonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(BmhMonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniTX(AirTemperature(dd), tempindex), sep, _
                                    KoTrm(WindSpeed(dd), 1), sep, _
                                    UniGX(gcsi(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    KoTrm(tdi(dd), 1), sep, _
                                    Format(pvm(dd), "0"))
                Else
                    PrintLine(pcatemp, monname(dd), sep, _
                                UniGX(GlobalHorizontal(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(DhMonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(gkmonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(DkMonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniGX(BmMonth(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    UniTX(AirTemperature(dd), tempindex), sep, _
                                    KoTrm(WindSpeed(dd), 1), sep, _
                                    UniGX(gcsi(dd), dd, stramonindex, DaysPM(dd)), sep, _
                                    KoTrm(tdi(dd), 1), sep, _
                                    Format(pvm(dd), "0"))
                End If
            Next dd

            PrintLine(pcatemp, "")


            ' Some legend keys are passed through Menue_Bezeichnung and their variables are
            ' printed afterwards, while others use translateX. Both are printed the same way.
            Dim sa As String = "Leg_Legende"
            Menue_Bezeichnung(sa)
            PrintLine(pcatemp, sa)


            PrintLine(pcatemp, "")
            Dim s3, s4, s5, s6 As String


            s6 = "chk_Lufttemp"
            Menue_Bezeichnung(s6)
            Dim s7 As String = translateX("chk_TaupTemp")


            s3 = "Leg_G_Gh"
            Menue_Bezeichnung(s3)
            s4 = "Leg_G_Dh"
            Menue_Bezeichnung(s4)
            Dim s8 As String = "Leg_G_Gk"
            Menue_Bezeichnung(s8)
            Dim s9 As String = "Leg_G_Bn"
            Menue_Bezeichnung(s9)
            Dim s10 As String = translateX("chk_Windg")
            Dim s11 As String = translateX("Leg_H_Dk")
            Dim s12 As String = translateX("lbl_clearsky")

            ' Each legend line is label, separator, explanation, so the legend can be read with
            ' the same ";" splitting as the table.
            PrintLine(pcatemp, "H_Gh:", sep, s3)
            PrintLine(pcatemp, "H_Dh:", sep, s4)
            PrintLine(pcatemp, "H_Gk:", sep, s8)
            PrintLine(pcatemp, "H_Dk:", sep, s11)
            PrintLine(pcatemp, "H_Bn:", sep, s9)
            PrintLine(pcatemp, "Ta:", sep, s6)
            PrintLine(pcatemp, "FF:", sep, s10)
            PrintLine(pcatemp, "H_Gcs:", sep, s12)
            PrintLine(pcatemp, "Td:", sep, s7)
            PrintLine(pcatemp, "PVprod:", sep, "PV output")

            FileClose(pcatemp)

        Catch ex As Exception
            Dim exs As String = ex.Message
            FileClose(pcatemp)
            Throw New Exception(exs)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a tab-separated file with one row per minute of the year. Minute channels 0 to 6 of
    ''' minudat supply Gh, Dh, Gk, Dk, Gcs, PV and Ta. Hourly channels 0 to 2 of hordat supply Gh,
    ''' dew point and wind speed, which are interpolated to minutes.
    ''' </summary>
    Public Sub output_minu(ByVal minusavename As String, ByVal sname As String, ByVal minudat As _
                              mnd_class1.MinuteData, ByVal hordat As mnd_class1.HourlyData)


        Dim m As Short
        Dim dat As String
        Dim fs As System.IO.FileStream = Nothing
        Try
            ' FileMode.Create creates the file or empties an existing one.
            fs = New System.IO.FileStream(minusavename, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Dim sr As New System.IO.StreamWriter(fs)

            ' Sets the separator in globaldefinitions, so it stays vbTab for any later code that
            ' reads Trennz. The data rows below use vbTab directly.
            globaldefinitions.Trennz = vbTab
            dat = sname
            sr.WriteLine(dat)


            ' The second line holds latitude, longitude, altitude, time zone and time reference,
            ' each followed by its unit in brackets.
            dat = KoTrm(globaldefinitions.latitude, 3) & " [deg N], " _
                  & KoTrm(globaldefinitions.longitude, 3) & " [deg E], " _
                   & Format(globaldefinitions.altitude, "0") & " [m], " _
                   & Format(globaldefinitions.IZZone, "0") & " [timezone h], " _
                   & Format(globaldefinitions.IZRM, "0") & " [time ref. min]"
            sr.WriteLine(dat)

            ' There are eighteen column names, in the same order as the eighteen fields of each
            ' data row written in the minute loop.
            dat = "m" & globaldefinitions.Trennz _
                  & "dm" & globaldefinitions.Trennz _
                  & "dy" & globaldefinitions.Trennz _
                  & "h" & globaldefinitions.Trennz _
                  & "mi" & globaldefinitions.Trennz _
                  & "G_Gh" & HorizontalSuffix & globaldefinitions.Trennz _
                  & "hs" & globaldefinitions.Trennz _
                  & "G_Gex" & globaldefinitions.Trennz _
                  & "G_Gh_hr" & globaldefinitions.Trennz _
                  & "G_Dh" & HorizontalSuffix & globaldefinitions.Trennz _
                  & "G_Gk" & HorizontalSuffix & globaldefinitions.Trennz _
                  & "G_Dk" & HorizontalSuffix & globaldefinitions.Trennz _
                  & "G_Bn" & HorizontalSuffix & globaldefinitions.Trennz _
                  & "Ta" & globaldefinitions.Trennz _
                  & "FF" & globaldefinitions.Trennz _
                  & "G_Gcs" & globaldefinitions.Trennz _
                  & "Td" & globaldefinitions.Trennz _
                  & "PVprod"


            sr.WriteLine(dat)

            Dim monat As Short
            Dim tage, stunde As Integer
            Dim hkw As Single

            ' The first pass fills the hourly arrays for the whole year before any row is written,
            ' because interpolation in the second pass reads the next day's hour 0 and the
            ' previous day's hour 23. dpm and dofy are not declared here, so these assignments
            ' change shared state. The hourly index is dofy*24 + hour, so day 1, hour 5 reads
            ' element 29.
            For monat = 0 To 11
                dpm = DaysPM(monat)
                For tage = 0 To dpm - 1
                    ' Tagesschleife
                    dofy = CShort(tage + tnr(monat + 1, sy(monat + 1)))
                    hkw = I0(dofy)
                    For stunde = 0 To 23
                        Gh(dofy, stunde) = hordat.fd(0, dofy * 24 + stunde)
                        td(dofy, stunde) = hordat.fd(1, dofy * 24 + stunde)
                        ff(dofy, stunde) = hordat.fd(2, dofy * 24 + stunde)
                    Next stunde

                Next tage
            Next monat


            Dim td1, td2, ff1, ff2, tm, gBn, ffx As Single
            For monat = 0 To 11
                ' month loop
                dpm = DaysPM(monat)
                For tage = 0 To dpm - 1
                    ' Tagesschleife
                    dofy = tage + tnr(monat + 1, sy(monat + 1))
                    hkw = I0(dofy)
                    For stunde = 0 To 23
                        ' hour loop
                        If stunde < 23 Then
                            td2 = td(dofy, stunde + 1)
                            ff2 = ff(dofy, stunde + 1)
                        Else
                            If monat < 11 Or tage < dpm - 1 Then
                                td2 = td(dofy + 1, 0)
                                ff2 = ff(dofy + 1, 0)
                            Else
                                td2 = td(dofy, stunde)
                                ff2 = ff(dofy, stunde)
                            End If
                        End If
                        ' Likewise, hour 0 takes hour 23 of the previous day. On day 0 the current
                        ' value is reused, so the first half hour of the year stays flat.
                        If stunde > 0 Then
                            td1 = td(dofy, stunde - 1)
                            ff1 = ff(dofy, stunde - 1)
                        Else
                            If dofy > 0 Then
                                td1 = td(dofy - 1, 23)
                                ff1 = ff(dofy - 1, 23)
                            Else
                                td1 = td(dofy, stunde)
                                ff1 = ff(dofy, stunde)
                            End If
                        End If

                        ' The minute index is (dofy*24 + hour)*60 + m. For day 1, hour 2, minute
                        ' 30 it is (24 + 2)*60 + 30 = 1590.
                        For m = 0 To 59
                            Dim vGh, vDh, vGk, vDk, vGcs, vPV, vTa As Single

                            vGh = minudat.fd(0, (dofy * 24 + stunde) * 60 + m)
                            vDh = minudat.fd(1, (dofy * 24 + stunde) * 60 + m)
                            vGk = minudat.fd(2, (dofy * 24 + stunde) * 60 + m)
                            vDk = minudat.fd(3, (dofy * 24 + stunde) * 60 + m)
                            vGcs = minudat.fd(4, (dofy * 24 + stunde) * 60 + m)
                            vPV = minudat.fd(5, (dofy * 24 + stunde) * 60 + m)
                            vTa = minudat.fd(6, (dofy * 24 + stunde) * 60 + m)

                            ' Sun height is computed at the fractional hour stunde + m/60, so
                            ' minute 30 uses stunde + 0.5. hs is in radians, since it goes
                            ' straight into Sin.
                            hs = get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, stunde + m / 60.0, False)
                            ' A negative sun height forces sinhs to 0. That makes the
                            ' extraterrestrial column and gBn 0.
                            If hs < 0 Then
                                sinhs = 0
                            Else
                                sinhs = CSng(Sin(hs))
                            End If

                            ' Beam normal irradiance is (Gh - Dh) / sin(hs). For example, Gh 500,
                            ' Dh 100 and sinhs 0.5 give 800. The sinhs > 0 check prevents a
                            ' division by zero when the sun is at or below the horizon.
                            If vGh > 0 And sinhs > 0 Then
                                gBn = (vGh - vDh) / sinhs
                            Else
                                gBn = 0
                            End If

                            ' Each hourly value is treated as valid at minute 30 of its hour.
                            ' Minutes from 30 on interpolate toward the next hour, and earlier
                            ' minutes interpolate toward the previous hour. With td 10, next 12
                            ' and m = 45: 15/60 * 2 + 10 = 10.5. With td 10, previous 8 and m = 0:
                            ' -30/60 * 2 + 10 = 9.
                            If m >= 30 Then
                                tm = CSng((m - 30) / 60.0 * (td2 - td(dofy, stunde)) + td(dofy, stunde))
                                ffx = CSng((m - 30) / 60.0 * (ff2 - ff(dofy, stunde)) + ff(dofy, stunde))
                            Else
                                tm = CSng((m - 30) / 60.0 * (td(dofy, stunde) - td1) + td(dofy, stunde))
                                ffx = CSng((m - 30) / 60.0 * (ff(dofy, stunde) - ff1) + ff(dofy, stunde))
                            End If
                            ' This caps the interpolated dew point (tm, the Td column) at the air
                            ' temperature (vTa, minute channel 6, the Ta column).
                            If tm > vTa Then
                                tm = vTa
                            End If

                            ' Rows are stamped with the end of their minute, using one-based month
                            ' and day. dofp1 is dofy + 1, which makes the day of year one-based.
                            ' Hour 5, minute 59 becomes hour 6, minute 0, and 23:59 moves to 0:00
                            ' of the next day.
                            Dim tagp1, moop1, dofp1, hourp1, minp1 As Short ' incrementierte Werte Variablenendung p1 für plus eins
                            tagp1 = tage + 1 : moop1 = monat + 1 : dofp1 = dofy + 1 : hourp1 = stunde : minp1 = m + 1
                            If minp1 = 60 Then
                                minp1 = 0 : hourp1 = hourp1 + 1
                                If hourp1 = 24 Then
                                    hourp1 = 0 : tagp1 = tagp1 + 1 : dofp1 = dofp1 + 1
                                    ' At the end of 31 December the day counter reaches 32. The
                                    ' non-leap value (dofp1 366) and the leap value (367) are both
                                    ' handled. The row then stays on day 31 as hour 24, minute 0,
                                    ' so day 365 (or 366) is written with 24:00 instead of a day
                                    ' that does not exist.
                                    If (dofp1 = 366 And tagp1 = 32) Or (dofp1 = 367 And tagp1 = 32) Then
                                        dofp1 = dofp1 - 1
                                        tagp1 = tagp1 - 1
                                        hourp1 = 24
                                        minp1 = 0
                                    Else
                                        ' When the day passes the month's length, the day resets
                                        ' to 1 and the month advances. For example, 31 January at
                                        ' 23:59 is written as month 2, day 1, 0:00.
                                        If tagp1 > dpm Then
                                            tagp1 = 1 : moop1 = moop1 + 1
                                        End If
                                    End If
                                End If
                            End If

                            ' hs * 57.29577951 writes the sun height in degrees. hkw * sinhs gives
                            ' the extraterrestrial column, which is 0 at night. Gh(dofy, stunde)
                            ' repeats the hourly value on all 60 rows of its hour.
                            dat = Format(moop1, "0") _
                            & vbTab & Format(tagp1, "0") _
                            & vbTab & Format(dofp1, "0") _
                            & vbTab & Format(hourp1, "0") _
                            & vbTab & Format(minp1, "0") _
                            & vbTab & Format(vGh, "0") _
                            & vbTab & KoTrm(CSng(hs * 57.29577951), 1) _
                            & vbTab & Format(hkw * sinhs, "0") _
                            & vbTab & Format(Gh(dofy, stunde), "0") _
                            & vbTab & Format(vDh, "0") _
                            & vbTab & Format(vGk, "0") _
                            & vbTab & Format(vDk, "0") _
                            & vbTab & Format(gBn, "0") _
                            & vbTab & KoTrm(vTa, 1) _
                            & vbTab & KoTrm(ffx, 1) _
                            & vbTab & Format(vGcs, "0") _
                            & vbTab & KoTrm(tm, 1) _
                            & vbTab & Format(vPV, "0")

                            sr.WriteLine(dat)
                        Next m
                    Next stunde
                Next tage
            Next monat

            ' Closing the StreamWriter also closes the FileStream it wraps.
            sr.Flush()
            sr.Close()

        Catch ex As Exception
            ' On failure only the FileStream is closed, and the error is raised again with just
            ' its message.
            If fs IsNot Nothing Then fs.Close()
            Throw New Exception(ex.Message)
        End Try

    End Sub


End Module
