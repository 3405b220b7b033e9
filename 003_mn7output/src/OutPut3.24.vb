' Writes two tab-separated text outputs from results already held in the shared globaldefinitions
' arrays, so those arrays must be filled before either routine is called. CHBasOutput writes one
' line per hour of the year with no header. CHBasMonSave writes a summary file with a heading, a
' header block, two tables of twelve month rows plus a year row, a translated legend and unit
' lines. It then closes the file and passes the same filename to onlyXstationSv. In both routines
' the flags shf, styp and drynr decide which radiation and sunshine arrays fill the radiation
' columns, and each routine closes its file number in the catch before the error goes back to the
' caller.
Imports SelratorGUI
Imports ModelData.Sprache
Imports ModelData.globaldefinitions
Imports ModelData.ClassesDatasource
Imports mn7_dataconnection
Imports mn7_dataconnection.Hilfsroutinen

Imports ModelData.rit
Imports mn7_output.mn_output_daten
Imports mn7_output.mn_output_calc
Imports mn7_output.write_files
Partial Module OutPut3


    ''' <summary>
    ''' Writes one line per hour for every day of the twelve months. A year whose DaysPM values sum
    ''' to 365 therefore gives 8760 lines. Columns in order are index4, the two-digit year, the day
    ''' of the year counted from 1 and the hour counted 1 to 24. Then come FFE, FFN, ta, rh and prs
    ''' at one decimal through KoTrm, and ppt and two radiation columns rounded to whole numbers.
    ''' Last are ff, td and tatf at one decimal, and bew as plain text. OpenMode.Output replaces any
    ''' existing file of that name.
    ''' </summary>
    Public Sub CHBasOutput(ByVal HourSaveName As String, ByVal styp As Int16, ByVal sindex As Long, _
                   ByVal drynr As Int64, ByVal shf As Boolean, ByVal shfgt5 As Boolean)
        Dim f As Int16
        Dim index1 As Int16
        Dim index2, index3 As Integer
        Dim index4 As Long
        Dim tB, yy, tmk As String

        tB = Chr(9)

        ' The first column carries sindex only for styp 1, 2, 3 or 10. Any other styp writes the
        ' fixed value 100, so styp 4 with sindex 5 prints 100.
        If styp = 1 Or styp = 2 Or styp = 3 Or styp = 10 Then
            index4 = sindex
        Else
            index4 = 100
        End If

        ' Any error ends the write and closes the file number. The exception is then passed on to
        ' the caller, and a partly written file may remain.
        Try
            index1 = FreeFile()
            FileOpen(index1, HourSaveName, OpenMode.Output)

            ' Str puts a leading space before a positive number and Right keeps the last two
            ' characters, so a four-digit year prints as its last two digits.
            yy = Right(Str(globaldefinitions.yearx), 2)

            For f = 0 To 11
                For index2 = 0 To DaysPM(f) - 1    ' Schleife über alle Tage
                    ' dofy is a shared global, not a local. The tnr entry for month f+1, selected
                    ' by sy(f+1), plus the day index gives the zero-based day of the year. That
                    ' value is the first index into every hourly array and is printed plus one.
                    ' When the sub ends, dofy still holds the last day written.
                    globaldefinitions.dofy = index2 + globaldefinitions.tnr(f + 1, globaldefinitions.sy(f + 1))    'In welchen Tag des Jahres entspricht dies
                    For index3 = 0 To 23
                        ' The three branches differ only in the eleventh and twelfth columns;
                        ' every other column is built the same way.
                        If shf Then
                            ' Gkh is paired with sd only when shf is set, shfgt5 is not set, styp
                            ' is 1 and drynr is below 23. For example, drynr 22 takes this branch,
                            ' while drynr 23 falls through to Gkh with sdhor.
                            If Not shfgt5 And styp = 1 And drynr < 23 Then
                                tmk = CStr(index4) + tB + yy + tB + CStr(globaldefinitions.dofy + 1) + tB + CStr(index3 + 1) + tB + KoTrm(globaldefinitions.FFE(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.FFN(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.ta(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.rh(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.prs(globaldefinitions.dofy, index3), 1) + tB + Format(globaldefinitions.ppt(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.Gkh(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.sd(globaldefinitions.dofy, index3), "0") + tB + KoTrm(globaldefinitions.ff(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.td(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.tatf(globaldefinitions.dofy, index3), 1) + tB + CStr(globaldefinitions.bew(globaldefinitions.dofy, index3))
                            Else
                                tmk = CStr(index4) + tB + yy + tB + CStr(globaldefinitions.dofy + 1) + tB + CStr(index3 + 1) + tB + KoTrm(globaldefinitions.FFE(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.FFN(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.ta(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.rh(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.prs(globaldefinitions.dofy, index3), 1) + tB + Format(globaldefinitions.ppt(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.Gkh(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.sdhor(globaldefinitions.dofy, index3), "0") + tB + KoTrm(globaldefinitions.ff(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.td(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.tatf(globaldefinitions.dofy, index3), 1) + tB + CStr(globaldefinitions.bew(globaldefinitions.dofy, index3))
                            End If

                        Else
                            ' Without shf the radiation column comes from Gh instead of Gkh, still
                            ' paired with sd.
                            tmk = CStr(index4) + tB + yy + tB + CStr(globaldefinitions.dofy + 1) + tB + CStr(index3 + 1) + tB + KoTrm(globaldefinitions.FFE(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.FFN(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.ta(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.rh(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.prs(globaldefinitions.dofy, index3), 1) + tB + Format(globaldefinitions.ppt(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.Gh(globaldefinitions.dofy, index3), "0") + tB + Format(globaldefinitions.sd(globaldefinitions.dofy, index3), "0") + tB + KoTrm(globaldefinitions.ff(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.td(globaldefinitions.dofy, index3), 1) + tB + KoTrm(globaldefinitions.tatf(globaldefinitions.dofy, index3), 1) + tB + CStr(globaldefinitions.bew(globaldefinitions.dofy, index3))
                        End If

                        PrintLine(index1, tmk)

                    Next index3
                Next index2

            Next f
            FileClose(index1)
        Catch ex As Exception
            FileClose(index1)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the summary file top to bottom through one file number and closes it before
    ''' onlyXstationSv runs. Most parameters are only forwarded to SetHorMaxComm and onlyXstationSv.
    ''' Those read here directly are shf, styp and drynr, and stramonindex, shhf, shhif and ghmaxf
    ''' go to SetBeginEndSign.
    ''' </summary>
    Public Sub CHBasMonSave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Int16, _
                          ByVal tempindex As Int16, ByVal sname As String, ByVal NStatghFlag As Int16, _
                          ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, ByVal NStatRRFlag As Int16, _
                          ByVal NStatFFFlag As Int16, ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16, _
                          ByVal flneigdeg As Int16, ByVal flazideg As Int16, ByVal nr_cold_days As Int16, _
                          ByVal nr_hot_days As Int16, ByVal phpp_means_hot As Int16, _
                          ByVal phpp_means_cold As Int16, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Int16, _
                          ByVal gh_extra As Int16, ByVal randomseed As Int16, ByVal phpp_runs As Int16, _
                          ByVal imp_gh As Int16, ByVal taimp As Int16, ByVal sindex As String, _
                          ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, _
                          ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, _
                          ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                          ByVal ghmaxf As Boolean, ByVal fix_albedo As Int16, ByVal formattyp As Int16, ByVal styp As Int16, _
                          ByVal period_adaption As Int16, ByVal period_adaptionR As Int16, ByVal gen_variante As Int16, _
                          ByVal tempvariante As Int16, ByVal diffuse_model As Int16)


        Dim index As Int16
        Dim index1 As Int16
        Dim tB, tmk As String
        Dim von, ziel, ziel1 As String

        Try
            tB = Chr(9)

            index1 = FreeFile()
            FileOpen(index1, monsavename, OpenMode.Output)

            ' The same variable is printed right after Menue_Bezeichnung, so the heading is von as
            ' it stands after that call.
            von = "prn_Auswertungstd"
            Menue_Bezeichnung(von)

            PrintLine(index1, "")
            PrintLine(index1, von)
            PrintLine(index1, "")
            ' SetHorMaxComm receives the open file number, so whatever it writes lands between the
            ' heading and the first table. The value globaldefinitions.UseImportedTemperature is
            ' passed in the imported-temperature position.
            Call SetHorMaxComm(index1, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                     NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, _
                     Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, globaldefinitions.UseImportedTemperature, shf, shhf, shhif, _
                     ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' SetBeginEndSign takes no file number and runs before the second table header. That
            ' header reads HeaderPrefix, HorizontalSuffix and _horizontalSuffixAlt.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            'FFE, FFN, Ta, RH, p, RR
            tmk = globaldefinitions.monname(13) + tB + "FFE" + tB + "FFN" + tB + "Ta" + tB + "RH" + tB + "p" + tB + "RR"
            ' monname(13) labels the first header column, above the month names 0 to 11 and the
            ' year row 12.
            PrintLine(index1, tmk)
            PrintLine(index1, "")

            ' Rows 0 to 11 are months; row 12, the year, follows below. RH and pressure are rounded
            ' to whole numbers.
            For index = 0 To 11
                tmk = globaldefinitions.monname(index) + tB + KoTrm(globaldefinitions.ffei(index), 1) + tB + KoTrm( _
                      globaldefinitions.ffni(index), 1) + tB + KoTrm(globaldefinitions.AirTemperature(index), 1) + tB + _
                      Format(globaldefinitions.RelativeHumidity(index), "0") + tB + Format(globaldefinitions.PressureMonthly(index), "0") + tB + _
                      KoTrm(globaldefinitions.Precipitation(index), 1)
                PrintLine(index1, tmk)

            Next index
            PrintLine(index1, "")

            ' Row 12 is printed below the table, set off by a blank line.
            index = 12
            tmk = globaldefinitions.monname(index) + tB + KoTrm(globaldefinitions.ffei(index), 1) + tB + KoTrm( _
                     globaldefinitions.ffni(index), 1) + tB + KoTrm(globaldefinitions.AirTemperature(index), 1) + tB + _
                     Format(globaldefinitions.RelativeHumidity(index), "0") + tB + Format(globaldefinitions.PressureMonthly(index), "0") + tB + _
                     KoTrm(globaldefinitions.Precipitation(index), 1)
            PrintLine(index1, tmk)
            PrintLine(index1, "")
            ' A "-----" line separates the first table from the second, and a "=====" line later
            ' closes the tables before the legend.
            PrintLine(index1, "-----")
            PrintLine(index1, "")

            'Gh, Td, Tp, N
            If shf Then
                ' With shf the Gh and Sd headers take HorizontalSuffix; otherwise they take
                ' _horizontalSuffixAlt. The Gh legend entry below makes the same choice, so header
                ' and legend match.
                tmk = globaldefinitions.monname(13) + tB + HeaderPrefix + "Gh" + HorizontalSuffix + tB + "Sd" + HorizontalSuffix + tB + "FF" + tB + "Td" + _
                        tB + "Tp" + tB + "N"
            Else
                tmk = globaldefinitions.monname(13) + tB + HeaderPrefix + "Gh" + _horizontalSuffixAlt + tB + "Sd" + _horizontalSuffixAlt + tB + "FF" + tB + "Td" + _
                        tB + "Tp" + tB + "N"
            End If
            PrintLine(index1, tmk)
            PrintLine(index1, "")

            For index = 0 To 11
                ' With shf both outer branches print ghhmonth and sdich. The styp and drynr test
                ' therefore matters only when shf is off. Then it picks sdi for styp 1 with drynr
                ' below 23, and sdic for every other case.
                If styp = 1 And drynr < 23 Then
                    If shf Then
                        tmk = globaldefinitions.monname(index) + tB + _
                        Format(globaldefinitions.ghhmonth(index), "0") + tB + _
                        Format(globaldefinitions.sdich(index), "0") + tB + _
                              KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + KoTrm(globaldefinitions.tdi(index), 1) + tB + _
                              KoTrm(globaldefinitions.tpsi(index), 1) + tB + Format(globaldefinitions.BeamIrradiance(index), "0")
                    Else
                        tmk = globaldefinitions.monname(index) + tB + Format(globaldefinitions.GlobalHorizontal(index), "0") + tB + _
                        Format(globaldefinitions.sdi(index), "0") + tB + KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + _
                        KoTrm(globaldefinitions.tdi(index), 1) + tB + KoTrm(globaldefinitions.tpsi(index), 1) + tB + _
                        Format(globaldefinitions.BeamIrradiance(index), "0")
                    End If
                Else
                    If shf Then
                        tmk = globaldefinitions.monname(index) + tB + _
                        Format(globaldefinitions.ghhmonth(index), "0") + tB + _
                        Format(globaldefinitions.sdich(index), "0") + tB + _
                        KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + KoTrm(globaldefinitions.tdi(index), 1) + tB + _
                        KoTrm(globaldefinitions.tpsi(index), 1) + tB + Format(globaldefinitions.BeamIrradiance(index), "0")
                    Else
                        tmk = globaldefinitions.monname(index) + tB + Format(globaldefinitions.GlobalHorizontal(index), "0") + tB + _
                        Format(globaldefinitions.sdic(index), "0") + tB + KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + _
                        KoTrm(globaldefinitions.tdi(index), 1) + tB + KoTrm(globaldefinitions.tpsi(index), 1) + tB + _
                        Format(globaldefinitions.BeamIrradiance(index), "0")
                    End If
                End If

                PrintLine(index1, tmk)
            Next index
            PrintLine(index1, "")

            ' The yearly row depends on styp alone, with no drynr test. With shf it takes sdich,
            ' as the monthly rows do.
            index = 12
            ' Example: with styp 1, drynr 30 and shf off, the month rows above print sdic, while
            ' this year row prints sdi.
            If styp = 1 Then
                If shf Then
                    tmk = globaldefinitions.monname(index) + tB + _
                    Format(globaldefinitions.ghhmonth(index), "0") + tB + _
                    Format(globaldefinitions.sdich(index), "0") + tB + _
                    KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + KoTrm(globaldefinitions.tdi(index), 1) + tB + _
                    KoTrm(globaldefinitions.tpsi(index), 1) + tB + Format(globaldefinitions.BeamIrradiance(index), "0")
                    PrintLine(index1, tmk)
                Else
                    tmk = globaldefinitions.monname(index) + tB + Format(globaldefinitions.GlobalHorizontal(index), "0") + tB + _
                    Format(globaldefinitions.sdi(index), "0") + tB + KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + _
                    KoTrm(globaldefinitions.tdi(index), 1) + tB + KoTrm(globaldefinitions.tpsi(index), 1) + tB + _
                    Format(globaldefinitions.BeamIrradiance(index), "0")

                    PrintLine(index1, tmk)
                End If
            Else
                If shf Then
                    tmk = globaldefinitions.monname(index) + tB + _
                    Format(globaldefinitions.ghhmonth(index), "0") + tB + _
                    Format(globaldefinitions.sdich(index), "0") + tB + _
                    KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + KoTrm(globaldefinitions.tdi(index), 1) + tB + _
                    KoTrm(globaldefinitions.tpsi(index), 1) + tB + Format(globaldefinitions.BeamIrradiance(index), "0")

                    PrintLine(index1, tmk)
                Else
                    tmk = globaldefinitions.monname(index) + tB + Format(globaldefinitions.GlobalHorizontal(index), "0") + tB + _
                    Format(globaldefinitions.sdic(index), "0") + tB + KoTrm(globaldefinitions.WindSpeed(index), 1) + tB + _
                    KoTrm(globaldefinitions.tdi(index), 1) + tB + KoTrm(globaldefinitions.tpsi(index), 1) + tB + _
                    Format(globaldefinitions.BeamIrradiance(index), "0")

                    PrintLine(index1, tmk)
                End If
            End If

            PrintLine(index1, "")
            PrintLine(index1, "=====")
            PrintLine(index1, "")

            ' The legend follows the tables. Each symbol is paired with text looked up through
            ' translateX, so the wording follows the active language.
            PrintLine(index1, translate("Leg_Legende"))
            PrintLine(index1, "")

            ziel = translateX("param_FFE")
            ziel1 = translateX("param_FFN")
            ' TAB(n) moves printing to column n, which gives two legend pairs per line: symbol at
            ' column 1, text at 8, second symbol at 40 and its text at 48. If the first text
            ' reaches past column 40, TAB continues on the next line, splitting the pair.
            PrintLine(index1, TAB(1), "FFE:", TAB(8), ziel, TAB(40), "FFN:", TAB(48), ziel1)
            ziel = translateX("chk_Lufttemp")
            ziel1 = translateX("chk_RH")
            PrintLine(index1, TAB(1), "Ta:", TAB(8), ziel, TAB(40), "RH:", TAB(48), ziel1)
            ziel = translateX("chk_LuftDr")
            ziel1 = translateX("param_RR")
            PrintLine(index1, TAB(1), "p:", TAB(8), ziel, TAB(40), "RR:", TAB(48), ziel1)

            If shf Then
                ziel = translateX("Leg_H_Ghhor")
                ' This label includes HeaderPrefix and a suffix, so its text starts at column 12
                ' instead of 8 to leave room.
                PrintLine(index1, TAB(1), HeaderPrefix + "Gh" + HorizontalSuffix + ":", TAB(12), ziel)
            Else
                ziel = translateX("Leg_H_Gh")
                PrintLine(index1, TAB(1), HeaderPrefix + "Gh" + _horizontalSuffixAlt + ":", TAB(12), ziel)
            End If

            ziel = translateX("param_Sd")
            ziel1 = translateX("chk_Windg")
            PrintLine(index1, TAB(1), "Sd:", TAB(8), ziel, TAB(40), "FF:", TAB(48), ziel1)
            ziel = translateX("chk_TaupTemp")
            ziel1 = translateX("chk_FeuchtTemp")
            PrintLine(index1, TAB(1), "Td:", TAB(8), ziel, TAB(40), "Tp:", TAB(48), ziel1)
            ziel = translateX("chk_BEW")
            PrintLine(index1, TAB(1), "N:", TAB(8), ziel)
            PrintLine(index1, "")

            ' Each unit line is the label left in von by Menue_Bezeichnung, followed by two spaces
            ' and the unit in brackets.
            von = "Strahlungin"
            Menue_Bezeichnung(von)
            ziel = von + "  [W/m²]"
            PrintLine(index1, ziel)

            von = "Temperaturin"
            Menue_Bezeichnung(von)
            ziel = von + "  [°C]"
            PrintLine(index1, ziel)

            von = "Druckin"
            Menue_Bezeichnung(von)
            ziel = von + "  [hPa]"
            PrintLine(index1, ziel)

            von = "Windgeschwin"
            Menue_Bezeichnung(von)
            ziel = von + "  [m/s]"
            PrintLine(index1, ziel)

            ' The file is closed before onlyXstationSv runs. That routine gets the filename and
            ' the constant 1, not this file number.
            FileClose(index1)


            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                                NStatSdFlag, NStatRdFlag, imp_gh, globaldefinitions.UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, _
                                phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, _
                                gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, _
                                styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            ' Only the message text is carried on. The new Exception has no inner exception, so
            ' the caller loses the original type and stack trace, whereas CHBasOutput rethrows the
            ' original unchanged.
            Dim ex1 = ex.Message
            FileClose(index1)

            Throw New Exception(ex1)


        End Try
    End Sub
End Module
