' Writes the generated hourly and monthly series to text files in several layouts. The three
' hourly writers each get a file number from FreeFile, write the Header block, then walk months 0
' to 11. For each month they visit the days DaysPM returns and hours 0 to 23, mapping month and
' day to the shared day index dofy through tnr and sy. The two monthly writers call
' SetBeginEndSign and then print thirteen rows per series, indices 0 to 12. Wherever radiation is
' printed, shf picks which set of arrays is read. Every writer closes its file in the Catch block
' too and rethrows a new Exception that carries only the message.
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' Writes one tab-separated row per hour of the year, after the Header block, into
    ''' hoursavename. Row order is month by month and day by day, so the row position is the only
    ''' time reference; no date column is written.
    ''' </summary>
    Public Sub WACOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)

        Dim a As Short
        Dim k As String
        Dim i As Short
        Dim mn_temp_index_c As Short
        Dim freef As Short
        ' Chr(9) is a tab, so the fields of a row are tab-delimited.
        Dim Trennzeichen As String = Chr(9)
        Try
            freef = FreeFile()
            ' OpenMode.Output creates the file or truncates an existing one, so any earlier
            ' content at hoursavename is replaced.
            FileOpen(freef, hoursavename, OpenMode.Output)
            ' Header writes to the same file number, so it must run before the data loop to end up
            ' above the rows.
            Call Header(freef, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' and then save the data
            If shf Then


                ' Months are 0-based here, while tnr and sy are indexed with month + 1.
                For mn_temp_index_c = 0 To 11


                    For i = 0 To DaysPM(mn_temp_index_c) - 1
                        ' tnr(m, sy(m)) is the dofy of the first day of month m, so i counts days
                        ' within the month from 0. dofy is not declared in this routine, so after
                        ' the loops it is left at the last day written.
                        dofy = i + tnr(mn_temp_index_c + 1, sy(mn_temp_index_c + 1))
                        For a = 0 To 23
                            ' Row layout: global and diffuse as whole numbers, bew divided by 8
                            ' with three decimals (4 becomes 0.500), ta with one decimal, and rh
                            ' divided by 100 with two decimals (65 becomes 0.65). Then follow ff
                            ' with one decimal, dd as a whole number, and ppt and ird with one
                            ' decimal.
                            k = Format(Gkh(dofy, a), "0") & Trennzeichen & Format(Dkh(dofy, a), "0") & Trennzeichen & KoTrm(bew(dofy, a) / 8, 3) & Trennzeichen & _
                                            KoTrm(ta(dofy, a), 1) & Trennzeichen & KoTrm(rh(dofy, a) / 100, 2) & Trennzeichen & KoTrm(ff(dofy, a), 1) & Trennzeichen & _
                                            Format(dd(dofy, a), "0") & Trennzeichen & _
                                            KoTrm(ppt(dofy, a), 1) & Trennzeichen & KoTrm(ird(dofy, a), 1)
                            PrintLine(freef, k)
                        Next
                    Next


                Next
            Else


                ' Same loop and column layout as the shf branch, but global and diffuse come from
                ' Gh and dh instead of Gkh and Dkh.
                For mn_temp_index_c = 0 To 11

                    For i = 0 To DaysPM(mn_temp_index_c) - 1
                        dofy = i + tnr(mn_temp_index_c + 1, sy(mn_temp_index_c + 1))
                        For a = 0 To 23

                            k = Format(Gh(dofy, a), "0") & Trennzeichen & Format(dh(dofy, a), "0") & Trennzeichen & KoTrm(bew(dofy, a) / 8, 3) & Trennzeichen & _
                                          KoTrm(ta(dofy, a), 1) & Trennzeichen & KoTrm(rh(dofy, a) / 100, 2) & Trennzeichen & KoTrm(ff(dofy, a), 1) & Trennzeichen & _
                                          Format(dd(dofy, a), "0") & Trennzeichen & _
                                          KoTrm(ppt(dofy, a), 1) & Trennzeichen & KoTrm(ird(dofy, a), 1)
                            PrintLine(freef, k)
                        Next
                    Next


                Next
            End If
            ' Closing on the normal path flushes the rows written so far to disk.
            FileClose(freef)

        Catch ex As Exception
            ' The file is also closed when something fails, so its number is released before the
            ' error propagates.
            FileClose(freef)
            ' Only ex.Message is carried over; the type and stack trace of the original exception
            ' are not passed on.
            Throw New System.Exception(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Hourly air temperature file: after the Header block, each row holds 1-based month, day and
    ''' hour followed by ta with one decimal. The shf flag only reaches Header, because no radiation
    ''' column is written here.
    ''' </summary>
    Public Sub PHLuft_output(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)

        Dim a As Short
        Dim k As String
        Dim i As Short
        Dim mn_temp_index_c As Short
        Dim freef As Short
        Try
            freef = FreeFile()
            FileOpen(freef, hoursavename, OpenMode.Output)
            Call Header(freef, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' and then save the data

            For mn_temp_index_c = 0 To 11


                For i = 0 To DaysPM(mn_temp_index_c) - 1
                    dofy = i + tnr(mn_temp_index_c + 1, sy(mn_temp_index_c + 1))
                    For a = 0 To 23
                        ' Month and day are printed as mn_temp_index_c + 1 and i + 1, and the hour
                        ' as a + 1, so the first row of the year carries 1, 1, 1. The temperature
                        ' is first turned into text by KoTrm, so 12.34 becomes "12.3" before LnTrm
                        ' gets it.
                        k = LnTrm(CStr(mn_temp_index_c + 1), 3) & LnTrm(CStr(i + 1), 3) & LnTrm(CStr(a + 1), 3) & LnTrm(KoTrm(ta(dofy, a), 1), 6)

                        PrintLine(freef, k)
                    Next
                Next


            Next
            FileClose(freef)

        Catch ex As Exception
            FileClose(freef)
            Throw New System.Exception(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Writes a semicolon-separated table of monthly global radiation and air temperature, followed
    ''' by a short legend, into monsavename.
    ''' </summary>
    Public Sub PHLuft_OutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

        Dim n As Short
        Dim freef As Short
        Try
            freef = FreeFile()
            FileOpen(freef, monsavename, OpenMode.Output)

            ' Called after the file is opened and before any row is printed, with the same
            ' radiation flags the caller passes in.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' and then save the data
            PrintLine(freef, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta", ";", ";")
            ' Second header row: empty first cell, then the units of the two data columns.
            PrintLine(freef, "", ";", "[W/m2]", ";", "[C]", ";", ";")
            ' shf selects ghhmonth, otherwise GlobalHorizontal. The same flag later selects the
            ' matching legend text, so the column and its explanation stay consistent.
            If shf Then

                ' Thirteen rows, indices 0 to 12, each labelled by monname(n). monname(13) serves
                ' only as the header label of the first column.
                For n = 0 To 12
                    PrintLine(freef, monname(n), ";", Format(ghhmonth(n), "0"), ";", KoTrm(AirTemperature(n), 1), ";", ";")
                Next n
            Else

                For n = 0 To 12
                    PrintLine(freef, monname(n), ";", Format(GlobalHorizontal(n), "0"), ";", KoTrm(AirTemperature(n), 1), ";", ";")
                Next n
            End If

            'Legende ergänzen
            PrintLine(freef, "")
            ' The legend starts after one blank line and uses translated text keys.
            PrintLine(freef, translateX("Leg_Legende"))
            ' Both radiation legend texts are looked up, but only the one that matches shf is
            ' printed below.
            Dim s_G_Gh As String = translateX("Leg_G_Gh")
            Dim s_G_Ghhor As String = translateX("Leg_G_Ghhor")
            Dim schk_Lufttemp As String = translateX("chk_Lufttemp")
            PrintLine(freef, "Ta:", ";", schk_Lufttemp)
            If shf Then

                PrintLine(freef, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", s_G_Ghhor)
            Else
                PrintLine(freef, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", s_G_Gh)
            End If
            FileClose(freef)
        Catch ex As Exception
            Dim errstr As String = ex.Message
            FileClose(freef)
            Throw New System.Exception(errstr)
        End Try


    End Sub

    ''' <summary>
    ''' Writes the tab-separated monthly report. It first writes a title and the parameter block
    ''' from SetHorMaxComm, then thirteen rows of radiation and temperature, then a legend and unit
    ''' lines. After the file is closed it hands the same file name to onlyXstationSv.
    ''' </summary>
    Public Sub PHLuft_MonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, _
                             ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, _
                             ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, _
                             ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, _
                             ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, _
                             ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, _
                             ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, _
                             ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                             ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, _
                             ByVal diffuse_model As Short)

        Dim s As String
        Dim Trennzeichen As String = Chr(9)
        Dim n As Short
        Dim var2$
        Dim freef As Short
        Try
            freef = FreeFile()
            FileOpen(freef, monsavename, OpenMode.Output)

            ' The title is handled as a key: s is passed to Menue_Bezeichnung and then printed
            ' between two blank lines.
            s = "prn_Auswertungstd"
            Menue_Bezeichnung(s)
            var2$ = ""
            PrintLine(freef, var2$)
            PrintLine(freef, s)
            PrintLine(freef, var2$)
            Call SetHorMaxComm(freef, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                               flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, _
                               ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Runs after the parameter block and before the table header, so whatever it sets up
            ' precedes the data rows.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' and then save the data
            var2$ = monname(13) & Trennzeichen & HeaderPrefix & "Gh" & HorizontalSuffix & Trennzeichen & "Ta"
            PrintLine(freef, var2$)

            var2$ = ""
            PrintLine(freef, var2$)
            If shf Then
                For n = 0 To 12
                    ' A blank line is inserted just before index 12, which sets the thirteenth row
                    ' apart from the twelve before it.
                    If n = 12 Then
                        var2$ = ""
                        PrintLine(freef, var2$)
                    End If
                    var2$ = monname(n) & Trennzeichen & Format(ghhmonth(n), "0") & Trennzeichen & KoTrm(AirTemperature(n), 1)
                    PrintLine(freef, var2$)
                Next n
            Else
                For n = 0 To 12
                    If n = 12 Then
                        var2$ = ""
                        PrintLine(freef, var2$)
                    End If
                    var2$ = monname(n) & Trennzeichen & Format(GlobalHorizontal(n), "0") & Trennzeichen & KoTrm(AirTemperature(n), 1)
                    PrintLine(freef, var2$)
                Next n
            End If
            var2$ = ""
            PrintLine(freef, var2$)
            ' The rule line separates the table from the legend that follows.
            var2$ = "================================================================================"
            PrintLine(freef, var2$)
            var2$ = ""
            PrintLine(freef, var2$)
            'Legende ergänzen
            PrintLine(freef, translate("Leg_Legende"))
            Dim s_G_Gh As String = translateX("Leg_G_Gh")
            Dim s_G_Ghhor As String = translateX("Leg_G_Ghhor")
            Dim schk_Lufttemp As String = translateX("chk_Lufttemp")
            var2$ = ""
            PrintLine(freef, var2$)
            ' TAB(0) and TAB(10) place the label at column 0 and its explanation at column 10, so
            ' the legend lines align.
            PrintLine(freef, TAB(0), "Ta:", TAB(10), schk_Lufttemp)
            If shf Then

                PrintLine(freef, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), s_G_Ghhor)
            Else
                PrintLine(freef, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), s_G_Gh)
            End If
            var2$ = ""
            PrintLine(freef, var2$)

            ' Unit lines: each key is passed through Menue_Bezeichnung and the unit is appended in
            ' square brackets.
            s = "Strahlungin"
            Menue_Bezeichnung(s)
            PrintLine(freef, s & "  [W/m²]")
            s = "Temperaturin"
            Menue_Bezeichnung(s)
            PrintLine(freef, s & "  [°C]")

            ' The file is closed before onlyXstationSv runs, so every line above is flushed to
            ' monsavename by the time that routine receives the same name.
            FileClose(freef)

            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, _
                         NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                         imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, _
                         phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, _
                         gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, _
                         gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim errstr As String = ex.Message
            FileClose(freef)
            Throw New System.Exception(errstr)
        End Try

    End Sub

    ''' <summary>
    ''' Writes two files. The first is a companion description in parenthesised key/value form,
    ''' sharing the data file's name with its last three characters replaced by "idm". The second is
    ''' the hourly data file, with the Header block and one row per hour: mid-hour time, ta, rh, the
    ''' east and north wind components, and beam and diffuse radiation.
    ''' </summary>
    Public Sub IDAICE_output(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)

        Dim a, i, b As Short
        Dim mn_temp_index_c As Short
        Dim k As String
        Dim Trennzeichen As String = Chr(9)
        Dim ie As String = Chr(34)
        ' Strips the leading outputdir characters, so with outputdir "C:\out\" and hoursavename
        ' "C:\out\site.prn" the stored name is "site.prn". If hoursavename is shorter than
        ' outputdir, the length passed to Right is negative and the call throws before the Try is
        ' entered.
        Dim iemFileName As String = Right(hoursavename, hoursavename.Length - outputdir.Length)
        Dim freef As Short
        Try
            freef = FreeFile()
            b = hoursavename.Length
            ' Drops exactly three characters and appends "idm", so "site.prn" becomes "site.idm".
            ' A name with a shorter or longer extension is cut at the wrong place.
            FileOpen(freef, Left(hoursavename, b - 3) & "idm", OpenMode.Output)
            k = ";IDA 4.0 Document"
            PrintLine(freef, k)
            ' ie is Chr(34), so the description texts and names are written inside double quotes.
            k = "(DOCUMENT-HEADER :TYPE ICE-DB :D " & ie & "This document contains descriptions to ICE weather files produced using METEONORM."
            PrintLine(freef, k)
            k = "To use these description, save them to the ICE database." & ie & ")"
            PrintLine(freef, k)
            k = "((CLIMATE-DEF :N " & ie & sname & ie & " :T CLIMATE-DEF :D " & ie & _
                "Generated by Meteonorm DLL" & My.Application.Info.Version.ToString & " (www.climate-data.example)" & ie & ") "
            PrintLine(freef, k)
            k = "(:PAR :N FILENAME :V " & ie & iemFileName & ie & ")"
            PrintLine(freef, k)
            k = "(:PAR :N COUNTRY :V " & ie & "-" & ie & ")"
            PrintLine(freef, k)
            k = "(:PAR :N STATION :V " & ie & sname & ie & ")"
            PrintLine(freef, k)
            k = "(:PAR :N LATITUDE :V " & KoTrm(latitude, 3) & ")"
            PrintLine(freef, k)
            ' The longitude is written with its sign flipped and three decimals, so 8.5 becomes
            ' -8.500.
            k = "(:PAR :N LONGITUDE :V " & KoTrm(-longitude, 3) & ")"
            PrintLine(freef, k)
            k = "(:PAR :N ELEVATION :V " & Format(altitude, "0") & ")"
            PrintLine(freef, k)
            ' The time zone is written negated with two decimals, so an IZZone of 1 becomes -1.00.
            ' The trailing "))" closes the definition opened above.
            k = "(:PAR :N TIME_ZONE :V " & KoTrm(-IZZone, 2) & "))"
            PrintLine(freef, k)
            ' The description file is closed before a new FreeFile number is taken for the data
            ' file, so the two files never share a number.
            FileClose(freef)
            freef = FreeFile()
            FileOpen(freef, hoursavename, OpenMode.Output)

            Call Header(freef, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' and then save the data

            i = 0
            ' i counts hours across the whole year and is not reset per month; here a is the day
            ' and b the hour.
            For mn_temp_index_c = 0 To 11


                For a = 0 To DaysPM(mn_temp_index_c) - 1
                    dofy = a + tnr(mn_temp_index_c + 1, sy(mn_temp_index_c + 1))
                    For b = 0 To 23
                        ' The first column is i - 0.5, so the first hour is stamped 0.5 and the
                        ' second 1.5, meaning each row is timed at the middle of its hour.
                        i = i + 1
                        If shf Then
                            ' Unlike WACOutput, rh is written unscaled with one decimal, and
                            ' radiation goes out with one decimal instead of as whole numbers.
                            k = KoTrm(i - 0.5, 1) & Trennzeichen & KoTrm(ta(dofy, b), 1) & Trennzeichen & KoTrm(rh(dofy, b), 1) & Trennzeichen & _
                                   KoTrm(FFE(dofy, b), 1) & Trennzeichen & KoTrm(FFN(dofy, b), 1) & Trennzeichen & _
                                   KoTrm(BMh(dofy, b), 1) & Trennzeichen & KoTrm(Dkh(dofy, b), 1)
                        Else
                            k = KoTrm(i - 0.5, 1) & Trennzeichen & KoTrm(ta(dofy, b), 1) & Trennzeichen & KoTrm(rh(dofy, b), 1) & Trennzeichen & _
                                   KoTrm(FFE(dofy, b), 1) & Trennzeichen & KoTrm(FFN(dofy, b), 1) & Trennzeichen & _
                                   KoTrm(Bm(dofy, b), 1) & Trennzeichen & KoTrm(dh(dofy, b), 1)
                        End If
                        PrintLine(freef, k)

                    Next
                Next


            Next
            ' When sy(1) is 0, the 24 hours of day index 364 are written a second time. i
            ' continues from where the monthly loop stopped, so these rows extend the time column
            ' past the last monthly row.
            If sy(1) = 0 Then
                dofy = 364
                For b = 0 To 23
                    i = i + 1
                    If shf Then
                        k = KoTrm(i - 0.5, 1) & Trennzeichen & KoTrm(ta(dofy, b), 1) & Trennzeichen & KoTrm(rh(dofy, b), 1) & Trennzeichen & _
                              KoTrm(FFE(dofy, b), 1) & Trennzeichen & KoTrm(FFN(dofy, b), 1) & Trennzeichen & _
                              KoTrm(BMh(dofy, b), 1) & Trennzeichen & KoTrm(Dkh(dofy, b), 1)
                    Else
                        k = KoTrm(i - 0.5, 1) & Trennzeichen & KoTrm(ta(dofy, b), 1) & Trennzeichen & KoTrm(rh(dofy, b), 1) & Trennzeichen & _
                                KoTrm(FFE(dofy, b), 1) & Trennzeichen & KoTrm(FFN(dofy, b), 1) & Trennzeichen & _
                                KoTrm(Bm(dofy, b), 1) & Trennzeichen & KoTrm(dh(dofy, b), 1)
                    End If
                    PrintLine(freef, k)

                Next b
            End If
            ' Only the data file is still open at this point; the description file was closed
            ' earlier.
            FileClose(freef)

        Catch ex As Exception
            FileClose(freef)
            Throw New System.Exception(ex.Message)
        End Try


    End Sub


End Module
