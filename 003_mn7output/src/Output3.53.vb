' Writes one year of hourly weather data to a text file in the DWD test-reference-year (TRY)
' layout. TRY2Output opens the target file and writes a German header block; the header's title,
' region number and WMO code depend on SKuerzel, and its position, altitude and period lines come
' from shared module state. It then writes one fixed-width record per hour for every day of the 12
' months, read from shared arrays indexed by day of year and hour. The shf flag selects which
' global-radiation array the direct radiation is derived from. On any error the file is closed and
' the error is raised again.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Math
Imports ModelData.globaldefinitions
Imports MathHelpers
Imports MeteoStruct
Imports ModelData.Zeitformat
Partial Module OutPut3

    ''' <summary>
    ''' HourSaveName is the output path, and sname is the station name, which may end in a short
    ''' code. Callers must have filled the shared hourly arrays and the station fields first,
    ''' because the method reads them directly.
    ''' </summary>
    Public Sub TRY2Output(ByVal HourSaveName As String, ByVal shf As Boolean, ByVal sname As String)
        Dim FileNr As Short
        Try
            ' FileNr is declared outside the Try so that the Catch can close the same file number.
            FileNr = FreeFile()
            ' OpenMode.Output creates the file, or empties it if it already exists.
            FileOpen(FileNr, HourSaveName, OpenMode.Output)
            Dim usname As String
            ' A name whose 12th character from the end is a space counts as carrying a trailing
            ' code. Its last two characters go to submncode, and the last three (the space and the
            ' code) are cut from the display name. Any other name is used whole.
            Dim submncode As String = Right(sname, 12)
            If Left(submncode, 1) = " " Then
                submncode = Right(submncode, 2)
                usname = Left(sname, Len(sname) - 3)
            Else
                usname = sname
                submncode = ""
            End If
            ' The station name is capped at 20 characters so that the WMO number, written at
            ' column 40 on the same header line, is not pushed aside.
            If Len(usname) > 20 Then usname = Left(usname, 20)
            Dim breiteg As String
            ' The absolute latitude is passed to KoTrm with 2. A result shorter than 5 characters
            ' gets one leading space. A latitude of exactly 0 is labelled S, because only values
            ' above zero get N.
            breiteg = KoTrm(Abs(latitude), 2)
            If Len(breiteg) < 5 Then breiteg = " " & breiteg
            If latitude > 0 Then breiteg = breiteg & " N" Else breiteg = breiteg & " S"
            Dim laengeg As String
            laengeg = KoTrm(Abs(longitude), 2)
            ' The two padding steps bring any 3- to 5-character result to 6 characters. For
            ' example, 4 characters become 6 after the first step, and 5 characters become 6 after
            ' the second. East is written "O" (Ost); zero and negative values get W.
            If Len(laengeg) < 5 Then laengeg = "  " & laengeg
            If Len(laengeg) < 6 Then laengeg = " " & laengeg
            If longitude > 0 Then laengeg = laengeg & " O" Else laengeg = laengeg & " W"
            Dim headerLine As String
            Dim hoeheNN As String
            hoeheNN = Format(altitude, "0") & " Meter über NN"
            Dim zeilen As String
            Dim cntr As Short
            Dim tryr As Short
            tryr = 0
            Dim wmocode As String
            ' The default WMO code depends on the station type: the numeric SIndex for types 3, 8
            ' and 10, the SKuerzel text for type 1, and empty otherwise. The Select below
            ' overrides it for the 15 reference stations.
            If STyp = 3 Or STyp = 8 Or STyp = 10 Then wmocode = SIndex.ToString Else If STyp = 1 Then wmocode = SKuerzel Else wmocode = ""
            Dim h As Single
            ' Each of the 15 reference stations matches in three variants, with suffix N, Ns or
            ' Nw. All three give the same region title, region number tryr (1 to 15) and six-digit
            ' WMO code, so only the suffix distinguishes the year type.
            Select Case SKuerzel
                Case "101290N", "101290Ns", "101290Nw"
                    headerLine = "TRY01   Nordseeküste                                                       (Klimaregion  1)"
                    tryr = 1
                    wmocode = "101290"
                Case "101700N", "101700Ns", "101700Nw"
                    headerLine = "TRY02   Ostseeküste                                                        (Klimaregion  2)"
                    tryr = 2
                    wmocode = "101700"
                Case "101470N", "101470Ns", "101470Nw"
                    headerLine = "TRY03   Nordwestdeutsches Tiefland                                         (Klimaregion  3)"
                    tryr = 3
                    wmocode = "101470"
                Case "103790N", "103790Ns", "103790Nw"
                    headerLine = "TRY04   Nordostdeutsches Tiefland                                          (Klimaregion  4)"
                    tryr = 4
                    wmocode = "103790"
                Case "104100N", "104100Ns", "104100Nw"
                    headerLine = "TRY05   Niederrheinisch-westfälische Bucht und Emsland                     (Klimaregion  5)"
                    tryr = 5
                    wmocode = "104100"
                Case "105260N", "105260Ns", "105260Nw"
                    headerLine = "TRY06   Nördliche und westliche Mittelgebirge, Randgebiete                 (Klimaregion  6)"
                    tryr = 6
                    wmocode = "105260"
                Case "104380N", "104380Ns", "104380Nw"
                    headerLine = "TRY07   Nördliche und westliche Mittelgebirge, zentrale Bereiche           (Klimaregion  7)"
                    tryr = 7
                    wmocode = "104380"
                Case "104520N", "104520Ns", "104520Nw"
                    headerLine = "TRY08   Oberharz und Schwarzwald (mittlere Lagen)                          (Klimaregion  8)"
                    tryr = 8
                    wmocode = "104520"
                Case "105770N", "105770Ns", "105770Nw"
                    headerLine = "TRY09   Thüringer Becken und Sächsisches Hügelland                         (Klimaregion  9)"
                    tryr = 9
                    wmocode = "105770"
                Case "106850N", "106850Ns", "106850Nw"
                    headerLine = "TRY10   Südöstliche Mittelgebirge bis 1000 m                               (Klimaregion 10)"
                    tryr = 10
                    wmocode = "106850"
                Case "105780N", "105780Ns", "105780Nw"
                    headerLine = "TRY11   Erzgebirge, Böhmer- und Schwarzwald oberhalb 1000 m                (Klimaregion 11)"
                    tryr = 11
                    wmocode = "105780"
                Case "107290N", "107290Ns", "107290Nw"
                    headerLine = "TRY12   Oberrheingraben und unteres Neckartal                              (Klimaregion 12)"
                    tryr = 12
                    wmocode = "107290"
                Case "108750N", "108750Ns", "108750Nw"
                    headerLine = "TRY13   Schwäbisch-fränkisches Stufenland und Alpenvorland                 (Klimaregion 13)"
                    tryr = 13
                    wmocode = "108750"
                Case "108360N", "108360Ns", "108360Nw"
                    headerLine = "TRY14   Schwäbische Alb und Baar                                           (Klimaregion 14)"
                    tryr = 14
                    wmocode = "108360"
                Case "109630N", "109630Ns", "109630Nw"
                    headerLine = "TRY15   Alpenrand und -täler                                               (Klimaregion 15)"
                    tryr = 15
                    wmocode = "109630"
                Case Else
                    ' Any other station gets a generic title, and tryr stays 0, so the RG column
                    ' of every record is 0.
                    headerLine = "Try " + usname + " 1900 " + "DWDTRY-FORMAT V1.2"
            End Select
            PrintLine(FileNr, headerLine)
            headerLine = "Station: " & usname
            ' TAB(40) moves the print position to column 40 before the WMO number is written.
            PrintLine(FileNr, headerLine, TAB(40), "WMO-Nummer: " + wmocode)
            headerLine = "Lage: " & breiteg & ". <- B. " & laengeg & ". <- L. " & hoeheNN
            PrintLine(FileNr, headerLine)
            headerLine = "Zeitpunkt der Erstellung: November 2010"
            PrintLine(FileNr, headerLine)
            PrintLine(FileNr, "")
            headerLine = "Art des TRY    : "
            ' The TRY type comes from the last character of SKuerzel: "N" for a mean year, "s" for
            ' an extreme summer, "w" for an extreme winter. Any other ending leaves the label
            ' empty.
            If Right(SKuerzel, 1) = "N" Then headerLine = "Art des TRY    : mittleres Jahr"
            If Right(SKuerzel, 1) = "s" Then headerLine = "Art des TRY    : extremer Sommer"
            If Right(SKuerzel, 1) = "w" Then headerLine = "Art des TRY    : extremer Winter"
            PrintLine(FileNr, headerLine)
            ' Type-1 stations report their own temperature measurement period. Other stations
            ' report a fixed period: 1961-1990 when Period_Adaption is 0, and 1991-2010 for any
            ' other value.
            If STyp = 1 Then
                headerLine = "Bezugszeitraum: " & MeasurementPeriodTemperature
            ElseIf Period_Adaption = 0 Then
                headerLine = "Bezugszeitraum : " & "1961-1990"
            Else
                headerLine = "Bezugszeitraum : " & "1991-2010"

            End If
            PrintLine(FileNr, headerLine)
            headerLine = "Stadteffekt: -----"
            PrintLine(FileNr, headerLine)
            headerLine = "Höhenkorrektur: -----"
            PrintLine(FileNr, headerLine)
            PrintLine(FileNr, "")
            If STyp = 1 Then
                headerLine = "Datenbasis: Beobachtungsdaten Zeitraum " & MeasurementPeriodTemperature
            ElseIf Period_Adaption = 0 Then
                headerLine = "Datenbasis: Beobachtungsdaten Zeitraum " & "1961-1990"
            Else
                headerLine = "Datenbasis: Beobachtungsdaten Zeitraum " & "1991-2010"
            End If
            PrintLine(FileNr, headerLine)
            PrintLine(FileNr, "")
            ' This line only documents the layout. The records below are built with LnTrm and
            ' their own field widths, not from this format string.
            headerLine = "Format: " & "(i2,2x,i4,2x,i2,2x,i2,2x,i2,2x,i1,2x,i3,2x,f6.1,2x,f6.1,2x,f7.1,2x,f6.1,2x,i3,2x,i2,2x,i4,2x,i4,1x,i1,2x,i4,2x,i5,2x,i1)"
            PrintLine(FileNr, headerLine)
            PrintLine(FileNr, "")
            headerLine = "Reihenfolge der Parameter:"
            PrintLine(FileNr, headerLine)
            headerLine = "RG TRY-Region                                                           {1..15}"
            PrintLine(FileNr, headerLine)
            headerLine = "MM Monat                                                                {1..12}"
            PrintLine(FileNr, headerLine)
            headerLine = "DD Tag                                                                  {1..28,30,31}"
            PrintLine(FileNr, headerLine)
            headerLine = "HH Stunde (MEZ)                                                         {1..24}"
            PrintLine(FileNr, headerLine)
            headerLine = "N  Bedeckungsgrad                                              [Achtel] {0..8;9}"
            PrintLine(FileNr, headerLine)
            headerLine = "WR Windrichtung in 10 m Höhe über Grund                        [°]      {0;10..360;999}"
            PrintLine(FileNr, headerLine)
            headerLine = "WG Windgeschwindigkeit in 10 m Höhe über Grund                 [m/s]"
            PrintLine(FileNr, headerLine)
            headerLine = "t  Lufttemperatur in 2m Höhe über Grund                        [°C]"
            PrintLine(FileNr, headerLine)
            headerLine = "p  Luftdruck in Stationshöhe                                   [hPa]"
            PrintLine(FileNr, headerLine)
            headerLine = "x  Wasserdampfgehalt, Mischungsverhältnis                      [g/kg]"
            PrintLine(FileNr, headerLine)
            headerLine = "RF Relative Feuchte in 2 m Höhe über Grund                     [%]      {1..100}"
            PrintLine(FileNr, headerLine)
            headerLine = "W  Wetterereignis der aktuellen Stunde                                  {0..99}"
            PrintLine(FileNr, headerLine)
            headerLine = "B  Direkte Sonnenbestrahlungsstärke (horiz. Ebene)             [W/m²]   abwärts gerichtet: positiv"
            PrintLine(FileNr, headerLine)
            headerLine = "D  Difuse Sonnenbetrahlungsstärke (horiz. Ebene)               [W/m²]   abwärts gerichtet: positiv"
            PrintLine(FileNr, headerLine)
            headerLine = "IK Information, ob B und oder D Messwert/Rechenwert                     {1;2;3;4;9}"
            PrintLine(FileNr, headerLine)
            headerLine = "A  Bestrahlungsstärke d. atm. Wärmestrahlung (horiz. Ebene)    [W/m²]   abwärts gerichtet: positiv"
            PrintLine(FileNr, headerLine)
            headerLine = "E  Bestrahlungsstärke d. terr. Wärmestrahlung                  [W/m²]   aufwärts gerichtet: negativ"
            PrintLine(FileNr, headerLine)
            headerLine = "IL Qualitätsbit für die langwelligen Strahlungsgrößen                   {1;2;3;4;5;6;7;8;9}"
            PrintLine(FileNr, headerLine)
            PrintLine(FileNr, "")
            ' The field widths passed to LnTrm in the record loop follow the column positions of
            ' this header, so changing one means changing the other.
            headerLine = "RG    IS  MM  DD  HH  N   WR      WG       t       p        x   RF   W     B     D IK    A      E IL"
            PrintLine(FileNr, headerLine)
            headerLine = "***"
            PrintLine(FileNr, headerLine)
            ' cntr is the zero-based month, doy the zero-based day within the month (bounded by
            ' DaysPM), and hod the zero-based hour. The file lists them one-based, so hours run
            ' from 1 to 24, as the header states.
            For cntr = 0 To 11
                For doy As Integer = 0 To DaysPM(cntr) - 1
                    ' dofy, the day of the year, is the first index into every hourly array. It is
                    ' the day within the month plus an offset that tnr gives for the month and sy.
                    dofy = CShort(doy + tnr(cntr + 1, sy(cntr + 1))) ' Tag im Jahr
                    For hod As Integer = 0 To 23
                        ' Direct horizontal radiation is global radiation minus diffuse radiation,
                        ' rounded to a whole number. The global value comes from Gkh when shf is
                        ' True and from Gh otherwise. Example: Gh = 412.6 and dh = 100.2 give
                        ' 312.4, which is formatted as "312" and stored as 312.
                        If shf = True Then
                            h = CSng(Format(Gkh(dofy, hod) - dh(dofy, hod), "0" _
                            ))
                        Else
                            h = CSng(Format(Gh(dofy, hod) - dh(dofy, hod), "0" _
                            ))
                        End If
                        ' A record joins the fields in header order. The IS column is always "1",
                        ' IK (the measured/computed flag) is always 2, and IL (the long-wave
                        ' quality flag) is always 9. The upward terrestrial radiation is negated,
                        ' so it appears negative, matching the sign convention stated in the
                        ' header.
                        zeilen = LnTrm(Format(tryr, "0"), 2) & _
                            LnTrm("1", 6) & _
                            LnTrm(Format(cntr + 1, "0"), 4) & _
                            LnTrm(Format(doy + 1, "0"), 4) & _
                            LnTrm(Format(hod + 1, "0"), 4) & _
                            LnTrm(Format(bew(dofy, hod), "0"), 3) & _
                            LnTrm(Format(dd(dofy, hod), "0"), 5) & _
                            LnTrm((KoTrm(ff(dofy, hod), 1)), 8) & _
                            LnTrm((KoTrm(ta(dofy, hod), 1)), 8) & _
                            LnTrm((KoTrm(prs(dofy, hod), 1)), 8) & _
                            LnTrm((KoTrm(mx(dofy, hod), 1)), 9) & _
                            LnTrm(Format(rh(dofy, hod), "0"), 5) & _
                            "    " & _
                            LnTrm(CStr(h), 6) & _
                            LnTrm(Format(dh(dofy, hod), "0"), 6) & _
                            "  2" & _
                            LnTrm(Format(ird(dofy, hod), "0"), 5) & _
                            LnTrm(Format(-iru(dofy, hod), "0"), 7) & _
                            "  9"
                        PrintLine(FileNr, zeilen)
                    Next
                Next
            Next
            ' The file is closed on the normal path as well as in the Catch, so the file number is
            ' released either way.
            FileClose(FileNr)
            Exit Sub
        Catch mistake As Exception
            ' Only the message of the original error is passed on. The caller receives a plain
            ' Exception, without the original type or stack, after the file has been closed.
            Dim txt As String = mistake.Message
            FileClose(FileNr)
            Throw New Exception(txt)
        End Try

    End Sub

End Module
