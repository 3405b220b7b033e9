' Writes two export files from weather data already held in module-level arrays and settings, such
' as latitude, longitude, altitude, IZZone, yearx and the hourly and monthly arrays, so those must
' be filled before either routine is called. ESPOutput builds a comma-separated hourly file. It
' writes a header block with the location, twelve derived ground temperatures and fixed metadata
' lines, then one record for every hour of every day of every month, looked up by day of year and
' hour. ESPOutMon writes a semicolon-separated monthly table of thirteen rows and a translated
' legend. Both close their file before passing an error on.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports System.Math
Imports System.IO
Imports mn7_output.mn_output_calc


Partial Module OutPut3

#Region "ESP-R-Output"

    Public Sub ESPOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short, ByVal styp As Short, ByVal sindex As Long, ByVal skuerzel As String)
        Dim i As Short
        Dim timeind As Short
        Dim hz(12) As Single

        Dim sname1 As String
        Dim ptwxaa As String

        Dim wmoout As String
        ' The station identifier field depends on the station type. For types 1, 4, 5, 6 and 7 it
        ' is the first six characters of skuerzel when the type is 1 and sindex is above 270, and
        ' "999" otherwise. Every other type uses the first seven characters of sindex as text, so
        ' 1234567890 gives "1234567".
        If styp = 1 Or styp = 4 Or styp = 5 Or styp = 6 Or styp = 7 Then
            If styp = 1 And sindex > 270 Then
                wmoout = Left(skuerzel, 6)
            Else
                wmoout = "999"
            End If
        Else
            wmoout = Left(sindex, 7)
        End If


        Dim ptwz0, ptwz1, ptwz2, ptwz3, ptwz4, ptwz5, ptwz6, ptwz7, ptwz8, ptwz9 As String
        Dim ptwz10, ptwz11, ptwz12, ptwz13, ptwz14, ptwz15 As String
        Dim pptstr, aotstr As String
        Dim Lstring As String
        Dim scityde As String
        Dim m_waerte As Single


        ' FileMode.Create replaces any existing file of that name.
        Dim ESPFileStream As New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)
        Dim ESPFile As New StreamWriter(ESPFileStream)

        ' Month j is shifted onto a sine phase i: j 0 to 4 become 7 to 11, and j 5 to 11 become 0
        ' to 6.
        For j As Short = 0 To 11

            If j < 5 Then
                i = j + 7
            Else
                i = j - 5
            End If
            ' The curve is centred on AirTemperature(12) with an amplitude of 0.6 times half the
            ' spread between AirTemperature(7) and AirTemperature(1). With 10, 20 and 0 the
            ' amplitude is 6, so j=8 (i=3) gives 16 and j=2 (i=9) gives 4.
            hz(j) = AirTemperature(12) + (AirTemperature(7) - AirTemperature(1)) / 2 * 0.6 * Sin(PI * i / 6.0)
        Next

        Try
            ' Ausgabe des location+annual data
            scityde = Right(sname, 3)
            ' A name ending in a space and two characters loses that suffix, and the two
            ' characters fill the region field. "Bern CH" gives "Bern" and "CH". Without such a
            ' suffix the region is "-".
            If Left(scityde, 1) = " " Then
                scityde = Right(scityde, 2)
                sname1 = Left(sname, Len(sname) - 3)
            Else
                sname1 = sname
                scityde = "-"
            End If
            If Len(sname1) > 21 Then
                sname1 = Left(sname1, 21)
            End If
            ' Commas would split the name across fields, so each one is removed. The search
            ' repeats on the shortened name until none is left.
            Dim n As Int16
            n = InStr(sname1, ",")
            Do While n > 0
                Dim sname1_temp As String = Left(sname1, n - 1) & Right(sname1, Len(sname1) - n)
                n = InStr(sname1_temp, ",")
                sname1 = sname1_temp
            Loop

            ptwz0 = "LOCATION," & sname1 & "," & scityde & ",-,MN7," & wmoout & ","
            ' A single-digit altitude gets a leading space.
            Dim altstr As String = CStr(altitude)
            If altstr.Length = 1 Then altstr = " " & altstr
            ptwz1 = KoTrm(latitude, 3) & "," & KoTrm(longitude, 3) & "," & IZZone & "," & altstr
            ptwxaa = ptwz0 + ptwz1
            ESPFile.WriteLine(ptwxaa)
            ptwxaa = "DESIGN CONDITIONS,0"
            ESPFile.writeline(ptwxaa)
            ptwxaa = "TYPICAL/EXTREME PERIODS,0"
            ESPFile.writeline(ptwxaa)
            ptwxaa = "GROUND TEMPERATURES,1,1.0,,,,"
            ' The twelve ground temperatures are joined with commas, with none after the last.
            For i = 0 To 11
                ptwxaa = ptwxaa & KoTrm(Hz(i), 1)
                If i < 11 Then ptwxaa = ptwxaa & ","
            Next
            ESPFile.writeline(ptwxaa)
            ptwxaa = "HOLIDAYS/DAYLIGHT SAVINGS,No,0,0,0"
            ESPFile.writeline(ptwxaa)
            ptwxaa = "COMMENTS 1,  METEONORM Version 7.x"
            ESPFile.writeline(ptwxaa)
            ptwxaa = "COMMENTS 2,"
            ESPFile.writeline(ptwxaa)
            ptwxaa = "DATA PERIODS,1,1,Data,Sunday,1/1,12/31"
            ESPFile.writeline(ptwxaa)
            ' Constant placeholder block placed in every hourly record between the time fields and
            ' the temperature fields.
            ptwz10 = "*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?*?,"

            ' The two turbidity routines run once per month, before that month's days are written.
            For i = 0 To 11
                Turbidity.aot_scs(datadir, i, latitude, longitude, altitude)
                Turbidity.TLxx_scs(datadir, i, latitude, longitude, altitude)
                ' Schleife Tage pro Monat
                For iday As Short = 0 To DaysPM(i) - 1
                    ' dofy indexes the hourly arrays and is offset by the tnr table for the month.
                    dofy = iday + tnr(i + 1, sy(i + 1))
                    ' Zeitschleife
                    For timeind = 0 To 23

                        ' The solar height is recomputed each hour. Values above zero count as
                        ' daylight, and it is later passed to Sin, so it is in radians.
                        hs = Sonne.hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, timeind, True)
                        ' Spaltensteuerung
                        ptwz11 = i + 1

                        ' Month, day and hour are padded to two digits, and the hour runs 1 to 24
                        ' from timeind 0 to 23. For example, 3 becomes "03".
                        If Len(Trim(ptwz11)) < 2 Then ptwz11 = "0" + ptwz11
                        ptwz12 = iday + 1
                        If Len(Trim(ptwz12)) < 2 Then ptwz12 = "0" + ptwz12
                        ptwz1 = timeind + 1
                        If Len(Trim(ptwz1)) < 2 Then ptwz1 = "0" + ptwz1

                        ' Each record starts with year, month, day, hour and a fixed 60 in the
                        ' minute field.
                        ptwz13 = CInt(yearx) & "," & ptwz11 & "," & ptwz12 & "," & ptwz1 & ",60,"

                        ptwz2 = KoTrm(ta(dofy, timeind), 1) & "," & KoTrm(td(dofy, timeind), 1) & "," & Format(rh(dofy, timeind), "0") & ","

                        If hs > 0 Then
                            ptwz7 = Format(g0h(dofy, timeind), "0")
                            ptwz8 = Format(Sonne.I0(dofy), "0")
                        Else
                            ptwz7 = "0"
                            ptwz8 = "0"
                        End If

                        ' Pressure is multiplied by 100, so 1013.25 is written as 101325. The
                        ' extraterrestrial fields set above are forced to 0 when the sun is below
                        ' the horizon.
                        ptwz3 = Format(prs(dofy, timeind) * 100.0F, "0") & "," & ptwz7 & "," & ptwz8 & "," & Format(ird(dofy, timeind), "0") & ","

                        ' entweder gerechnete Werte
                        If shf Then
                            '   , dann layer-Werte - zunaechst nur FH !
                            ptwz5 = Format(Gkh(dofy, timeind), "0")
                            ptwz6 = Format(BMh(dofy, timeind), "0")
                            ptwz14 = Format(Dkh(dofy, timeind), "0")
                        Else
                            ' sonnst, wenn die Layerwerte zu Null werden

                            ptwz5 = Format(Gh(dofy, timeind), "0")
                            ptwz6 = Format(Bm(dofy, timeind), "0")
                            ptwz14 = Format(dh(dofy, timeind), "0")

                        End If
                        ' When shf is set, global, beam and diffuse come from Gkh, BMh and Dkh;
                        ' otherwise they come from Gh, Bm and dh.
                        ptwz4 = ptwz5 & "," & ptwz6 & "," & ptwz14 & ","
                        ' Normal beam illuminance is global minus diffuse horizontal illuminance,
                        ' divided by the sine of solar height. With 60000 and 20000 at 30 degrees
                        ' this gives 40000/0.5 = 80000. It is 0 at night or when diffuse is not
                        ' below global.
                        If hs > 0 Then
                            If ghlum(dofy, timeind) > dhlum(dofy, timeind) Then
                                Lstring = LnTrm0(Format((ghlum(dofy, timeind) - dhlum(dofy, timeind)) / Sin(hs), "0"), 4)
                            Else
                                Lstring = "0"

                            End If

                        Else
                            Lstring = "0"
                        End If
                        ' A negative global or diffuse illuminance marks missing data, and all
                        ' four illuminance fields then get fill values.
                        If ghlum(dofy, timeind) >= 0 And dhlum(dofy, timeind) >= 0 Then
                            ptwz9 = Format(ghlum(dofy, timeind), "0") & "," & Lstring & "," & Format(dhlum(dofy, timeind), "0") & ",9999,"

                        Else
                            ptwz9 = "999999,999999,999999,9999,"
                        End If
                        ptwz15 = Format(dd(dofy, timeind), "0") & "," & KoTrm(ff(dofy, timeind), 1) & ","

                        ' A second cloud value is derived linearly from bew, using one of three
                        ' humidity bands: above 80, above 5, or 5 and below. Both values are then
                        ' scaled by 1.25, which maps 0 to 8 onto 0 to 10. For bew 4 at 90 percent
                        ' humidity, 3.673 results, and the fields are "5" and "5".
                        If rh(dofy, timeind) > 80 Then
                            m_waerte = bew(dofy, timeind) * 0.965 - 0.187
                        ElseIf rh(dofy, timeind) > 5 Then
                            m_waerte = bew(dofy, timeind) * 0.858 + 0.012
                        Else
                            m_waerte = bew(dofy, timeind) * 0.8995 - 0.061

                        End If

                        ' ptwz5, ptwz0 and ptwz7 are reused here for later fields, so they must be
                        ' reassigned only after ptwz4 and the header line have been built.
                        ptwz5 = Format(bew(dofy, timeind) * 1.25, "0") & "," & Format(m_waerte * 1.25, "0") & ",9999,99999,"
                        ptwz0 = "9,999999999,"
                        ptwz7 = Format(precw(dofy, timeind), "0") & ","

                        ' A negative value in snta or dsls writes fill values for both; otherwise
                        ' snta is divided by 10.
                        If snta(dofy, timeind) >= 0 And dsls(dofy, timeind) >= 0 Then
                            aotstr = KoTrm(aot_daily(dofy), 3) & "," & Format(snta(dofy, timeind) / 10.0F, "0") & "," & Format(dsls(dofy, timeind), "0")
                        Else
                            aotstr = KoTrm(aot_daily(dofy), 3) & ",999,99"
                        End If
                        ptwz8 = KoTrm(albedo(dofy, timeind), 3)

                        Dim myppt As Single
                        ' A negative ppt is written as 999. At or below 0 degrees air temperature
                        ' the value is written as 0.
                        If ppt(dofy, timeind) < 0 Then
                            pptstr = "999"
                        Else
                            myppt = ppt(dofy, timeind)
                            If ta(dofy, timeind) <= 0.0 Then myppt = 0.0
                            pptstr = KoTrm(myppt, 1)
                        End If

                        ptwz14 = ptwz8 & "," & pptstr & ",99.0"

                        ' This concatenation order fixes the column order of each hourly record.
                        ptwxaa = ptwz13 + ptwz10 + ptwz2 + ptwz3 + ptwz4 + ptwz9 + ptwz15 + ptwz5 + ptwz0 + ptwz7 + aotstr + "," + ptwz14
                        ESPFile.writeline(ptwxaa)

                    Next ' Ende - Zeitschleife
                    ' Anzahl der Tage im Monat sind die gerechneten Stunden
                Next   ' Ende - SchleifeTage pro Monat

            Next ' Ende Monatsschleife
            ' On success the writer is flushed and closed. On any error it is closed and the
            ' original exception is rethrown unchanged.
            ESPFile.Flush()
            ESPFile.Close()
        Catch ex As Exception
            ESPFile.Close()
            Throw
        End Try

    End Sub

#End Region

#Region "ESP-R-Output-Stundenwerte DB"

    ''' <summary>
    ''' Writes thirteen monthly rows, indices 0 to 12, with two header lines and a legend, to a
    ''' semicolon-separated text file.
    ''' </summary>
    Public Sub ESPOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

        Dim u, x As Short
        Try
            ' A free legacy file number is taken, and OpenMode.Output replaces any existing file.
            x = FreeFile()
            FileOpen(x, monsavename, OpenMode.Output)
            ' Runs before the header line, which reads HeaderPrefix and the horizontal suffix
            ' values.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The first header cell is monname(13), and the second line gives the unit of each
            ' column.
            PrintLine(x, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lg", ";", "Ld", ";", "N", ";", "Ta", ";", "Td", ";", "RH", ";", "p", ";", "DD", ";", "FF")
            PrintLine(x, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[octas]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[hPa]", ";", "[deg]", ";", "[m/s]")
            ' shf selects the source of the first three columns: ghhmonth, BmhMonth and dhhmonth,
            ' or GlobalHorizontal, BmMonth and DhMonth. All other columns are the same in both
            ' branches.
            If shf Then
                For u = 0 To 12
                    PrintLine(x, monname(u), ";", _
                      Format(ghhmonth(u), "0"), ";", _
                      Format(BmhMonth(u), "0"), ";", _
                      Format(dhhmonth(u), "0"), ";", _
                      Format(ghlumm(u), "0"), ";", _
                      Format(dhlumm(u), "0"), ";", _
                       Format(BeamIrradiance(u), "0"), ";", _
                      KoTrm(AirTemperature(u), 1), ";", _
                      KoTrm(tdi(u), 1), ";", _
                      Format(RelativeHumidity(u), "0"), ";", _
                      Format(PressureMonthly(u), "0"), ";", _
                      Format(DegreeDays(u), "0"), ";", _
                      KoTrm(WindSpeed(u), 1))
                Next
            Else
                For u = 0 To 12
                    PrintLine(x, monname(u), ";", _
                            Format(GlobalHorizontal(u), "0"), ";", _
                            Format(BmMonth(u), "0"), ";", _
                            Format(DhMonth(u), "0"), ";", _
                            Format(ghlumm(u), "0"), ";", _
                            Format(dhlumm(u), "0"), ";", _
                            Format(BeamIrradiance(u), "0"), ";", _
                            KoTrm(AirTemperature(u), 1), ";", _
                      KoTrm(tdi(u), 1), ";", _
                      Format(RelativeHumidity(u), "0"), ";", _
                      Format(PressureMonthly(u), "0"), ";", _
                      Format(DegreeDays(u), "0"), ";", _
                      KoTrm(WindSpeed(u), 1))
                Next
            End If
            PrintLine(x, "")
            PrintLine(x, Sprache_output.translateX("Leg_Legende"))

            Dim Gst_txt, Gsthor_txt, Dst_txt, Dsthor_txt, Bst_txt, Bsthor_txt, ddstr, ffstr, tdtemp, rhst As String
            Dim Nstr, lumstr, pstr, tlufttemp As String
            Gst_txt = Sprache_output.translateX("Leg_G_Gh")
            Gsthor_txt = Sprache_output.translateX("Leg_G_Ghhor")
            Dst_txt = Sprache_output.translateX("Leg_G_Dh")
            Dsthor_txt = Sprache_output.translateX("Leg_G_Dhhor")
            Bst_txt = Sprache_output.translateX("Leg_G_Bn")
            Bsthor_txt = Sprache_output.translateX("Leg_G_Bnhor")
            ddstr = Sprache_output.translateX("chk_WindR")
            ffstr = Sprache_output.translateX("chk_Windg")
            tdtemp = Sprache_output.translateX("chk_TaupTemp")
            rhst = Sprache_output.translateX("chk_RH")
            Nstr = Sprache_output.translateX("chk_BEW")
            pstr = Sprache_output.translateX("chk_LuftDr")
            tlufttemp = Sprache_output.translateX("chk_Lufttemp")
            lumstr = Sprache_output.translateX("chk_GHlum")


            ' The radiation legend entries follow the same shf choice as the table columns.
            If shf Then
                PrintLine(x, "Ghhor:", ";", Gsthor_txt)
                PrintLine(x, "Bhhor:", ";", Bsthor_txt)
                PrintLine(x, "Dhhor:", ";", Dsthor_txt)
            Else
                PrintLine(x, "Gh:", ";", Gst_txt)
                PrintLine(x, "Bn:", ";", Bst_txt)
                PrintLine(x, "Dh:", ";", Dst_txt)
            End If
            PrintLine(x, "N:", ";", Nstr)
            PrintLine(x, "Lg:", ";", lumstr)
            PrintLine(x, "Ta:", ";", tlufttemp)
            PrintLine(x, "RH:", ";", rhst)
            PrintLine(x, "Td:", ";", tdtemp)
            PrintLine(x, "DD:", ";", ddstr)
            PrintLine(x, "FF:", ";", ffstr)
            PrintLine(x, "p:", ";", pstr)
            FileClose(x)
        Catch ex As Exception
            ' Only the message is carried into the new exception, so the original type and stack
            ' trace are not passed on.
            Dim s As String = ex.Message
            FileClose(x)
            Throw New Exception(s)
        End Try

    End Sub

#End Region


End Module
