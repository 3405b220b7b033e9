' Writes the header lines of a weather output file, already open under file number fnum, in the
' layout picked by formattyp. Station position comes from shared values (latitude, longitude,
' altitude, IZZone, IZRM), and formats 8 and 19 also write monthly series, where shf chooses
' ghhmonth over GlobalHorizontal. Each handled formattyp writes a fixed, hand-built header. Any
' other formattyp gets a generic header whose last line names the user-selected columns in the
' order set by paramx.fd.
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1

Partial Module OutPut3


    ''' <summary>
    ''' sname is the station name. flneigdeg and FlAziDeg are used only by the generic header.
    ''' useranz is the number of column positions scanned. strahlindex picks the H_ or G_ prefix of
    ''' columns 14 to 19.
    ''' </summary>
    Public Sub Header(ByVal fnum As String, ByVal formattyp As Short, ByVal sname As String, ByVal shf As Short, ByVal flneigdeg As Single,
                      ByVal useranz As Short, ByVal FlAziDeg As Single, ByVal paramx As ParameterSet, ByVal strahlindex As Short)
        Dim k, m, n As Short
        Dim s, t, p As String
        Dim schl As Single

        ' p holds a tab character, the field separator for formats 30 and 32.
        p = Chr(9)

        ' WriteLine separates fields with commas and puts strings in quotes, so sname is quoted.
        ' Longitude and time zone are written with their sign flipped.
        If formattyp = 8 Then
            WriteLine(fnum, sname)
            WriteLine(fnum, Math.Round(latitude, 3), Math.Round(-longitude, 3), altitude, Math.Round(-IZZone, 2), IZRM, 1, 1, "SYN")
            PrintLine(fnum, "")

            ' The twelve entries 0 to 11 are rounded to whole numbers. A nonzero shf takes them
            ' from ghhmonth instead of GlobalHorizontal.
            If shf <> 0 Then 'withhorizon
                WriteLine(fnum, Math.Round(ghhmonth(0), 0), Math.Round(ghhmonth(1), 0), Math.Round(ghhmonth(2), 0), Math.Round(ghhmonth(3), 0), Math.Round(ghhmonth(4), 0), Math.Round(ghhmonth(5), 0), Math.Round(ghhmonth(6), 0), Math.Round(ghhmonth(7), 0), Math.Round(ghhmonth(8), 0), Math.Round(ghhmonth(9), 0), Math.Round(ghhmonth(10), 0), Math.Round(ghhmonth(11), 0))
            Else
                WriteLine(fnum, Math.Round(GlobalHorizontal(0), 0), Math.Round(GlobalHorizontal(1), 0), Math.Round(GlobalHorizontal(2), 0), Math.Round(GlobalHorizontal(3), 0), Math.Round(GlobalHorizontal(4), 0), Math.Round(GlobalHorizontal(5), 0), Math.Round(GlobalHorizontal(6), 0), Math.Round(GlobalHorizontal(7), 0), Math.Round(GlobalHorizontal(8), 0), Math.Round(GlobalHorizontal(9), 0), Math.Round(GlobalHorizontal(10), 0), Math.Round(GlobalHorizontal(11), 0))
            End If
            ' Temperatures and wind speeds are rounded to one decimal, unlike the whole-number
            ' radiation line above.
            WriteLine(fnum, Math.Round(AirTemperature(0), 1), Math.Round(AirTemperature(1), 1), Math.Round(AirTemperature(2), 1), Math.Round(AirTemperature(3), 1), Math.Round(AirTemperature(4), 1), Math.Round(AirTemperature(5), 1), Math.Round(AirTemperature(6), 1), Math.Round(AirTemperature(7), 1), Math.Round(AirTemperature(8), 1), Math.Round(AirTemperature(9), 1), Math.Round(AirTemperature(10), 1), Math.Round(AirTemperature(11), 1))
            WriteLine(fnum, Math.Round(WindSpeed(0), 1), Math.Round(WindSpeed(1), 1), Math.Round(WindSpeed(2), 1), Math.Round(WindSpeed(3), 1), Math.Round(WindSpeed(4), 1), Math.Round(WindSpeed(5), 1), Math.Round(WindSpeed(6), 1), Math.Round(WindSpeed(7), 1), Math.Round(WindSpeed(8), 1), Math.Round(WindSpeed(9), 1), Math.Round(WindSpeed(10), 1), Math.Round(WindSpeed(11), 1))

        ElseIf formattyp = 15 Then
            WriteLine(fnum, sname)
            '1:  Latitude
            'Longitude 

            s = KoTrm(RadToDeg(latrad), 3) & "," & _
                KoTrm(-RadToDeg(lonrad), 3) & "," & _
                Format(altitude, "0") & "," & _
                KoTrm(-IZZone, 2) & "," & _
                Format(IZRM, "0")

            ' Format 15 takes position from latrad and lonrad converted to degrees. Like format 8,
            ' it negates longitude and time zone, then joins the fields with commas into one line
            ' followed by a blank line.
            PrintLine(fnum, s)
            PrintLine(fnum, "")
        ElseIf formattyp = 16 Then
            ' Each line ends in six semicolons, the same count as the column line below. That
            ' gives every header line seven fields.
            PrintLine(fnum, "# Station: " & sname + ";;;;;;")
            PrintLine(fnum, "# Latitude: " + KoTrm(latitude, 3) + " Longitude: " + KoTrm(longitude, 3) + " altitude: " + Format(altitude, "0") + "m" + ";;;;;;")
            PrintLine(fnum, "#" + ";;;;;;")
            PrintLine(fnum, "# " & "Time [s]" & ";" & "Gh [Wh/m²]" & ";" & "Dh [Wh/m²]" & ";" & "Tamb [°C]" & ";" & "Lh [Wh/m²]" & ";" & "Wind [m/s]" & ";" & "Humidity [%]") 'EWSc
        ElseIf formattyp = 19 Then
            '12 Daten in Zeile
            schl = 360 - longitude
            ' Example: longitude -8 gives 368, which wraps to 8. Longitude 10 gives 350 and is
            ' left as is.
            If schl > 360 Then
                schl = schl - 360
            End If
            ' TAB places latitude at column 26 and the shifted longitude at column 35. Longitude
            ' is zero-padded to three integer digits.
            PrintLine(fnum, TAB(0), sname, TAB(26), Format(latitude, "00.00"), TAB(35), Format(schl, "000.00"))
            s = ""

            For k = 0 To 11
                If shf <> 0 Then
                    ' Each monthly value is multiplied by 24 and rounded to a whole number, e.g.
                    ' 200 becomes "4800".
                    t = Format(24 * ghhmonth(k), "0")
                Else
                    t = Format(24 * GlobalHorizontal(k), "0")
                End If
                ' Only one space is added, so "85" becomes " 85". Entries stay aligned only while
                ' values have three or four characters.
                If Len(t) < 4 Then
                    t = " " & t
                End If
                s = s & " " & t
            Next k
            PrintLine(fnum, TAB(1), s)

            s = ""
            For k = 0 To 11
                t = KoTrm(AirTemperature(k), 1)
                If Len(t) < 4 Then
                    t = " " & t
                End If
                s = s & " " & t
            Next k
            PrintLine(fnum, TAB(1), s)
            ' The fixed line " 10" and a "#" line close this header.
            PrintLine(fnum, " 10")
            PrintLine(fnum, "#")
            'EWSC
        ElseIf formattyp = 30 Then
            ' Tab-separated value/label pairs follow. The 10 on the second line equals the
            ' distance from the first line to the eleventh, "Number of DataColumns".
            PrintLine(fnum, "WUFI®_WAC_02")
            PrintLine(fnum, "10" & p & "Line Offset to 'Number of Data Columns'")
            PrintLine(fnum, sname)
            PrintLine(fnum, "")
            PrintLine(fnum, KoTrm(longitude, 2) & p & "Longitude [°]; East is positive")
            PrintLine(fnum, KoTrm(latitude, 2) & p & "Latitude [°]; North is positive")
            PrintLine(fnum, Format(altitude, "0") & p & "HeightAMSL [m]")
            PrintLine(fnum, KoTrm(IZZone, 1) & p & "Time Zone [h from UTC]; East is positive")
            PrintLine(fnum, "1" & p & "Time Step [h]")
            ' 8760 lines at a one-hour step is one non-leap year. The 9 matches the nine column
            ' names written on the next line.
            PrintLine(fnum, "8760" & p & "Number of DataLines")
            PrintLine(fnum, "9" & p & "Number of DataColumns")
            PrintLine(fnum, "ISGH" & p & "ISD" & p & "CI" & p & "TA" & p & "HREL" & p & "WS" & p & "WD" & p & "RN" & p & "ILAH")
            'EWSC
        ElseIf formattyp = 31 Then 'EPWSC 2008
            ' Unlike formats 8 and 15, longitude and time zone keep their sign here. The time zone
            ' is rounded to a whole number by "0".
            PrintLine(fnum, sname) '1
            'Latitude
            'Longitude 'EWSC
            PrintLine(fnum, KoTrm(latitude, 3) & "," & _
                KoTrm(longitude, 3) & "," & _
                Format(altitude, "0") & "," & _
                Format(IZZone, "0") & "," & _
                Format(IZRM, "0"))

            PrintLine(fnum, "")

            PrintLine(fnum, " m  dm t  Ta")
            'EWSC

        ElseIf formattyp = 32 Then
            'Format 32 TTRoom
            'Header:
            '# Time TAir RelHum WindX WindY IDirNorm IDiffHor
            PrintLine(fnum, "# Time" & p & "TAir" & p & "RelHum" & p & "WindX" & p & "WindY" & p & "IDirNorm" & p & "IDiffHor")

        Else
            ' Generic header: station name, position line, blank line, then the column names.
            PrintLine(fnum, sname) '1
            ' A zero flneigdeg writes only the position. Otherwise, translated azimuth and
            ' elevation labels with whole-degree values are added.
            If flneigdeg = 0 Then
                PrintLine(fnum, latitude, longitude, altitude, IZZone) '2
            Else
                PrintLine(fnum, latitude, longitude, altitude, IZZone, translate("lbl_azimut") + " = " + Format(FlAziDeg, "0"), translate("lbl_elevation") + " = " + Format(flneigdeg, "0"))
            End If
            'EWSC
            PrintLine(fnum, "")

            s = ""
            ' The outer loop runs over positions 1 to useranz, and the inner loop scans all 45
            ' parameter slots. A slot's label is added when fd(k) equals the position, so column
            ' order follows fd rather than slot index. Slots with a position of 0 or above useranz
            ' are left out. Slots sharing one position are all written, in slot order. If useranz
            ' is below 1, an empty line is printed.
            For m = 1 To useranz

                For k = 0 To 44 '######################################### BeidesHeader

                    If paramx.fd(k) = m Then
                        ' k+1 turns the zero-based slot into case numbers 1 to 45.
                        Select Case k + 1
                            Case 1
                                s = s & " y" & Trennz
                            Case 2
                                s = s & " dy" & Trennz
                            Case 3
                                s = s & " m" & Trennz
                            Case 4
                                s = s & " dm" & Trennz
                            Case 5
                                s = s & " h" & Trennz
                            Case 6
                                s = s & " hy" & Trennz
                            Case 7
                                s = s & " ST" & Trennz
                            Case 8
                                s = s & " hs" & Trennz
                            Case 9
                                ' Radiation labels combine HeaderPrefix, the short name and a
                                ' suffix variable, and each label has its own suffix.
                                s = s & HeaderPrefix & "Gh" & _horizontalSuffixAlt & Trennz
                            Case 10
                                s = s & HeaderPrefix & "Dh" & DhSuffix & Trennz
                            Case 11
                                s = s & HeaderPrefix & "Bn" & HorizontalSuffix & Trennz
                            Case 12
                                s = s & HeaderPrefix & "Gk" & HorizontalSuffix & Trennz
                            Case 13
                                s = s & HeaderPrefix & "Dk" & HorizontalSuffixDh & Trennz
                            Case 14
                                ' A strahlindex of 1 or 4 switches cases 14 to 19 from the G_
                                ' prefix to the H_ prefix.
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    '178 LinkeH
                                    s = s & " H_Lin" & Trennz
                                Else
                                    s = s & " G_Lin" & Trennz
                                End If
                            Case 15
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    s = s & " H_Lv" & Trennz
                                Else
                                    s = s & " G_Lv" & Trennz
                                End If
                            Case 16
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    s = s & " H_Lup" & Trennz
                                Else
                                    s = s & " G_Lup" & Trennz
                                End If
                            Case 17
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    s = s & " H_Gref" & Trennz
                                Else
                                    s = s & " G_Gref" & Trennz
                                End If
                            Case 18
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    s = s & " H_R" & Trennz
                                Else
                                    s = s & " G_R" & Trennz
                                End If
                            Case 19
                                If strahlindex = 1 Or strahlindex = 4 Then
                                    s = s & " H_Gex" & Trennz
                                Else
                                    s = s & "G_Gex" & Trennz
                                End If
                            Case 20
                                s = s & " Ta" & Trennz
                            Case 21
                                s = s & " Td" & Trennz

                            Case 22
                                s = s & " Tp" & Trennz
                            Case 23
                                s = s & " RH" & Trennz
                            Case 24
                                s = s & "N" & Trennz

                            Case 25
                                s = s & " FF" & Trennz
                            Case 26
                                s = s & " DD" & Trennz
                            Case 27
                                s = s & " p" & Trennz
                            Case 28
                                s = s & " Az" & Trennz
                            Case 29
                                s = s & " Lg" & Trennz
                            Case 30
                                s = s & " Ld" & Trennz
                            Case 31
                                s = s & " Ts" & Trennz
                            Case 32
                                s = s & " mx" & Trennz
                            Case 33
                                s = s & HeaderPrefix & "Gn2" & HorizontalSuffix & Trennz
                            Case 34
                                s = s & HeaderPrefix & "Bh" & HorizontalSuffix & Trennz
                            Case 35
                                s = s & "UVA" & Trennz
                            Case 36
                                s = s & "RR" & Trennz
                            Case 37
                                s = s & "D-RR" & Trennz
                            Case 38
                                s = s & "PAR" & Trennz
                            Case 39
                                s = s & HeaderPrefix & "Gn1" & HorizontalSuffix & Trennz
                            Case 40
                                s = s & "Sd" & Trennz
                            Case 41
                                s = s & "Snd" & Trennz
                            Case 42
                                s = s & "UVB" & Trennz
                            Case 43
                                s = s & "PV" & Trennz
                            Case 44
                                s = s & "PrecW" & Trennz
                            Case 45
                                s = s & "Tsky" & Trennz
                        End Select
                    End If
                Next k
            Next m
            'letztes Trennz entfernen:
            n = Len(s)
            ' This guard keeps Left from getting a negative length when no column was selected. It
            ' drops one trailing character, the separator appended after the last label.
            If n > 0 Then
                s = Left(s, (n - 1))
            End If
            ' RTrim removes any spaces left at the end before the line is printed.
            s = RTrim(s)
            PrintLine(fnum, s)
        End If


    End Sub



End Module
