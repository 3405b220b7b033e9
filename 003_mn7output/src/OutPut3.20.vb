' Builds the text of a monthly table: ComposeLegende writes a legend heading to an open file
' number and fills the shared LegLine array with one label line per selected output parameter,
' while ComposeMonLine returns one delimited row of values for a month. Both walk parameter slots
' 7 to 44 once for each rank from 1 to a count, taking a slot when paramx.fd holds that rank.
' Columns and legend lines therefore come out in rank order, with ties in slot order. Both pick
' tab or semicolon separators from SaveTemp and choose wording or units by stramonindex.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.Sonne

Partial Module OutPut3

    ''' <summary>
    ''' Returns j1, the number of legend lines filled, which sit in LegLine(1) to LegLine(j1);
    ''' LegLine(0) is cleared but not written here. No return type is declared, so the count comes
    ''' back as Object.
    ''' </summary>
    Public Function ComposeLegende(ByVal fnum As Short, ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal paramx As ModelData.mnd_class1.ParameterSet)

        Dim i As Short = 0
        Dim j As Short
        Dim j1 As Short

        Dim Groesse As Short = 0

        ' Called first, with the same index and flags, before any label reads HeaderPrefix or the
        ' suffix strings such as HorizontalSuffix and DhSuffix.
        SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

        ' Only the heading goes straight to file fnum; the label lines below are stored in LegLine
        ' and not written by this function.
        PrintLine(fnum, Sprache_output.translateX("Leg_Legende"))

        ' Fixed descriptions are fetched once before the loop; branches whose wording depends on
        ' stramonindex or shf fetch their own text inside it.
        Dim ssm As String = Sprache_output.translateX("chk_iru")
        Dim ssmr As String = Sprache_output.translateX("chk_ghr")
        Dim ssmt As String = Sprache_output.translateX("chk_Lufttemp")
        Dim ssmd As String = Sprache_output.translateX("chk_TaupTemp")
        Dim ssmf As String = Sprache_output.translateX("chk_FeuchtTemp")
        Dim ssmh As String = Sprache_output.translateX("chk_RH")
        Dim ssmb As String = Sprache_output.translateX("chk_BEW")
        Dim ssmff As String = Sprache_output.translateX("chk_Windg")
        Dim ssmdd As String = Sprache_output.translateX("chk_WindR")
        Dim ssmp As String = Sprache_output.translateX("chk_LuftDr")
        Dim ssmg As String = Sprache_output.translateX("chk_GHlum")
        Dim ssmg1 As String = Sprache_output.translateX("chk_DHlum")
        Dim ssmtk As String = Sprache_output.translateX("chk_Ts")
        Dim Mx As String = Sprache_output.translateX("chk_Mx")
        Mx = Sprache_output.translateX("chk_Mx")

        Dim ssmuvbf As String
        Dim ssmuvbf1 As String

        Dim ssmEx As String

        Dim s As String

        Dim ssmter As String = Sprache_output.translateX("leg_par")

        Dim Ssmsh As String = Sprache_output.translateX("param_Sd")

        ' translateX is also handed plain phrases as keys, here and in several entries below.
        Dim ss As String = Sprache_output.translateX("Snow depth")

        Dim sspv As String = Sprache_output.translateX("PV production")


        Dim st1 As String
        ' Tab when SaveTemp is set, otherwise a semicolon; it joins each label to its description,
        ' and most entries also end with it.
        If SaveTemp = True Then st1 = vbTab Else st1 = ";"

        ' Clears slots 0 to 41. Only 35 slot indices below add a line (8 to 26, 28, and 30 to 44),
        ' and each slot holds a single rank in fd, so j1 cannot pass 35 and stays inside the
        ' cleared range.
        For j = 0 To 41
            LegLine(j) = ""
        Next

        j1 = 0

        For k% = 1 To useranz

            For j = 7 To 44

                If paramx.fd(j) = k% Then

                    Select Case j

                        Case 8
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1

                            ' Indices 1 and 4 select the H-keyed wording, and every other value
                            ' selects the G-keyed wording; the same test recurs in the radiation
                            ' branches below.
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf = Sprache_output.translateX("Leg_H_Gh") Else ssmuvbf = Sprache_output.translateX("Leg_G_Gh")
                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":" & st1 & ssmuvbf & st1

                        Case 9
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then ssmEx = Sprache_output.translateX("Leg_H_Dh") Else ssmEx = Sprache_output.translateX("Leg_G_Dh")

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Dh" & DhSuffix & ":" & st1 & ssmEx & st1

                        Case 10
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' With shf set, the Bn description comes from the hor key variant; the
                            ' label itself stays Bn plus HorizontalSuffix either way.
                            If shf = True Then
                                If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf = Sprache_output.translateX("Leg_H_Bnhor") Else ssmuvbf = Sprache_output.translateX("Leg_G_Bnhor")
                            Else
                                If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf = Sprache_output.translateX("Leg_H_Bn") Else ssmuvbf = Sprache_output.translateX("Leg_G_Bn")
                            End If
                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Bn" & HorizontalSuffix & ":" & st1 & ssmuvbf & st1
                        Case 11
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf = Sprache_output.translateX("Leg_H_Gk") Else ssmuvbf = Sprache_output.translateX("Leg_G_Gk")

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Gk" & HorizontalSuffix & ":" & st1 & ssmuvbf

                        Case 12
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf = Sprache_output.translateX("Leg_H_Dk") Else ssmuvbf = Sprache_output.translateX("Leg_G_Dk")

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Dk" & HorizontalSuffixDh & ":" & st1 & ssmuvbf

                        Case 13
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' Longwave and net-balance entries use fixed labels such as H_Lin or
                            ' G_Lin, built without HeaderPrefix.
                            If stramonindex = 1 Or stramonindex = 4 Then
                                s = Sprache_output.translateX("Leg_H_Lin")
                                LegLine(j1) = LegLine(j1) & "H_Lin:" & st1 & s
                            Else
                                s = Sprache_output.translateX("Leg_G_Lin")
                                LegLine(j1) = LegLine(j1) & "G_Lin:" & st1 & s
                            End If

                        Case 14
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then

                                s = Sprache_output.translateX("Leg_H_Lv")
                                LegLine(j1) = LegLine(j1) & "H_Lv:" & st1 & s
                            Else
                                s = Sprache_output.translateX("Leg_G_Lv")
                                LegLine(j1) = LegLine(j1) & "G_Lv:" & st1 & s

                            End If

                        Case 15
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then

                                s = Sprache_output.translateX("Leg_H_Lup")
                                LegLine(j1) = LegLine(j1) & "H_Lup:" & st1 & s
                            Else
                                s = Sprache_output.translateX("Leg_G_Lup")
                                LegLine(j1) = LegLine(j1) & "G_Lup:" & st1 & s

                            End If
                        Case 16
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then

                                ' The H branch looks this phrase up with translate, while the G
                                ' branch uses translateX.
                                ssmuvbf1 = Sprache_output.translate("Global radiation reflected from ground")
                                LegLine(j1) = LegLine(j1) & "H_Ghr:" & st1 & ssmuvbf1
                            Else
                                ssmuvbf1 = Sprache_output.translateX("Global radiation reflected from ground")
                                LegLine(j1) = LegLine(j1) & "G_GHr:" & st1 & ssmuvbf1

                            End If

                        Case 17
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then

                                s = Sprache_output.translateX("Leg_H_R")
                                LegLine(j1) = LegLine(j1) & "H_R:" & st1 & s & st1
                            Else
                                s = Sprache_output.translateX("Leg_G_R")
                                LegLine(j1) = LegLine(j1) & "G_R:" & st1 & s & st1

                            End If


                        Case 18
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf1 = Sprache_output.translateX("Leg_H_Go") Else ssmuvbf1 = Sprache_output.translateX("Leg_G_Go")

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Go" & HorizontalSuffix & ":" & st1 & ssmuvbf1 & st1


                        Case 19
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' Meteorological entries use fixed labels with no H or G prefix, and
                            ' their descriptions come from the strings fetched before the loop.
                            LegLine(j1) = LegLine(j1) & "Ta:" & st1 & ssmt & st1


                        Case 20
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Td:" & st1 & ssmd & st1

                        Case 21
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Tp:" & st1 & ssmf & st1

                        Case 22
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "RH:" & st1 & ssmh & st1

                        Case 23
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "N:" & st1 & ssmb & st1

                        Case 24
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "FF:" & st1 & ssmff & st1

                        Case 25
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' Some labels, this one among them, carry a space after the colon
                            ' before the separator.
                            LegLine(j1) = LegLine(j1) & "DD: " & st1 & ssmdd & st1

                        Case 26
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "p: " & st1 & ssmp & st1

                        Case 28
                            Groesse = Groesse + 1  'ghlum
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Lg: " & st1 & ssmg & st1

                        Case 30
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Ts: " & st1 & ssmtk & st1

                        Case 31
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Mx: " & st1 & Mx & st1

                        Case 32
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' The axis wording is appended in English after the translated text,
                            ' so it is the same in every language.
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf1 = Sprache_output.translateX("Leg_H_Gn") & ", 2 axis" Else ssmuvbf1 = Sprache_output.translateX("Leg_G_Gn") & ", 2 axis"

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Gn2" & HorizontalSuffix & ":" & st1 & ssmuvbf1 & st1

                        Case 33
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf1 = Sprache_output.translateX("Leg_H_Bh") Else ssmuvbf1 = Sprache_output.translateX("Leg_G_Bh")

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Bh" & HorizontalSuffix & ":" & st1 & ssmuvbf1 & st1
                        Case 34
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ssmuvbf1 = Sprache_output.translateX("UVA radiation band")

                            LegLine(j1) = LegLine(j1) & "UVA:" & st1 & ssmuvbf1 & st1

                        Case 35
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ssmuvbf1 = Sprache_output.translateX("Param_rr")
                            LegLine(j1) = LegLine(j1) & "RR:" & st1 & ssmuvbf1 & st1

                        Case 36
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ssmuvbf1 = Sprache_output.translateX("Leg_dr")
                            LegLine(j1) = LegLine(j1) & "D-RR:" & st1 & ssmuvbf1 & st1

                        Case 37
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "PAR:" & st1 & ssmter & st1
                        Case 38
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ' As with Gn2, the axis text is appended untranslated after the
                            ' looked-up description.
                            If stramonindex = 1 Or stramonindex = 4 Then ssmuvbf1 = Sprache_output.translateX("Leg_H_Gn") & ", 1 axis N-S" Else ssmuvbf1 = Sprache_output.translateX("Leg_G_Gn") & ", 1 axis N-S"

                            LegLine(j1) = LegLine(j1) & HeaderPrefix & "Gn1" & HorizontalSuffix & ":" & st1 & ssmuvbf1 & st1

                        Case 39
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Sd:" & st1 & Ssmsh & st1

                        Case 40
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Snd:" & st1 & ss & st1

                        Case 41
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            ssmuvbf1 = Sprache_output.translateX("UVB radiation band")
                            LegLine(j1) = LegLine(j1) & "UVB:" & st1 & ssmuvbf1 & st1
                        Case 42
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "PV:" & st1 & sspv & st1
                        Case 43
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "PrecW:" & st1 & Sprache_output.translateX("Precipitable water") & st1
                        Case 44
                            Groesse = Groesse + 1
                            i = i + 1
                            j1 = j1 + 1
                            LegLine(j1) = LegLine(j1) & "Tsky:" & st1 & Sprache_output.translateX("Sky temperature") & st1
                    End Select
                End If

            Next
        Next k%

        ' With no slot ranked, j1 stays 0.
        Return j1

    End Function

    ''' <summary>
    ''' Returns the row for index m: the month name from monname(m), then one field per ranked slot,
    ''' in the same rank order as the legend, separated by st1. Values come from module-level arrays
    ''' indexed by m and pass through MathHelpers converters chosen by stramonindex, tempindex or
    ''' WindIndex. Here the rank count is the useranz argument, not the module value.
    ''' </summary>
    Public Function ComposeMonLine(ByVal m As Short, ByVal useranz As Short, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal WindIndex As Short, ByVal shf As Boolean, ByVal FlNeigDeg As Single, ByVal paramx As ModelData.mnd_class1.ParameterSet) As String
        Dim i As Short
        Dim m1 As String

        Dim n As Short
        Dim n1 As Short
        Dim n2 As Short

        ' zf holds the formatted fields at 0 to i. Each of the 38 slots 7 to 44 matches at most
        ' one rank, so i ends at 37 or lower, inside the 40 entries.
        Dim zf(39) As String
        Dim hstr As String

        Dim st1 As String

        If SaveTemp = True Then st1 = vbTab Else st1 = ";"

        ' Starting at -1 puts the first match in zf(0); after the loops, i is the index of the
        ' last field, or -1 if nothing matched.
        i = -1
        m1 = monname(m) & st1
        ' MonZeile(m) receives only the month name and separator here; the fields are appended to
        ' m1 alone, which is what gets returned.
        MonZeile(m) = monname(m) & st1


        For n = 1 To useranz

            ' Same rank-then-slot order as ComposeLegende, so the columns line up with its legend
            ' lines for every slot that has a legend branch.
            For n1 = 7 To 44

                If paramx.fd(n1) = n Then
                    Select Case n1


                        Case 7      'hs

                            i = i + 1
                            Dim ss As Single
                            ss = 0
                            Dim ss1 As Short = 0

                            ' Mean sun height: hs_spez is evaluated for hours 0 to 23 of each day,
                            ' and only positive values are summed and counted. For m below 12 the
                            ' days are those of month m; any other m takes all twelve months.
                            If m < 12 Then

                                For n9 As Short = 0 To DaysPM(m) - 1
                                    ' Day of year is the day within the month plus tnr for row m+1
                                    ' and column sy(m+1). dofy is module-level, so the last day
                                    ' computed stays in it after this branch.
                                    dofy = n9 + tnr(m + 1, sy(m + 1))
                                    For n2 = 0 To 23
                                        ' When the first call is positive, hs_spez is called again
                                        ' to add its value, which relies on both calls returning
                                        ' the same result for the same arguments.
                                        If hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, n2, True) > 0 Then ss = ss + hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, n2, True) : ss1 = ss1 + 1
                                    Next
                                Next
                            Else

                                ' Whole-year branch: each of the months 0 to 11 uses its own day
                                ' count and tnr row, so the mean covers every positive hour of the
                                ' year.
                                For n9 As Short = 0 To 11
                                    For n9a As Short = 0 To DaysPM(n9) - 1
                                        dofy = n9a + tnr(n9 + 1, sy(n9 + 1))
                                        For n2 = 0 To 23
                                            If hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, n2, True) > 0 Then ss = ss + hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, n2, True) : ss1 = ss1 + 1
                                        Next
                                    Next
                                Next
                            End If

                            ' Hours with the sun at or below the horizon stay out of the mean;
                            ' with none, the field is 0 rather than a division by zero.
                            If ss1 > 0 Then ss = ss / ss1 Else ss = 0

                            ' 57.29577951 is 180/π, turning the mean from radians to degrees; for
                            ' example, a mean of 0.5 gives 28.6479 before KoTrm.
                            zf(i) = KoTrm(57.29577951# * ss, 1)


                        Case 8      'ghi
                            i = i + 1

                            ' Radiation values go through UniGX together with m, the unit choice
                            ' stramonindex and the day count DaysPM(m) of that month.
                            zf(i) = MathHelpers.UniGX(GlobalHorizontal(m), m, stramonindex, DaysPM(m))


                        Case 9      'dhi
                            i = i + 1

                            zf(i) = MathHelpers.UniGX(DhMonth(m), m, stramonindex, DaysPM(m))

                        Case 10      'Bn
                            i = i + 1

                            ' shf picks the BmhMonth series instead of BmMonth, matching the Bn
                            ' legend wording that shf also selects.
                            If shf = True Then
                                zf(i) = MathHelpers.UniGX(BmhMonth(m), m, stramonindex, DaysPM(m))
                            Else
                                zf(i) = MathHelpers.UniGX(BmMonth(m), m, stramonindex, DaysPM(m))
                            End If


                        Case 11      'bh/bn
                            i = i + 1

                            ' A tilt FlNeigDeg above 0 reports the tilted-plane series gkmonth. A
                            ' tilt of 0 or below falls back to a horizontal series: ghhmonth when
                            ' shf is set, otherwise GlobalHorizontal.
                            If FlNeigDeg > 0 Then
                                zf(i) = MathHelpers.UniGX(gkmonth(m), m, stramonindex, DaysPM(m))
                            Else

                                If shf = True Then
                                    zf(i) = MathHelpers.UniGX(ghhmonth(m), m, stramonindex, DaysPM(m))
                                Else
                                    zf(i) = MathHelpers.UniGX(GlobalHorizontal(m), m, stramonindex, DaysPM(m))
                                End If
                            End If

                        Case 12      'dh/dn
                            i = i + 1

                            ' Same choice as the slot above for the diffuse part: DkMonth on a
                            ' tilt above 0, otherwise dhhmonth or DhMonth depending on shf.
                            If FlNeigDeg > 0 Then
                                zf(i) = MathHelpers.UniGX(DkMonth(m), m, stramonindex, DaysPM(m))
                            Else

                                If shf = True Then
                                    zf(i) = MathHelpers.UniGX(dhhmonth(m), m, stramonindex, DaysPM(m))
                                Else
                                    zf(i) = MathHelpers.UniGX(DhMonth(m), m, stramonindex, DaysPM(m))
                                End If
                            End If
                        Case 13      'LWin
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(irdmon(m), m, stramonindex, DaysPM(m))
                            ' Only when writing with tabs is this field cut to its first 9
                            ' characters.
                            If SaveTemp = True Then zf(i) = Left(zf(i), 9)
                        Case 14      'LWv
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(irvmon(m), m, stramonindex, DaysPM(m))
                        Case 15      'Iru
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(irumon(m), m, stramonindex, DaysPM(m))
                        Case 16      'Gr
                            i = i + 1
                            ' Ground-reflected radiation is the remainder of the net balance:
                            ' GlobalHorizontal + irdmon − irumon − rbilmon. For example, 100 + 300
                            ' − 350 − 40 = 10, which then passes through UniGX like the other
                            ' radiation values.
                            zf(i) = MathHelpers.UniGX(-rbilmon(m) - irumon(m) + irdmon(m) + GlobalHorizontal(m), m, stramonindex, DaysPM(m))
                        Case 17      'R-net
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(rbilmon(m), m, stramonindex, DaysPM(m))
                        Case 18      'Go
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(ghex(m), m, stramonindex, DaysPM(m))
                        Case 19      'tt
                            i = i + 1
                            ' Temperatures use UniTX with tempindex. Wind at slot 24 uses UniFX
                            ' with WindIndex, and pressure at slot 26 uses UniPX with no unit
                            ' index.
                            zf(i) = MathHelpers.UniTX(AirTemperature(m), tempindex)
                        Case 20      'td
                            i = i + 1
                            zf(i) = MathHelpers.UniTX(tdi(m), tempindex)
                        Case 21      'tp
                            i = i + 1
                            zf(i) = MathHelpers.UniTX(tpsi(m), tempindex)
                        Case 22      'RH
                            i = i + 1
                            ' Humidity, slot 23 and slot 25 values are rounded to whole numbers by
                            ' Format with "0", without a unit converter.
                            zf(i) = Format(RelativeHumidity(m), "0")
                        Case 23      'N
                            i = i + 1
                            zf(i) = Format(BeamIrradiance(m), "0")
                        Case 24      'ff
                            i = i + 1
                            zf(i) = MathHelpers.UniFX(WindSpeed(m), WindIndex)
                        Case 25      'dd
                            i = i + 1
                            zf(i) = Format(DegreeDays(m), "0")
                        Case 26      ' pp
                            i = i + 1
                            zf(i) = MathHelpers.UniPX(PressureMonthly(m))
                        Case 27      'Präsenz
                            i = i + 1
                            ' Slot 27 always writes the literal 0, but it still takes a column.
                            zf(i) = "0"
                        Case 28      'Ghlum
                            i = i + 1
                            zf(i) = Format(ghlumm(m), "0")
                        Case 29      'Dhlum
                            i = i + 1
                            zf(i) = Format(dhlumm(m), "0")

                        Case 30      'Te
                            i = i + 1
                            zf(i) = MathHelpers.UniTX(tsi(m), tempindex)
                        Case 31      'Mx
                            i = i + 1
                            ' Mx, rain, Drr, PAR, snow depth and precipitable water go through
                            ' KoTrm with 1 instead of a unit helper.
                            zf(i) = KoTrm(mxmon(m), 1)
                        Case 32     'Gn2
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(Gn2Month(m), m, stramonindex, DaysPM(m))
                        Case 33     'Bh
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(bkmonth(m), m, stramonindex, DaysPM(m))


                        Case 34     'UVA
                            i = i + 1
                            ' UVA, and UVB at slot 41, are multiplied by 1000 before UnitkWh,
                            ' which also gets m and the day count; the result is rounded to a
                            ' whole number.
                            zf(i) = Format(MathHelpers.UnitkWh(Guvam(m) * 1000.0F, m, DaysPM(m)), "0")


                        Case 35     'Regen
                            i = i + 1
                            zf(i) = KoTrm(Precipitation(m), 1)
                        Case 36     'Drr
                            i = i + 1
                            zf(i) = KoTrm(drrmon(m), 1)
                        Case 37     'PAR
                            i = i + 1
                            zf(i) = KoTrm(ghparm(m), 1)
                        Case 38     'Gn1
                            i = i + 1
                            zf(i) = MathHelpers.UniGX(Gn1Month(m), m, stramonindex, DaysPM(m))

                        Case 39     'SD > 5
                            i = i + 1
                            ' Slot 39 picks its series in this order: sdich when SHFGT5 is set,
                            ' else sdi when STyp is 1 and DRYNr is below 23, else sdic.
                            If SHFGT5 = True Then
                                zf(i) = Format(sdich(m), "0")
                            Else
                                If STyp = 1 And DRYNr < 23 Then
                                    zf(i) = Format(sdi(m), "0")
                                Else
                                    zf(i) = Format(sdic(m), "0")
                                End If
                            End If

                        Case 40     'Snowdepth
                            i = i + 1
                            zf(i) = KoTrm(snowmon(m), 1)

                        Case 41     'GUV b weighted
                            i = i + 1
                            zf(i) = Format(MathHelpers.UnitkWh(guvbm(m) * 1000.0F, m, DaysPM(m)), "0")

                        Case 42     'Photovoltik
                            i = i + 1
                            zf(i) = Format(pvm(m), "0")

                        Case 43     'Precipitable water
                            i = i + 1
                            zf(i) = KoTrm(precwmon(m), 1)

                        Case 44
                            i = i + 1
                            zf(i) = MathHelpers.UniTX(tskymon(m), tempindex)
                    End Select
                End If
            Next
        Next

        ' Every field except the last gets a trailing separator. A field ending in "c" is cut to
        ' its first 9 characters and trimmed, and it gets two separators, which leaves an empty
        ' column after it. With ";", "1234.5   c" becomes "1234.5;;", while " 12.3" becomes
        ' "12.3;".
        For n = 0 To i - 1

            If Right(zf(n), 1) = "c" Then
                hstr = Trim(Left(zf(n), 9))
                m1 = m1 & hstr & st1 & st1
            Else
                m1 = m1 & Trim(zf(n)) & st1
            End If

        Next

        ' The last field gets no trailing separator, and the same "c" cut applies. This step
        ' is skipped when i is -1, which means no matched parameter.
        If i >= 0 Then
            If Right(zf(i), 1) = "c" Then
                hstr = Trim(Left$(zf(i), 9))
                m1 = m1 & hstr
            Else
                m1 = m1 & Trim(zf(i))
            End If
        End If

        ' With no ranked slot, the row is just the month name followed by one separator.
        Return m1

    End Function

End Module
