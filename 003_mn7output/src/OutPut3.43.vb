' Writes two weather-data exports from shared module arrays: a semicolon-separated monthly table
' with a translated legend, and a comma-separated hourly file whose station line and column header
' follow the TMY3 layout. TMY3OutMon opens a VB file number and calls SetBeginEndSign before
' printing, because the header cells are built from HeaderPrefix and the horizontal suffixes. It
' then prints one row per monthly index. TMY3Output writes the station and header lines, then
' loops months, days and hours. For each hour it computes the sun height and concatenates fixed
' field segments into one row. Both routines close their output when an error occurs and then
' rethrow.
Imports System.IO
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports ModelData.mnd_class1
Imports ModelData.Turbidity
Imports ModelData.Sonne

Partial Module OutPut3

    '****************************************************************************
    'Kopfzeilenerzeugung
    '****************************************************************************

    'Haupt-Aufrufprozedur TMY3-Monatswerte
    Public Sub TMY3OutMon(stramonindex As Short, shf As Boolean, shhf As Boolean, shhif As Boolean, ghmaxf As Boolean, monsavename As String)
        ' Declared outside Try so the Catch block can close the same file number.
        Dim fnr As Short
        Try
            fnr = FreeFile()
            FileOpen(fnr, monsavename, OpenMode.Output)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            'Headerzeilenerzeugung
            'Der Zeilenabschluß (Chr(13)+Chr(10)) entfällt hier wegen Printline.
            PrintLine(fnr, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lg", ";", "Ld", ";", "N", ";", "Ta", ";", "Td", ";", "RH", ";", "p", ";", "DD", ";", "FF", ";", "Snd", ";", "RR", ";", "AOD", ";", "rho")
            PrintLine(fnr, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[lux]", ";", "[lux]", ";", "[octas]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[hPa]", ";", "[deg]", ";", "[m/s]", ";", "[mm]", ";", "[mm]", ";", "[-]", ";", "[-]")

            ' Indices 0 to 12 give 13 rows, so monname and every monthly array read here need at
            ' least 13 elements.
            For i As Int16 = 0 To 12
                ' The shf branches differ only in the three irradiance columns; every other column
                ' is identical.
                If shf = True Then ' = short or superhourly filter
                    PrintLine(fnr, monname(i), ";", Format(ghhmonth(i), "0"), ";", Format(BmhMonth(i), "0"), ";", Format(dhhmonth(i), "0"), ";", Format(ghlumm(i), "0"), ";", Format(dhlumm(i), "0"), ";", Format(BeamIrradiance(i), "0"), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(tdi(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", Format(DegreeDays(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(snowmon(i), 1), ";", KoTrm(Precipitation(i), 0), ";", KoTrm(aotdbi(i), 3), ";", KoTrm(rho(i), 3))
                Else
                    PrintLine(fnr, monname(i), ";", Format(GlobalHorizontal(i), "0"), ";", Format(BmMonth(i), "0"), ";", Format(DhMonth(i), "0"), ";", Format(ghlumm(i), "0"), ";", Format(dhlumm(i), "0"), ";", Format(BeamIrradiance(i), "0"), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(tdi(i), 1), ";", Format(RelativeHumidity(i), "0"), ";", Format(PressureMonthly(i), "0"), ";", Format(DegreeDays(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(snowmon(i), 1), ";", KoTrm(Precipitation(i), 0), ";", KoTrm(aotdbi(i), 3), ";", KoTrm(rho(i), 3))
                End If
            Next
            'Leerzeile
            PrintLine(fnr, "")
            ' The legend follows one blank line, and translateX turns each resource key into
            ' display text.
            PrintLine(fnr, translateX("Leg_Legende"))
            Dim e_Gh As String = translateX("Leg_G_Gh")
            Dim e_Ghhor As String = translateX("Leg_G_Ghhor")
            Dim e_Dh As String = translateX("Leg_G_Dh")
            Dim e_Dhhor As String = translateX("Leg_G_Dhhor")
            Dim e_Bn As String = translateX("Leg_G_Bn")
            Dim e_Bnhor As String = translateX("Leg_G_Bnhor")
            Dim e_WindR As String = translateX("chk_WindR")
            Dim e_Windg As String = translateX("chk_Windg")
            Dim e_TempT As String = translateX("chk_TaupTemp")
            Dim e_Feuchte As String = translateX("chk_RH")
            Dim e_Bew As String = translateX("chk_BEW")
            Dim e_LuftDr As String = translateX("chk_LuftDr")
            Dim e_Lufttemp As String = translateX("chk_Lufttemp")
            Dim e_GHlum As String = translateX("chk_GHlum")
            ' Uses the same shf choice as the data rows, so the labels describe the irradiance
            ' arrays actually printed.
            If shf = True Then
                PrintLine(fnr, "Ghhor:", ";", e_Ghhor)
                PrintLine(fnr, "Bhhor:", ";", e_Bnhor)
                PrintLine(fnr, "Dhhor:", ";", e_Dhhor)
            Else
                PrintLine(fnr, "Gh:", ";", e_Gh)
                PrintLine(fnr, "Bn:", ";", e_Bn)
                PrintLine(fnr, "Dh:", ";", e_Dh)
            End If
            PrintLine(fnr, "N:", ";", e_Bew)
            PrintLine(fnr, "Lg:", ";", e_GHlum)
            PrintLine(fnr, "Ta:", ";", e_Lufttemp)
            PrintLine(fnr, "RH:", ";", e_Feuchte)
            PrintLine(fnr, "Td:", ";", e_TempT)
            PrintLine(fnr, "DD:", ";", e_WindR)
            PrintLine(fnr, "FF:", ";", e_Windg)
            PrintLine(fnr, "p:", ";", e_LuftDr)
            PrintLine(fnr, "Snd:", ";", translateX("Snow depth"))
            PrintLine(fnr, "RR:", ";", translateX("param_RR"))
            FileClose(fnr)
        Catch ex As Exception
            Dim msgtxt As String
            msgtxt = ex.Message
            FileClose(fnr)
            ' Callers receive a plain Exception carrying only the message text, not the original
            ' exception type.
            Throw New Exception(msgtxt)
        End Try
    End Sub

    Public Sub TMY3Output(hoursavename As String, shf As Boolean, formattyp As Short, sname As String, flneigdeg As Single, flazideg As Single, useranz As Short, paramx As ParameterSet, strahlindex As Short, styp As Short, sindex As Long, SKuerzel As String)

        ' Fixed text written into the source/uncertainty columns of most hourly fields.
        Const iFintens As String = "3" ' FLAG-Wert; Wetterlagen-Index (1=schön 2=isoliert 3=bedeckt)
        Const iFw As String = "E" ' FLAG-Wert; Wolken-Index
        Dim sGh, sBn, sL, sN, sTdp, sRH, sPs, sDD, sFF, sRR, saod As String, srho As String
        Dim sD, sBm, sdh, sGhlum, sDhlum, sLz, sDli, sLi, sTm, sHr, sT, sTs, sDw, sSDz, sSDs, sR, sLp, sT2 As String
        Dim monat As Short
        Dim stationCode As String

        ' Field separator for the hourly file, so names written into it must contain no commas.
        Const t As String = ","
        Const iFBd As String = "8" ' FLAG-Wert; BedeckungsIndex LinkeSeite
        ' styp 1, 4, 5, 6 or 7 gives "999", except styp 1 with sindex above 270, which uses the
        ' first 6 characters of SKuerzel. Any other styp uses up to 8 leading digits of sindex,
        ' e.g. 123456789 gives "12345678".
        If styp = 1 Or styp = 4 Or styp = 5 Or styp = 6 Or styp = 7 Then
            If styp = 1 And sindex > 270 Then
                stationCode = Microsoft.VisualBasic.Left(SKuerzel, 6)
            Else
                stationCode = "999"
            End If
        Else
            stationCode = Microsoft.VisualBasic.Left(CStr(sindex), 8)
        End If
        Dim str As String
        Dim dsin As Single
        Dim precip As Single
        ' FileMode.Create overwrites an existing file; the stream is opened before Try, so an open
        ' failure propagates directly.
        Dim fst As New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)
        Dim srm As New StreamWriter(fst)

        Try
            'Headerlinie
            Dim stname As String = Microsoft.VisualBasic.Right(sname, 3)
            If "0" = Microsoft.VisualBasic.Left(stname, 1) Then 'Stationsnummer, Klimanorm
                stname = Microsoft.VisualBasic.Right(stname, 2)
                sname = Microsoft.VisualBasic.Left(sname, Len(sname) - 3)
            Else
                If " " = Microsoft.VisualBasic.Left(stname, 1) Then
                    stname = Microsoft.VisualBasic.Right(stname, 2)
                    sname = Microsoft.VisualBasic.Left(sname, Len(sname) - 3)
                Else
                    'keine Nummer
                    sname = sname
                    stname = ""
                End If
            End If
            ' Commas are removed because the station line is comma-separated; the name is then cut
            ' to 21 characters.
            sname = clear_specialsigns(sname)
            sname = clear_commas(sname)
            If Len(sname) > 21 Then
                sname = Microsoft.VisualBasic.Left(sname, 21)
            End If
            Dim salt As String
            ' Fix truncates toward zero, so 1234.9 becomes 1234 and -5.7 becomes -5.
            salt = CStr(Fix(altitude)) ' Höhe ganzzahlig
            salt = LnTrm(salt, 4)

            Dim szone As String
            szone = Format(IZZone, "0")
            str = stationCode & t & sname & t & stname & t & szone & t & KoTrm(latitude, 3) & t & KoTrm(longitude, 3) & t & salt

            srm.WriteLine(str)
            str = "Date (MM/DD/YYYY),Time (HH:MM),ETR (W/m^2),ETRN (W/m^2),GHI (W/m^2),GHI source,GHI uncert (%),DNI (W/m^2),DNI source,DNI uncert (%),DHI (W/m^2),DHI source,DHI uncert (%),GH illum (lx),GH illum source,Global illum uncert (%),DN illum (lx),DN illum source,DN illum uncert (%),DH illum (lx),DH illum source,DH illum uncert (%),Zenith lum (cd/m^2),Zenith lum source,Zenith lum uncert (%),TotCld (tenths),TotCld source,TotCld uncert (code),OpqCld (tenths),OpqCld source,OpqCld uncert (code),Dry-bulb (C),Dry-bulb source,Dry-bulb uncert (code),Dew-point (C),Dew-point source,Dew-point uncert (code),RHum (%),RHum source,RHum uncert (code),Pressure (mbar),Pressure source,Pressure uncert (code),Wdir (degrees),Wdir source,Wdir uncert (code),Wspd (m/s),Wspd source,Wspd uncert (code),Hvis (m),Hvis source,Hvis uncert (code),CeilHgt (m),CeilHgt source,CeilHgt uncert (code),Pwat (cm),Pwat source,Pwat uncert (code),AOD (unitless),AOD source,AOD uncert (code),Alb (unitless),Alb source,Alb uncert (code),Lprecip depth (mm),Lprecip quantity (hr),Lprecip source,Lprecip uncert (code)"
            srm.WriteLine(str)
            Dim einheitstext As String = "-"

            ' aot_scs and TLxx_scs run once per month, before that month's day loop.
            For monat = 0 To 11
                aot_scs(datadir, monat, latitude, longitude, altitude)
                TLxx_scs(datadir, monat, latitude, longitude, altitude)

                For dofm As Integer = 0 To DaysPM(monat) - 1
                    ' dofy is the row index into every hourly array; it is the 0-based day of
                    ' month plus an offset looked up from tnr.
                    dofy = dofm + tnr(monat + 1, sy(monat + 1))

                    For stunde As Integer = 0 To 23
                        ' sinhs is used as a divisor below, and only in the hs > 0 branch, so
                        ' night hours never divide by zero or a negative value.
                        hs = get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, stunde, True)
                        sinhs = Math.Sin(hs)
                        'DateTime im Format MM/DD/YYYY HH:MM
                        sT2 = LnTrm0(CStr(monat + 1), 2) & "/" & LnTrm0(CStr(dofm + 1), 2) & "/" & Format(yearx, "0") & t & LnTrm0(CStr(stunde + 1), 2) & ":00" & t
                        If hs > 0 Then
                            'ETR, ETRN connected with Gh
                            sGh = "20" ' Quellenkennung nach Erbs DG. (ETR)
                            sBn = "10" ' ETRN
                            ' ETRN is horizontal extraterrestrial irradiance divided by the sine
                            ' of the sun height. Example: g0h 500 with sinhs 0.5 gives 1000.
                            sL = Format(g0h(dofy, stunde), "0") & t & Format(g0h(dofy, stunde) / sinhs, "0") & t
                            ' Direct normal illuminance is (global minus diffuse) divided by
                            ' sinhs, set to 0 when diffuse is not smaller. Example: (60000 -
                            ' 20000) / 0.8 = 50000.
                            If ghlum(dofy, stunde) > dhlum(dofy, stunde) Then

                                sN = Format((ghlum(dofy, stunde) - dhlum(dofy, stunde)) / sinhs, "0") & t & iFintens & t & sGh & t
                            Else
                                sN = "0" & t & iFintens & t & sGh & t
                            End If
                        Else
                            sGh = "0"
                            sBn = "0"
                            sL = "0" & t & "0" & t
                            sN = "0" & t & iFintens & t & sGh & t
                        End If

                        If shf = True Then
                            sD = Format(Gkh(dofy, stunde), "0") & t & iFintens & t & sBn & t
                            sBm = Format(BMh(dofy, stunde), "0") & t & iFintens & t & sGh & t
                            sdh = Format(Dkh(dofy, stunde), "0") & t & iFintens & t & sBn & t
                        Else
                            sD = Format(Gh(dofy, stunde), "0") & t & iFintens & t & sBn & t
                            sBm = Format(Bm(dofy, stunde), "0") & t & iFintens & t & sGh & t
                            sdh = Format(dh(dofy, stunde), "0") & t & iFintens & t & sBn & t
                        End If

                        sGhlum = Format(ghlum(dofy, stunde), "0") & t & iFintens & t & sBn & t        'Feld 8
                        sDhlum = Format(dhlum(dofy, stunde), "0") & t & iFintens & t & sBn & t        ' Feld 11
                        sLz = "-9990" & t & einheitstext & t & einheitstext & t
                        sDli = sD & sBm & sdh
                        ' sLi must be assembled here, because sN is reused just below for the
                        ' cloud fields.
                        sLi = sGhlum & sN & sDhlum & sLz
                        ' Cloud values below -990 count as missing, and both cloud columns get
                        ' -9990 markers.
                        If bew(dofy, stunde) < -990 Then
                            sN = "-9990" & t & einheitstext & t & einheitstext & t
                            sTm = "-9990" & t & einheitstext & t & einheitstext & t
                        Else
                            ' Multiplying by 1.25 maps a 0..8 scale onto the 0..10 tenths of the
                            ' header, e.g. 4 gives 5.
                            sN = Format(bew(dofy, stunde) * 1.25, "0") & t & iFw & t & iFBd & t  'Impr-1 EF
                            ' Opaque cover is estimated from total cover with a linear formula
                            ' chosen by humidity band, then clamped at 0. Example: bew 4 with rh
                            ' 90 gives 3.673, and times 1.25 that is written as "5".
                            If rh(dofy, stunde) > 80 Then
                                dsin = (bew(dofy, stunde) * 0.965) - 0.187 ' Aus Impr-1
                            ElseIf rh(dofy, stunde) > 5 Then
                                dsin = (bew(dofy, stunde) * 0.858 + 0.012)
                            Else
                                dsin = (bew(dofy, stunde) * 0.8995 - 0.061)
                            End If
                            If dsin < 0 Then dsin = 0
                            sTm = Format(dsin * 1.25, "0") & t & iFw & t & iFBd & t
                        End If
                        sHr = sN & sTm
                        sT = KoTrm(ta(dofy, stunde), 1) & t & iFw & t & iFBd & t
                        sTdp = KoTrm(td(dofy, stunde), 1) & t & iFw & t & iFBd & t
                        sRH = Format(rh(dofy, stunde), "0") & t & iFw & t & iFBd & t

                        sTs = sT & sTdp & sRH

                        sPs = Format(prs(dofy, stunde), "0") & t & iFw & t & iFBd & t
                        sDD = Format(dd(dofy, stunde), "0") & t & iFw & t & iFBd & t
                        sFF = KoTrm(ff(dofy, stunde), 1) & t & iFw & t & iFBd & t
                        sDw = sPs & sDD & sFF
                        ' snowdepth
                        sSDz = "-9990" & t & "0" & t & einheitstext & t & "-9990" & t & "0" & t & einheitstext & t
                        sSDs = sSDz
                        'RR mit liquid precipitation quantity (hr)
                        sR = KoTrm(precw(dofy, stunde) / 10, 3)
                        sRR = sR & t & iFw & t & iFBd & t
                        sR = sSDs & sRR
                        'aod, albedo
                        saod = Format(aot_daily(dofy), "0.000") & t & iFw & t & iFBd & t
                        srho = KoTrm(albedo(dofy, stunde), 2) & t & iFw & t & iFBd & t
                        precip = ppt(dofy, stunde)
                        ' The liquid precipitation depth is forced to 0 at air temperatures of 0
                        ' °C or below.
                        If ta(dofy, stunde) <= 0 Then
                            precip = 0
                        End If
                        ' Ends with the four Lprecip columns: depth, -9990 for quantity, then 0
                        ' and 0. There is no trailing comma, unlike the other segments.
                        sLp = saod & srho & KoTrm(precip, 0) & t & "-9990" & t & "0" & t & "0"

                        ' Segment order must match the header row; each earlier segment ends with
                        ' a separator, so plain concatenation yields the full column count.
                        str = sT2 & sL & sDli & sLi & sHr & sTs & sDw & sR & sLp
                        srm.WriteLine(str)
                    Next
                Next
            Next
            srm.Flush()
            srm.Close()
        Catch ex As Exception
            ' Closing the writer also releases the FileStream; Throw rethrows while keeping the
            ' original exception and stack trace.
            srm.Close()
            Throw
        End Try

    End Sub
End Module
