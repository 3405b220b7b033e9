' Writes two test outputs of the computed weather data: an hourly tab-separated table and a
' semicolon-separated monthly table followed by a translated legend. Both routines read arrays
' filled elsewhere, indexed by day of year and hour, or by month index. The flag shf switches both
' routines between two sets of radiation arrays and column labels, while the other columns stay
' the same. On any error the open file is closed and the exception is passed on to the caller.
Imports System.Math
Imports System.Windows.Forms
Imports System.IO
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.Sonne


Partial Module OutPut3



#Region "Test Output"
    ''' <summary>
    ''' Writes a header row, a units row, and then one row for every hour of every day in each of
    ''' the twelve months. The number of days in each month comes from DaysPM.
    ''' </summary>
    Public Sub output_test(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, _
                           ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, _
                           ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)
        ' Declared outside the Try block so that the Catch block can close the stream if a later
        ' step fails.
        Dim fs1 As FileStream = Nothing
        Try

            Dim monat As Short
            Dim zw As String
            ' FileMode.Create truncates an existing file of the same name, so each run replaces
            ' the previous output.
            fs1 = New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)

            Dim outstream As StreamWriter = New StreamWriter(fs1)
            ' When shf is set, the labels end in "hor", and the loop reads Gkh, Dkh, sdhor and BMh
            ' instead of Gh, dh, sd and Bm.
            If shf Then
                zw = "m" + vbTab + "dofm" + vbTab + "dofy" + vbTab + "hi" + vbTab + "Ta" + vbTab + _
                    "G_Ghhor" + vbTab + "Td" + vbTab + "RH" + vbTab + "G_Dhhor" + vbTab + "FF" + vbTab + "DD" + vbTab + "Lin" + vbTab + _
                    "RR" + vbTab + "Sdhor" + vbTab + "N" + vbTab + "hs" + vbTab + "TL" + vbTab + "G_Bnhor" + vbTab + "G_Gc" + vbTab + _
                    "G_Dc" + vbTab + "Gex" + vbTab + "G_Ghmod" + vbTab + "PARhor" + vbTab + "Snd" + vbTab + "Lup"
            Else
                zw = "m" + vbTab + "dofm" + vbTab + "dofy" + vbTab + "hi" + vbTab + "Ta" + vbTab + _
                    "G_Gh" + vbTab + "Td" + vbTab + "RH" + vbTab + "G_Dh" + vbTab + "FF" + vbTab + "DD" + vbTab + "Lin" + vbTab + _
                    "RR" + vbTab + "Sd" + vbTab + "N" + vbTab + "hs" + vbTab + "TL" + vbTab + "G_Bn" + vbTab + "G_Gc" + vbTab + _
                    "G_Dc" + vbTab + "Gex" + vbTab + "G_Ghmod" + vbTab + "PAR" + vbTab + "Snd" + vbTab + "Lup"
            End If
            outstream.WriteLine(zw)

            ' The units row has 25 entries, one for each of the 25 header columns and in the same
            ' order. The degree sign is built with ChrW(176).
            zw = "-" + vbTab + "-" + vbTab + "-" + vbTab + "-" + vbTab + "[" & ChrW(176) & "C]" + vbTab + _
                "[W/m2]" + vbTab + "[" & ChrW(176) & "C]" + vbTab + "[%]" + vbTab + "[W/m2]" + vbTab + "[m/s]" + vbTab + "[" & ChrW(176) & "]" + vbTab + "[W/m2]" + vbTab + _
                "[mm]" + vbTab + "[min]" + vbTab + _
                "[octas]" + vbTab + "[" & ChrW(176) & "]" + vbTab + "[-]" + vbTab + "[W/m2]" + vbTab + "[W/m2]" + vbTab + "[W/m2]" + vbTab + "[W/m2]" + vbTab + "[W/m2]" + vbTab + "[W/m2]" + vbTab + "[mm]" + vbTab + "[W/m2]"
            outstream.WriteLine(zw)
            ' dpm, dofy and hs are not declared in this routine. The loop therefore overwrites
            ' shared values and leaves them holding those of the last hour written.
            For monat = 0 To 11
                dpm = DaysPM(monat)
                For l As Integer = 0 To dpm - 1
                    ' dofy is a zero-based day of year: the offset from tnr for the month plus the
                    ' zero-based day l. For example, if tnr gives 31 for the second month, its
                    ' first day has dofy 31 and is printed as 32.
                    dofy = l + tnr(monat + 1, sy(monat + 1))

                    For hi As Integer = 0 To 23
                        ' Solar elevation is recomputed for every hour from the site and time-zone
                        ' values. The result is in radians, because it is multiplied by
                        ' 57.29577951 (180/π) to print degrees.
                        hs = get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True)

                        If shf Then

                            ' Month, day of month, day of year and hour are printed 1-based.
                            ' Format "0" rounds values to whole numbers. tl_daily is indexed only
                            ' by day, so all 24 rows of a day show the same TL value.
                            zw = Format((monat + 1), "0") + vbTab + Format((l + 1), "0") + vbTab + Format((dofy + 1), "0") + vbTab + Format((hi + 1), "0") + vbTab + KoTrm(ta(dofy, hi), 1) + vbTab + Format(Gkh(dofy, hi), "0") + vbTab + _
                            KoTrm(td(dofy, hi), 1) + vbTab + KoTrm(rh(dofy, hi), 1) + vbTab + Format(Dkh(dofy, hi), "0") + vbTab + _
                            KoTrm(ff(dofy, hi), 1) + vbTab + Format(dd(dofy, hi), "0") + vbTab + Format(ird(dofy, hi), "0") + vbTab + _
                            KoTrm(ppt(dofy, hi), 1) + vbTab + KoTrm(sdhor(dofy, hi), 1) + vbTab + _
                            KoTrm(bew(dofy, hi), 1) + vbTab + KoTrm(hs * 57.29577951, 2) + vbTab + KoTrm(tl_daily(dofy), 2) + vbTab + _
                            Format(BMh(dofy, hi), "0") + vbTab + Format(Gcs(dofy, hi), "0") + vbTab + Format(gdif(dofy, hi), "0") + vbTab + _
                            KoTrm(g0h(dofy, hi), 1) + vbTab + KoTrm(ghmp(dofy, hi), 1) + vbTab + Format(ghpar(dofy, hi), "0") + vbTab + _
                            Format(snta(dofy, hi), "0") + vbTab + Format(iru(dofy, hi), "0")

                        Else
                            ' This branch differs from the shf branch only in the Gh, dh, sd and
                            ' Bm columns.
                            zw = Format((monat + 1), "0") + vbTab + Format((l + 1), "0") + vbTab + Format((dofy + 1), "0") + vbTab + Format((hi + 1), "0") + vbTab + KoTrm(ta(dofy, hi), 1) + vbTab + Format(Gh(dofy, hi), "0") + vbTab + _
                            KoTrm(td(dofy, hi), 1) + vbTab + KoTrm(rh(dofy, hi), 1) + vbTab + Format(dh(dofy, hi), "0") + vbTab + _
                            KoTrm(ff(dofy, hi), 1) + vbTab + Format(dd(dofy, hi), "0") + vbTab + Format(ird(dofy, hi), "0") + vbTab + _
                            KoTrm(ppt(dofy, hi), 1) + vbTab + KoTrm(sd(dofy, hi), 1) + vbTab + _
                            KoTrm(bew(dofy, hi), 1) + vbTab + KoTrm(hs * 57.29577951, 2) + vbTab + KoTrm(tl_daily(dofy), 2) + vbTab + _
                            Format(Bm(dofy, hi), "0") + vbTab + Format(Gcs(dofy, hi), "0") + vbTab + Format(gdif(dofy, hi), "0") + vbTab + _
                            KoTrm(g0h(dofy, hi), 1) + vbTab + KoTrm(ghmp(dofy, hi), 1) + vbTab + Format(ghpar(dofy, hi), "0") + vbTab + _
                            Format(snta(dofy, hi), "0") + vbTab + Format(iru(dofy, hi), "0")
                        End If
                        outstream.WriteLine(zw)

                    Next
                Next
            Next

            ' Closing the writer also closes fs1. The flush writes out buffered rows before the
            ' close.
            outstream.Flush()
            outstream.Close()

        Catch ex As Exception
            ' Only the FileStream is closed here, so rows still buffered in the StreamWriter are
            ' not written. Throw rethrows the exception with its original stack trace.
            If fs1 IsNot Nothing Then fs1.Close()
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Writes a monthly table of 13 rows with a semicolon item between fields, then a legend with
    ''' translated descriptions. It uses the Visual Basic file-number I/O functions instead of
    ''' streams.
    ''' </summary>
    Public Sub output_test_outmon(ByVal flneigdeg As Single, ByVal sname As String, ByVal stramonindex As Short, _
                                 ByVal tempindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                                 ByVal ghmaxf As Boolean, ByVal monsavename As String, _
                                 ByVal styp As Short, ByVal shfgt5 As Boolean, ByVal drynr As Long)
        Dim stream As Short
        Dim monat As Short
        Dim dpm As Short

        Try


            ' FreeFile returns a file number not in use, which FileOpen, PrintLine and FileClose
            ' all refer to.
            stream = FreeFile()
            ' OpenMode.Output creates the file or overwrites an existing one.
            FileOpen(stream, monsavename, OpenMode.Output)

            ' Called before the header lines that use HeaderPrefix and the suffix values.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' shf chooses between HorizontalSuffix and _horizontalSuffixAlt for the radiation
            ' labels Gh, Dh, Sd, Bn and PAR.
            If shf Then
                PrintLine(stream, monname(13), ";", "Ta", ";", HeaderPrefix + "Gh" + HorizontalSuffix, ";", "Td", ";", "RH", ";", HeaderPrefix + "Dh" + HorizontalSuffix, _
                          ";", "FF", ";", "G_Lin", ";", "PP", ";", "Sd" + HorizontalSuffix, ";", "N", _
                          ";", "TL", ";", "Bn" + HorizontalSuffix, ";", "Ghmax", ";", HeaderPrefix + "Gex", ";", HeaderPrefix + "PAR" + HorizontalSuffix, ";", "Snd")
            Else
                PrintLine(stream, monname(13), ";", "Ta", ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", "Td", ";", "RH", ";", HeaderPrefix + "Dh" + _horizontalSuffixAlt, _
                 ";", "FF", ";", "G_Lin", ";", "PP", ";", "Sd" + _horizontalSuffixAlt, ";", "N", _
                 ";", "TL", ";", "Bn" + _horizontalSuffixAlt, ";", "Ghmax", ";", HeaderPrefix + "Gex", ";", HeaderPrefix + "PAR" + _horizontalSuffixAlt, ";", "Snd")
            End If
            ' Units row: a blank cell under the month-name column, then 16 units in the same order
            ' as the 16 header labels.
            PrintLine(stream, "", ";", "[C]", ";", "[W/m2]", ";", "[C]", ";", _
                      "[%]", ";", "[W/m2]", ";", "[m/s]", ";", "[W/m2]", ";", _
                      "[hPa]", ";", "[h]", ";", "[octas]", ";", "[ ]", ";", "[W/m2]", _
                      ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[mm]")
            ' Indices 0 to 12 give 13 rows. Index 12 follows the twelve months, and monname(13)
            ' serves as the label of the header row.
            For monat = 0 To 12
                dpm = DaysPM(monat)
                ' The three branches are checked in order, so shfgt5 wins over styp and drynr.
                ' Only the shfgt5 branch uses sdich and BmhMonth. The second branch, for styp 1
                ' with drynr below 23, uses sdi, and all other cases use sdic. In the last two
                ' branches shf chooses ghhmonth and dhhmonth or GlobalHorizontal and DhMonth.
                If shfgt5 = True Then
                    PrintLine(stream, monname(monat), ";", KoTrm(AirTemperature(monat), 1), ";", KoTrm(ghhmonth(monat), 1), ";", KoTrm(tdi(monat), 1), ";", _
                              KoTrm(RelativeHumidity(monat), 1), ";", KoTrm(dhhmonth(monat), 1), ";", KoTrm(WindSpeed(monat), 1), ";", _
                              Format(irdmon(monat), "0"), ";", Format(PressureMonthly(monat), "0"), ";", Format(sdich(monat), "0"), _
                              ";", Format(BeamIrradiance(monat), "0"), ";", KoTrm(tli(monat), 1), ";", _
                              KoTrm(BmhMonth(monat), 1), ";", Format(gcsi(monat), "0"), ";", _
                              Format(ghex(monat), "0"), ";", KoTrm(ghparm(monat), 1), ";", KoTrm(snowmon(monat), 1))

                ElseIf styp = 1 And drynr < 23 Then
                    ' Same as the last branch except for the sunshine column, which comes from sdi
                    ' here instead of sdic.
                    If shf Then
                        PrintLine(stream, monname(monat), ";", KoTrm(AirTemperature(monat), 1), ";", KoTrm(ghhmonth(monat), 1), ";", KoTrm(tdi(monat), 1), ";", _
                                  KoTrm(RelativeHumidity(monat), 1), ";", KoTrm(dhhmonth(monat), 1), ";", KoTrm(WindSpeed(monat), 1), ";", _
                                  Format(irdmon(monat), "0"), ";", Format(PressureMonthly(monat), "0"), ";", Format(sdi(monat), "0"), _
                                  ";", Format(BeamIrradiance(monat), "0"), ";", KoTrm(tli(monat), 1), ";", _
                                  KoTrm(BmMonth(monat), 1), ";", Format(gcsi(monat), "0"), ";", _
                                  Format(ghex(monat), "0"), ";", KoTrm(ghparm(monat), 1), ";", KoTrm(snowmon(monat), 1))
                    Else
                        PrintLine(stream, monname(monat), ";", KoTrm(AirTemperature(monat), 1), ";", KoTrm(GlobalHorizontal(monat), 1), ";", KoTrm(tdi(monat), 1), ";", _
                                  KoTrm(RelativeHumidity(monat), 1), ";", KoTrm(DhMonth(monat), 1), ";", KoTrm(WindSpeed(monat), 1), ";", _
                                  Format(irdmon(monat), "0"), ";", Format(PressureMonthly(monat), "0"), ";", Format(sdi(monat), "0"), _
                                  ";", Format(BeamIrradiance(monat), "0"), ";", KoTrm(tli(monat), 1), ";", _
                                  KoTrm(BmMonth(monat), 1), ";", Format(gcsi(monat), "0"), ";", _
                                  Format(ghex(monat), "0"), ";", KoTrm(ghparm(monat), 1), ";", KoTrm(snowmon(monat), 1))
                    End If
                Else
                    ' Fallback case: the sunshine column comes from sdic. Otherwise these rows
                    ' match those of the styp branch.
                    If shf Then
                        PrintLine(stream, monname(monat), ";", KoTrm(AirTemperature(monat), 1), ";", KoTrm(ghhmonth(monat), 1), ";", KoTrm(tdi(monat), 1), ";", _
                                  KoTrm(RelativeHumidity(monat), 1), ";", KoTrm(dhhmonth(monat), 1), ";", KoTrm(WindSpeed(monat), 1), ";", _
                                  Format(irdmon(monat), "0"), ";", Format(PressureMonthly(monat), "0"), ";", Format(sdic(monat), "0"), _
                                  ";", Format(BeamIrradiance(monat), "0"), ";", KoTrm(tli(monat), 1), ";", _
                                  KoTrm(BmMonth(monat), 1), ";", Format(gcsi(monat), "0"), ";", _
                                  Format(ghex(monat), "0"), ";", KoTrm(ghparm(monat), 1), ";", KoTrm(snowmon(monat), 1))
                    Else
                        PrintLine(stream, monname(monat), ";", KoTrm(AirTemperature(monat), 1), ";", KoTrm(GlobalHorizontal(monat), 1), ";", KoTrm(tdi(monat), 1), ";", _
                                  KoTrm(RelativeHumidity(monat), 1), ";", KoTrm(DhMonth(monat), 1), ";", KoTrm(WindSpeed(monat), 1), ";", _
                                  Format(irdmon(monat), "0"), ";", Format(PressureMonthly(monat), "0"), ";", Format(sdic(monat), "0"), _
                                  ";", Format(BeamIrradiance(monat), "0"), ";", KoTrm(tli(monat), 1), ";", _
                                  KoTrm(BmMonth(monat), 1), ";", Format(gcsi(monat), "0"), ";", _
                                  Format(ghex(monat), "0"), ";", KoTrm(ghparm(monat), 1), ";", KoTrm(snowmon(monat), 1))
                    End If
                End If
            Next
            ' A blank line separates the table from the legend.
            PrintLine(stream, "")
            ' The legend texts are looked up by key through translateX, so their wording depends
            ' on the active translation. The short labels and the " (approx.)" notes are fixed.
            Dim tTa, tRH, tTamax, tTamin, tTaLowEx, tTaHighEx, tSd, tRR, tRD, tFF, tSda, tDD, tSnd As String
            PrintLine(stream, translateX("Leg_Legende"))
            tTa = translateX("chk_Lufttemp") : tRR = translateX("param_RR") : tSd = translateX("param_Sd") : tFF = translateX("chk_Windg")
            tRH = translateX("chk_RH") : tRD = translateX("chk_RD") : tTaLowEx = translateX("chk_lowEx") : tTaHighEx = translateX("chk_highEx")
            tTamin = translateX("param_MinTa") : tTamax = translateX("param_MaxTa")
            tSda = translateX("Astronom") : tDD = translateX("chk_WindR")
            PrintLine(stream, "Ta:", ";", tTa)
            PrintLine(stream, "RH:", ";", tRH)
            PrintLine(stream, "Ta min:", ";", tTaLowEx & " (approx.)")
            PrintLine(stream, "Ta max:", ";", tTaHighEx & " (approx.)")
            PrintLine(stream, "Ta dmin:", ";", tTamin)
            PrintLine(stream, "Ta dmax:", ";", tTamax)
            PrintLine(stream, "SD:", ";", tSd)
            PrintLine(stream, "RR:", ";", tRR)
            PrintLine(stream, "RD:", ";", tRD)
            PrintLine(stream, "FF:", ";", tFF)
            ' The astronomical sunshine entry joins the sunshine text and the astronomical text
            ' with a comma.
            PrintLine(stream, "SD astr.:", ";", tSd & ", " & tSda)
            PrintLine(stream, "DD:", ";", tDD)
            tSnd = translateX("Snow depth")
            PrintLine(stream, "Snd:", ";", tSnd)
            Dim tGgh, tGdh, tPAR As String
            tGgh = translateX("Leg_G_Gh") : tGdh = translateX("Leg_G_Dh") : tPAR = translateX("leg_par")
            ' G_Gh and PAR share one legend line: four items, with the PAR label following the
            ' G_Gh description.
            PrintLine(stream, "G_Gh:", ";", tGgh, "PAR:", ";", tPAR)
            PrintLine(stream, "G_Dh:", ";", tGdh)

            ' On success the file is closed here. The Catch block handles closing when something
            ' fails.
            FileClose(stream)

        Catch ex As Exception
            ' Only the message is kept. Callers receive a plain Exception without the original
            ' type or stack trace.
            Dim exStr As String
            exStr = ex.Message
            FileClose(stream)

            Throw New Exception(exStr)

        End Try


    End Sub

#End Region

End Module
