' Writes monthly climate summaries to text files from module-level monthly arrays, where indices 0
' to 11 are the months and 12 is the annual value. TRYMonsave writes two tab-separated tables, a
' translated legend and unit lines, closes the file, and then passes the path to onlyXstationSv.
' LESOOutMon writes a semicolon-separated table. For one station type, it first overwrites the
' temperature and radiation arrays from the sia_dry table of the SQLite database in datadir, and
' restores them if that load fails. Both methods open the output with FreeFile and FileOpen in
' Output mode, so any existing file is replaced. On an error they close the file and rethrow only
' the message.
Imports mn7_dataconnection
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports System.Data.SQLite

Partial Module OutPut3
    ''' <summary>
    ''' Writes the monthly report to monsavename in this order: a header block, a table headed N,
    ''' DD, FF, FFv, RR and p, a table of Ta, Rh, the two radiation columns, Lg, Lup and Lin, and
    ''' then the legend. Many parameters are only forwarded, with different subsets going to
    ''' SetHorMaxComm and to onlyXstationSv.
    ''' </summary>
    Public Sub TRYMonsave(ByVal monsavename As String, ByVal drynr As Int64, _
                          ByVal stramonindex As Int16, ByVal tempindex As Int16, _
                          ByVal sname As String, _
                          ByVal NStatghFlag As Int16, _
                          ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, _
                          ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, _
                          ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16, _
                          ByVal flneigdeg As Int16, ByVal flazideg As Int16, _
                          ByVal nr_cold_days As Int16, ByVal nr_hot_days As Int16, _
                          ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16, _
                          ByVal Prn_Strahlungsregion As String, _
                          ByVal ta_extra As Int16, ByVal gh_extra As Int16, _
                          ByVal randomseed As Int16, ByVal phpp_runs As Int16, _
                          ByVal imp_gh As Int16, ByVal taimp As Int16, _
                          ByVal sindex As String, _
                          ByVal bn_quality As Single, _
                          ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, _
                          ByVal gh_variability As Single, ByVal gk_quality As Single, _
                          ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
                          ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                          ByVal ghmaxf As Boolean, ByVal fix_albedo As Int16, _
                          ByVal formattyp As Int16, ByVal styp As Int16, _
                          ByVal period_adaption As Int16, ByVal period_adaptionR As Int16, _
                          ByVal gen_variante As Int16, ByVal tempvariante As Int16, _
                          ByVal diffuse_model As Int16)

        Dim strahlungbezeichung As String
        Dim temperaturbezeichnung As String
        Dim druckbezeichnung As String
        Dim windbezeichnung As String
        Dim niederschlagbezeichnung As String
        Dim luxbezeichnung As String
        Dim FileNummer As Int16
        ' Tab separates the columns of both tables, while the legend further down aligns its text
        ' with TAB() positions instead.
        Dim txtstr As String = ControlChars.Tab
        Try
            ' FreeFile returns an unused file number, and this same number is closed after writing
            ' and also in the Catch.
            FileNummer = FreeFile()
            FileOpen(FileNummer, monsavename, OpenMode.Output)
            ' The header goes out first so that it comes before both tables; it receives the open
            ' file number and the settings of this run.
            SetHorMaxComm(FileNummer, sname, _
                   NStatghFlag, NStatTaFlag, NStatTdFlag, _
                   NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                   flneigdeg, flazideg, nr_cold_days, nr_hot_days, _
                   phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, _
                   randomseed, phpp_runs, imp_gh, UseImportedTemperature, _
                   shf, shhf, shhif, ghmaxf, _
                   fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, _
                   styp, period_adaption, period_adaptionR)
            ' Runs before any table is printed; the radiation headers below are built from
            ' HeaderPrefix and HorizontalSuffix, and the flags passed here include shf, which also
            ' picks the Dh column.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            ' monname(13) is used as the label of the first column in the header line.
            PrintLine(FileNummer, monname(13) & txtstr & "N" & txtstr & "DD" & _
                      txtstr & "FF" & txtstr & "FFv" & txtstr & "RR" & txtstr & "p")
            PrintLine(FileNummer, "")
            For i% = 0 To 12
                ' Index 12 is the annual row, and a blank line sets it apart from the twelve
                ' months: for i = 12 the blank line is printed first, then the annual line.
                If i% = 12 Then
                    PrintLine(FileNummer, "")
                End If
                ' FFv is FF scaled by 0.97, so a monthly mean of 3.0 m/s gives 2.91 before KoTrm
                ' formats it with 1 as its second argument. Columns formatted with "0" carry no
                ' decimals.
                PrintLine(FileNummer, monname(i%) & _
                          txtstr & _
                          Format(BeamIrradiance(i%), "0") & _
                          txtstr & _
                          Format(DegreeDays(i%), "0") & _
                          txtstr & _
                          KoTrm(WindSpeed(i%), 1) & _
                          txtstr & _
                          KoTrm(0.97 * WindSpeed(i%), 1) & _
                          txtstr & _
                          Format(Precipitation(i%), "0") & _
                          txtstr & _
                          Format(PressureMonthly(i%), "0"))

            Next
            PrintLine(FileNummer, "")
            PrintLine(FileNummer, "-------------------------------------------------------------------------------")
            PrintLine(FileNummer, "")
            ' Header of the second table; the Dh label ends with HorizontalSuffixDh, while Bh ends
            ' with HorizontalSuffix.
            PrintLine(FileNummer, monname(13) & txtstr & _
                      "Ta" & txtstr & "Rh" & txtstr & _
                      HeaderPrefix & "Bh" & HorizontalSuffix & txtstr & HeaderPrefix & "Dh" & HorizontalSuffixDh & txtstr & _
                       "Lg" & txtstr & "Lup" & txtstr & "Lin")
            PrintLine(FileNummer, "")
            For i% = 0 To 12
                If i% = 12 Then
                    PrintLine(FileNummer, "")
                End If
                ' shf changes only the Dh column: it reads dhhmonth when set and DhMonth
                ' otherwise, and every other column is the same in both branches. The legend
                ' further down follows the same flag, printing G_Bhhor and G_Dhhor or else G_Bh
                ' and G_Dh.
                If shf Then
                    PrintLine(FileNummer, monname(i%) & _
                              txtstr & _
                              KoTrm(AirTemperature(i%), 1) & _
                              txtstr & _
                              KoTrm(RelativeHumidity(i%), 1) & _
                              txtstr & _
                              Format(bkmonth(i%), "0") & _
                              txtstr & _
                              Format(dhhmonth(i%), "0") & _
                              txtstr & _
                              Format(ghlumm(i%), "0") & _
                              txtstr & _
                              Format(irdmon(i%), "0") & _
                              txtstr & _
                              Format(irumon(i%), "0"))
                Else
                    PrintLine(FileNummer, monname(i%) & _
                               txtstr & _
                               KoTrm(AirTemperature(i%), 1) & _
                               txtstr & _
                               KoTrm(RelativeHumidity(i%), 1) & _
                               txtstr & _
                               Format(bkmonth(i%), "0") & _
                               txtstr & _
                               Format(DhMonth(i%), "0") & _
                               txtstr & _
                               Format(ghlumm(i%), "0") & _
                               txtstr & _
                               Format(irdmon(i%), "0") & _
                               txtstr & _
                               Format(irumon(i%), "0"))
                End If
            Next

            PrintLine(FileNummer, "")
            PrintLine(FileNummer, "================================================================================")
            PrintLine(FileNummer, "")
            ' All legend and unit texts come from Sprache_output, so their wording depends on the
            ' active output language.
            PrintLine(FileNummer, Sprache_output.translate("Leg_Legende"))

            Dim txt As String = Sprache_output.translateX("Leg_G_Gh")   '  Ghor  'Dichte Globalstrahlung horizont. akk. [W/m²]"
            txt = Sprache_output.translateX("Leg_G_Ghhor") ' Ghhor 'Dichte Globalstrahlung horizont. [W/m²]"
            Dim Dh As String = Sprache_output.translateX("Leg_G_Dh")   'Dh  'Dichte diffuse Strahlung  horizont. akk. [W/m²]"
            Dim Dhhor As String = Sprache_output.translateX("Leg_G_Dhhor") 'Dhhor 'Dichte diffuse Strahlung  horizont.  [W/m²]"
            Dim Bh As String = Sprache_output.translateX("Leg_G_Bh")   'Bh  'Dichte direkte Strahlung   horizont. akk. [W/m²]"
            Dim Bhhor As String = Sprache_output.translateX("Leg_G_Bhhor") 'Bhhor 'Dichte direkte Strahlung   horizont.  [W/m²]"

            Dim ddText As String = Sprache_output.translateX("chk_WindR")
            Dim ffText As String = Sprache_output.translateX("chk_Windg")
            Dim Tp As String = Sprache_output.translateX("chk_TaupTemp")   ' "Taupunktstemperatur [°C]"
            Dim Rh As String = Sprache_output.translateX("chk_RH")   ' "Rel.Feuchte [%]"
            Dim Bew As String = Sprache_output.translateX("chk_BEW")   ' "Bewoelkung [INS]"
            Dim P As String = Sprache_output.translateX("chk_LuftDr")   ' "Luftdruk [hPa]"
            Dim Ta As String = Sprache_output.translateX("chk_Lufttemp")
            Dim lgText As String
            lgText = Sprache_output.translateX("chk_GHlum")   ' "DichteLuxlum [Lux]"  'Dichte lux
            Dim Lin As String = Sprache_output.translateX("Leg_G_Lin")
            Dim Lup As String = Sprache_output.translateX("Leg_G_Lup")
            Dim rr As String = Sprache_output.translateX("param_RR")
            ' TAB(n) moves the print position to column n, which gives up to two label and text
            ' pairs per line, at columns 0/12 and 40/48.
            PrintLine(FileNummer, TAB(0), "N:", TAB(12), Bew, TAB(40), "DD:", TAB(48), ddText)
            PrintLine(FileNummer, TAB(0), "FF:", TAB(12), ffText & " ( ,v: vector)")
            PrintLine(FileNummer, TAB(0), "RR:", TAB(12), rr, TAB(40), "p:", TAB(48), P)
            PrintLine(FileNummer, "")
            PrintLine(FileNummer, TAB(0), "Ta:", TAB(12), Ta, TAB(40), "Rh:", TAB(48), Rh)
            If shf Then
                PrintLine(FileNummer, TAB(0), "G_Bhhor:", _
                          TAB(12), Bhhor)
                PrintLine(FileNummer, TAB(0), "G_Dhhor:", _
                          TAB(12), Dhhor)
            Else
                PrintLine(FileNummer, TAB(0), "G_Bh:", _
                          TAB(12), Bh)
                PrintLine(FileNummer, TAB(0), "G_Dh:", _
                          TAB(12), Dh)
            End If
            PrintLine(FileNummer, TAB(0), "Lg:", TAB(12), lgText)
            PrintLine(FileNummer, TAB(0), "Lup:", TAB(12), Lup)
            PrintLine(FileNummer, TAB(0), "Lin:", TAB(12), Lin)
            PrintLine(FileNummer, "")

            ' Each key is stored in the variable, passed to Menue_Bezeichnung, and the variable is
            ' printed after the call, so whatever the call leaves in it is what appears next to
            ' the unit.
            strahlungbezeichung = "Strahlungin"
            Sprache_output.Menue_Bezeichnung(strahlungbezeichung)
            PrintLine(FileNummer, strahlungbezeichung & "  " & "[W/m²]")
            temperaturbezeichnung = "Temperaturin"
            Sprache_output.Menue_Bezeichnung(temperaturbezeichnung)
            PrintLine(FileNummer, temperaturbezeichnung & "  " & "[°C]")
            druckbezeichnung = "Druckin"
            Sprache_output.Menue_Bezeichnung(druckbezeichnung)
            PrintLine(FileNummer, druckbezeichnung & "  " & "[hPa]")
            windbezeichnung = "Windgeschwin"
            Sprache_output.Menue_Bezeichnung(windbezeichnung)
            PrintLine(FileNummer, windbezeichnung & "  " & "[m/s]")
            windbezeichnung = "Windgeschwin"
            niederschlagbezeichnung = "Niederschlin"
            Sprache_output.Menue_Bezeichnung(niederschlagbezeichnung)
            PrintLine(FileNummer, niederschlagbezeichnung & "  " & "[mm]")
            luxbezeichnung = "luxin"
            Sprache_output.Menue_Bezeichnung(luxbezeichnung)
            PrintLine(FileNummer, luxbezeichnung & "  " & "[lux]")

            ' The file is closed before onlyXstationSv is called, so the report is complete on
            ' disk when its path is handed on.
            FileClose(FileNummer)
            onlyXstationSv(1, monsavename, _
                           NStatghFlag, NStatTaFlag, NStatTdFlag, _
                           NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                           imp_gh, UseImportedTemperature, sindex, _
                           flneigdeg, flazideg, _
                           nr_cold_days, phpp_runs, _
                           phpp_means_cold, phpp_means_hot, nr_hot_days, _
                           bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, _
                           gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the message, without the
            ' original exception type or stack trace; FileClose runs before the throw.
            Dim errstr As String = ex.Message
            FileClose(FileNummer)
            Throw New Exception(errstr)
        End Try

    End Sub
    '************************************************************************
    ' 28.10.2011
    '************************************************************************
    ''' <summary>
    ''' Writes the semicolon-separated monthly table. Radiation columns are passed through
    ''' UnitMJm2m1 with the month's day count, and a last line holds the minimum temperature.
    ''' </summary>
    Public Sub LESOOutMon(ByVal stramonindex As Int16, ByVal shf As Boolean, ByVal shhf As Boolean, _
                          ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, _
                          ByVal styp As Int16, _
                          ByVal skuerzel As String, ByVal fix_albedo As Int16, _
                          ByVal taminsia As Single)

        Dim FileNummer As Int16
        Try
            FileNummer = FreeFile()
            ' The output file is opened before the database step, so it is created and truncated
            ' even when the load is skipped or fails.
            FileOpen(FileNummer, monsavename, OpenMode.Output)
            ' The database load runs only when skuerzel ends in "DN", styp is 1 and fix_albedo is
            ' -999. In every other case the table is written from the arrays exactly as the caller
            ' left them.
            If styp = 1 And Right(skuerzel, 2) = "DN" And fix_albedo = -999 Then
                ' A failure while loading puts the arrays back as they were, and the file is
                ' written from them.
                Dim MNConn As SQLiteConnection = Nothing
                ' The copies are taken before any element is changed, because a failure can happen
                ' after some months have already been overwritten.
                Dim savedTa As Array = CType(AirTemperature.Clone(), Array)
                Dim savedGh As Array = CType(GlobalHorizontal.Clone(), Array)
                Dim savedGk As Array = CType(MonthlyGkValues.Clone(), Array)
                Try
                    ' The connection is closed in Finally whether or not the load succeeds.
                    MNConn = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
                    MNConn.Open()
                    Dim sitetable As String = "SELECT * FROM sia_dry"
                    Dim dataadapterP As New SQLiteDataAdapter(sitetable, MNConn)
                    Dim datadsP As New DataTable("data")
                    ' The whole sia_dry table is loaded into memory and then filtered by Kuerzel
                    ' there, not in the SQL.
                    Dim datasizeP As Integer = dataadapterP.Fill(datadsP)
                    ' Single quotes are doubled so that a code containing an apostrophe still
                    ' matches literally in the DataTable filter expression.
                    Dim rowfilt As String = "Kuerzel = '" & skuerzel.Replace("'", "''") & "'"
                    Dim sort As String = "Kuerzel DESC"
                    Dim datarowP As DataRow()
                    ' Only the first matching row is used. If no row matches, no array is touched
                    ' and taminsia keeps the value passed in.
                    datarowP = datadsP.Select(rowfilt, sort, DataViewRowState.CurrentRows)
                    If datarowP.Length > 0 Then
                        ' The annual slots are set to zero before the month loop adds into them.
                        MonthlyGkValues(0, 12) = 0
                        MonthlyGkValues(1, 12) = 0
                        MonthlyGkValues(2, 12) = 0
                        MonthlyGkValues(3, 12) = 0
                        MonthlyGkValues(4, 12) = 0
                        AirTemperature(12) = 0
                        For i% = 0 To 11
                            ' The row holds blocks of 13 columns starting at column 2, and only
                            ' the first 12 of each block are read. For month i = 3 this reads
                            ' temperature from column 5, Gh from 18, and indices 1 to 4 from 31,
                            ' 44, 57 and 70.
                            AirTemperature(i%) = datarowP(0)(2 + i%)
                            AirTemperature(12) += AirTemperature(i%)
                            GlobalHorizontal(i%) = datarowP(0)(2 + i% + 13)
                            ' Index 0 is read from the same column as GlobalHorizontal, so for
                            ' every month both hold the same value.
                            MonthlyGkValues(0, i%) = datarowP(0)(2 + i% + 13)
                            MonthlyGkValues(1, i%) = datarowP(0)(2 + i% + 13 + 13)
                            MonthlyGkValues(2, i%) = datarowP(0)(2 + i% + 13 + 13 + 13)
                            MonthlyGkValues(3, i%) = datarowP(0)(2 + i% + 13 + 13 + 13 + 13)
                            MonthlyGkValues(4, i%) = datarowP(0)(2 + i% + 13 + 13 + 13 + 13 + 13)
                            MonthlyGkValues(0, 12) += MonthlyGkValues(0, i%)
                            MonthlyGkValues(1, 12) += MonthlyGkValues(1, i%)
                            MonthlyGkValues(2, 12) += MonthlyGkValues(2, i%)
                            MonthlyGkValues(3, 12) += MonthlyGkValues(3, i%)
                            MonthlyGkValues(4, 12) += MonthlyGkValues(4, i%)
                        Next
                        ' The annual slot becomes the mean of the twelve months rather than their
                        ' sum; for example, monthly values that add up to 1200 give 100.
                        MonthlyGkValues(0, 12) /= 12
                        MonthlyGkValues(1, 12) /= 12
                        MonthlyGkValues(2, 12) /= 12
                        MonthlyGkValues(3, 12) /= 12
                        MonthlyGkValues(4, 12) /= 12
                        AirTemperature(12) /= 12
                        ' The annual GlobalHorizontal is taken from the mean of index 0, which
                        ' comes from the same column, instead of being averaged separately.
                        GlobalHorizontal(12) = MonthlyGkValues(0, 12)
                        ' taminsia is ByVal, so the value from column ttmink changes only what
                        ' this call prints on the Ta Min line.
                        taminsia = datarowP(0)("ttmink")
                    End If
                Catch ex As Exception
                    ' Array.Copy with the full Length copies every element of the two-dimensional
                    ' array in storage order, so the whole array is restored.
                    Array.Copy(savedTa, AirTemperature, savedTa.Length)
                    Array.Copy(savedGh, GlobalHorizontal, savedGh.Length)
                    Array.Copy(savedGk, MonthlyGkValues, savedGk.Length)
                Finally
                    ' MNConn is still Nothing when the factory call itself threw, which is why it
                    ' is checked before Close.
                    If MNConn IsNot Nothing Then MNConn.Close()
                End Try
            End If
            ' Header line of the table; here row 12 follows the months directly, with no blank
            ' line before it.
            PrintLine(FileNummer, _
                      monname(13), ";", _
                      "Ta", ";", _
                      "Rh", ";", _
                      "FF", ";", _
                      HeaderPrefix & "H_GH" & HorizontalSuffix, ";", _
                      HeaderPrefix & "H_GHS" & HorizontalSuffix, ";", _
                      HeaderPrefix & "H_GHE" & HorizontalSuffix, ";", _
                      HeaderPrefix & "H_GHW" & HorizontalSuffix, ";", _
                      HeaderPrefix & "H_GHN" & HorizontalSuffix, ";", _
                      "HGT20/12")

            PrintLine(FileNummer, _
                      "", ";", _
                      "[C]", ";", _
                      "[%]", ";", _
                      "[m/s]", ";", _
                      "[MJ/m2]", ";", _
                      "[MJ/m2]", ";", _
                      "[MJ/m2]", ";", _
                      "[MJ/m2]", ";", _
                      "[MJ/m2]", ";", _
                      "[C]")
            ' Each radiation value goes through UnitMJm2m1 with the month index and DaysPM, which
            ' matches the [MJ/m2] unit line. Taken in column order, the radiation headers read
            ' indices 0, 2, 1, 3 and 4, so H_GHS shows index 2 and H_GHE shows index 1.
            For i% = 0 To 12
                PrintLine(FileNummer, _
                          monname(i%), ";", _
                          KoTrm(AirTemperature(i%), 1), ";", _
                          Format(RelativeHumidity(i%), "0"), ";", _
                          KoTrm(WindSpeed(i%), 1), ";", _
                          Format(UnitMJm2m1(MonthlyGkValues(0, i%), i%, DaysPM(i%)), "0"), ";", _
                          Format(UnitMJm2m1(MonthlyGkValues(2, i%), i%, DaysPM(i%)), "0"), ";", _
                          Format(UnitMJm2m1(MonthlyGkValues(1, i%), i%, DaysPM(i%)), "0"), ";", _
                          Format(UnitMJm2m1(MonthlyGkValues(3, i%), i%, DaysPM(i%)), "0"), ";", _
                          Format(UnitMJm2m1(MonthlyGkValues(4, i%), i%, DaysPM(i%)), "0"), ";", _
                          CStr(DayNumber12(i%)))
            Next
            PrintLine(FileNummer, "")
            PrintLine(FileNummer, Sprache_output.translateX("Leg_Legende"))

            Dim Gh As String = Sprache_output.translateX("Leg_G_Gh")   '  Ghor  'Dichte Globalstrahlung horizont. akk. [W/m²]"
            Dim txt As String = Sprache_output.translateX("Leg_G_Ghhor") ' Ghhor 'Dichte Globalstrahlung horizont. [W/m²]"

            Dim Ta As String = Sprache_output.translateX("chk_Lufttemp")   ' "Lufttemperatur [°C]"
            Dim FF As String = Sprache_output.translateX("chk_Windg")   ' "Windgeschwindigkeit [m/s]"


            PrintLine(FileNummer, "Ta:", ";", Ta)
            PrintLine(FileNummer, "FF:", ";", FF)
            ' shf only chooses which translated text explains the single Gh legend line; the label
            ' itself is the same in both branches.
            If shf Then
                PrintLine(FileNummer, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", txt)
            Else
                PrintLine(FileNummer, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", Gh)
            End If
            PrintLine(FileNummer, "")

            '28.10.2011
            ' "Ta Min" is joined to the value without a separator.
            PrintLine(FileNummer, "Ta Min" & KoTrm(taminsia, 1))

            FileClose(FileNummer)
        Catch ex As Exception
            ' Same handling as in TRYMonsave: the file number is closed, then only the message is
            ' rethrown.
            Dim errstr As String = ex.Message
            FileClose(FileNummer)
            Throw New Exception(errstr)
        End Try

    End Sub
End Module
