' Writes monthly climate summaries and an hourly data file from arrays held in shared module
' state. DYNBILOutMon writes a semicolon-separated monthly table. DYNBILMonSave writes the same
' table with tab separators below a header block from SetHorMaxComm, then passes the finished file
' name to onlyXstationSv. Both call SetBeginEndSign before building their header rows, and both
' choose the Dh source for row 12 from the shf flag. solar_ripp_output writes one tab-separated
' line per hour, walking months and days through tnr, sy and DaysPM, and pads the file to a fixed
' line count.
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1

Partial Module OutPut3

#Region "DYNBIL"
    ''' <summary>
    ''' Writes a 13-row table (indices 0 to 11 plus row 12) with a name row, a unit row and a
    ''' translated legend, all separated by ";". tzone is not read here.
    ''' </summary>
    Public Sub DYNBILOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                            ByVal monsavename As String, ByVal tzone As Single)
        Dim monsave As Short
        Try
            ' The file is opened through a legacy file number, so every PrintLine and FileClose
            ' below must use monsave.
            monsave = FreeFile()
            FileOpen(monsave, monsavename, OpenMode.Output)

            ' Runs with the caller's index and flags before any line that uses HeaderPrefix,
            ' HorizontalSuffix or HorizontalSuffixDh.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) labels the first column of both header rows, and monname(0..12) labels
            ' the data rows.
            PrintLine(monsave, monname(13), ";", "Ta", ";", "RH", ";", _
                      "Ts", ";", "FF", ";", "DD", ";", "IRd", ";", HeaderPrefix + "Dh" + HorizontalSuffixDh, ";", HeaderPrefix + "DirX" + HorizontalSuffix, ";", HeaderPrefix + "DirY" + HorizontalSuffix, ";", HeaderPrefix + "DirZ" + HorizontalSuffix)
            PrintLine(monsave, monname(13), ";", "[C]", ";", "[%]", ";", "[C]", ";", "[m/s]", ";", "[grad]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]")

            Dim i As Short
            ' The two branches differ only in row 12: with shf it shows DegreeDays with two
            ' decimals and takes Dh from dhhmonth instead of DhMonth.
            If shf = True Then
                For i = 0 To 12
                    If i < 12 Then
                        PrintLine(monsave, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", KoTrm(tsi(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(DegreeDays(i), "0"), ";", _
                                  Format(irdmon(i), "0"), ";", Format(DhMonth(i), "0"), ";", Format(bm_dirx(i), "0"), ";", Format(bm_diry(i), "0"), ";", Format(bm_dirz(i), "0"))
                    Else
                        ' At i = 12, bm_dirx(12) and the other direction columns are the same as
                        ' index i. The Dh column switches to dhhmonth(12).
                        PrintLine(monsave, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", KoTrm(tsi(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(DegreeDays(i), "0.00"), ";", _
                                  Format(irdmon(i), "0"), ";", Format(dhhmonth(i), "0"), ";", Format(bm_dirx(12), "0"), ";", Format(bm_diry(12), "0"), ";", Format(bm_dirz(12), "0"))
                    End If
                Next i
            Else
                For i = 0 To 12
                    If (i < 12) Then
                        PrintLine(monsave, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", KoTrm(tsi(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(DegreeDays(i), "0"), ";", _
                                  Format(irdmon(i), "0"), ";", Format(DhMonth(i), "0"), ";", Format(bm_dirx(i), "0"), ";", Format(bm_diry(i), "0"), ";", Format(bm_dirz(i), "0"))
                    Else
                        ' Without shf, row 12 uses the same sources and formats as the monthly
                        ' rows.
                        PrintLine(monsave, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", KoTrm(tsi(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", Format(DegreeDays(i), "0"), ";", _
                                  Format(irdmon(i), "0"), ";", Format(DhMonth(i), "0"), ";", Format(bm_dirx(12), "0"), ";", Format(bm_diry(12), "0"), ";", Format(bm_dirz(12), "0"))
                    End If
                Next i
            End If
            PrintLine(monsave, "")
            PrintLine(monsave, translateX("Leg_Legende"))

            ' The legend texts are looked up through translateX, so their wording depends on the
            ' active language table. Both dirxyz strings use the same key.
            Dim dhstring, dhstringHor, textat, textws, textra, textrh, textts, textlr, dirxyzstring, dirxyzstringHor As String
            dhstring = translateX("Leg_G_Dh")
            dhstringHor = translateX("Leg_G_Dhhor")
            dirxyzstring = translateX("dirxyz")
            dirxyzstringHor = translateX("dirxyz")
            textat = translateX("chk_Lufttemp")
            textws = translateX("chk_Windg")
            textrh = translateX("chk_RH")
            textra = translateX("chk_WindR")
            textts = translateX("chk_Ts")
            textlr = translateX("Leg_G_Ldn")
            PrintLine(monsave, "Ta:", ";", textat)
            PrintLine(monsave, "FF:", ";", textws)
            PrintLine(monsave, "DD:", ";", textra)
            PrintLine(monsave, "RH:", ";", textrh)
            PrintLine(monsave, "Ts:", ";", textts)
            PrintLine(monsave, "IRd:", ";", textlr)
            ' The labels are the same in both branches. Only the translated description changes
            ' with shf.
            If shf Then
                PrintLine(monsave, HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", ";", dhstringHor)
                PrintLine(monsave, HeaderPrefix + "Dirxyz" + HorizontalSuffixDh + ":", ";", dirxyzstringHor)
            Else
                PrintLine(monsave, HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", ";", dhstring)
                PrintLine(monsave, HeaderPrefix + "Dirxyz" + HorizontalSuffixDh + ":", ";", dirxyzstring)
            End If
            PrintLine(monsave, "")
            ' dummy is printed after Menue_Bezeichnung receives it, so whatever text that call
            ' leaves in it becomes the label before the unit.
            Dim dummy As String = "Strahlungin"
            Menue_Bezeichnung(dummy)
            PrintLine(monsave, dummy + "  [W/m2]")
            dummy = "Temperaturin"
            Menue_Bezeichnung(dummy)
            PrintLine(monsave, dummy + "  [C]")
            dummy = "Windgeschwin"
            Menue_Bezeichnung(dummy)
            PrintLine(monsave, dummy + "  [m/s]")

            FileClose(monsave)
        Catch ex As Exception
            ' Only the message is kept. The file number is closed before rethrowing, so a failed
            ' write does not leave it open, and the new exception has neither the original type
            ' nor the stack trace.
            Dim exstr As String = ex.Message
            FileClose(monsave)
            Throw New Exception(exstr)
        End Try
    End Sub

    ''' <summary>
    ''' Tab-separated version of the monthly table, framed by the SetHorMaxComm header, a rule line
    ''' and a legend. It then calls onlyXstationSv with the closed file's name and many of its own
    ''' parameters. Several parameters, such as drynr, tempindex, taimp and tzone, are not read
    ''' here.
    ''' </summary>
    Public Sub DYNBILMonSave(ByVal monsavename As String, _
                             ByVal drynr As Long, _
                             ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, _
                             ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, _
                             ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, _
                             ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, _
                             ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, _
                             ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, _
                             ByVal taimp As Short, ByVal sindex As String, _
                             ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, _
                             ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
                             ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, _
                             ByVal styp As Short, ByVal period_adaption As Short, _
                             ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short, ByVal tzone As Single)
        Dim monsave As Short
        Try

            monsave = FreeFile()
            FileOpen(monsave, monsavename, OpenMode.Output)
            ' Chr(9) is a tab. Each row is built as one concatenated string, so the columns are
            ' split by tabs.
            Dim tabString As String = Chr(9)

            ' Writes to the same open file number before anything else, so its header block comes
            ' first in the file. Imported-temperature use is passed from UseImportedTemperature,
            ' not from the taimp parameter.
            SetHorMaxComm(monsave, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                          flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, _
                          phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' Unlike DYNBILOutMon, there is only a name row here. A blank line follows in place of
            ' a unit row.
            PrintLine(monsave, monname(13) + tabString + "Ta" + tabString + "RH" + tabString + "Ts" + tabString + "FF" + tabString + "DD" + tabString + "IRd" + tabString + HeaderPrefix + "Dh" + HorizontalSuffixDh + tabString + HeaderPrefix + "DirX" + HorizontalSuffix + tabString + HeaderPrefix + "DirY" + HorizontalSuffix + tabString + HeaderPrefix + "DirZ" + HorizontalSuffix)
            PrintLine(monsave, "")
            Dim i As Short
            If shf = True Then
                For i = 0 To 12
                    If i < 12 Then
                        PrintLine(monsave, monname(i) + tabString + KoTrm(AirTemperature(i), 1) + tabString + Format(RelativeHumidity(i), "0") + tabString + KoTrm(tsi(i), 1) + tabString + KoTrm(WindSpeed(i), 1) + tabString + Format(DegreeDays(i), "0") + tabString + _
                                  Format(irdmon(i), "0") + tabString + Format(DhMonth(i), "0") + tabString + Format(bm_dirx(i), "0") + tabString + Format(bm_diry(i), "0") + tabString + Format(bm_dirz(i), "0"))
                    Else
                        ' Inside this Else branch, i is always 12, so a blank line always
                        ' separates row 12 from the monthly rows.
                        If i = 12 Then PrintLine(monsave, "")
                        ' With shf, row 12 takes Dh from dhhmonth(12) but keeps DegreeDays at zero
                        ' decimals, unlike the semicolon version.
                        PrintLine(monsave, monname(i) + tabString + KoTrm(AirTemperature(i), 1) + tabString + Format(RelativeHumidity(i), "0") + tabString + KoTrm(tsi(i), 1) + tabString + KoTrm(WindSpeed(i), 1) + tabString + Format(DegreeDays(i), "0") + tabString + _
                                  Format(irdmon(i), "0") + tabString + Format(dhhmonth(i), "0") + tabString + Format(bm_dirx(12), "0") + tabString + Format(bm_diry(12), "0") + tabString + Format(bm_dirz(12), "0"))
                    End If
                Next i
            Else
                For i = 0 To 12
                    If (i < 12) Then
                        PrintLine(monsave, monname(i) + tabString + KoTrm(AirTemperature(i), 1) + tabString + Format(RelativeHumidity(i), "0") + tabString + KoTrm(tsi(i), 1) + tabString + _
                                                KoTrm(WindSpeed(i), 1) + tabString + Format(DegreeDays(i), "0") + tabString + _
                                              Format(irdmon(i), "0") + tabString + Format(DhMonth(i), "0") + tabString + Format(bm_dirx(i), "0") + tabString + Format(bm_diry(i), "0") + tabString + Format(bm_dirz(i), "0"))
                    Else
                        ' The non-shf branch inserts the same blank line before row 12
                        ' unconditionally.
                        PrintLine(monsave, "")
                        PrintLine(monsave, monname(i) + tabString + KoTrm(AirTemperature(i), 1) + tabString + Format(RelativeHumidity(i), "0") + tabString + KoTrm(tsi(i), 1) + tabString + _
                                                KoTrm(WindSpeed(i), 1) + tabString + Format(DegreeDays(i), "0") + tabString + _
                                              Format(irdmon(i), "0") + tabString + Format(DhMonth(i), "0") + tabString + Format(bm_dirx(12), "0") + tabString + Format(bm_diry(12), "0") + tabString + Format(bm_dirz(12), "0"))
                    End If
                Next i
            End If
            PrintLine(monsave, "")
            ' The rule line separates the data from the legend.
            PrintLine(monsave, "================================================================================")
            PrintLine(monsave, "")
            PrintLine(monsave, translateX("Leg_Legende"))

            Dim dhstring, dhstringHor, textat, textws, textra, textrh, textts, textlr, dirxyzstring, dirxyzstringHor As String
            dhstring = translateX("Leg_G_Dh")
            dhstringHor = translateX("Leg_G_Dhhor")
            dirxyzstring = translateX("dirxyz")
            dirxyzstringHor = translateX("dirxyz")
            textat = translateX("chk_Lufttemp")
            textws = translateX("chk_Windg")
            textrh = translateX("chk_RH")
            textra = translateX("chk_WindR")
            textts = translateX("chk_Ts")
            textlr = translateX("Leg_G_Ldn")

            PrintLine(monsave, "")
            PrintLine(monsave, "Ta:" + tabString + textat)
            PrintLine(monsave, "FF:" + tabString + textws)
            PrintLine(monsave, "DD:" + tabString + textra)
            PrintLine(monsave, "RH:" + tabString + textrh)
            PrintLine(monsave, "Ts:" + tabString + textts)
            PrintLine(monsave, "IRd:" + tabString + textlr)
            If shf Then
                ' TAB(12) moves the description to print column 12, so the Dh and DirX,Y,Z
                ' descriptions line up one under the other.
                PrintLine(monsave, TAB(0), HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", TAB(12), dhstringHor)
                PrintLine(monsave, TAB(0), HeaderPrefix + "DirX,Y,Z" + HorizontalSuffix + ":", TAB(12), dirxyzstringHor)
            Else
                PrintLine(monsave, TAB(0), HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", TAB(12), dhstring)
                PrintLine(monsave, TAB(0), HeaderPrefix + "DirX,Y,Z" + HorizontalSuffix + ":", TAB(12), dirxyzstring)
            End If
            PrintLine(monsave, "")
            Dim dummy As String = "Strahlungin"
            Menue_Bezeichnung(dummy)
            ' These unit labels use "²" and "°", while DYNBILOutMon writes plain "W/m2" and "C".
            PrintLine(monsave, dummy + "  [W/m²]")
            dummy = "Temperaturin"
            Menue_Bezeichnung(dummy)
            PrintLine(monsave, dummy + "  [°C]")
            dummy = "Windgeschwin"
            Menue_Bezeichnung(dummy)
            PrintLine(monsave, dummy + "  [m/s]")
            ' The file is closed before onlyXstationSv runs, so all content written above has been
            ' flushed when that call gets monsavename.
            FileClose(monsave)

            ' The first argument is the literal 1, and the file is identified only by name. An
            ' exception here is caught below, where FileClose is called again on the already
            ' closed number.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                           imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, _
                           gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim exstr As String = ex.Message
            FileClose(monsave)
            Throw New Exception(exstr)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Writes one line per hour of Gh, ta, rh, ff and ird for all days of the twelve months, each
    ''' with one decimal via KoTrm, then repeats the last line up to a fixed count. Several
    ''' parameters, such as formattyp, sname, useranz, paramx and strahlindex, are not read.
    ''' </summary>
    Public Sub solar_ripp_output(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, _
                                 ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ParameterSet, ByVal strahlindex As Short)
        Dim filestream As System.IO.FileStream = Nothing
        Dim streamwriter As System.IO.StreamWriter = Nothing
        Try
            ' FileMode.Create replaces an existing file or creates a new one. FileShare.Write lets
            ' other handles write to it while it is open.
            filestream = New System.IO.FileStream(hoursavename, System.IO.FileMode.Create, IO.FileAccess.Write, System.IO.FileShare.Write)
            streamwriter = New System.IO.StreamWriter(filestream)
            Dim j, m As Short
            Dim i, d As Integer
            Dim st As String
            ' HourIndex is shared module state. After the loops it holds the number of hour lines
            ' written, and the padding loop uses it.
            HourIndex = 0
            Dim tabString As String = Chr(9)
            st = ""
            For m = 0 To 11
                For d = 0 To DaysPM(m) - 1
                    ' dofy is the day-of-year row for the data arrays: d plus the tnr value for
                    ' month m+1 and the entry sy(m+1). The hour i selects the column.
                    dofy = d + tnr(m + 1, sy(m + 1))
                    For i = 0 To 23
                        HourIndex = HourIndex + 1
                        ' Both branches build the same five tab-separated columns, so shf and
                        ' flneigdeg do not change the output.
                        If shf = True Or (shf = False And flneigdeg > 0) Then
                            st = KoTrm(Gh(dofy, i), 1) + tabString + KoTrm(ta(dofy, i), 1) + tabString + KoTrm(rh(dofy, i), 1) + tabString + KoTrm(ff(dofy, i), 1) + tabString + KoTrm(ird(dofy, i), 1)
                        Else
                            st = KoTrm(Gh(dofy, i), 1) + tabString + KoTrm(ta(dofy, i), 1) + tabString + KoTrm(rh(dofy, i), 1) + tabString + KoTrm(ff(dofy, i), 1) + tabString + KoTrm(ird(dofy, i), 1)
                        End If
                        streamwriter.WriteLine(st)
                    Next i
                Next d
            Next m
            ' Pads up to 9210 lines by repeating the last hourly line. Example: 365 days give
            ' HourIndex = 8760, so j runs from 8760 to 9209, adding 450 lines. A 366-day year
            ' gives 426. If HourIndex already exceeds 9209, nothing is added. If no hours were
            ' written, st stays "" and 9210 empty lines are written.
            For j = HourIndex To 9209
                streamwriter.WriteLine(st)
            Next j

            streamwriter.Flush()
            ' Closing the writer also closes filestream. The Finally block closes it again, which
            ' a StreamWriter allows without error.
            streamwriter.Close()

        Catch ex As Exception
            ' Rethrows with the message only, dropping the original exception type and stack
            ' trace.
            Throw New Exception(ex.Message)
        Finally
            ' Closes the writer when it exists. Only when creating the writer failed is the raw
            ' filestream closed directly.
            If streamwriter IsNot Nothing Then
                streamwriter.Close()
            ElseIf filestream IsNot Nothing Then
                filestream.Close()
            End If
        End Try
    End Sub


End Module
