' Writes monthly and hourly radiation and air-temperature tables from module-level arrays into
' text files. Every routine gets a file number from FreeFile, writes to it and closes it.
' MatrixOutMon and PvsOutMon write semicolon-separated tables. MatrixMonsave and PvsMonSave write
' tab-separated tables that start with a parameter block from SetHorMaxComm, then pass the
' finished file to onlyXstationSv. PVSOutput writes one padded value per hour for each day of
' twelve months after a Header block. On any error each routine closes its file number and
' rethrows a plain Exception that carries only the original message.
Imports System.Math
Imports System.Data.SQLite
Imports mn7_dataconnection.data_access
Imports SelratorGUI
Imports ModelData.MathHelpers
Imports ModelData.globaldefinitions

Partial Module OutPut3

    ''' <summary>
    ''' Writes 13 semicolon-separated data rows (indices 0 to 12 of the monthly arrays) under a
    ''' two-line header, then a legend. flneigdeg picks the layout: above zero the middle column is
    ''' gkmonth; otherwise shf adds a ghhmonth column. Radiation values pass through UniGX with the
    ''' month's day count and stramonindex. Temperature passes through UniTX with tempindex.
    ''' </summary>
    Sub MatrixOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal tempindex As Short, ByVal flneigdeg As Single)
        Dim datei As Int16
        Dim MN As Short
        ' The shared HourIndex is reset before anything is written, as in MatrixMonsave; PvsOutMon
        ' and PvsMonSave leave it unchanged.
        HourIndex = 0
        Try

            ' FreeFile returns the next unused file number. That same number is closed on success
            ' and again in the Catch block.
            datei = FreeFile()
            '-------------------------------------------------------------------------------
            FileOpen(datei, monsavename, OpenMode.Output)

            Dim mm As String = "Horizontbelastet"
            Menue_Bezeichnung(mm)
            ' SetBeginEndSign runs before any header text is built from HeaderPrefix,
            ' HorizontalSuffix and _horizontalSuffixAlt. It receives the same flags that steer the
            ' column choice below.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' A tilt of zero or less counts as horizontal. Example: flneigdeg 0 with shf True
            ' gives the header monname(13);Gh(alt);Gh;Ta with two units. With shf False the header
            ' is only Gh;Ta. monname(13) labels the first column, and indices 0 to 12 label the
            ' rows.
            If flneigdeg <= 0 Then
                If shf Then
                    PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta")
                    PrintLine(datei, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[C]")
                Else
                    PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta")
                    PrintLine(datei, "", ";", "[W/m2]", ";", "[C]")
                End If
            Else
                ' For a tilted plane the header is Gh with the alternative suffix, then Gk, then
                ' Ta, whatever shf holds, so the units line after this If serves both cases.
                If shf Then
                    PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Gk" & HorizontalSuffix, ";", "Ta")
                Else
                    PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Gk" & HorizontalSuffix, ";", "Ta")
                End If
                PrintLine(datei, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[C]")
            End If

            ' Runs 13 times, so DaysPM and the monthly arrays are read at index 12 too. monname
            ' also needs index 13 for the header label.
            For MN = 0 To 12
                ' Row branches mirror the header so the column counts agree. Tilted rows always
                ' carry gkmonth; horizontal rows carry ghhmonth only when shf is set.
                If flneigdeg > 0 Then
                    PrintLine(datei, monname(MN), ";", UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)), ";", UniGX(gkmonth(MN), MN, stramonindex, DaysPM(MN)), ";", UniTX(AirTemperature(MN), tempindex))
                Else
                    If shf Then
                        PrintLine(datei, monname(MN), ";", UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)), ";", UniGX(ghhmonth(MN), MN, stramonindex, DaysPM(MN)), ";", UniTX(AirTemperature(MN), tempindex))
                    Else
                        PrintLine(datei, monname(MN), ";", UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)), ";", UniTX(AirTemperature(MN), tempindex))
                    End If
                End If
            Next MN

            PrintLine(datei, "")

            ' The Gh line with the alternative suffix is always printed. Exactly one further
            ' radiation line follows, chosen by tilt and shf, then Ta.
            PrintLine(datei, translateX("Leg_Legende"))

            Dim txt, txt1, txt2, txt3, txt4 As String

            txt = translateX("chk_Lufttemp")
            txt1 = translateX("Leg_H_Ghhor")
            txt2 = translateX("Leg_H_Gh")
            txt3 = translateX("Leg_H_Gkhor")
            txt4 = translateX("Leg_H_Gk")

            PrintLine(datei, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", txt2)
            ' The second legend line describes Gh-horizontal only for a horizontal plane with shf.
            ' Otherwise it describes Gk, using the 'hor' wording when shf is set.
            If flneigdeg <= 0 And shf Then
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", txt1)
            Else
                If shf Then
                    PrintLine(datei, HeaderPrefix & "Gk" & HorizontalSuffix & ":", ";", txt3)
                Else
                    PrintLine(datei, HeaderPrefix & "Gk" & HorizontalSuffix & ":", ";", txt4)
                End If
            End If
            PrintLine(datei, "Ta:", ";", txt)
            FileClose(datei)
        Catch ex As Exception
            ' Only the message survives; the new Exception drops the original type, inner
            ' exception and stack trace. The file number is closed first so it is not left open.
            Dim message = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try
    End Sub

    ''' <summary>
    ''' Tab-separated save variant of MatrixOutMon. SetHorMaxComm first writes a parameter block
    ''' into the open file. The same header and row layout follows without a units line, then a
    ''' separator, a column-aligned legend and unit notes. After the file is closed, its path goes
    ''' to onlyXstationSv with the station flags and quality settings.
    ''' </summary>
    Sub MatrixMonsave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short _
, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        Dim datei As Int16

        Dim MN As Short
        Dim txt, txt1, txt2, txt3, txt4 As String

        Dim mm As String
        ' trennz is a tab character. Each row is built as one concatenated string, so fields are
        ' separated only by tabs and not by PrintLine's own argument spacing.
        Dim trennz As String = Chr(9)

        HourIndex = 0
        Try

            datei = FreeFile()
            '-------------------------------------------------------------------------------
            FileOpen(datei, monsavename, OpenMode.Output)
            mm = "Horizontbelastet"
            Menue_Bezeichnung(mm)

            ' The parameter block goes to the file number before SetBeginEndSign and the table, so
            ' it heads the file. The temperature-import argument is
            ' CShort(UseImportedTemperature); in VB a True Boolean converts to -1.
            SetHorMaxComm(datei, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            If flneigdeg <= 0 Then
                If shf Then
                    PrintLine(datei, monname(13) & trennz & HeaderPrefix & "Gh" & _horizontalSuffixAlt & trennz & HeaderPrefix & "Gh" & HorizontalSuffix & trennz & "Ta")
                Else
                    PrintLine(datei, monname(13) & trennz & HeaderPrefix & "Gh" & HorizontalSuffix & trennz & "Ta")
                End If
            Else
                If shf Then
                    PrintLine(datei, monname(13) & trennz & HeaderPrefix & "Gh" & _horizontalSuffixAlt & trennz & HeaderPrefix & "Gk" & HorizontalSuffix & trennz & "Ta")
                Else
                    PrintLine(datei, monname(13) & trennz & HeaderPrefix & "Gh" & _horizontalSuffixAlt & trennz & HeaderPrefix & "Gk" & HorizontalSuffix & trennz & "Ta")
                End If
            End If
            ' A blank line separates the header from the data; unlike MatrixOutMon, no units line
            ' is written.
            PrintLine(datei, "")

            For MN = 0 To 12
                If flneigdeg > 0 Then
                    PrintLine(datei, monname(MN) & trennz & UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)) & trennz & UniGX(gkmonth(MN), MN, stramonindex, DaysPM(MN)) & trennz & UniTX(AirTemperature(MN), tempindex))
                Else
                    If shf Then
                        PrintLine(datei, monname(MN) & trennz & UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)) & trennz & UniGX(ghhmonth(MN), MN, stramonindex, DaysPM(MN)) & trennz & UniTX(AirTemperature(MN), tempindex))
                    Else
                        PrintLine(datei, monname(MN) & trennz & UniGX(GlobalHorizontal(MN), MN, stramonindex, DaysPM(MN)) & trennz & UniTX(AirTemperature(MN), tempindex))
                    End If
                End If
                ' Rows 0 to 11 are followed by an extra blank line before row 12.
                If MN = 11 Then PrintLine(datei, "")
            Next MN

            PrintLine(datei, "")
            ' A line of 80 '=' characters closes the table before the legend.
            PrintLine(datei, "================================================================================")
            PrintLine(datei, "")

            PrintLine(datei, translateX("Leg_Legende"))
            PrintLine(datei, "")

            txt = translateX("chk_Lufttemp")
            txt1 = translateX("Leg_H_Ghhor")
            txt2 = translateX("Leg_H_Gh")
            txt3 = translateX("Leg_H_Gkhor")
            txt4 = translateX("Leg_H_Gk")

            ' TAB(0) starts the label at the first print column and TAB(12) moves the description
            ' to column 12, so short labels line up. If a label already runs past column 12, TAB
            ' moves the description to column 12 of the next line.
            PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(12), txt2)
            If flneigdeg <= 0 And shf Then
                PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), txt1)
            Else
                If shf Then
                    PrintLine(datei, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(12), txt3)
                Else
                    PrintLine(datei, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(12), txt4)
                End If
            End If
            PrintLine(datei, TAB(0), "Ta:", TAB(12), txt)
            PrintLine(datei, "")

            mm = "Strahlungin"
            Menue_Bezeichnung(mm)
            ' The text printed is whatever mm holds after Menue_Bezeichnung returns, followed by
            ' the radiation unit kWh/m².
            PrintLine(datei, mm & "  [kWh/m²]")

            mm = "Temperaturin"
            Menue_Bezeichnung(mm)
            PrintLine(datei, mm & "  [°C]")
            ' The file is closed before onlyXstationSv so everything written is flushed when the
            ' same path is passed on. An exception from that call is still caught and rethrown
            ' below.
            FileClose(datei)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)


        Catch ex As Exception
            Dim message = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try
    End Sub


    ''' <summary>
    ''' Writes an hourly series after Header(): one line per hour for each day of months 0 to 11,
    ''' reading Gkh when shf is set and Gh otherwise. dofy is a shared variable recomputed for each
    ''' day; tnr and sy are indexed with the 1-based month MN + 1.
    ''' </summary>
    Sub PVSOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)
        Dim datei As Int16
        Dim MN As Short
        Dim DTag As Integer
        Dim STd As Integer

        Dim hstr As String

        Try

            datei = FreeFile()

            FileOpen(datei, hoursavename, OpenMode.Output)

            Header(datei, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)
            If shf Then
                For MN = 0 To 11
                    For DTag = 0 To DaysPM(MN) - 1
                        ' dofy is DTag plus the start offset looked up in tnr for month MN + 1 and
                        ' column sy(MN + 1). For example, if that lookup yields 31, day 0 of the
                        ' month reads row 31 of the hourly array.
                        dofy = DTag + tnr(MN + 1, sy(MN + 1))
                        For STd = 0 To 23
                            ' Values are formatted as whole numbers and left-padded to width
                            ' three: 7 becomes "  7", 42 becomes " 42" and 615 stays "615". Values
                            ' with four or more characters are not padded. TAB(3) then starts each
                            ' value at print column 3.
                            hstr = Format(Gkh(dofy, STd), "0")
                            If Len(hstr) = 1 Then hstr = "  " & hstr
                            If Len(hstr) = 2 Then hstr = " " & hstr
                            PrintLine(datei, TAB(3), hstr)
                        Next STd
                    Next DTag
                Next MN
            Else
                ' Same traversal, reading Gh. Both branches write 24 lines per day, so the body
                ' has 24 times the sum of DaysPM(0) to DaysPM(11) lines.
                For MN = 0 To 11
                    For DTag = 0 To DaysPM(MN) - 1
                        dofy = DTag + tnr(MN + 1, sy(MN + 1))
                        For STd = 0 To 23
                            hstr = Format(Gh(dofy, STd), "0")
                            If Len(hstr) = 1 Then hstr = "  " & hstr
                            If Len(hstr) = 2 Then hstr = " " & hstr
                            PrintLine(datei, TAB(3), hstr)
                        Next STd
                    Next DTag
                Next MN
            End If

            FileClose(datei)

        Catch ex As Exception
            Dim message = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try


    End Sub

    ''' <summary>
    ''' Semicolon-separated monthly table with one radiation column and Ta. shf picks ghhmonth,
    ''' otherwise GlobalHorizontal. Radiation is only rounded with Format "0" instead of going
    ''' through UniGX, and temperature goes through koTrm with 1 as its second argument. Unlike
    ''' MatrixOutMon, no menu label is requested.
    ''' </summary>
    Sub PvsOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim datei As Int16

        Dim MN As Short
        Dim txt, txt1, txt2 As String

        Try
            datei = FreeFile()
            '-------------------------------------------------------------------------------
            FileOpen(datei, monsavename, OpenMode.Output)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The header always labels the column Gh with the normal suffix, whatever shf holds;
            ' only the legend below tells which quantity it holds.
            PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "Ta")
            PrintLine(datei, "", ";", "[W/m2]", ";", "[C]")

            If shf Then
                ' Thirteen rows, index 12 included, as in MatrixOutMon.
                For MN = 0 To 12
                    PrintLine(datei, monname(MN), ";", Format(ghhmonth(MN), "0"), ";", koTrm(AirTemperature(MN), 1))
                Next MN
            Else
                For MN = 0 To 12
                    PrintLine(datei, monname(MN), ";", Format(GlobalHorizontal(MN), "0"), ";", koTrm(AirTemperature(MN), 1))
                Next MN
            End If

            PrintLine(datei, "")

            PrintLine(datei, translateX("Leg_Legende"))


            txt2 = translateX("Leg_G_Gh")
            txt1 = translateX("Leg_G_Ghhor")
            txt = translateX("chk_Lufttemp")

            ' The legend lists Ta first, then the radiation column, with the 'hor' wording when
            ' shf selected ghhmonth.
            PrintLine(datei, "Ta:", ";", txt)
            If shf Then
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", txt1)
            Else
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", txt2)
            End If

            FileClose(datei)
        Catch ex As Exception
            Dim message = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try
    End Sub

    ''' <summary>
    ''' Tab-separated save variant of PvsOutMon, in this order: parameter block from SetHorMaxComm,
    ''' header, months 0 to 11, a blank line, then index 12 on its own. A legend aligned at column
    ''' 12 and unit notes in W/m² and °C follow. Finally onlyXstationSv runs on the closed file.
    ''' </summary>
    Sub PvsMonSave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, _
                          ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        Dim datei As Int16

        Dim MN As Short
        Dim txt, txt1, txt2 As String

        Dim mm As String
        Dim trennz As String = Chr(9)

        Try
            datei = FreeFile()
            '-------------------------------------------------------------------------------
            FileOpen(datei, monsavename, OpenMode.Output)

            ' Same order as in MatrixMonsave: the parameter block reaches the file before
            ' SetBeginEndSign and the header line.
            SetHorMaxComm(datei, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            PrintLine(datei, monname(13) & trennz & HeaderPrefix & "Gh" & HorizontalSuffix & trennz & "Ta")

            PrintLine(datei, "")

            If shf Then
                For MN = 0 To 11
                    PrintLine(datei, monname(MN) & trennz & Format(ghhmonth(MN), "0") & trennz & koTrm(AirTemperature(MN), 1))
                Next MN
            Else
                For MN = 0 To 11
                    PrintLine(datei, monname(MN) & trennz & Format(GlobalHorizontal(MN), "0") & trennz & koTrm(AirTemperature(MN), 1))
                Next MN
            End If


            PrintLine(datei, "")

            ' Row 12 is written outside the loop so a blank line can precede it. After For MN = 0
            ' To 11 ends, MN already holds 12; the assignment makes the index explicit.
            MN = 12
            If shf Then
                PrintLine(datei, monname(MN) & trennz & Format(ghhmonth(MN), "0") & trennz & koTrm(AirTemperature(MN), 1))
            Else
                PrintLine(datei, monname(MN) & trennz & Format(GlobalHorizontal(MN), "0") & trennz & koTrm(AirTemperature(MN), 1))
            End If

            PrintLine(datei, "")
            PrintLine(datei, "")

            ' The legend title comes from Sprache_output.translate here, while the descriptions
            ' below use translateX.
            PrintLine(datei, Sprache_output.translate("Leg_Legende"))

            txt2 = translateX("Leg_G_Gh")
            txt1 = translateX("Leg_G_Ghhor")
            txt = translateX("chk_Lufttemp")

            PrintLine(datei, "")
            PrintLine(datei, TAB(0), "Ta:", TAB(12), txt)
            If shf Then
                PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), txt1)
            Else
                PrintLine(datei, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), txt2)
            End If

            PrintLine(datei, "")

            mm = "Strahlungin"
            Menue_Bezeichnung(mm)
            ' The unit note here reads W/m², where MatrixMonsave writes kWh/m².
            PrintLine(datei, mm & "  [W/m²]")

            mm = "Temperaturin"
            Menue_Bezeichnung(mm)
            PrintLine(datei, mm & "  [°C]")

            FileClose(datei)

            ' Called after FileClose, so the file is complete when onlyXstationSv receives
            ' monsavename. The arguments are in the same order as in MatrixMonsave.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim message = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try
    End Sub

End Module
