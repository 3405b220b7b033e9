' Writes climate data held in module-level arrays to text files in three layouts: a six-column
' semicolon-separated monthly table, a fourteen-column semicolon-separated monthly table, and an
' hourly fixed-column file with a long descriptive header. Each routine gets its own file number
' from FreeFile and writes header rows, then data rows, then (for the monthly tables) a translated
' legend, and closes the file. The monthly routines call SetBeginEndSign before writing any header
' text built from HeaderPrefix and the horizontal suffixes. In every routine the shf flag chooses
' between two sets of irradiance arrays and the matching legend wording.
Imports System.Data.OleDb
Imports System.Math
Imports System.Data.SqlTypes
Imports ModelData
Imports ModelData.globaldefinitions
Imports mn7_dataconnection
Imports System.Data.SQLite
Imports mn.Language

Partial Module OutPut3

    ''' <summary>
    ''' Writes the monthly table: a label row and a unit row, thirteen data rows for monname(0) to
    ''' monname(12), a blank line and a legend. Because the file is opened for Output, an existing
    ''' monsavename is overwritten. stramonindex, shhf, shhif and ghmaxf are used only as arguments
    ''' to SetBeginEndSign.
    ''' </summary>
    Public Sub TRNSYSOutmon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        'monatswerte
        Dim fn As Int16
        Dim mi As Short

        Try
            fn = FreeFile()
            FileOpen(fn, monsavename, OpenMode.Output)

            'Beginn und Endezeiten festlegen
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) labels the first column, one index past the thirteen row labels used
            ' below.
            PrintLine(fn, monname(13), ";", HeaderPrefix & "Bh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Ta", ";", "FF", ";", "RH")
            PrintLine(fn, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[C]", ";", "[m/s]", ";", "[%]")
            ' With shf the two irradiance columns come from ghhmonth and dhhmonth, otherwise from
            ' GlobalHorizontal and DhMonth; in both cases the Bh column is global minus diffuse,
            ' so 120 and 45 give 75.
            If shf Then
                ' Indices 0 to 12 give thirteen rows, so every array read here needs at least
                ' thirteen entries or the write fails and the catch rethrows.
                For mi = 0 To 12
                    PrintLine(fn, monname(mi), ";", Format(ghhmonth(mi) - dhhmonth(mi), "0"), ";", Format(dhhmonth(mi), "0"), ";", KoTrm(AirTemperature(mi), 1), ";", KoTrm(WindSpeed(mi), 1), ";", Format(RelativeHumidity(mi), "0"))
                Next
            Else
                For mi = 0 To 12
                    PrintLine(fn, monname(mi), ";", Format(GlobalHorizontal(mi) - DhMonth(mi), "0"), ";", Format(DhMonth(mi), "0"), ";", KoTrm(AirTemperature(mi), 1), ";", KoTrm(WindSpeed(mi), 1), ";", Format(RelativeHumidity(mi), "0"))
                Next
            End If

            PrintLine(fn, "")
            ' Legend text comes from translateX keys, so it follows the active language while the
            ' short codes before the semicolon stay fixed.
            PrintLine(fn, translateX("Leg_Legende"))
            Dim status1 As String = translateX("chk_Lufttemp")
            Dim status2 As String = translateX("chk_Windg")
            Dim status3 As String = translateX("Leg_G_Bh")
            Dim status12 As String = translateX("Leg_G_Bhhor")
            Dim status4 As String = translateX("chk_RH")
            Dim status5 As String = translateX("Leg_G_Dhhor")
            Dim status6 As String = translateX("Leg_G_Dh")
            PrintLine(fn, "Ta:", ";", status1)
            PrintLine(fn, "FF:", ";", status2)
            PrintLine(fn, "RH:", ";", status4)
            ' The irradiance legend wording is picked by the same flag that chose the arrays
            ' above, so labels and data stay paired.
            If shf Then
                PrintLine(fn, HeaderPrefix & "Bh" & HorizontalSuffix & ":", ";", status12)
                PrintLine(fn, HeaderPrefix & "Dh" & HorizontalSuffix & ":", ";", status5)
            Else
                PrintLine(fn, HeaderPrefix & "Bh" & HorizontalSuffix & ":", ";", status3)
                PrintLine(fn, HeaderPrefix & "Dh" & HorizontalSuffix & ":", ";", status6)
            End If
            FileClose(fn)

        Catch ex As Exception
            ' The file is closed before rethrowing so the handle is not left open; the caller
            ' receives only the message text, wrapped in a plain Exception.
            Dim str As String = ex.Message
            FileClose(fn)
            Throw New Exception(str)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line per hour for months 0 to 11 in a fixed-column layout, preceded by station,
    ''' position and format header lines. shf selects the Gkh/Dkh arrays instead of Gh/dh for the
    ''' irradiance columns. The hourly arrays are indexed by the day number in dofy and the hour 0
    ''' to 23.
    ''' </summary>
    Public Sub TRYOutput(ByVal HourSaveName As String, ByVal shf As Boolean, ByVal sname As String)
        Dim fn As Int16
        Dim stastr, nrstr, lonstr, latstr, ystr As String
        Dim uheader, Stationsname As String
        Dim d, h As Integer
        Dim m As Short

        Try
            fn = FreeFile()
            FileOpen(fn, HourSaveName, OpenMode.Output)

            'Stationsname ohne Landeskennzeichen und sstring
            'das Parameter shf ist übergeben, ob es horizontal gemittelte Werte abzuspeichern gibt
            stastr = Right(sname, 3)
            ' If the character 3 places from the end is a blank, the last two characters go to
            ' nrstr. The last three characters, including that blank, are then dropped from the
            ' name.
            If Left(stastr, 1) = " " Then
                nrstr = Right(stastr, 2)
                Stationsname = Left(sname, Len(sname) - 3)
            Else
                Stationsname = sname
                nrstr = ""
            End If
            ' The name is cut to at most 20 characters before it appears in the header lines.
            If Len(Stationsname) > 20 Then Stationsname = Left(Stationsname, 20)
            ' Widths are padded to a fixed length: "8.12" becomes " 8.12", while "48.12" is
            ' already five characters and stays as is.
            latstr = KoTrm(Math.Abs(latitude), 2)
            If Len(latstr) < 5 Then latstr = " " & latstr
            ' A latitude of exactly zero is labelled S, because only values above zero get N.
            If latitude > 0 Then
                latstr = latstr & " GRAD N"
            Else
                latstr = latstr & " GRAD S"
            End If
            ' Pads to six characters: "8.12" gets two spaces to reach "  8.12", and "11.58" gets
            ' one to reach " 11.58".
            lonstr = KoTrm(Math.Abs(longitude), 2)
            If Len(lonstr) < 5 Then lonstr = "  " & lonstr
            If Len(lonstr) < 6 Then lonstr = " " & lonstr
            ' A longitude of exactly zero is labelled W, because only values above zero get O.
            If longitude > 0 Then
                lonstr = lonstr & " GRAD O"
            Else
                lonstr = lonstr & " GRAD W"
            End If
            ystr = Format(altitude, "0") & " METER UEBER NN"

            uheader = "TRY " & Stationsname & " 1900 DWDTRY-FORMAT V1"
            PrintLine(fn, uheader)
            uheader = "STATION " & Stationsname
            PrintLine(fn, uheader)
            uheader = "LAGE " & latstr & ". <- B. " & lonstr & ". <- L. " & ystr
            PrintLine(fn, uheader)
            uheader = "DATUM DER ERSTELLUNG: MAI 2003   AENDERUNGSNUMMERN: 0-0"
            PrintLine(fn, uheader)
            PrintLine(fn, "")
            ' These two lines describe the data-line layout in Fortran notation, and the TAB
            ' positions in the PrintLine below place each field in its column.
            uheader = "FORMAT(I1, 3I2, 1X, F4.2, 1X, I3, 2(1X,F4.1), 1X, I2, 1X, F4.1, 1X,"
            PrintLine(fn, uheader)
            uheader = "       F6.1, 1X, F5.1, 1X, F4.2, 1X, I4, 1X, I4, 1X, I7, 1X, I4, 1X, I4)"
            PrintLine(fn, uheader)
            uheader = "REIHENFOLGE DER PARAMETER:"
            PrintLine(fn, uheader)
            uheader = "AENDERUNGSNUMMER/TAG/MONAT/STUNDE"
            PrintLine(fn, uheader)
            uheader = "BEDECKUNG IN ACHTEL (0.0 ... 1.0)                       [-]"
            PrintLine(fn, uheader)
            uheader = "WINDRICHTUNG, N UEBER O POSITIV                         [GRAD]"
            PrintLine(fn, uheader)
            uheader = "WINDGESCHWINDIGKEIT, SKALARES MITTEL                    [M/S]"
            PrintLine(fn, uheader)
            uheader = "WINDGESCHWINDIGKEIT, VEKTORIELLES MITTEL                [M/S]"
            PrintLine(fn, uheader)
            uheader = "WETTER ZUM TERMIN (DWD-SCHLUESSEL)                      [-]"
            PrintLine(fn, uheader)
            uheader = "NIEDERSCHLAG [MM/H]"
            PrintLine(fn, uheader)
            uheader = "LUFTDRUCK AUF STATIONSHOEHE                             [HPA]"
            PrintLine(fn, uheader)
            uheader = "LUFTTEMPERATUR ['C]"
            PrintLine(fn, uheader)
            uheader = "RELATIVE LUFTFEUCHTE (0.0 ... 1.0)                      [-]"
            PrintLine(fn, uheader)
            uheader = "DIREKTE SONNENSTRAHLUNG AUF HORIZONTALER FLAECHE        [W/M**2]"
            PrintLine(fn, uheader)
            uheader = "DIFFUSE HIMMELSSTRAHLUNG AUF HORIZONTALER FLAECHE       [W/M**2]"
            PrintLine(fn, uheader)
            uheader = "HELLIGKEIT AUF HORIZONTALER FLAECHE                     [LUX]"
            PrintLine(fn, uheader)
            uheader = "LANGWELLIGE AUSSTRAHLUNG AUF HORIZONTALER FLAECHE       [W/M**2]"
            PrintLine(fn, uheader)
            uheader = "ATMOSPHAERISCHE GEGENSTRAHLUNG AUF HORIZONTALER FLAECHE [W/M**2]"
            PrintLine(fn, uheader)
            PrintLine(fn, "")

            For m = 0 To 11
                Dim windrstr, windgstr, vekwindstr, nieder, tempstr, luftdr, bsonnestr, dsonnestr, helligstr, ausstrstr, gegenstr, tagstr, bstr, zeitstr, stundstr As String
                For d = 0 To DaysPM(m) - 1
                    ' dofy and hs are module-level variables; dofy becomes the row index into
                    ' every hourly array, built from the day in the month plus the tnr entry for
                    ' that month.
                    dofy = d + tnr(m + 1, sy(m + 1))
                    For h = 0 To 23
                        hs = Sonne.get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, h, True)
                        bstr = m + 1
                        If Len(Trim(bstr)) < 2 Then bstr = " " & bstr
                        tagstr = d + 1
                        If Len(Trim(tagstr)) < 2 Then tagstr = " " & tagstr
                        stundstr = h + 1
                        If Len(Trim(stundstr)) < 2 Then stundstr = " " & stundstr
                        ' Day, month and hour are each right-aligned to two characters after a
                        ' leading "0", with hours written 1 to 24: day 5, month 3, hour index 0
                        ' give "0 5 3 1".
                        zeitstr = "0" & tagstr & bstr & stundstr

                        ' The chained checks right-align to three characters: "5" becomes "  5"
                        ' and "45" becomes " 45".
                        windrstr = Format(dd(dofy, h), "0")
                        If Len(windrstr) < 2 Then windrstr = "  " & windrstr
                        If Len(windrstr) < 3 Then windrstr = " " & windrstr

                        windgstr = KoTrm(ff(dofy, h), 1)
                        If Len(windgstr) < 4 Then windgstr = " " & windgstr

                        ' The vector-mean wind column is the scalar wind multiplied by 0.97, the
                        ' same factor the monthly table uses for FFv.
                        vekwindstr = KoTrm(ff(dofy, h) * 0.97, 1)
                        If Len(vekwindstr) < 4 Then vekwindstr = " " & vekwindstr

                        nieder = KoTrm(ppt(dofy, h), 1)
                        If Len(nieder) < 4 Then nieder = " " & nieder

                        luftdr = KoTrm(prs(dofy, h), 1)
                        ' A single space is added below six characters, so "985.0" becomes "
                        ' 985.0" and "1013.2" is left unchanged.
                        If Len(luftdr) < 6 Then luftdr = " " & luftdr

                        ' Right-aligns to five characters: "5.3" gets two spaces, while "-5.3" and
                        ' "12.3" get one.
                        tempstr = KoTrm(ta(dofy, h), 1)
                        If Len(tempstr) < 4 Then tempstr = "  " & tempstr
                        If Len(tempstr) < 5 Then tempstr = " " & tempstr

                        ' Direct irradiance is derived as a global value minus dh, with the global
                        ' value taken from Gkh or Gh according to shf.
                        If shf Then
                            bsonnestr = Format(Gkh(dofy, h) - dh(dofy, h), "0")
                        Else
                            bsonnestr = Format(Gh(dofy, h) - dh(dofy, h), "0")
                        End If

                        ' Right-aligns to four characters: "7" becomes "   7", "12" becomes "  12"
                        ' and "123" becomes " 123"; longer values are not cut.
                        If Len(bsonnestr) < 2 Then bsonnestr = "   " & bsonnestr
                        If Len(bsonnestr) < 3 Then bsonnestr = "  " & bsonnestr
                        If Len(bsonnestr) < 4 Then bsonnestr = " " & bsonnestr

                        If shf Then
                            dsonnestr = Format(Dkh(dofy, h), "0")
                        Else
                            dsonnestr = Format(dh(dofy, h), "0")
                        End If
                        If Len(dsonnestr) < 2 Then dsonnestr = "   " & dsonnestr
                        If Len(dsonnestr) < 3 Then dsonnestr = "  " & dsonnestr
                        If Len(dsonnestr) < 4 Then dsonnestr = " " & dsonnestr

                        ' The same chained padding right-aligns the value to seven characters.
                        helligstr = Format(ghlum(dofy, h), "0")
                        If Len(helligstr) < 2 Then helligstr = "      " & helligstr
                        If Len(helligstr) < 3 Then helligstr = "     " & helligstr
                        If Len(helligstr) < 4 Then helligstr = "    " & helligstr
                        If Len(helligstr) < 5 Then helligstr = "   " & helligstr
                        If Len(helligstr) < 6 Then helligstr = "  " & helligstr
                        If Len(helligstr) < 7 Then helligstr = " " & helligstr

                        ' iru is negated before formatting, so the written value has the opposite
                        ' sign to the stored one.
                        ausstrstr = Format(-iru(dofy, h), "0")
                        If Len(ausstrstr) < 2 Then ausstrstr = "   " & ausstrstr
                        If Len(ausstrstr) < 3 Then ausstrstr = "  " & ausstrstr
                        If Len(ausstrstr) < 4 Then ausstrstr = " " & ausstrstr

                        gegenstr = Format(ird(dofy, h), "0")
                        If Len(gegenstr) < 2 Then gegenstr = "   " & gegenstr
                        If Len(gegenstr) < 3 Then gegenstr = "  " & gegenstr
                        If Len(gegenstr) < 4 Then gegenstr = " " & gegenstr

                        ' bew is divided by 8 and rh by 100 before formatting to match the 0.0 to
                        ' 1.0 ranges declared in the header, so 4 is written from 0.5 and 75 from
                        ' 0.75.
                        PrintLine(fn, TAB(0), zeitstr, TAB(9), KoTrm(bew(dofy, h) / 8, 2), TAB(14), windrstr, TAB(18), _
                        windgstr, TAB(23), vekwindstr, TAB(31), nieder, TAB(36), luftdr, TAB(43), tempstr, _
                        TAB(49), KoTrm(rh(dofy, h) / 100, 2), TAB(54), bsonnestr, TAB(59), dsonnestr, _
                        TAB(64), helligstr, TAB(72), ausstrstr, TAB(77), gegenstr)
                    Next h 'h
                Next d 'd

            Next m

            FileClose(fn)

        Catch ex As Exception
            Dim str As String = ex.Message
            ' Closing before rethrowing releases the file number; only the message is passed on,
            ' in a plain Exception.
            FileClose(fn)
            Throw New Exception(str)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the fourteen-column monthly table, thirteen rows from monname(0) to monname(12) plus
    ''' header, units and legend, overwriting monsavename. stramonindex, shhf, shhif and ghmaxf are
    ''' used only as arguments to SetBeginEndSign.
    ''' </summary>
    Public Sub TRYOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim fn As Int16
        Dim mi As Short
        Dim sgehhk, sdhhk, sgehk, sdhk, sghlk, siug, siud, sdhhor, sbhhor, srr As String

        Try
            fn = FreeFile()
            FileOpen(fn, monsavename, OpenMode.Output)

            'Beginn und Endezeiten festlegen
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The columns are written in the same order as these labels, and the unit row that
            ' follows must keep that order.
            PrintLine(fn, monname(13), ";", "N", ";", "DD", ";", "FF", ";", "FFv", ";", "RR", ";", "p", ";", "Ta", ";", "Rh", ";", HeaderPrefix & "Bh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lg", ";", "Lup", ";", "Lin")
            PrintLine(fn, "", ";", "[octas]", ";", "[deg]", ";", "[m/s]", ";", "[m/s]", ";", "[mm]", ";", "[hPa]", ";", "[C]", ";", "[%]", ";", "[W/m2]", ";", "[W/m2]", ";", "[lux]", ";", "[W/m2]", ";", "[W/m2]")
            ' Only the diffuse column changes with shf (dhhmonth or DhMonth); the column before it
            ' comes from bkmonth in both branches.
            If shf Then
                For mi = 0 To 12
                    ' The FFv column is WindSpeed times 0.97, matching the vector-wind factor in
                    ' the hourly file.
                    PrintLine(fn, monname(mi), ";", Format(BeamIrradiance(mi), "0"), ";", Format(DegreeDays(mi), "0"), ";", KoTrm(WindSpeed(mi), 1), ";", KoTrm(0.97 * WindSpeed(mi), 1), ";", Format(Precipitation(mi), "0"), ";", Format(PressureMonthly(mi), "0"), ";", KoTrm(AirTemperature(mi), 1), ";", KoTrm(RelativeHumidity(mi), 1), ";", Format(bkmonth(mi), "0"), ";", Format(dhhmonth(mi), "0"), ";", Format(ghlumm(mi), "0"), ";", Format(irdmon(mi), "0"), ";", Format(irumon(mi), "0"))
                Next
            Else
                For mi = 0 To 12
                    PrintLine(fn, monname(mi), ";", Format(BeamIrradiance(mi), "0"), ";", Format(DegreeDays(mi), "0"), ";", KoTrm(WindSpeed(mi), 1), ";", KoTrm(0.97 * WindSpeed(mi), 1), ";", Format(Precipitation(mi), "0"), ";", Format(PressureMonthly(mi), "0"), ";", KoTrm(AirTemperature(mi), 1), ";", KoTrm(RelativeHumidity(mi), 1), ";", Format(bkmonth(mi), "0"), ";", Format(DhMonth(mi), "0"), ";", Format(ghlumm(mi), "0"), ";", Format(irdmon(mi), "0"), ";", Format(irumon(mi), "0"))
                Next
            End If
            PrintLine(fn, "")
            ' Legend entries are looked up through translateX; the keys are fixed, the wording
            ' depends on the language.
            PrintLine(fn, translateX("Leg_Legende"))
            sgehhk = translateX("Leg_G_Gh")
            sdhhk = translateX("Leg_G_Ghhor")
            sdhk = translateX("Leg_G_Dh")
            sdhhor = translateX("Leg_G_Dhhor")
            sgehk = translateX("Leg_G_Bh")
            sbhhor = translateX("Leg_G_Bhhor")
            Dim status4 As String = translateX("chk_WindR")
            Dim status5 As String = translateX("chk_Windg")
            Dim status6 As String = translateX("chk_TaupTemp")
            Dim status10 As String = translateX("chk_RH")
            Dim status11 As String = translateX("chk_BEW")
            Dim status12 As String = translateX("chk_LuftDr")
            Dim status13 As String = translateX("chk_Lufttemp")
            sghlk = translateX("chk_GHlum")
            siug = translateX("Leg_G_Lin")
            siud = translateX("Leg_G_Lup")
            srr = translateX("param_RR")
            PrintLine(fn, "N:", ";", status11)
            PrintLine(fn, "DD:", ";", status4)
            PrintLine(fn, "FF:", ";", status5 & " ( ,v: vector)")

            PrintLine(fn, "RR:", ";", srr)
            PrintLine(fn, "p:", ";", status12)
            PrintLine(fn, "Ta:", ";", status13)
            PrintLine(fn, "Rh:", ";", status10)
            ' Legend codes and wording for the irradiance columns follow shf, in line with the
            ' data branch above.
            If shf Then
                PrintLine(fn, "G_Bhhor:", ";", sbhhor)
                PrintLine(fn, "G_Dhhor:", ";", sdhhor)
            Else
                PrintLine(fn, "G_Bh:", ";", sgehk)
                PrintLine(fn, "G_Dh:", ";", sdhk)
            End If
            PrintLine(fn, "Lg:", ";", sghlk)
            PrintLine(fn, "Lup:", ";", siud)
            PrintLine(fn, "Lin:", ";", siug)
            FileClose(fn)

        Catch ex As Exception
            Dim str As String = ex.Message
            ' Closes the file before rethrowing; the caller gets only the message text, as a plain
            ' Exception.
            FileClose(fn)
            Throw New Exception(str)
        End Try

    End Sub

End Module
