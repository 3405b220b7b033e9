' Builds one separator-delimited text line of hourly output for a single day and hour, with the
' columns the user picked placed in the order the user gave them. ComposeLine walks the output
' positions 1 to useranz and, for each position, scans the 45 parameter slots of paramx.fd to find
' the parameters mapped there. It then formats each value from arrays indexed by (day of year,
' hour). Unit indexes for radiation, temperature, wind and pressure pick a conversion helper and a
' number format for each field. Every emitted field ends with Trennz, and the last separator is
' cut off before the line is returned.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.Sonne
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' m, dofy, dofm and hi are zero-based and are printed plus one. ts is a time value that field
    ''' 7 wraps into range. shf and flneigdeg choose between two sets of radiation arrays for fields
    ''' 11 to 13. yearx, latitude, longitude, altitude, IZZone and IZRM are read from outside the
    ''' parameter list. The result is an empty string when no parameter is mapped to any position
    ''' from 1 to useranz.
    ''' </summary>
    Function ComposeLine(ByVal m As Short, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal flneigdeg As Single, ByVal strahlindex As Short, ByVal druckindex As Short, ByVal tempindex As Short, ByVal windindex As Short, ByVal shf As Boolean, ByVal ts As Single, ByVal hi As Short, ByVal dofm As Short, ByVal dofy As Short) As String
        Dim sr As String
        ' a accumulates the whole line and starts empty, so a selection that matches nothing ends
        ' as "".
        Dim a As String = ""
        Dim i As Short, j As Short, l As Short
        ' g0Value holds the value of field 19 so it can be clamped without touching the g0h array.
        Dim g0Value As Single

        ' j is the output column position, so columns come out in the order set by paramx.fd and
        ' not by slot order. If useranz is below 1, the loop body never runs.
        For j = 1 To useranz
            ' Every position rescans all 45 slots. A slot whose fd value is 0 or larger than
            ' useranz is never printed. Two slots sharing one position are both printed, in slot
            ' order.
            For i = 0 To 44

                ' fd(i) holds the output position assigned to slot i.
                If paramx.fd(i) = j Then
                    ' sr is reset for each match, so fields 1 to 8, which append straight to a,
                    ' add nothing more when sr is appended after the Select.
                    sr = ""

                    ' Select Case True runs the first case whose expression is True. i + 1 turns
                    ' the zero-based slot into a 1-based parameter number, so slot 0 is parameter
                    ' 1 and slot 44 is parameter 45.
                    Select Case True

                        Case i + 1 = 1
                            ' Str puts a leading space before non-negative numbers, so fields 1 to
                            ' 6 begin with a blank.
                            a = a & Str(yearx) & Trennz

                        Case i + 1 = 2
                            ' dofy is zero-based, so the first day of the year is printed as 1.
                            a = a & Str(dofy + 1) & Trennz
                        Case i + 1 = 3
                            'Mon
                            a = a & Str(m + 1) & Trennz
                        Case i + 1 = 4
                            'Tag des Monats 1..31
                            a = a & Str(dofm + 1) & Trennz
                        Case i + 1 = 5
                            'Stunde 1...24
                            a = a & Str(hi + 1) & Trennz
                        Case i + 1 = 6
                            ' The hour of the year counts from 1. For example, dofy = 2 and hi = 5
                            ' give 5 + 48 + 1 = 54.
                            a = a & Str(hi + dofy * 24 + 1) & Trennz
                        Case i + 1 = 7
                            ' ts is shifted by 24 at most once. For example, -1.5 becomes 22.5 and
                            ' 25.25 becomes 1.25, while 0 and 24 stay unchanged. A value below -24
                            ' or above 48 would stay outside the 0 to 24 range.
                            If ts < 0 Then
                                a = a & KoTrm(ts + 24, 2) & Trennz
                            ElseIf ts > 24 Then
                                a = a & KoTrm(ts - 24, 2) & Trennz
                            Else
                                a = a & KoTrm(ts, 2) & Trennz
                            End If
                        Case i + 1 = 8
                            ' A negative result from hs_spez is printed as the literal " 0.0".
                            ' Otherwise hs_spez is evaluated a second time with the same arguments
                            ' and multiplied by 57.29577951 (180/π) to turn radians into degrees,
                            ' so 0.5236 prints as about 30.0.
                            If Sonne.hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True) < 0 Then
                                a = a & " 0.0" & Trennz
                            Else
                                a = a & KoTrm(hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True) * 57.29577951, 1) & Trennz
                            End If
                        Case i + 1 = 9
                            ' The radiation unit switch is repeated for fields 9 to 19, 33, 34 and
                            ' 39. Index 0 gives the raw value rounded to an integer by Format "0".
                            ' Index 1 gives UnitMJm2m1 passed to KoTrm with 3. Index 2 gives
                            ' UnitkJh as an integer, index 3 gives UnitBtu as an integer, and
                            ' index 4 gives UnitkWh passed to KoTrm with 3.
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(Gh(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(Gh(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(Gh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(Gh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(Gh(dofy, hi), -1, 0), 3) & Trennz
                                ' Any other strahlindex leaves sr empty, so both the field and its
                                ' separator are dropped and every later column shifts one place
                                ' left.
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 10
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(dh(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(dh(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(dh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(dh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(dh(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 11
                            Select Case True
                                Case strahlindex = 0
                                    ' shf selects the BMh array over Bm for field 11, in every
                                    ' unit branch.
                                    If shf = True Then
                                        sr = Format(BMh(dofy, hi), "0") & Trennz
                                    Else
                                        sr = Format(Bm(dofy, hi), "0") & Trennz
                                    End If
                                Case strahlindex = 1
                                    If shf = True Then
                                        sr = KoTrm(UnitMJm2m1(BMh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitMJm2m1(Bm(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case strahlindex = 2
                                    If shf = True Then
                                        sr = Format(UnitkJh(BMh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitkJh(Bm(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 3
                                    If shf = True Then
                                        sr = Format(UnitBtu(BMh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitBtu(Bm(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 4
                                    If shf = True Then
                                        sr = KoTrm(UnitkWh(BMh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitkWh(Bm(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 12
                            'gh bezogen auf ebene Flaeche oder auf Flaeche mit Neigung us Ausrichtung
                            Select Case True
                                Case strahlindex = 0
                                    ' The condition reduces to shf Or flneigdeg > 0. With shf
                                    ' False and flneigdeg 30, Gkh is printed. With shf False and
                                    ' flneigdeg 0 or negative, the code falls back to Gh.
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(Gkh(dofy, hi), "0") & Trennz
                                    Else
                                        sr = Format(Gh(dofy, hi), "0") & Trennz
                                    End If
                                Case strahlindex = 1
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = KoTrm(UnitMJm2m1(Gkh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitMJm2m1(Gh(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case strahlindex = 2
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(UnitkJh(Gkh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitkJh(Gh(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 3
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(UnitBtu(Gkh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitBtu(Gh(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 4
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = KoTrm(UnitkWh(Gkh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitkWh(Gh(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 13
                            'dh bezogen auf ebene Flaeche oder auf Flaeche mit Neigung
                            Select Case True
                                Case strahlindex = 0
                                    ' This follows the same rule as field 12: Dkh is printed when
                                    ' shf is True or the tilt is above 0, otherwise dh.
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(Dkh(dofy, hi), "0") & Trennz
                                    Else
                                        sr = Format(dh(dofy, hi), "0") & Trennz
                                    End If
                                Case strahlindex = 1
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = KoTrm(UnitMJm2m1(Dkh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitMJm2m1(dh(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case strahlindex = 2
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(UnitkJh(Dkh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitkJh(dh(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 3
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = Format(UnitBtu(Dkh(dofy, hi)), "0") & Trennz
                                    Else
                                        sr = Format(UnitBtu(dh(dofy, hi)), "0") & Trennz
                                    End If
                                Case strahlindex = 4
                                    If shf = True Or (Not shf And flneigdeg > 0) Then
                                        sr = KoTrm(UnitkWh(Dkh(dofy, hi), -1, 0), 3) & Trennz
                                    Else
                                        sr = KoTrm(UnitkWh(dh(dofy, hi), -1, 0), 3) & Trennz
                                    End If
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 14
                            'reflektierte Strahlung (Schneereflex) zugeh dh 
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(ird(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(ird(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(ird(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(ird(dofy, hi)), "0") & Trennz
                                ' Only field 14 also maps strahlindex -1 to the UnitkWh branch. In
                                ' every other radiation field, -1 falls to Case Else and the field
                                ' is dropped.
                                Case strahlindex = 4 Or strahlindex = -1
                                    sr = KoTrm(UnitkWh(ird(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 15
                            'reflektierte Strahlung (Schneereflex) vom Horizont
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(irv(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(irv(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(irv(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(irv(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(irv(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 16
                            'reflektierte Strahlung (Schneereflex) von Umgebung
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(iru(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(iru(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(iru(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(iru(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(iru(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 17
                            'rhody * Gh
                            Select Case True
                                Case strahlindex = 0
                                    ' rhody is indexed by day only, so one factor scales every
                                    ' hour of that day. The product is formed first and then
                                    ' converted to the chosen unit.
                                    sr = Format(rhody(dofy) * Gh(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(rhody(dofy) * Gh(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(rhody(dofy) * Gh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(rhody(dofy) * Gh(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(rhody(dofy) * Gh(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 18
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(rbil(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(rbil(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(rbil(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(rbil(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(rbil(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 19
                            'extraterrestrische Strahlung
                            ' negative Werte zu Nachtzeiten unnötig
                            g0Value = g0h(dofy, hi)
                            ' Negative values are clamped to 0 before the unit conversion, so
                            ' every unit branch prints zero for those hours.
                            If g0Value < 0 Then g0Value = 0
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(g0Value, "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(g0Value, -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(g0Value), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(g0Value), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(g0Value, -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 20
                            'Taverage air temperature deg C
                            Select Case True
                                Case tempindex = 0
                                    sr = KoTrm(ta(dofy, hi), 1) & Trennz
                                Case tempindex = 1
                                    sr = Format(Unit10m1(ta(dofy, hi)), "0") & Trennz
                                Case tempindex = 2
                                    sr = KoTrm(UnitF(ta(dofy, hi)), 1) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 21
                            'Dewpoint temperature (at 2 m above surface) deg C
                            Select Case True
                                Case tempindex = 0
                                    sr = KoTrm(td(dofy, hi), 1) & Trennz
                                Case tempindex = 1
                                    sr = Format(Unit10m1(td(dofy, hi)), "0") & Trennz
                                Case tempindex = 2
                                    sr = KoTrm(UnitF(td(dofy, hi)), 1) & Trennz
                                Case Else
                                    sr = ""
                            End Select

                        Case i + 1 = 22
                            'TatF
                            Select Case True
                                Case tempindex = 0
                                    sr = KoTrm(tatf(dofy, hi), 1) & Trennz
                                Case tempindex = 1
                                    sr = Format(Unit10m1(tatf(dofy, hi)), "0") & Trennz
                                Case tempindex = 2
                                    sr = KoTrm(UnitF(tatf(dofy, hi)), 1) & Trennz
                                Case Else
                                    sr = ""
                            End Select

                        Case i + 1 = 23
                            'rel humidity %
                            sr = Format(rh(dofy, hi), "0") & Trennz
                        Case i + 1 = 24
                            'weather condition
                            sr = Format(bew(dofy, hi), "0") & Trennz
                        Case i + 1 = 25
                            'Geschw
                            Select Case True
                                Case windindex = 0
                                    sr = KoTrm(ff(dofy, hi), 1) & Trennz
                                Case windindex = 1
                                    sr = Format(Unit10m1(ff(dofy, hi)), "0") & Trennz
                                Case windindex = 2
                                    sr = KoTrm(Unitkn(ff(dofy, hi)), 1) & Trennz
                                Case windindex = 3
                                    sr = KoTrm(Unitkmh(ff(dofy, hi)), 1) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 26
                            'Richtung
                            sr = Format(dd(dofy, hi), "0") & Trennz
                        Case i + 1 = 27
                            'Druck
                            Select Case True
                                ' druckindex 0 prints the value rounded to an integer. Index 1
                                ' prints UnitHg with two decimals, so 29.921 becomes "29.92". Any
                                ' other index drops the field.
                                Case druckindex = 0
                                    sr = Format(prs(dofy, hi), "0") & Trennz
                                Case druckindex = 1
                                    sr = Format(UnitHg(prs(dofy, hi)), "0.00") & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 28
                            'Sonnenazimut
                            sr = KoTrm(RadToDeg(azs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hi, True)), 1) & Trennz

                        Case i + 1 = 29
                            ' Fields 29 and 30 take no unit index and are rounded to integers.
                            sr = Format(ghlum(dofy, hi), "0") & Trennz
                        Case i + 1 = 30
                            sr = Format(dhlum(dofy, hi), "0") & Trennz

                        Case i + 1 = 31
                            'Tsurf
                            Select Case True
                                Case tempindex = 0
                                    sr = KoTrm(tsurf(dofy, hi), 1) & Trennz
                                Case tempindex = 1
                                    sr = Format(Unit10m1(tsurf(dofy, hi)), "0") & Trennz
                                Case tempindex = 2
                                    sr = KoTrm(UnitF(tsurf(dofy, hi)), 1) & Trennz
                                Case Else
                                    sr = ""
                            End Select

                        Case i + 1 = 32
                            ' Fields 32, 36, 37, 44 and 45 go through KoTrm with 1 and have no
                            ' unit option.
                            sr = KoTrm(mx(dofy, hi), 1) & Trennz
                        Case i + 1 = 33
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(gn2(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(gn2(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(gn2(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(gn2(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(gn2(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 34
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(bkz(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(bkz(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(bkz(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(bkz(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(bkz(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select
                        Case i + 1 = 35
                            ' The value is scaled by 1000 before integer rounding, so 0.0123
                            ' prints as "12". Field 42 does the same with guvb.
                            sr = Format(Guva(dofy, hi) * 1000.0!, "0") & Trennz
                        Case i + 1 = 36
                            'tprecp
                            sr = KoTrm(ppt(dofy, hi), 1) & Trennz
                        Case i + 1 = 37
                            sr = KoTrm(drr(dofy, hi), 1) & Trennz
                        Case i + 1 = 38
                            sr = Format(ghpar(dofy, hi), "0") & Trennz
                        Case i + 1 = 39
                            Select Case True
                                Case strahlindex = 0
                                    sr = Format(gn1(dofy, hi), "0") & Trennz
                                Case strahlindex = 1
                                    sr = KoTrm(UnitMJm2m1(gn1(dofy, hi), -1, 0), 3) & Trennz
                                Case strahlindex = 2
                                    sr = Format(UnitkJh(gn1(dofy, hi)), "0") & Trennz
                                Case strahlindex = 3
                                    sr = Format(UnitBtu(gn1(dofy, hi)), "0") & Trennz
                                Case strahlindex = 4
                                    sr = KoTrm(UnitkWh(gn1(dofy, hi), -1, 0), 3) & Trennz
                                Case Else
                                    sr = ""
                            End Select

                        Case i + 1 = 40
                            ' Fields 38, 40, 41 and 43 print their arrays rounded to integers,
                            ' with no unit choice.
                            sr = Format(sd(dofy, hi), "0") & Trennz
                        Case i + 1 = 41
                            'Snta
                            sr = Format(snta(dofy, hi), "0") & Trennz
                        Case i + 1 = 42
                            sr = Format(guvb(dofy, hi) * 1000.0!, "0") & Trennz
                        Case i + 1 = 43
                            sr = Format(pv(dofy, hi), "0") & Trennz
                        Case i + 1 = 44
                            sr = KoTrm(precw(dofy, hi), 1) & Trennz
                        Case i + 1 = 45
                            'tsky
                            sr = KoTrm(tsky(dofy, hi), 1) & Trennz

                    End Select

                    ' Fields 1 to 8 leave sr empty at this point, so only fields 9 to 45 add text
                    ' here.
                    a = a & sr
                End If
            Next i
        Next j

        ' Every non-empty field ends with Trennz, so cutting Len(Trennz) characters removes
        ' exactly the final separator. With Trennz as ";", " 5; 12;" becomes " 5; 12".
        l = Len(a)
        If l > 0 Then
            a = Left(a, l - Len(Trennz))
        Else
            ' This branch only applies when a is already empty, so the line stays "".
            a = ""
        End If
        ' RTrim removes trailing spaces only. The leading blank that Str adds to the first field
        ' is kept.
        a = RTrim(a)
        ComposeLine = a

    End Function


End Module
