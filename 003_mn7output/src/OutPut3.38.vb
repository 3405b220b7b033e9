' Writes generated climate data to output files. Three routines each write a table of thirteen
' rows (indices 0 to 12) as semicolon- or tab-separated text, followed by a translated legend. One
' routine writes a fixed-width line for every hour of twelve months. Each month writer calls
' SetBeginEndSign with the flags, then builds its headers from HeaderPrefix and the suffix
' strings. The shf flag decides whether the ghhmonth/Gkh family of arrays or the
' GlobalHorizontal/Gh family is written. Each routine closes its file on both paths, and on
' failure it throws a new plain Exception that carries only the original message.
Option Strict Off
Option Explicit On
Imports System.Math
Imports mn7_dataconnection
Imports ModelData
Partial Module OutPut3

    ''' <summary>
    ''' Writes the month table as semicolon-separated values, creating or overwriting the file named
    ''' by monsavename. shf selects the ghhmonth column and its header and legend text; otherwise
    ''' GlobalHorizontal is written. shhf, shhif and ghmaxf are used only by the SetBeginEndSign
    ''' call.
    ''' </summary>
    Public Sub solar_ripp_outmon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        'Speicherung Monatswerte
        Dim i As Short
        Dim datei As Short

        Try
            ' FreeFile returns an unused file number. datei is the only handle to the file here
            ' and is closed on both the normal path and in the Catch.
            datei = FreeFile()
            FileOpen(datei, monsavename, OpenMode.Output)

            ' Called before the header lines, which are built from HeaderPrefix and the suffix
            ' strings immediately afterwards.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            If shf Then
                ' monname(13) heads the first column. The units line below starts with an empty
                ' cell so each unit lines up under its column.
                PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta", ";", "Rh", ";", "FF", ";", "G_Lin")
                PrintLine(datei, "", ";", "[W/m2]", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[W/m2]")
            Else
                PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", "Ta", ";", "Rh", ";", "FF", ";", "G_Lin")
                PrintLine(datei, "", ";", "[W/m2]", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[W/m2]")

            End If
            PrintLine(datei, "")
            ' Writes thirteen rows. Gh goes through UniGX with the month index, stramonindex and
            ' the day count DaysPM(i). Ta, Rh and FF pass through KoTrm with 1, and the "0" format
            ' rounds irdmon to a whole number, so 312.6 becomes 313.
            For i = 0 To 12
                If shf Then
                    PrintLine(datei, monname(i), ";", UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(irdmon(i), "0"))
                Else
                    PrintLine(datei, monname(i), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(irdmon(i), "0"))
                End If

                ' The blank line after index 11 separates the row at index 12 from the twelve rows
                ' above it.
                If i = 11 Then PrintLine(datei, "")
            Next i
            PrintLine(datei, "")

            PrintLine(datei, translateX("Leg_Legende"))
            PrintLine(datei, "")
            Dim Ta, ghhorText, ghText, ffText, Rh, IRd As String
            ' Legend texts are looked up by key through translateX, while the short codes printed
            ' in front of them are fixed strings.
            Ta = translateX("chk_Lufttemp") : ghhorText = translateX("Leg_H_Ghhor") : ghText = translateX("Leg_H_Gh") : ffText = translateX("chk_Windg") : Rh = translateX("chk_RH") : IRd = translateX("chk_IRh")
            ' The Gh legend line uses the same prefix and suffix choice as the header, so its code
            ' matches the column heading.
            If shf Then
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", ghhorText)
            Else
                PrintLine(datei, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", ghText)
            End If

            PrintLine(datei, "Ta:", ";", Ta)
            PrintLine(datei, "FF:", ";", ffText)
            PrintLine(datei, "Rh:", ";", Rh)
            PrintLine(datei, "IRd:", ";", IRd)
            FileClose(datei)
        Catch ex As Exception
            ' Only the message is kept: the file number is released and a new Exception is thrown,
            ' so callers do not see the original exception type or stack trace.
            Dim x As String = ex.Message
            FileClose(datei)
            Throw New Exception(x)
        End Try
    End Sub
    ''' <summary>
    ''' Tab-separated form of the month table. It first writes a parameter block through
    ''' SetHorMaxComm, and after closing the file it passes the file name and many of its parameters
    ''' to onlyXstationSv. Several parameters are used only by those two calls.
    ''' </summary>
    Public Sub solar_ripp_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short _
      , ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short _
      , ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short _
     , ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short _
      , ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single _
      , ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        'Speicherung Monatswerte
        Dim Ta, ghhorText, ghText, ffText, Rh, IRd As String

        Dim i As Short
        Dim datei As Short
        ' tb is the tab character. Each row is joined into one string with tb between fields, not
        ' passed to PrintLine as separate arguments.
        Dim tb As String = Chr(9)

        Try
            datei = FreeFile()
            FileOpen(datei, monsavename, OpenMode.Output)

            ' Writes its block into the same open file number, so it must run after FileOpen and
            ' before the table header.
            Call SetHorMaxComm(datei, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature,
                         shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            If shf Then
                PrintLine(datei, monname(13) & tb & HeaderPrefix & "Gh" & HorizontalSuffix & tb & "Ta" & tb & "Rh" & tb & "FF" & tb & "G_Lin")
                ' The units row starts with a tab so the first column stays empty under the
                ' month-name heading.
                PrintLine(datei, tb & "[W/m2]" & tb & "[C]" & tb & "[%]" & tb & "[m/s]" & tb & "[W/m2]")
            Else
                PrintLine(datei, monname(13) & tb & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tb & "Ta" & tb & "Rh" & tb & "FF" & tb & "G_Lin")
                PrintLine(datei, tb & "[W/m2]" & tb & "[C]" & tb & "[%]" & tb & "[m/s]" & tb & "[W/m2]")

            End If
            PrintLine(datei, "")
            ' Uses the same thirteen rows, sources and formatting as the semicolon version, joined
            ' with tabs.
            For i = 0 To 12
                If shf Then
                    PrintLine(datei, monname(i) & tb & UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)) & tb & KoTrm(AirTemperature(i), 1) & tb & KoTrm(RelativeHumidity(i), 1) & tb & KoTrm(WindSpeed(i), 1) & tb & Format(irdmon(i), "0"))
                Else
                    PrintLine(datei, monname(i) & tb & UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)) & tb & KoTrm(AirTemperature(i), 1) & tb & KoTrm(RelativeHumidity(i), 1) & tb & KoTrm(WindSpeed(i), 1) & tb & Format(irdmon(i), "0"))
                End If

                If i = 11 Then PrintLine(datei, "")
            Next i
            PrintLine(datei, "")

            PrintLine(datei, translate("Leg_Legende"))
            PrintLine(datei, "")
            Ta = translateX("chk_Lufttemp") : ghhorText = translateX("Leg_H_Ghhor") : ghText = translateX("Leg_H_Gh") : ffText = translateX("chk_Windg") : Rh = translateX("chk_RH") : IRd = translateX("chk_IRh")
            If shf Then
                ' TAB(n) moves the print position to column n, so codes start at column 0 and
                ' texts at column 10. The next two lines add a second pair at columns 40 and 48.
                PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), ghhorText)
            Else
                PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), ghText)
            End If
            PrintLine(datei, TAB(0), "Ta:", TAB(10), Ta, TAB(40), "FF:", TAB(48), ffText)
            PrintLine(datei, TAB(0), "Rh:", TAB(10), Rh, TAB(40), "IRd:", TAB(48), IRd)

            ' The file is closed before onlyXstationSv is given monsavename, so every table line
            ' has been written out before that call receives the same path.
            FileClose(datei)
            ' write station
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, _
               sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, _
               gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim x As String = ex.Message
            FileClose(datei)
            Throw New Exception(x)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one fixed-width line per hour for twelve months, creating or truncating hoursavename.
    ''' The module field HourIndex counts hours and drives a synthetic temperature column. The other
    ''' columns are read from arrays indexed by dofy and stu.
    ''' </summary>
    Public Sub PleiComOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ParameterSet, ByVal strahlindex As Short, ByVal windindex As Short)
        Dim datxt As String
        Dim j As Short
        Dim tag, stu As Integer
        Dim hs As Single
        Dim Temp As Single
        ' stm multiplies HourIndex and m is subtracted inside both cosines below. Since stm × 8760
        ' ≈ 6.279, over 8760 hours the argument runs from about −0.63 to about 5.65.
        Dim stm As Single = 716.768 * 0.000001
        Dim k, l As Single
        Dim DC As Single
        Dim m As Single = 0.63103426
        Dim fs As IO.FileStream = Nothing
        Dim fw As IO.StreamWriter = Nothing

        Try
            ' FileMode.Create replaces any existing file. FileShare.Write lets other handles open
            ' it for writing during the run.
            fs = New IO.FileStream(hoursavename, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            fw = New IO.StreamWriter(fs)
            ' HourIndex restarts at 0 on every call and counts continuously across months, so the
            ' cosine phase depends on the hour's position in the year, not on stu alone.
            HourIndex = 0

            For j = 0 To 11
                For tag = 0 To DaysPM(j) - 1
                    ' tnr for the month gives the base day and tag adds the day within the month.
                    ' dofy is not declared in this method.
                    dofy = tnr(j + 1, sy(j + 1)) + tag
                    For stu = 0 To 23
                        HourIndex = HourIndex + 1

                        ' Sun height is computed from the site values, the day and the hour.
                        ' Negative results are clamped to 0 before output.
                        hs = get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, stu, True)
                        If hs < 0 Then
                            hs = 0
                        End If

                        ' DC is minus half the range of AirTemperature, so a minimum of 0 and a
                        ' maximum of 20 give −10. k is −0.1 when the largest GlobalHorizontal
                        ' value is below 260, and −0.2 otherwise.
                        DC = ((AirTemperature.Min - AirTemperature.Max) / 2)
                        If GlobalHorizontal.Max < 260 Then
                            k = -0.1
                        Else
                            k = -0.2
                        End If

                        ' With c the cosine, Temp = AirTemperature(12) + DC·(0.8 + k·c)·c. For DC
                        ' = −10, k = −0.2 and c = 1 (near hour 880), l = 0.6 and Temp =
                        ' AirTemperature(12) − 6. For c = −1, l = 1.0 and Temp =
                        ' AirTemperature(12) + 10.
                        l = 0.8 + k * Cos(stm * HourIndex - m)
                        Temp = AirTemperature(12) + DC * l * Cos(stm * HourIndex - m)
                        ' Values below 1 are raised to 1, and the value is then written times 10.
                        If Temp < 1 Then Temp = 1

                        ' True when shf is set or flneigdeg is positive. Then Gkh, Dkh, BMh and
                        ' sdhor are written; otherwise Gh, dh, Bm and sd are used.
                        If shf Or (Not shf And flneigdeg > 0) Then
                            ' Each line starts with the first three characters of sname. Fields
                            ' follow through LnTrm with widths 4,4,4,4,4,3,3,2,2,2,4,4,6,6,8. Ta
                            ' and Temp are written times 10, the three radiation values times 0.36
                            ' and mx times 1000. hs and Azs are converted from radians to degrees,
                            ' and month, day and hour are written 1-based. Azs is not computed in
                            ' this method; its current value is written.
                            datxt = Left(sname, 3) & LnTrm(Format(ta(dofy, stu) * 10, "0"), 4) & LnTrm(Format(Gkh(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(Dkh(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(BMh(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(sdhor(dofy, stu), "0"), 4) & LnTrm(Format(rh(dofy, stu), "0"), 3) & LnTrm(Format(ff(dofy, stu), "0"), 3) & LnTrm((j + 1), 2) & LnTrm((tag + 1), 2) & LnTrm((stu + 1), 2) & LnTrm(Format(dd(dofy, stu), "0"), 4) & LnTrm(Format(Temp * 10, "0"), 4) & LnTrm(Format(mx(dofy, stu) * 1000, "0"), 6) & LnTrm(Format(hs * 57.29577951, "0.00"), 6) & LnTrm(Format(Azs * 57.29577951, "0.00"), 8)
                        Else
                            datxt = Left(sname, 3) & LnTrm(Format(ta(dofy, stu) * 10, "0"), 4) & LnTrm(Format(Gh(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(dh(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(Bm(dofy, stu) * 0.36, "0"), 4) & LnTrm(Format(sd(dofy, stu), "0"), 4) & LnTrm(Format(rh(dofy, stu), "0"), 3) & LnTrm(Format(ff(dofy, stu), "0"), 3) & LnTrm((j + 1), 2) & LnTrm((tag + 1), 2) & LnTrm((stu + 1), 2) & LnTrm(Format(dd(dofy, stu), "0"), 4) & LnTrm(Format(Temp * 10, "0"), 4) & LnTrm(Format(mx(dofy, stu) * 1000, "0"), 6) & LnTrm(Format(hs * 57.29577951, "0.00"), 6) & LnTrm(Format(Azs * 57.29577951, "0.00"), 8)
                        End If

                        fw.WriteLine(datxt)
                    Next
                Next
            Next
            fw.Flush() 'Wichtig
            fw.Close()

        Catch ex As Exception
            Try
                ' Closing fw also closes fs, so fs is closed directly only if the writer was never
                ' created. Errors during closing are ignored so that the original message is the
                ' one rethrown.
                If fw IsNot Nothing Then
                    fw.Close()
                ElseIf fs IsNot Nothing Then
                    fs.Close()
                End If
            Catch
            End Try
            Throw New Exception(ex.Message)
        End Try
    End Sub

    '************************** PleiCom *********************************
    Public Sub PleiCom_outmon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal styp As Short, ByVal drynr As Long)
        'Speicherung Monatswerte
        Dim i As Short
        Dim datei As Short

        ' Semicolon-separated month table with Ta, Gh, Dh, Bn, sunshine, Rh and FF columns. Unlike
        ' solar_ripp_outmon, it writes no blank line after the units row or before index 12.
        Try
            datei = FreeFile()
            FileOpen(datei, monsavename, OpenMode.Output)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            If shf Then
                PrintLine(datei, monname(13), ";", "Ta", ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", "Sd" & HorizontalSuffix, ";", "Rh", ";", "FF")
            Else
                PrintLine(datei, monname(13), ";", "Ta", ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Dh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Bn" & _horizontalSuffixAlt, ";", "Sd" & _horizontalSuffixAlt, ";", "Rh", ";", "FF")
            End If
            ' One units row serves both header variants.
            PrintLine(datei, "", ";", "[C]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[h]", ";", "[%]", ";", "[m/s]")
            For i = 0 To 12
                ' All three radiation columns go through UniGX with the same month, index and day
                ' arguments. Sunshine comes from sdich when shf is set, from sdi when styp is 1
                ' and drynr is below 23, and from sdic otherwise. The "0" format rounds it to
                ' whole hours.
                If shf Then
                    PrintLine(datei, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(dhhmonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(BmhMonth(i), i, stramonindex, DaysPM(i)), ";", Format(sdich(i), "0"), ";", KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1))
                ElseIf ((styp = 1) And (drynr < 23)) Then
                    PrintLine(datei, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", UniGX(DhMonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(BmMonth(i), i, stramonindex, DaysPM(i)), ";", Format(sdi(i), "0"), ";", KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1))
                Else
                    PrintLine(datei, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", UniGX(DhMonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(BmMonth(i), i, stramonindex, DaysPM(i)), ";", Format(sdic(i), "0"), ";", KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1))
                End If
            Next i
            PrintLine(datei, "")

            PrintLine(datei, translateX("Leg_Legende"))
            Dim Ta, Ghhor, Dhhor, gh, dh, Bnhor, Bn, Rh As String
            Ta = translateX("chk_Lufttemp") : Ghhor = translateX("Leg_H_Ghhor") : Dhhor = translateX("Leg_H_Dhhor") : gh = translateX("Leg_H_Gh") : dh = translateX("Leg_H_Dh") : Bnhor = translateX("Leg_H_Bnhor") : Bn = translateX("Leg_H_Bn")
            Dim SunHrs, Wind As String
            SunHrs = translateX("param_Sd") : Wind = translateX("chk_Windg") : Rh = translateX("chk_RH")
            ' The Dh legend lines build their code from HorizontalSuffixDh or DhSuffix, not from
            ' the suffix strings used in the table header.
            If shf Then
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", Ghhor)
                PrintLine(datei, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", Dhhor)
                PrintLine(datei, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", Bnhor)
            Else
                PrintLine(datei, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", gh)
                PrintLine(datei, HeaderPrefix & "Dh" & DhSuffix & ":", ";", dh)
                PrintLine(datei, HeaderPrefix & "Bn" & _horizontalSuffixAlt & ":", ";", Bn)
            End If

            PrintLine(datei, "Ta:", ";", Ta)
            PrintLine(datei, "FF:", ";", Wind)
            PrintLine(datei, "Rh:", ";", Rh)
            PrintLine(datei, "SD:", ";", SunHrs)
            FileClose(datei)
        Catch ex As Exception
            Dim x As String = ex.Message
            FileClose(datei)
            Throw New Exception(x)
        End Try

    End Sub

End Module
