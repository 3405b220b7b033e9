' Writes monthly climate summaries as semicolon-separated text files, each with 13 data rows
' (months 0 to 11 plus the annual value at index 12), drawing on module-level arrays such as
' AirTemperature, GlobalHorizontal and MonthlyGkValues. sia380_outmon may first overwrite those
' arrays with a stored dry-year set from the SQLite table sia_dry, restoring them if the lookup
' throws. It then picks snow and wind load functions by country code and proximity to Switzerland,
' and writes the table, a legend and the load lines. StOpOutmon writes an irradiation and
' temperature table. Both subs close their file and rethrow on any error.
Imports ModelData
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports ModelData.InterPolation
Imports mn7_dataconnection

Partial Module OutPut3

    ''' <summary>
    ''' Of the parameters, this body reads only styp, skuerzel and fix_albedo (to gate the dry-year
    ''' lookup), monsavename, shf (legend choice), lokal (German wind load) and snowdaysmorning
    ''' (printed). taminsia is ByVal, so assigning it here never reaches the caller.
    ''' </summary>
    Sub sia380_outmon(stramonindex As Short, shf As Boolean, shhf As Boolean, shhif As Boolean, ghmaxf As Boolean, monsavename As String, styp As Short,
                                   skuerzel As String, fix_albedo As Short, ByVal taminsia As Single, lokal As Short, ByVal snmax As Single, ByVal snowdaysmorning As Single)


        Dim i As Short
        Dim t As Short
        Dim snowl As Single
        Dim windl As Single
        Dim naty As Short

        Try

            ' FreeFile supplies the file number that every PrintLine below uses. It is closed on
            ' both the success path and the error path.
            i = FreeFile()
            FileOpen(i, monsavename, OpenMode.Output)

            ' The lookup runs only when styp is 1, skuerzel ends in "DN" and fix_albedo is exactly
            ' -999. Otherwise the arrays keep whatever values they already hold.
            If (styp = 1 And Right(skuerzel, 2) = "DN" And fix_albedo = -999) Then
                'dry for Kanton
                Dim savedTa As Array = CType(AirTemperature.Clone(), Array)
                ' Together with the AirTemperature clone just above, these snapshots let the Catch
                ' put back all three arrays if the lookup fails after some cells have been
                ' written.
                Dim savedGh As Array = CType(GlobalHorizontal.Clone(), Array)
                Dim savedGk As Array = CType(MonthlyGkValues.Clone(), Array)
                Try

                    ' The Using block disposes the connection even when Fill or a row read throws.
                    Using conn As SQLite.SQLiteConnection = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
                    conn.Open()
                    Dim strsq As String = "SELECT * FROM sia_dry"
                    Dim da As New SQLite.SQLiteDataAdapter(strsq, conn)
                    Dim DT As DataTable = New DataTable("data")
                    da.Fill(DT)
                    Dim selstr, sortstr As String
                    ' Doubling single quotes keeps a code containing an apostrophe from breaking
                    ' the DataTable filter expression.
                    selstr = "Kuerzel = '" & Replace(skuerzel, "'", "''") & "'"
                    sortstr = "Kuerzel DESC"
                    ' Every matching row shares the same Kuerzel, so the sort does not choose
                    ' among them. rows(0) is simply the first match returned.
                    Dim rows() As DataRow = DT.Select(selstr, sortstr, DataViewRowState.CurrentRows)
                    ' With no matching row, nothing is written, and the arrays and taminsia stay
                    ' as they were.
                    If (rows.Length > 0) Then
                        ' Index 12 holds the annual value. It is zeroed here so the loop can
                        ' accumulate monthly sums into it.
                        MonthlyGkValues(0, 12) = 0
                        MonthlyGkValues(1, 12) = 0
                        MonthlyGkValues(2, 12) = 0
                        MonthlyGkValues(3, 12) = 0
                        MonthlyGkValues(4, 12) = 0
                        AirTemperature(12) = 0
                        For t = 0 To 11
                            ' Blocks of columns start 13 apart. For t = 0 the loop reads columns
                            ' 2, 15, 28, 41, 54 and 67; for t = 11 it reads 13, 26, 39, 52, 65 and
                            ' 78. Column 14 and the matching gap after each block are never read.
                            AirTemperature(t) = rows(0)(2 + t)
                            AirTemperature(12) += AirTemperature(t)
                            GlobalHorizontal(t) = rows(0)(2 + t + 13)
                            ' GlobalHorizontal and MonthlyGkValues(0, t) are filled from the same
                            ' column, so the two always agree after a successful lookup.
                            MonthlyGkValues(0, t) = rows(0)(2 + t + 13)
                            MonthlyGkValues(1, t) = rows(0)(2 + t + 26)
                            MonthlyGkValues(2, t) = rows(0)(2 + t + 39)
                            MonthlyGkValues(3, t) = rows(0)(2 + t + 52)
                            MonthlyGkValues(4, t) = rows(0)(2 + t + 65)
                            MonthlyGkValues(0, 12) += MonthlyGkValues(0, t)
                            MonthlyGkValues(1, 12) += MonthlyGkValues(1, t)
                            MonthlyGkValues(2, 12) += MonthlyGkValues(2, t)
                            MonthlyGkValues(3, 12) += MonthlyGkValues(3, t)
                            MonthlyGkValues(4, 12) += MonthlyGkValues(4, t)
                        Next
                        ' The annual entries are plain means of the twelve months, not
                        ' day-weighted. Monthly values summing to 1200 give 100.
                        MonthlyGkValues(0, 12) /= 12
                        MonthlyGkValues(1, 12) /= 12
                        MonthlyGkValues(2, 12) /= 12
                        MonthlyGkValues(3, 12) /= 12
                        MonthlyGkValues(4, 12) /= 12
                        AirTemperature(12) /= 12
                        GlobalHorizontal(12) = MonthlyGkValues(0, 12)

                        ' AirTemperature(12) is the mean of the months, and GlobalHorizontal(12)
                        ' follows MonthlyGkValues(0, 12).
                        taminsia = rows(0)("ttmink")

                    End If
                    End Using


                Catch ex As Exception
                    ' The Catch swallows the error, so output continues with the values that were
                    ' present before the lookup.
                    Array.Copy(savedTa, AirTemperature, savedTa.Length)
                    Array.Copy(savedGh, GlobalHorizontal, savedGh.Length)
                    Array.Copy(savedGk, MonthlyGkValues, savedGk.Length)
                End Try
            End If
            ' The same condition, query and row select repeat here. They write the same cells from
            ' the same row, so with an unchanged table the arrays end as after the first pass.
            If (styp = 1 And Right(skuerzel, 2) = "DN" And fix_albedo = -999) Then
                'dry for Kanton
                Dim savedTa As Array = CType(AirTemperature.Clone(), Array)
                Dim savedGh As Array = CType(GlobalHorizontal.Clone(), Array)
                Dim savedGk As Array = CType(MonthlyGkValues.Clone(), Array)
                Try

                    Using conn As SQLite.SQLiteConnection = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
                    conn.Open()
                    Dim strsq As String = "SELECT * FROM sia_dry"
                    Dim da As New SQLite.SQLiteDataAdapter(strsq, conn)
                    Dim DT As DataTable = New DataTable("data")
                    da.Fill(DT)
                    Dim selstr, sortstr As String
                    selstr = "Kuerzel = '" & Replace(skuerzel, "'", "''") & "'"
                    sortstr = "Kuerzel DESC"
                    Dim rows() As DataRow = DT.Select(selstr, sortstr, DataViewRowState.CurrentRows)
                    If (rows.Length > 0) Then
                        MonthlyGkValues(0, 12) = 0
                        MonthlyGkValues(1, 12) = 0
                        MonthlyGkValues(2, 12) = 0
                        MonthlyGkValues(3, 12) = 0
                        MonthlyGkValues(4, 12) = 0
                        AirTemperature(12) = 0
                        For t = 0 To 11
                            AirTemperature(t) = rows(0)(2 + t)
                            AirTemperature(12) += AirTemperature(t)
                            GlobalHorizontal(t) = rows(0)(2 + t + 13)
                            MonthlyGkValues(0, t) = rows(0)(2 + t + 13)
                            MonthlyGkValues(1, t) = rows(0)(2 + t + 26)
                            MonthlyGkValues(2, t) = rows(0)(2 + t + 39)
                            MonthlyGkValues(3, t) = rows(0)(2 + t + 52)
                            MonthlyGkValues(4, t) = rows(0)(2 + t + 65)
                            MonthlyGkValues(0, 12) += MonthlyGkValues(0, t)
                            MonthlyGkValues(1, 12) += MonthlyGkValues(1, t)
                            MonthlyGkValues(2, 12) += MonthlyGkValues(2, t)
                            MonthlyGkValues(3, 12) += MonthlyGkValues(3, t)
                            MonthlyGkValues(4, 12) += MonthlyGkValues(4, t)
                        Next
                        MonthlyGkValues(0, 12) /= 12
                        MonthlyGkValues(1, 12) /= 12
                        MonthlyGkValues(2, 12) /= 12
                        MonthlyGkValues(3, 12) /= 12
                        MonthlyGkValues(4, 12) /= 12
                        AirTemperature(12) /= 12
                        GlobalHorizontal(12) = MonthlyGkValues(0, 12)

                        ' taminsia is ByVal, so this value stays local to the call.
                        taminsia = rows(0)("ttmink")

                    End If
                    End Using


                Catch ex As Exception
                    Array.Copy(savedTa, AirTemperature, savedTa.Length)
                    Array.Copy(savedGh, GlobalHorizontal, savedGh.Length)
                    Array.Copy(savedGk, MonthlyGkValues, savedGk.Length)
                End Try
            End If


            ' -999 marks a load with no applicable rule. It is printed as is in the load lines at
            ' the end.
            snowl = -999
            windl = -999
            naty = 0
            ' nation_europe returns a numeric country code. The Case labels below show 43, 33 and
            ' 49 for Austria, France and Germany.
            naty = nation_europe(latitude, longitude, datadir)
            ' Codes 41 and 423 take the Swiss snow and wind functions directly, without the
            ' proximity check.
            If ((naty = 41) Or (naty = 423)) Then
                snowl = snowlast_ch(datadir, latitude, longitude, altitude)
                windl = windlast_ch(datadir, latitude, longitude, altitude)
            Else

                ' For other codes, a point near Switzerland is tested against the Swiss area
                ' first, because the country code alone may not place it correctly.
                If (NearCH(longitude, latitude) <> 0) Then
                    'close to switzerland
                    GeoKoord2()
                    ' GeoKoord2 is called just before this test, which reads LaKoX and LaKoY. The
                    ' call order must stay as it is.
                    If (InOutCH(LaKoX, LaKoY, datadir) <> 0) Then
                        ' point close to switzerland is really in SZ
                        snowl = snowlast_ch(datadir, latitude, longitude, altitude)
                        windl = windlast_ch(datadir, latitude, longitude, altitude)
                    Else
                        ' point close to switzerland is really not in SZ
                        Select Case naty
                            ' Only Germany sets a wind load outside Switzerland. Austria and
                            ' France leave windl at -999, and any other code leaves both loads at
                            ' -999.
                            Case 43 'Austria
                                snowl = snowlast_at(datadir, latitude, longitude, altitude)
                            Case 33 'France
                                snowl = snowlast_fr(datadir, latitude, longitude, altitude)
                            Case 49 'Germany
                                snowl = snowlast_de(datadir, latitude, longitude, altitude)
                                windl = windlast_de(datadir, latitude, longitude, altitude, lokal)
                        End Select
                    End If
                Else
                    ' point not close to switzerland
                    Select Case naty
                        Case 43 'Austria
                            snowl = snowlast_at(datadir, latitude, longitude, altitude)
                        Case 33 'France
                            snowl = snowlast_fr(datadir, latitude, longitude, altitude)
                        Case 49 'Germany
                            snowl = snowlast_de(datadir, latitude, longitude, altitude)
                            windl = windlast_de(datadir, latitude, longitude, altitude, lokal)
                    End Select

                End If
            End If


            ' monname(13) fills the first header cell. The last header column is "HGT20/12".
            PrintLine(i, monname(13), ";", "Ta", ";", HeaderPrefix & "H_GH" & HorizontalSuffix, ";", HeaderPrefix & "H_GHS" & HorizontalSuffix, ";", HeaderPrefix & "H_GHE" & HorizontalSuffix, ";", HeaderPrefix & "H_GHW" & HorizontalSuffix, ";", HeaderPrefix & "H_GHN" & HorizontalSuffix, ";", "HGT20/12")
            PrintLine(i, "", ";", "[C]", ";", "[MJ/m2]", ";", "[MJ/m2]", ";", "[MJ/m2]", ";", "[MJ/m2]", ";", "[MJ/m2]", ";", "[C]")
            For t = 0 To 12
                ' Column order differs from the index order: H_GH shows MonthlyGkValues(0), H_GHS
                ' index 2, H_GHE index 1, H_GHW index 3 and H_GHN index 4. Each value is converted
                ' to MJ/m2 using the month and its day count, then rounded to whole units.
                PrintLine(i, monname(t), ";", _
                                KoTrm(AirTemperature(t), 1), ";", _
                                Format(MathHelpers.UnitMJm2m1(MonthlyGkValues(0, t), t, DaysPM(t)), "0"), ";", _
                                Format(MathHelpers.UnitMJm2m1(MonthlyGkValues(2, t), t, DaysPM(t)), "0"), ";", _
                                Format(MathHelpers.UnitMJm2m1(MonthlyGkValues(1, t), t, DaysPM(t)), "0"), ";", _
                                Format(MathHelpers.UnitMJm2m1(MonthlyGkValues(3, t), t, DaysPM(t)), "0"), ";", _
                                Format(MathHelpers.UnitMJm2m1(MonthlyGkValues(4, t), t, DaysPM(t)), "0"), ";", _
                                CStr(DayNumber12(t)))
            Next t
            PrintLine(i, "")
            PrintLine(i, translateX("Leg_Legende"))

            Dim ghm1 As String = translateX("Leg_G_Gh")
            Dim ghm2 As String = translateX("Leg_G_Ghhor")
            Dim ta As String = translateX("chk_Lufttemp")

            PrintLine(i, "Ta:", ";", ta)

            ' shf only selects which translated Gh legend text is printed. The table itself is the
            ' same either way.
            If (shf = True) Then
                PrintLine(i, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", ghm2)
            Else
                PrintLine(i, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", ghm1)
            End If


            PrintLine(i, "")
            ' The snow load is shown with two decimals and the snow-day count rounded to whole
            ' days. A load that no rule set appears as -999.
            PrintLine(i, translate("Snow load") & " (DE/AT/CH/FR): " & KoTrm(snowl, 2) & " [kN/m2], " & translate("days with snow") & ": " & Format(snowdaysmorning, "0") & " [" & translate("days") & "]")
            PrintLine(i, translate("Wind load") & " (DE/CH): " & KoTrm(windl, 2) & " [kN/m2]")
            PrintLine(i, translate("Approximate data of snow and wind loads data based on national legislation"))
            PrintLine(i, "TT DIN 4710 (approximation): " & KoTrm(tt_din, 1) & " [°C]")

            FileClose(i)
        Catch ex As Exception

            ' Only the message is kept. Callers receive a plain Exception without the original
            ' type or stack trace.
            Dim caption As String = ex.Message
            FileClose(i)
            Throw New Exception(caption)

        End Try


    End Sub

    ''' <summary>
    ''' Writes Gh, Dh, a third irradiation column and Ta for the 13 rows. Units come from UniGX with
    ''' stramonindex and from UniTX with tempindex.
    ''' </summary>
    Sub StOpOutmon(stramonindex As Short, shf As Boolean, shhf As Boolean, shhif As Boolean, ghmaxf As Boolean, monsavename As String, tempindex As Short, flneigdeg As Single)

        ' HourIndex is shared module state and is reset to 0 before this table is written.
        HourIndex = 0

        Dim i As Short
        Try
            i = FreeFile()
            FileOpen(i, monsavename, OpenMode.Output)
            Dim bez As String
            bez = "Horizontbelastet"
            ' Menue_Bezeichnung and SetBeginEndSign both run before any line is written, ahead of
            ' the header that uses HeaderPrefix and the suffixes.
            Menue_Bezeichnung(bez)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            'Kopfdaten
            PrintLine(i, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Dh" & DhSuffix, ";", HeaderPrefix & "Gk" & HorizontalSuffix, ";", "Ta")
            PrintLine(i, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
            Dim t As Short
            For t = 0 To 12
                ' A positive flneigdeg fills the third column from gkmonth. Zero or a negative
                ' value uses ghhmonth instead, while the header label stays the same.
                If (flneigdeg > 0) Then
                    PrintLine(i, monname(t), ";",
                                   MathHelpers.UniGX(GlobalHorizontal(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniGX(DhMonth(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniGX(gkmonth(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniTX(AirTemperature(t), tempindex))
                Else
                    PrintLine(i, monname(t), ";",
                                   MathHelpers.UniGX(GlobalHorizontal(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniGX(DhMonth(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniGX(ghhmonth(t), t, stramonindex, DaysPM(t)), ";",
                                   MathHelpers.UniTX(AirTemperature(t), tempindex))
                End If
            Next t

            PrintLine(i, "")
            'legende
            PrintLine(i, translateX("Leg_Legende"))

            Dim ta As String = translateX("chk_Lufttemp")
            Dim ghm1 As String = translateX("Leg_H_Ghhor")
            Dim ghm2 As String = translateX("Leg_H_Gh")
            Dim dhm As String = translateX("Leg_H_Dh")
            Dim gkm1 As String = translateX("Leg_H_Gkhor")
            Dim gkm2 As String = translateX("Leg_H_Gk")

            ' Both branches print the same Gh and Dh legends. Only the Gk text changes, using the
            ' horizontal variant when shf is True.
            If (shf = True) Then
                PrintLine(i, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", ghm2)
                PrintLine(i, HeaderPrefix & "Dh" & DhSuffix & ":", ";", dhm)
                PrintLine(i, HeaderPrefix & "Gk" & HorizontalSuffix & ":", ";", gkm1)
            Else
                PrintLine(i, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", ghm2)
                PrintLine(i, HeaderPrefix & "Dh" & DhSuffix & ":", ";", dhm)
                PrintLine(i, HeaderPrefix & "Gk" & HorizontalSuffix & ":", ";", gkm2)

            End If
            PrintLine(i, "Ta:", ";", ta)

            FileClose(i)
        Catch ex As Exception

            ' Same handling as in sia380_outmon: the file is closed, then a new Exception carrying
            ' only the message is thrown.
            Dim caption As String = ex.Message
            FileClose(i)
            Throw New Exception(caption)

        End Try

    End Sub

End Module
