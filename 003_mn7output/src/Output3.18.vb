' Writes three text exports of weather data that is already held at module level: a monthly
' summary table with a legend, an hourly file with fixed columns, and a short header file with a
' .doe extension. Each value passes through a UnitF, Unitkn, UnitHg or UnitBtu helper before it is
' formatted. The monthly and hourly arrays, the station coordinates and yearx must all be filled
' before any of these methods runs. Each method takes a free file number, writes to it line by
' line and closes it. On an exception it closes the handle and throws a new Exception that carries
' only the original message.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers


Partial Module OutPut3


    ''' <summary>
    ''' Writes the monthly table to monsavename. SetHorMaxComm and SetBeginEndSign run before the
    ''' table, so anything they set up is in place when the rows are built. Most of the long
    ''' parameter list is passed on to SetHorMaxComm and onlyXstationSv and is not read here.
    ''' </summary>
    Sub DOEMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short,
ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short,
                        ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)


        Dim x As Short
        Dim p1 As Short
        Dim tgh As String
        Dim tghhor As String
        Dim tdh As String
        Dim tdhhor As String
        Dim tbn As String
        Dim tbnhor As String
        Dim tff As String
        Dim tdd As String
        Dim tta As String
        Dim ttp As String
        Dim tpr As String
        Dim ttd As String
        Dim tna As String

        Dim bem_sep As String
        Dim strint As String

        ' All columns in the table and its header are separated by tabs, so spreadsheet tools can
        ' split them.
        bem_sep = vbTab
        Try

            ' FreeFile gives an unused file number. The same number x is closed on the success
            ' path and in the Catch block.
            x = FreeFile()
            FileOpen(x, monsavename, OpenMode.Output)

            strint = "prn_Auswertungstd"
            ' strint is printed straight after this call, so whatever text Menue_Bezeichnung
            ' leaves in it becomes the heading line.
            Menue_Bezeichnung(strint)
            PrintLine(x, "")
            PrintLine(x, strint)
            PrintLine(x, "")

            SetHorMaxComm(x, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) labels the header row, and monname(0) to monname(12) label the 13 data
            ' rows below. The radiation headers take HeaderPrefix and the horizontal suffixes, so
            ' they match the data source that shf selects.
            PrintLine(x, monname(13) & bem_sep & "Ta" & bem_sep & "Tp" & bem_sep & "Td" & bem_sep & "DD" & bem_sep & "FF" & bem_sep & "p" & bem_sep & "N" & bem_sep & HeaderPrefix & "Gh" & HorizontalSuffix & bem_sep & HeaderPrefix & "Bn" & HorizontalSuffix & bem_sep & HeaderPrefix & "Dh" & HorizontalSuffixDh)
            PrintLine(x, "")
            ' Writes 13 rows, for indexes 0 to 12, of each monthly array. Temperatures, degree
            ' days, pressure and the three radiation columns are rounded to whole numbers. Wind
            ' speed goes through KoTrm with 1.
            For p1 = 0 To 12
                If shf Then
                    ' When shf is set, the radiation columns come from ghhmonth, BmhMonth and
                    ' dhhmonth instead of GlobalHorizontal, BmMonth and DhMonth. The legend below
                    ' switches its labels on the same flag. Pressure is multiplied by 100 to match
                    ' the "1/100 inch Hg" unit line, so 29.92 is written as 2992.
                    PrintLine(x, monname(p1) & bem_sep & Format(UnitF(AirTemperature(p1)), "0") & bem_sep & Format(UnitF(tpsi(p1)), "0") & bem_sep & Format(UnitF(tdi(p1)), "0") & bem_sep & Format(DegreeDays(p1), "0") & bem_sep & KoTrm(Unitkn(WindSpeed(p1)), 1) & bem_sep & Format(UnitHg(PressureMonthly(p1)) * 100, "0") & bem_sep & Format(BeamIrradiance(p1), "0") & bem_sep & Format(UnitBtu(ghhmonth(p1)), "0") & bem_sep & Format(UnitBtu(BmhMonth(p1)), "0") & bem_sep & Format(UnitBtu(dhhmonth(p1)), "0"))
                Else
                    PrintLine(x, monname(p1) & bem_sep & Format(UnitF(AirTemperature(p1)), "0") & bem_sep & Format(UnitF(tpsi(p1)), "0") & bem_sep & Format(UnitF(tdi(p1)), "0") & bem_sep & Format(DegreeDays(p1), "0") & bem_sep & KoTrm(Unitkn(WindSpeed(p1)), 1) & bem_sep & Format(UnitHg(PressureMonthly(p1)) * 100, "0") & bem_sep & Format(BeamIrradiance(p1), "0") & bem_sep & Format(UnitBtu(GlobalHorizontal(p1)), "0") & bem_sep & Format(UnitBtu(BmMonth(p1)), "0") & bem_sep & Format(UnitBtu(DhMonth(p1)), "0"))
                End If
                ' Adds a blank line after the last row, index 12, so it stands apart from the rows
                ' above it.
                If p1 = 12 Then
                    PrintLine(x, "")
                End If
            Next p1
            PrintLine(x, "")
            PrintLine(x, "================================================================================")
            PrintLine(x, "")
            PrintLine(x, translate("Leg_Legende"))

            tgh = translateX("Leg_G_Gh")
            tghhor = translateX("Leg_G_Ghhor")
            tdh = translateX("Leg_G_Dh")
            tdhhor = translateX("Leg_G_Dhhor")

            tbn = translateX("Leg_G_Bn")
            tbnhor = translateX("Leg_G_Bnhor")

            tdd = translateX("chk_WindR")
            tff = translateX("chk_Windg")
            ttd = translateX("chk_TaupTemp")
            ttp = translateX("chk_FeuchtTemp")
            tna = translateX("chk_BEW")
            tpr = translateX("chk_LuftDr")
            tta = translateX("chk_Lufttemp")

            PrintLine(x, "")
            PrintLine(x, TAB(0), "Ta:", TAB(12), tta, TAB(40), "Tp:", TAB(48), ttp)
            PrintLine(x, TAB(0), "Td:", TAB(12), ttd, TAB(40), "DD:", TAB(48), tdd)
            PrintLine(x, TAB(0), "FF:", TAB(12), tff, TAB(40), "p:", TAB(48), tpr)
            PrintLine(x, TAB(0), "N:", TAB(12), tna)

            ' The legend follows the same shf choice as the data rows, so the labels match the
            ' columns that were written.
            If shf = True Then
                PrintLine(x, TAB(0), "Ghhor:", TAB(12), tghhor)
                PrintLine(x, TAB(0), "Bhhor:", TAB(12), tbnhor)
                PrintLine(x, TAB(0), "Dhhor:", TAB(12), tdhhor)
            Else
                PrintLine(x, TAB(0), "Gh:", TAB(12), tgh)
                PrintLine(x, TAB(0), "Bn:", TAB(12), tbn)
                PrintLine(x, TAB(0), "Dh:", TAB(12), tdh)
            End If

            PrintLine(x, "")

            strint = "Strahlungin"
            Menue_Bezeichnung(strint)
            ' These unit lines are fixed text. They describe the columns only as long as the Unit*
            ' conversions above produce those units.
            PrintLine(x, strint & "  [btu/ft² h]")

            strint = "Temperaturin"
            Menue_Bezeichnung(strint)
            PrintLine(x, strint & "  [°F]")

            strint = "Druckin"
            Menue_Bezeichnung(strint)
            PrintLine(x, strint & "  [1/100 inch Hg]")

            strint = "Windgeschwin"
            Menue_Bezeichnung(strint)
            PrintLine(x, strint & "  [kt]")

            ' The file is closed before onlyXstationSv receives the same path, so that call sees
            ' the finished table.
            FileClose(x)
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

            Exit Sub

        Catch e As Exception
            ' Only the message is kept. The new Exception does not keep the original exception's
            ' type or stack trace.
            Dim errorText As String = e.Message
            FileClose(x)
            Throw New Exception(errorText)
        End Try
    End Sub


    ''' <summary>
    ''' Writes one fixed-column line for every hour of the year to hoursavename. The lines run month
    ''' by month, day by day and hour by hour. Each line holds a station code, weather fields, three
    ''' radiation fields and a date stamp.
    ''' </summary>
    Sub DOEOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As mnd_class1.ParameterSet, ByVal strahlindex As Short, ByVal styp As Short, ByVal sindex As Long)
        Dim x As Short
        Static CachedLabels(3) As String

        Dim dateStamp As String

        Dim monthz As Short
        Dim monthNumber As String
        Dim jstr As String
        Dim kstr As String
        Dim tastr As String
        Dim tpstr As String
        Dim tdstr As String
        Dim ddstr As String
        Dim ffstr As String
        Dim prstr As String
        Dim benstr As String
        Dim bench125str As String
        Dim bench0625str As String
        Dim bench05str As String
        Dim lstr As String
        Dim deli As String
        Dim ghstr As String
        Dim bnstr As String
        Dim dhstr As String
        Dim radqualstr As String
        Dim jj As Integer
        Dim l As Integer
        CachedLabels(0) = ""
        CachedLabels(1) = " "
        CachedLabels(2) = "  "
        CachedLabels(3) = "   "


        ' For station types 1, 2, 3 and 10 the station index is written as the line code. Every
        ' other type gets the fixed code "99".
        If (styp = 1) Or (styp = 2) Or (styp = 3) Or styp = 10 Then
            deli = sindex
        Else
            deli = "99"
        End If
        Try
            x = FreeFile()
            FileOpen(x, hoursavename, OpenMode.Output)

            ' dpm and dofy are not declared in this method, so this loop overwrites values shared
            ' with the rest of the module.
            For monthz = 0 To 11
                dpm = DaysPM(monthz)

                For jj = 0 To dpm - 1
                    ' tnr gives the starting offset for the month and year kind returned by sy.
                    ' Adding the day index jj gives the row for this day in the hourly arrays.
                    dofy = jj + tnr(monthz + 1, sy(monthz + 1))

                    For l = 0 To 23

                        tastr = LnTrm(Format(UnitF(ta(dofy, l)), "0"), 3)
                        tpstr = LnTrm(Format(UnitF(tatf(dofy, l)), "0"), 3)
                        tdstr = LnTrm(Format(UnitF(td(dofy, l)), "0"), 3)
                        ddstr = Format(dd(dofy, l), "0")
                        ddstr = LnTrm(ddstr, 3)
                        ffstr = Format(Unitkn(ff(dofy, l)), "0")
                        ffstr = LnTrm(ffstr, 3)
                        ' Pressure is scaled to hundredths. Results shorter than 4 characters get
                        ' one leading space, so 998 becomes " 998" and keeps the column width.
                        prstr = Format(UnitHg(prs(dofy, l)) * 100, "0")

                        If Len(Trim(prstr)) < 4 Then
                            prstr = " " & prstr
                        End If
                        benstr = Format(bew(dofy, l), "0")
                        ' Writes bew unchanged, then scaled by 1.25, 0.625 and 0.5. Only the 1.25
                        ' and 0.625 values are padded to two characters. For bew 8 this gives "8",
                        ' "10", " 5" and "4".
                        bench125str = Format(bew(dofy, l) * 1.25, "0")
                        If Len(Trim(bench125str)) < 2 Then
                            bench125str = " " & bench125str
                        End If
                        bench0625str = Format(bew(dofy, l) * 0.625, "0")

                        If Len(Trim(bench0625str)) < 2 Then
                            bench0625str = " " & bench0625str
                        End If
                        bench05str = Format(bew(dofy, l) * 0.5, "0")

                        ' Line layout depends on each field keeping its width. LnTrm sets the
                        ' width of the temperature, wind, direction and radiation fields, and the
                        ' padding above sets the width of the others.
                        lstr = tastr & tpstr & tdstr & ddstr & ffstr & prstr & benstr & bench125str & bench0625str & bench05str

                        ' Month, day and hour are each padded to two characters, and hour is
                        ' counted from 1 to 24. For example, hour index 0 of 5 March gives yearx
                        ' followed by " 3", " 5" and " 1".
                        monthNumber = CStr(monthz + 1)
                        If Len(Trim(monthNumber)) < 2 Then
                            monthNumber = " " & monthNumber
                        End If
                        jstr = CStr(jj + 1)
                        If Len(Trim(jstr)) < 2 Then
                            jstr = " " & jstr
                        End If
                        kstr = CStr(l + 1)
                        If Len(Trim(kstr)) < 2 Then
                            kstr = " " & kstr
                        End If

                        dateStamp = yearx & monthNumber & jstr & kstr

                        ' shf picks the hourly Gkh, BMh and Dkh arrays instead of Gh, Bm and dh,
                        ' the same choice DOEMonSave makes for its monthly columns.
                        If shf Then
                            ghstr = Format(UnitBtu(Gkh(dofy, l)), "0")
                            bnstr = Format(UnitBtu(BMh(dofy, l)), "0")
                            dhstr = Format(UnitBtu(Dkh(dofy, l)), "0")
                        Else
                            ghstr = Format(UnitBtu(Gh(dofy, l)), "0")
                            bnstr = Format(UnitBtu(Bm(dofy, l)), "0")
                            dhstr = Format(UnitBtu(dh(dofy, l)), "0")

                        End If
                        ghstr = LnTrm(ghstr, 4)
                        bnstr = LnTrm(bnstr, 4)
                        dhstr = LnTrm(dhstr, 4)
                        radqualstr = ghstr & bnstr & dhstr

                        ' Fields are placed by column: the code at 4, the weather fields at 6,
                        ' radiation at 56 and the date stamp at 70. If a field grows, it moves
                        ' everything after it.
                        PrintLine(x, TAB(4), Trim(deli), TAB(6), lstr, TAB(56), radqualstr, TAB(70), dateStamp)
                    Next l
                Next jj
            Next monthz

            FileClose(x)
            Exit Sub

        Catch e As Exception
            Dim errorText As String = e.Message
            FileClose(x)
            Throw New Exception(errorText)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a short header file with a .doe extension next to the hourly file. It holds the
    ''' station name and year, a time zone and coordinate record, a line of fixed factors and a row
    ''' of twelve monthly temperatures.
    ''' </summary>
    Sub DOEMonthFile(ByVal HourSaveName As String, ByVal sname As String, ByVal styp As Short, ByVal sindex As Long)
        Dim x As Short
        Dim stationName As String
        Dim fstr As Short
        Dim hstr As Short
        Dim i As Short
        Dim j As Short
        Static CachedUnits(5) As String
        Dim latstr As String
        Dim rstr As Short
        Dim lonstr As String
        Dim alt(11) As Single
        Dim dahstr As Integer
        Dim vstr As String
        Dim ta2str As String
        Dim dh2str As Integer
        Dim lgstr As String
        Dim deli As String

        CachedUnits(0) = ""
        CachedUnits(1) = " "
        CachedUnits(2) = "  "
        CachedUnits(3) = "   "
        CachedUnits(4) = "    "
        CachedUnits(5) = "     "

        Try
            x = FreeFile()
            hstr = Len(HourSaveName)
            ' The last three characters of HourSaveName are replaced by "doe", so "site.txt"
            ' becomes "site.doe". The name needs at least three characters.
            FileOpen(x, Microsoft.VisualBasic.Left(HourSaveName, hstr - 3) + "doe", OpenMode.Output)

            If (styp = 1) Or (styp = 2) Or (styp = 3) Or styp = 10 Then
                deli = sindex
            Else
                deli = "99"
            End If

            ' The name is cut to 17 characters so it cannot run into the year printed at column
            ' 18.
            stationName = sname
            If Len(stationName) > 17 Then
                stationName = Microsoft.VisualBasic.Left(stationName, 17)
            End If

            PrintLine(x, TAB(0), "PACK")
            PrintLine(x, TAB(0), stationName, TAB(18), yearx)

            ' fstr, hstr and rstr are the padding widths that right-align the time zone, latitude
            ' and longitude in 6-character fields. CachedUnits(n) holds n spaces, so each width is
            ' used directly as an index.
            fstr = 6 - Len(Format(-IZZone, "0"))

            If fstr < 0 Then fstr = 0
            hstr = 6 - Len(Format(latitude, "0.00"))
            rstr = 6 - Len(Format(-longitude, "0.00"))

            ' If the two-decimal longitude is longer than 6 characters, for example "-100.00",
            ' longitude is written with one decimal so the record stays short enough.
            If rstr < 0 Then
                rstr = 0
                ' KoTrm can return a decimal comma. The comma is swapped for a point, so the file
                ' always uses "." as the decimal separator.
                latstr = KoTrm(latitude, 2)
                alt(1) = InStr(latstr, ",")
                If alt(1) > 0 Then latstr = Microsoft.VisualBasic.Left(latstr, alt(1) - 1) & "." & Microsoft.VisualBasic.Right(latstr, Len(latstr) - alt(1))
                lonstr = KoTrm(-longitude, 1)
                alt(1) = InStr(lonstr, ",")
                If alt(1) > 0 Then lonstr = Microsoft.VisualBasic.Left(lonstr, alt(1) - 1) & "." & Microsoft.VisualBasic.Right(lonstr, Len(lonstr) - alt(1))
                lgstr = CachedUnits(fstr) & CStr(Math.Round(-IZZone)) & CachedUnits(hstr) & latstr & CachedUnits(rstr) & lonstr
            Else
                latstr = KoTrm(latitude, 2)
                alt(1) = InStr(latstr, ",")
                If alt(1) > 0 Then latstr = Microsoft.VisualBasic.Left(latstr, alt(1) - 1) & "." & Microsoft.VisualBasic.Right(latstr, Len(latstr) - alt(1))
                lonstr = KoTrm(-longitude, 2)
                alt(1) = InStr(lonstr, ",")
                If alt(1) > 0 Then lonstr = Microsoft.VisualBasic.Left(lonstr, alt(1) - 1) & "." & Microsoft.VisualBasic.Right(lonstr, Len(lonstr) - alt(1))
                lgstr = CachedUnits(fstr) & CStr(Math.Round(-IZZone)) & CachedUnits(hstr) & latstr & CachedUnits(rstr) & lonstr
            End If
            PrintLine(x, TAB(0), "TRY", TAB(11), Trim(deli), TAB(15), "-999", TAB(19), lgstr, TAB(37), "30-BITSOLAR", TAB(54), "4", TAB(57), "10.0")

            PrintLine(x, TAB(0), "   1.0   1.0   1.0   1.0   1.0   1.0   1.0   1.0   1.0   1.0   1.0   1.0")

            ' A computed temperature row is used away from the NearCH area, or above altitude
            ' 1000. Otherwise the fixed row of constants below is written.
            If Not NearCH(longitude, latitude) Or altitude > 1000 Then
                vstr = "  "
                For i = 0 To 11

                    If i < 5 Then
                        ' j shifts the month index: months 0 to 4 become 7 to 11, and months 5 to
                        ' 11 become 0 to 6. This sets the phase of the sine curve.
                        j = i + 7
                    Else
                        j = i - 5
                    End If
                    ' Each value is AirTemperature(12) plus 0.6 times half the difference between
                    ' AirTemperature(7) and AirTemperature(1), times sin(πj/6). With 10, 20 and 0,
                    ' month 8 (j 3) gives 16 and month 2 (j 9) gives 4.
                    alt(i) = AirTemperature(12) + (AirTemperature(7) - AirTemperature(1)) / 2 * 0.6 * Math.Sin(Math.PI * j / 6)
                    dahstr = 6 - Len(KoTrm(UnitF(alt(i)), 1))

                    If dahstr < 0 Then dahstr = 0
                    ' Each value is formatted as "00.0" with a point instead of a comma, and
                    ' followed by two spaces. The row starts with two spaces and is printed at
                    ' column 1.
                    ta2str = Format(UnitF(alt(i)), "00.0")
                    dh2str = InStr(ta2str, ",")
                    If dh2str > 0 Then ta2str = Microsoft.VisualBasic.Left(ta2str, dh2str - 1) & "." & Microsoft.VisualBasic.Right(ta2str, Len(ta2str) - dh2str)
                    vstr = vstr & ta2str & "  "
                Next i
                PrintLine(x, TAB(1), vstr)
            Else
                PrintLine(x, TAB(0), "  48.2  46.0  47.3  49.3  52.6  55.0  56.5  57.0  56.7  55.5  53.3  50.3")
            End If

            PrintLine(x, TAB(0), "STAT")
            PrintLine(x, TAB(0), "END")


            FileClose(x)
            Exit Sub

        Catch e As Exception
            Dim errorText As String = e.Message
            FileClose(x)
            Throw New Exception(errorText)
        End Try
    End Sub


End Module
