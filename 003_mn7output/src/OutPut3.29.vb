' Writes a fixed-column monthly climate report for one site to a text file. The report holds
' header comments, a site line with climate-region and location symbols, monthly and annual
' temperature and irradiation rows, heating-day and degree-day rows, and approximate snow and wind
' loads. Most values come from module-level arrays that earlier calculation steps must already
' have filled, such as AirTemperature, MonthlyGkValues, GkvJ10/12/14, JC10/12/14 and DJ10/DJ14.
' For one station type, the monthly temperatures and irradiations are first replaced from the
' sia_dry table of the SQLite database, and that replacement stays in the shared arrays after the
' method returns. Snow and wind loads are chosen by the nation code of the coordinates, with a
' Swiss geographic test near the border.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' The header parameters go straight to SetHorMaxComm and SetBeginEndSign, while mnreg, lokal,
    ''' styp, skuerzel and fix_albedo steer the body. taminsia is ByVal, so a value replaced from
    ''' the table changes only the printed site line, not the caller's variable. Any failure closes
    ''' the file and is rethrown as a new exception.
    ''' </summary>
    Public Sub sia380_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Int16, ByVal tempindex As Int16,
                              ByVal sname As String, ByVal NStatghFlag As Int16, ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16,
                              ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16,
                              ByVal flneigdeg As Int16, ByVal flazideg As Int16, ByVal nr_cold_days As Int16, ByVal nr_hot_days As Int16,
                              ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16,
                              ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Int16, ByVal gh_extra As Int16, ByVal randomseed As Int16,
                              ByVal phpp_runs As Int16, ByVal imp_gh As Int16, ByVal taimp As Int16, ByVal sindex As String,
                              ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single,
                              ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                              ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                              ByVal fix_albedo As Int16, ByVal formattyp As Int16, ByVal styp As Int16, ByVal period_adaption As Int16,
                              ByVal period_adaptionR As Int16, ByVal gen_variante As Int16, ByVal tempvariante As Int16,
                              ByVal diffuse_model As Int16, ByVal mnreg As Int16, ByVal lokal As Int16, ByVal skuerzel As String, ByVal taminsia As Single,
                              ByVal snmax As Single, ByVal snowdaysmorning As Single)

        Dim filenr As Int16
        Dim m As Int16
        Dim klreg As String
        Dim lagesym As String


        Try
            ' FreeFile supplies an unused file number; this same number is used by every PrintLine
            ' below and is closed on both the normal and the error path.
            filenr = FreeFile()

            FileOpen(filenr, monsavename, OpenMode.Output)

            ' SetHorMaxComm receives the open file number before any row is printed here, so
            ' anything it writes comes before the site line.
            SetHorMaxComm(filenr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag,
                          flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed,
                          phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp,
                          period_adaption, period_adaptionR)

            ' Runs before the first table row and gets only the month index and the four Boolean
            ' flags, not the file number.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The "1/2" default also covers mnreg values below 1, which no case matches. 4 and 5
            ' both give "10", and every value above 11 gives "-". Example: mnreg = 7 prints
            ' "Klimaregion: 9/11".
            klreg = "1/2"
            Select Case mnreg
                Case 1
                    klreg = "1/2"
                Case 2
                    klreg = "2/5"
                Case 3
                    klreg = "8"
                Case 4, 5
                    klreg = "10"
                Case 6
                    klreg = "12"
                Case 7
                    klreg = "9/11"
                Case 8
                    klreg = "6/7/8"
                Case 9
                    klreg = "4/5"
                Case 10
                    klreg = "3/4"
                Case 11
                    klreg = "3"
                Case Is > 11
                    klreg = "-"
            End Select


            ' The "F" default also covers lokal values outside 0 to 13. 1 and 2 both give "M", and
            ' 7 through 12 all give "T". Example: lokal = 6 prints "Lage: W/E".
            lagesym = "F"
            Select Case lokal
                Case 0
                    lagesym = "F"
                Case 1
                    lagesym = "M"
                Case 2
                    lagesym = "M"
                Case 3
                    lagesym = "U"
                Case 4
                    lagesym = "*"
                Case 5
                    lagesym = "S"
                Case 6
                    lagesym = "W/E"
                Case 7
                    lagesym = "T"
                Case 8
                    lagesym = "T"
                Case 9
                    lagesym = "T"
                Case 10
                    lagesym = "T"
                Case 11
                    lagesym = "T"
                Case 12
                    lagesym = "T"
                Case 13
                    lagesym = "G"
            End Select

            Dim row As Data.DataRow()
            ' The table override runs only when all three conditions hold: styp is 1, skuerzel
            ' ends in "DN" (e.g. "ABCDN"), and fix_albedo is exactly -999. Because And does not
            ' short-circuit, all three operands are evaluated.
            If styp = 1 And Right(skuerzel, 2) = "DN" And fix_albedo = -999 Then
                Dim sqlconnect As Data.SQLite.SQLiteConnection = Nothing
                ' The clones are taken before anything is touched, so the catch can undo a partial
                ' overwrite. For example, if CSng fails in month 7 after months 0 to 6 were
                ' already replaced, the catch restores them.
                Dim savedTa As Array = CType(AirTemperature.Clone(), Array)
                Dim savedGh As Array = CType(GlobalHorizontal.Clone(), Array)
                Dim savedGk As Array = CType(MonthlyGkValues.Clone(), Array)
                Try
                    Dim selquerystring As String
                    Dim selquery As String
                    ' The connection is built from datadir, opened explicitly here, and closed in
                    ' the Finally block whether or not a row matches.
                    sqlconnect = mn7_dataconnection.SQLiteMNConnectionFactory.Meteonorm7Connection(globaldefinitions.datadir)
                    sqlconnect.Open()
                    ' The whole sia_dry table is loaded into a DataTable and filtered in memory
                    ' with DataTable.Select rather than with a SQL WHERE clause.
                    selquerystring = "SELECT * FROM sia_dry"
                    Dim da As New Data.SQLite.SQLiteDataAdapter(selquerystring, sqlconnect)
                    Dim dt As New Data.DataTable("data")
                    da.Fill(dt)

                    ' Single quotes are doubled so that a code containing an apostrophe stays a
                    ' valid literal in the filter expression; O'X becomes 'O''X'.
                    selquery = "Kuerzel = '" & skuerzel.Replace("'", "''") & "'"
                    ' Only row(0) is read below, so if several rows carry the same code, the first
                    ' one returned is used. An empty result leaves every array unchanged.
                    row = dt.Select(selquery, "Kuerzel DESC", Data.DataViewRowState.CurrentRows)

                    ' Only the twelve monthly temperatures and the five irradiation rows are
                    ' replaced here, and AirTemperature(12) becomes their mean. tij10/12/14,
                    ' GkvJ10/12/14 and the heating-day and degree-day arrays keep their computed
                    ' values.
                    If row.Length > 0 Then

                        ' The slot at index 12 of each of the five irradiation rows is reset
                        ' because it serves as the running sum in the loop and is then divided
                        ' into a mean.
                        MonthlyGkValues(0, 12) = 0
                        MonthlyGkValues(1, 12) = 0
                        MonthlyGkValues(2, 12) = 0
                        MonthlyGkValues(3, 12) = 0
                        MonthlyGkValues(4, 12) = 0
                        AirTemperature(12) = 0

                        For m = 0 To 11
                            ' Table columns are laid out in blocks of 13, starting at column 2.
                            ' For m = 0 the loop reads columns 2, 15, 28, 41, 54 and 67; for m =
                            ' 11 it reads 13, 26, 39, 52, 65 and 78. Columns 14, 27, 40, 53 and 66
                            ' are never read, because the annual values are recomputed.
                            AirTemperature(m) = CSng(row(0)(2 + m))
                            AirTemperature(12) += AirTemperature(m)
                            ' GlobalHorizontal and row 0 of MonthlyGkValues are filled from the
                            ' same column, so the two stay equal month by month.
                            GlobalHorizontal(m) = CSng(row(0)(2 + m + 13))
                            MonthlyGkValues(0, m) = CSng(row(0)(2 + m + 13))
                            MonthlyGkValues(1, m) = CSng(row(0)(2 + m + 26))
                            MonthlyGkValues(2, m) = CSng(row(0)(2 + m + 39))
                            MonthlyGkValues(3, m) = CSng(row(0)(2 + m + 52))
                            MonthlyGkValues(4, m) = CSng(row(0)(2 + m + 65))

                            MonthlyGkValues(0, 12) = MonthlyGkValues(0, 12) + MonthlyGkValues(0, m)
                            MonthlyGkValues(1, 12) = MonthlyGkValues(1, 12) + MonthlyGkValues(1, m)
                            MonthlyGkValues(2, 12) = MonthlyGkValues(2, 12) + MonthlyGkValues(2, m)
                            MonthlyGkValues(3, 12) = MonthlyGkValues(3, 12) + MonthlyGkValues(3, m)
                            MonthlyGkValues(4, 12) = MonthlyGkValues(4, 12) + MonthlyGkValues(4, m)
                        Next

                        ' Each annual value is the plain mean of the twelve monthly values, not
                        ' weighted by month length. Example: monthly temperatures summing to 108
                        ' give AirTemperature(12) = 9.0.
                        MonthlyGkValues(0, 12) = MonthlyGkValues(0, 12) / 12
                        MonthlyGkValues(1, 12) = MonthlyGkValues(1, 12) / 12
                        MonthlyGkValues(2, 12) = MonthlyGkValues(2, 12) / 12
                        MonthlyGkValues(3, 12) = MonthlyGkValues(3, 12) / 12
                        MonthlyGkValues(4, 12) = MonthlyGkValues(4, 12) / 12
                        AirTemperature(12) /= 12
                        ' Copies the row-0 mean so that the two annual slots agree, just as the
                        ' monthly slots do.
                        GlobalHorizontal(12) = MonthlyGkValues(0, 12)
                        ' ttmink is read by column name as the last step. If this read fails, the
                        ' catch restores the arrays and taminsia keeps the value that was passed
                        ' in.
                        taminsia = CSng(row(0)("ttmink"))
                    End If

                Catch ex As Exception
                    ' Restores all three arrays to their state before the query. The exception is
                    ' swallowed here, so the report is still written from the previously computed
                    ' values.
                    Array.Copy(savedTa, AirTemperature, savedTa.Length)
                    Array.Copy(savedGh, GlobalHorizontal, savedGh.Length)
                    Array.Copy(savedGk, MonthlyGkValues, savedGk.Length)
                Finally
                    ' Runs on success, on no match and on failure. The check for Nothing covers
                    ' the case where the connection factory itself threw.
                    If sqlconnect IsNot Nothing Then sqlconnect.Close()
                End Try
            End If
            ' -999 remains the load value for any nation the cases below do not handle, for
            ' example a nat code other than 41, 423, 43, 33 or 49 that is also not inside
            ' Switzerland.
            Dim snowlasta As Single
            Dim windlasta As Single
            Dim nat As Int16
            snowlasta = -999
            windlasta = -999
            nat = 0
            nat = nation_europe(latitude, longitude, datadir)
            Select Case nat
                ' Codes 41 and 423 take the Swiss snow and wind interpolation directly, without
                ' the border test.
                Case 41, 423
                    snowlasta = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                    windlasta = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)
                Case Else
                    If NearCH(longitude, latitude) <> 0 Then 'Bei längerer Entfernung ist sehr wahrscheinlich, dass es grosse Höhenunterschiede hat.
                        'Die Schweiz als Grossgebiet behandeln
                        GeoKoord2()
                        ' GeoKoord2 runs just before this test, which is given LaKoX and LaKoY. A
                        ' point found inside Switzerland gets the Swiss methods regardless of its
                        ' nation code.
                        If InOutCH(LaKoX, LaKoY, datadir) <> 0 Then
                            snowlasta = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                            windlasta = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)
                        Else
                            'Die Nationale Fallunterscheidung für die umliegenden Länder
                            Select Case nat
                                ' Outside Switzerland, only codes 43, 33 and 49 get a snow load,
                                ' and only 49 also gets a wind load; the German wind method is the
                                ' only one that receives lokal.
                                Case 43
                                    snowlasta = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                                Case 33
                                    snowlasta = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                                Case 49
                                    snowlasta = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                                    windlasta = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                            End Select
                        End If
                    Else
                        'Die Nationale Fallunterscheidung für die umliegenden Länder
                        Select Case nat
                            ' Same nation mapping as the branch above, used when the point is not
                            ' near Switzerland at all, so no geographic test is run.
                            Case 43
                                snowlasta = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                            Case 33
                                snowlasta = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                            Case 49
                                snowlasta = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                                windlasta = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                        End Select
                    End If
            End Select

            ' The site line uses tab stops 0, 20, 40, 60 and 80. taminsia is either the passed
            ' value or the table value from the override, printed without decimals.
            PrintLine(filenr, TAB(0), sname, TAB(20), "Höhe: " & Format(altitude, 0) & " m.ü.M.", TAB(40), "Klimaregion: " & klreg, TAB(60), "Lage: " & lagesym, TAB(80), "Ta Min: " & Format(taminsia, "0") & "°C")
            PrintLine(filenr, "------------------------------------------------------------------------------------------------------------------")

            ' Months sit at tab 18 plus 6 per month up to 84, the annual value at 92, and the
            ' three heating-day columns at 98, 104 and 110. Every data row below uses these same
            ' stops, so a change here must be repeated in each row.
            PrintLine(filenr, TAB(18), monname(0), TAB(24), monname(1), TAB(30), monname(2), TAB(36), monname(3), TAB(42), monname(4), TAB(48), monname(5), TAB(54), monname(6), TAB(60), monname(7), TAB(66), monname(8), TAB(72), monname(9), TAB(78), monname(10), TAB(84), monname(11), TAB(92), monname(12), TAB(98), "nur Heiztage")
            PrintLine(filenr, TAB(98), "18/10", TAB(104), "20/12", TAB(110), "22/14")

            PrintLine(filenr, "------------------------------------------------------------------------------------------------------------------")

            ' The annual column shows AirTemperature(12), and tij10/tij12/tij14 fill the three
            ' heating-day columns.
            PrintLine(filenr, TAB(0), "Ta", TAB(10), "[°C]", TAB(18), KoTrm(AirTemperature(0), 1), TAB(24), KoTrm(AirTemperature(1), 1), TAB(30), KoTrm(AirTemperature(2), 1), TAB(36), KoTrm(AirTemperature(3), 1), TAB(42), KoTrm(AirTemperature(4), 1), TAB(48), KoTrm(AirTemperature(5), 1), TAB(54), KoTrm(AirTemperature(6), 1), TAB(60), KoTrm(AirTemperature(7), 1), TAB(66), KoTrm(AirTemperature(8), 1), TAB(72), KoTrm(AirTemperature(9), 1), TAB(78), KoTrm(AirTemperature(10), 1), TAB(84), KoTrm(AirTemperature(11), 1), TAB(92), KoTrm(AirTemperature(12), 1), TAB(98), KoTrm(tij10, 1), TAB(104), KoTrm(tij12, 1), TAB(110), KoTrm(tij14, 1))

            ' Each value is passed through UnitMJm2m1 with its month index and DaysPM of that
            ' month. The annual value and the three heating-day values all pass index 12 and
            ' DaysPM(12).
            PrintLine(filenr, TAB(0), "GH", TAB(9), "[MJ/m2a]", TAB(18), Format(UnitMJm2m1(MonthlyGkValues(0, 0), 0, DaysPM(0)), "0"), TAB(24), Format(UnitMJm2m1(MonthlyGkValues(0, 1), 1, DaysPM(1)), "0"), TAB(30), Format(UnitMJm2m1(MonthlyGkValues(0, 2), 2, DaysPM(2)), "0"), TAB(36), Format(UnitMJm2m1(MonthlyGkValues(0, 3), 3, DaysPM(3)), "0"), TAB(42), Format(UnitMJm2m1(MonthlyGkValues(0, 4), 4, DaysPM(4)), "0"), TAB(48), Format(UnitMJm2m1(MonthlyGkValues(0, 5), 5, DaysPM(5)), "0"), TAB(54), Format(UnitMJm2m1(MonthlyGkValues(0, 6), 6, DaysPM(6)), "0"), TAB(60), Format(UnitMJm2m1(MonthlyGkValues(0, 7), 7, DaysPM(7)), "0"), TAB(66), Format(UnitMJm2m1(MonthlyGkValues(0, 8), 8, DaysPM(8)), "0"), TAB(72), Format(UnitMJm2m1(MonthlyGkValues(0, 9), 9, DaysPM(9)), "0"), TAB(78), Format(UnitMJm2m1(MonthlyGkValues(0, 10), 10, DaysPM(10)), "0"), TAB(84), Format(UnitMJm2m1(MonthlyGkValues(0, 11), 11, DaysPM(11)), "0"), TAB(92), Format(UnitMJm2m1(MonthlyGkValues(0, 12), 12, DaysPM(12)), "0"), TAB(98), Format(UnitMJm2m1(GkvJ10(0), 12, DaysPM(12)), "0"), TAB(104), Format(UnitMJm2m1(GkvJ12(0), 12, DaysPM(12)), "0"), TAB(110), Format(UnitMJm2m1(GkvJ14(0), 12, DaysPM(12)), "0"))
            ' The printed order is not the array order: GH reads row 0, GS row 2, GE row 1, GW row
            ' 3 and GN row 4 of MonthlyGkValues, and the same indices of GkvJ10/12/14.
            PrintLine(filenr, TAB(0), "GS", TAB(9), "[MJ/m2a]", TAB(18), Format(UnitMJm2m1(MonthlyGkValues(2, 0), 0, DaysPM(0)), "0"), TAB(24), Format(UnitMJm2m1(MonthlyGkValues(2, 1), 1, DaysPM(1)), "0"), TAB(30), Format(UnitMJm2m1(MonthlyGkValues(2, 2), 2, DaysPM(2)), "0"), TAB(36), Format(UnitMJm2m1(MonthlyGkValues(2, 3), 3, DaysPM(3)), "0"), TAB(42), Format(UnitMJm2m1(MonthlyGkValues(2, 4), 4, DaysPM(4)), "0"), TAB(48), Format(UnitMJm2m1(MonthlyGkValues(2, 5), 5, DaysPM(5)), "0"), TAB(54), Format(UnitMJm2m1(MonthlyGkValues(2, 6), 6, DaysPM(6)), "0"), TAB(60), Format(UnitMJm2m1(MonthlyGkValues(2, 7), 7, DaysPM(7)), "0"), TAB(66), Format(UnitMJm2m1(MonthlyGkValues(2, 8), 8, DaysPM(8)), "0"), TAB(72), Format(UnitMJm2m1(MonthlyGkValues(2, 9), 9, DaysPM(9)), "0"), TAB(78), Format(UnitMJm2m1(MonthlyGkValues(2, 10), 10, DaysPM(10)), "0"), TAB(84), Format(UnitMJm2m1(MonthlyGkValues(2, 11), 11, DaysPM(11)), "0"), TAB(92), Format(UnitMJm2m1(MonthlyGkValues(2, 12), 12, DaysPM(12)), "0"), TAB(98), Format(UnitMJm2m1(GkvJ10(2), 12, DaysPM(12)), "0"), TAB(104), Format(UnitMJm2m1(GkvJ12(2), 12, DaysPM(12)), "0"), TAB(110), Format(UnitMJm2m1(GkvJ14(2), 12, DaysPM(12)), "0"))
            PrintLine(filenr, TAB(0), "GE", TAB(9), "[MJ/m2a]", TAB(18), Format(UnitMJm2m1(MonthlyGkValues(1, 0), 0, DaysPM(0)), "0"), TAB(24), Format(UnitMJm2m1(MonthlyGkValues(1, 1), 1, DaysPM(1)), "0"), TAB(30), Format(UnitMJm2m1(MonthlyGkValues(1, 2), 2, DaysPM(2)), "0"), TAB(36), Format(UnitMJm2m1(MonthlyGkValues(1, 3), 3, DaysPM(3)), "0"), TAB(42), Format(UnitMJm2m1(MonthlyGkValues(1, 4), 4, DaysPM(4)), "0"), TAB(48), Format(UnitMJm2m1(MonthlyGkValues(1, 5), 5, DaysPM(5)), "0"), TAB(54), Format(UnitMJm2m1(MonthlyGkValues(1, 6), 6, DaysPM(6)), "0"), TAB(60), Format(UnitMJm2m1(MonthlyGkValues(1, 7), 7, DaysPM(7)), "0"), TAB(66), Format(UnitMJm2m1(MonthlyGkValues(1, 8), 8, DaysPM(8)), "0"), TAB(72), Format(UnitMJm2m1(MonthlyGkValues(1, 9), 9, DaysPM(9)), "0"), TAB(78), Format(UnitMJm2m1(MonthlyGkValues(1, 10), 10, DaysPM(10)), "0"), TAB(84), Format(UnitMJm2m1(MonthlyGkValues(1, 11), 11, DaysPM(11)), "0"), TAB(92), Format(UnitMJm2m1(MonthlyGkValues(1, 12), 12, DaysPM(12)), "0"), TAB(98), Format(UnitMJm2m1(GkvJ10(1), 12, DaysPM(12)), "0"), TAB(104), Format(UnitMJm2m1(GkvJ12(1), 12, DaysPM(12)), "0"), TAB(110), Format(UnitMJm2m1(GkvJ14(1), 12, DaysPM(12)), "0"))
            PrintLine(filenr, TAB(0), "GW", TAB(9), "[MJ/m2a]", TAB(18), Format(UnitMJm2m1(MonthlyGkValues(3, 0), 0, DaysPM(0)), "0"), TAB(24), Format(UnitMJm2m1(MonthlyGkValues(3, 1), 1, DaysPM(1)), "0"), TAB(30), Format(UnitMJm2m1(MonthlyGkValues(3, 2), 2, DaysPM(2)), "0"), TAB(36), Format(UnitMJm2m1(MonthlyGkValues(3, 3), 3, DaysPM(3)), "0"), TAB(42), Format(UnitMJm2m1(MonthlyGkValues(3, 4), 4, DaysPM(4)), "0"), TAB(48), Format(UnitMJm2m1(MonthlyGkValues(3, 5), 5, DaysPM(5)), "0"), TAB(54), Format(UnitMJm2m1(MonthlyGkValues(3, 6), 6, DaysPM(6)), "0"), TAB(60), Format(UnitMJm2m1(MonthlyGkValues(3, 7), 7, DaysPM(7)), "0"), TAB(66), Format(UnitMJm2m1(MonthlyGkValues(3, 8), 8, DaysPM(8)), "0"), TAB(72), Format(UnitMJm2m1(MonthlyGkValues(3, 9), 9, DaysPM(9)), "0"), TAB(78), Format(UnitMJm2m1(MonthlyGkValues(3, 10), 10, DaysPM(10)), "0"), TAB(84), Format(UnitMJm2m1(MonthlyGkValues(3, 11), 11, DaysPM(11)), "0"), TAB(92), Format(UnitMJm2m1(MonthlyGkValues(3, 12), 12, DaysPM(12)), "0"), TAB(98), Format(UnitMJm2m1(GkvJ10(3), 12, DaysPM(12)), "0"), TAB(104), Format(UnitMJm2m1(GkvJ12(3), 12, DaysPM(12)), "0"), TAB(110), Format(UnitMJm2m1(GkvJ14(3), 12, DaysPM(12)), "0"))
            PrintLine(filenr, TAB(0), "GN", TAB(9), "[MJ/m2a]", TAB(18), Format(UnitMJm2m1(MonthlyGkValues(4, 0), 0, DaysPM(0)), "0"), TAB(24), Format(UnitMJm2m1(MonthlyGkValues(4, 1), 1, DaysPM(1)), "0"), TAB(30), Format(UnitMJm2m1(MonthlyGkValues(4, 2), 2, DaysPM(2)), "0"), TAB(36), Format(UnitMJm2m1(MonthlyGkValues(4, 3), 3, DaysPM(3)), "0"), TAB(42), Format(UnitMJm2m1(MonthlyGkValues(4, 4), 4, DaysPM(4)), "0"), TAB(48), Format(UnitMJm2m1(MonthlyGkValues(4, 5), 5, DaysPM(5)), "0"), TAB(54), Format(UnitMJm2m1(MonthlyGkValues(4, 6), 6, DaysPM(6)), "0"), TAB(60), Format(UnitMJm2m1(MonthlyGkValues(4, 7), 7, DaysPM(7)), "0"), TAB(66), Format(UnitMJm2m1(MonthlyGkValues(4, 8), 8, DaysPM(8)), "0"), TAB(72), Format(UnitMJm2m1(MonthlyGkValues(4, 9), 9, DaysPM(9)), "0"), TAB(78), Format(UnitMJm2m1(MonthlyGkValues(4, 10), 10, DaysPM(10)), "0"), TAB(84), Format(UnitMJm2m1(MonthlyGkValues(4, 11), 11, DaysPM(11)), "0"), TAB(92), Format(UnitMJm2m1(MonthlyGkValues(4, 12), 12, DaysPM(12)), "0"), TAB(98), Format(UnitMJm2m1(GkvJ10(4), 12, DaysPM(12)), "0"), TAB(104), Format(UnitMJm2m1(GkvJ12(4), 12, DaysPM(12)), "0"), TAB(110), Format(UnitMJm2m1(GkvJ14(4), 12, DaysPM(12)), "0"))

            PrintLine(filenr, "")


            ' Heating-day rows leave the annual column at 92 empty. Their index-12 value goes
            ' under the matching heating column: threshold 10 at 98, 12 at 104 and 14 at 110.
            PrintLine(filenr, TAB(0), "HT10", TAB(10), "[d/a]", TAB(18), CStr(JC10(0)), TAB(24), CStr(JC10(1)), TAB(30), CStr(JC10(2)), TAB(36), CStr(JC10(3)), TAB(42), CStr(JC10(4)), TAB(48), CStr(JC10(5)), TAB(54), CStr(JC10(6)), TAB(60), CStr(JC10(7)), TAB(66), CStr(JC10(8)), TAB(72), CStr(JC10(9)), TAB(78), CStr(JC10(10)), TAB(84), CStr(JC10(11)), TAB(98), CStr(JC10(12)))
            PrintLine(filenr, TAB(0), "HGT18/10", TAB(10), "[K d/a]", TAB(18), CStr(DJ10(0)), TAB(24), CStr(DJ10(1)), TAB(30), CStr(DJ10(2)), TAB(36), CStr(DJ10(3)), TAB(42), CStr(DJ10(4)), TAB(48), CStr(DJ10(5)), TAB(54), CStr(DJ10(6)), TAB(60), CStr(DJ10(7)), TAB(66), CStr(DJ10(8)), TAB(72), CStr(DJ10(9)), TAB(78), CStr(DJ10(10)), TAB(84), CStr(DJ10(11)), TAB(98), CStr(DJ10(12)))
            PrintLine(filenr, TAB(0), "HT12", TAB(10), "[d/a]", TAB(18), CStr(JC12(0)), TAB(24), CStr(JC12(1)), TAB(30), CStr(JC12(2)), TAB(36), CStr(JC12(3)), TAB(42), CStr(JC12(4)), TAB(48), CStr(JC12(5)), TAB(54), CStr(JC12(6)), TAB(60), CStr(JC12(7)), TAB(66), CStr(JC12(8)), TAB(72), CStr(JC12(9)), TAB(78), CStr(JC12(10)), TAB(84), CStr(JC12(11)), TAB(104), CStr(JC12(12)))
            ' The 20/12 degree-day row reads DayNumber12, while the other two degree-day rows read
            ' DJ10 and DJ14.
            PrintLine(filenr, TAB(0), "HGT20/12", TAB(10), "[K d/a]", TAB(18), CStr(DayNumber12(0)), TAB(24), CStr(DayNumber12(1)), TAB(30), CStr(DayNumber12(2)), TAB(36), CStr(DayNumber12(3)), TAB(42), CStr(DayNumber12(4)), TAB(48), CStr(DayNumber12(5)), TAB(54), CStr(DayNumber12(6)), TAB(60), CStr(DayNumber12(7)), TAB(66), CStr(DayNumber12(8)), TAB(72), CStr(DayNumber12(9)), TAB(78), CStr(DayNumber12(10)), TAB(84), CStr(DayNumber12(11)), TAB(104), CStr(DayNumber12(12)))
            PrintLine(filenr, TAB(0), "HT14", TAB(10), "[d/a]", TAB(18), CStr(JC14(0)), TAB(24), CStr(JC14(1)), TAB(30), CStr(JC14(2)), TAB(36), CStr(JC14(3)), TAB(42), CStr(JC14(4)), TAB(48), CStr(JC14(5)), TAB(54), CStr(JC14(6)), TAB(60), CStr(JC14(7)), TAB(66), CStr(JC14(8)), TAB(72), CStr(JC14(9)), TAB(78), CStr(JC14(10)), TAB(84), CStr(JC14(11)), TAB(110), CStr(JC14(12)))
            PrintLine(filenr, TAB(0), "HGT22/14", TAB(10), "[K d/a]", TAB(18), CStr(DJ14(0)), TAB(24), CStr(DJ14(1)), TAB(30), CStr(DJ14(2)), TAB(36), CStr(DJ14(3)), TAB(42), CStr(DJ14(4)), TAB(48), CStr(DJ14(5)), TAB(54), CStr(DJ14(6)), TAB(60), CStr(DJ14(7)), TAB(66), CStr(DJ14(8)), TAB(72), CStr(DJ14(9)), TAB(78), CStr(DJ14(10)), TAB(84), CStr(DJ14(11)), TAB(110), CStr(DJ14(12)))


            PrintLine(filenr, "------------------------------------------------------------------------------------------------------------------")
            PrintLine(filenr, "")
            ' snowlasta may still be -999 here and is printed through KoTrm with argument 2. The
            ' snow-day count is snowdaysmorning formatted with no decimals, and the labels pass
            ' through translate.
            PrintLine(filenr, translate("Snow load") & " (DE/AT/CH/FR):", TAB(30), KoTrm(snowlasta, 2) & " [kN/m2]", TAB(46), translate("days with snow") & ": ", TAB(66), Format(snowdaysmorning, "0") & " [" & translate("days") & "]")
            ' A wind load is only set for Swiss points and nation code 49, which is why the label
            ' lists only DE and CH.
            PrintLine(filenr, translate("Wind load") & " (DE/CH):", TAB(30), KoTrm(windlasta, 2) & " [kN/m2]")
            PrintLine(filenr, translate("Approximate data of snow and wind loads data based on national legislation"))


            ' tt_din is read from module-level state and is not computed in this method.
            PrintLine(filenr, TAB(0), "TT DIN 4710 (approximation)", TAB(30), KoTrm(tt_din, 1) & " [°C]")


            ' On the normal path the report file is closed here, after the last line is written.
            FileClose(filenr)
            FileClose(filenr)
        Catch ex As Exception
            ' Closes the file so that its number is released, then throws a new System.Exception
            ' carrying only the message; the original exception type and stack trace are not
            ' passed on. Database errors from the override never reach here because the inner
            ' catch already handled them.
            Dim strstr As String
            strstr = ex.Message
            FileClose(filenr)
            Throw New System.Exception(strstr)

        End Try

    End Sub
End Module
