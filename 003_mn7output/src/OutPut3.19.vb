' Writes results of a radiation and climate model to text files: monthly tables separated by
' semicolons or tabs, an hourly file in fixed columns, and a monthly table whose columns come from
' a user's parameter selection. Each writer gets a file number from FreeFile, overwrites the
' target file and calls SetBeginEndSign before printing headers that use HeaderPrefix and
' HorizontalSuffix. The shf flag chooses between two sets of module arrays for the radiation
' values. UserOutMon resets the shared SaveTemp flag and then calls CountParam, which rebuilds the
' shared HeadLine array. On any error the open file is closed and the error is raised again as a
' plain Exception that carries only the message.
Imports ModelData.mnd_class1
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports SelratorGUI.MainModule

Partial Module OutPut3

    ''' <summary>
    ''' Save monthly Values Insolation-Model Rigi-Definitons
    ''' </summary>
    ''' <param name="shf">
    ''' Hourly Radiation Data is present
    ''' </param>
    Public Sub SunOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        ' RMon and VMonH index the two branches separately. Both run from 0 to 12, so thirteen
        ' rows are written, indexed the same way as monname.
        Dim RMon, VMonH As Short
        Dim FnrV As Short
        Try
            FnrV = CShort(FreeFile())
            FileOpen(FnrV, monsavename, OpenMode.Output)

            ' Runs before any header text that uses HeaderPrefix and HorizontalSuffix is printed.
            ' All five flags are passed on unchanged.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            'month
            Select Case shf
                ' With shf set, the radiation columns come from ghhmonth and BmhMonth; otherwise
                ' they come from GlobalHorizontal and BmMonth. Air temperature, dew point and wind
                ' use the same arrays in both branches.
                Case True
                    PrintLine(FnrV, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", "Ta", ";", "Td", ";", "FF")
                    ' The units match the scaling below: radiation goes through UnitkJh, and the
                    ' other values are multiplied by 10 and printed as whole tenths.
                    PrintLine(FnrV, "", ";", "[kJ/m2]", ";", "[kJ/m2]", ";", "[1/10 C]", ";", "[1/10 C]", ";", "[1/10 m/s]")
                    For VMonH = 0 To 12
                        ' Format "0" rounds to an integer, so an air temperature of 12.34 becomes
                        ' 123.4 and is printed as 123, in tenths of a degree.
                        PrintLine(FnrV, monname(VMonH), ";", Format(UnitkJh(ghhmonth(VMonH)), "0"), ";", Format(UnitkJh(BmhMonth(VMonH)), "0"), ";", Format(10 * AirTemperature(VMonH), "0"), ";", Format(10 * tdi(VMonH), "0"), ";", Format(10 * WindSpeed(VMonH), "0"))
                    Next
                Case Else
                    PrintLine(FnrV, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", "Ta", ";", "Td", ";", "FF")
                    PrintLine(FnrV, "", ";", "[kJ/m2]", ";", "[kJ/m2]", ";", "[1/10 C]", ";", "[1/10 C]", ";", "[1/10 m/s]")
                    For RMon = 0 To 12
                        PrintLine(FnrV, monname(RMon), ";", Format(UnitkJh(GlobalHorizontal(RMon)), "0"), ";", Format(UnitkJh(BmMonth(RMon)), "0"), ";", Format(10 * AirTemperature(RMon), "0"), ";", Format(10 * tdi(RMon), "0"), ";", Format(10 * WindSpeed(RMon), "0"))
                    Next
            End Select
            PrintLine(FnrV, "")
            PrintLine(FnrV, Sprache_output.translateX("Leg_Legende"))
            Dim LTA As String = Sprache_output.translateX("chk_Lufttemp")
            Dim LTD As String = Sprache_output.translateX("chk_TaupTemp")
            Dim LFF As String = Sprache_output.translateX("chk_Windg")
            Dim Hhor As String = Sprache_output.translateX("Leg_H_Ghhor")
            Dim Bhor As String = Sprache_output.translateX("Leg_H_Bnhor")
            Dim H As String = Sprache_output.translateX("Leg_H_Gh")
            Dim B As String = Sprache_output.translateX("Leg_H_Bn")
            PrintLine(FnrV, "Ta:", ";", " " & LTA)
            PrintLine(FnrV, "Td:", ";", " " & LTD)
            PrintLine(FnrV, "FF:", ";", " " & LFF)
            ' The legend follows the same shf choice as the table, so the Gh and Bn descriptions
            ' match the arrays that were actually written.
            If shf = True Then
                PrintLine(FnrV, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", " " & Hhor)
                PrintLine(FnrV, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", " " & Bhor)
            Else
                PrintLine(FnrV, HeaderPrefix & "Gh" & HorizontalSuffix & ":", "; ", " " & H)
                PrintLine(FnrV, HeaderPrefix & "Bn" & HorizontalSuffix & ":", "; ", " " & B)
            End If
            FileClose(FnrV)
        Catch ex As System.Exception
            ' Closing here releases the file number even when writing fails. The new Exception
            ' keeps the message but not the original exception type.
            FileClose(FnrV)
            Throw New System.Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' insolation-model saves monthly Values into file by type '.gmon' '.Rmon'
    ''' </summary>
    ''' <param name="drynr">
    ''' 1-na-Na1
    ''' 2-ra-Rz1
    ''' 3-ga-Gar1
    ''' </param>
    Public Sub SunMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        Dim ts, Tstr As String
        Dim FnrW As Short
        Dim VMon As Short
        Dim RMon As Short
        Dim sep As String
        ' Tab separates the columns of this table, unlike the semicolons written by SunOutMon.
        sep = vbTab
        Try
            FnrW = CShort(FreeFile())
            FileOpen(FnrW, monsavename, OpenMode.Output)

            ' The header block is written first and receives the open file number along with the
            ' run settings. UseImportedTemperature, converted to Short, is passed in the
            ' temperature-import position.
            SetHorMaxComm(FnrW, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' Must precede the column header on the next printed line, which is built from
            ' HeaderPrefix and HorizontalSuffix.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monthly
            PrintLine(FnrW, monname(13) & sep & HeaderPrefix & "Gh" & HorizontalSuffix & sep & HeaderPrefix & "Bn" & HorizontalSuffix & sep & "Ta" & sep & "Td" & sep & "FF")
            ' The shf choice of radiation arrays is the same as in SunOutMon.
            Select Case shf
                Case True
                    For VMon = 0 To 12
                        ' A blank line is printed just before the row with index 12, setting it
                        ' apart from rows 0 to 11.
                        If VMon = 12 Then PrintLine(FnrW, "")
                        PrintLine(FnrW, monname(VMon) & sep & Format(UnitkJh(ghhmonth(VMon)), "0") & sep & Format(UnitkJh(BmhMonth(VMon)), "0") & sep & Format(10 * AirTemperature(VMon), "0") & sep & Format(10 * tdi(VMon), "0") & sep & Format(10 * WindSpeed(VMon), "0"))
                    Next
                Case Else
                    For RMon = 0 To 12
                        If RMon = 12 Then PrintLine(FnrW, "")
                        PrintLine(FnrW, monname(RMon) & sep & Format(UnitkJh(GlobalHorizontal(RMon)), "0") & sep & Format(UnitkJh(BmMonth(RMon)), "0") & sep & Format(10 * AirTemperature(RMon), "0") & sep & Format(10 * tdi(RMon), "0") & sep & Format(10 * WindSpeed(RMon), "0"))
                    Next
            End Select
            PrintLine(FnrW, "")
            ' A row of equals signs separates the data block from the legend.
            ts = "================================================================================"
            PrintLine(FnrW, ts)
            PrintLine(FnrW, "")
            PrintLine(FnrW, Sprache_output.translate("Leg_Legende"))
            PrintLine(FnrW, "")
            Dim LTA As String = Sprache_output.translateX("chk_Lufttemp")
            Dim LTD As String = Sprache_output.translateX("chk_TaupTemp")
            Dim LFF As String = Sprache_output.translateX("chk_Windg")
            Dim Hhor As String = Sprache_output.translateX("Leg_H_Ghhor")
            Dim Bhor As String = Sprache_output.translateX("Leg_H_Bnhor")
            Dim H As String = Sprache_output.translateX("Leg_H_Gh")
            Dim B As String = Sprache_output.translateX("Leg_H_Bn")
            ' TAB places fields in fixed columns: labels at column 0 and descriptions at column
            ' 12. The Td line also carries FF as a second pair at columns 40 and 48.
            PrintLine(FnrW, TAB(0), "Ta:", TAB(12), LTA)
            PrintLine(FnrW, TAB(0), "Td:", TAB(12), LTD, TAB(40), "FF:", TAB(48), LFF)
            If shf = True Then
                PrintLine(FnrW, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), Hhor)
                PrintLine(FnrW, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(12), Bhor)
            Else
                PrintLine(FnrW, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), H)
                PrintLine(FnrW, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(12), B)
            End If
            PrintLine(FnrW, "")

            'month level -> TEMP
            ts = "Strahlungin"
            ' ts is passed into Menue_Bezeichnung as a lookup key, and whatever ts holds
            ' afterwards is printed with the unit suffix. The same pattern repeats for temperature
            ' and wind.
            Call Sprache_output.Menue_Bezeichnung(ts)
            Tstr = ts & "  [kJ/m²]"
            PrintLine(FnrW, Tstr)
            ts = "Temperaturin"
            Call Sprache_output.Menue_Bezeichnung(ts)
            Tstr = ts & "  [1/10 °C]"
            PrintLine(FnrW, Tstr)
            ts = "Windgeschwin"
            Call Sprache_output.Menue_Bezeichnung(ts)
            Tstr = ts & "  [1/10  m/s]"
            PrintLine(FnrW, Tstr)
            ' The file is closed before onlyXstationSv is called with its name, so the table is
            ' complete on disk when that routine receives the name.
            FileClose(FnrW)

            ' Also receives the quality, variability and trend values, which this routine does not
            ' use anywhere else.
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            FileClose(FnrW)
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' hourly values will be save as Dataformat '.gdat'
    ''' </summary>
    ''' <param name="shf">
    ''' hourly global radiation data yes/no
    ''' </param>
    Public Sub SunOutput(ByVal HourSaveName As String, ByVal shf As Boolean)
        Dim gs As String
        Dim bs As String
        Dim ts As String
        Dim hsweg As String
        ' FreeFile is called outside the Try block, so a failure there is not wrapped by the
        ' handler below.
        Dim FnrS As Short = CShort(FreeFile())
        Dim dgdm As Short
        Dim VMon As Short
        Dim RMon As Short
        Dim Vdgdm As Integer
        Dim Rdgdm As Integer
        Dim Vhour As Integer
        Dim Rhour As Integer
        Try
            'open file
            FileOpen(FnrS, HourSaveName, OpenMode.Output)

            ' With shf set, the hourly global and beam values come from Gkh and BMh; otherwise
            ' they come from Gh and Bm. Temperature, dew point and wind use ta, td and ff in both
            ' branches.
            Select Case shf
                Case True
                    For VMon = 0 To 11
                        ' The number of days in each month comes from DaysPM. The file therefore
                        ' holds 24 lines per day in month order, for example 744 lines for a
                        ' 31-day month.
                        dgdm = mn_output_calc.DaysPM(VMon)
                        For Vdgdm = 0 To dgdm - 1
                            ' dofy is module-level state that is set here and used as the day
                            ' index into the hourly arrays. The day within the month is offset by
                            ' the tnr entry selected by the month and by sy for that month.
                            dofy = CShort(Vdgdm + tnr(VMon + 1, sy(VMon + 1)))
                            For Vhour = 0 To 23
                                ' hsweg holds the global value. In the joined string it comes
                                ' second, after beam.
                                hsweg = LnTrmLeft(Format(UnitkJh(Gkh(dofy, Vhour)), "0"), 4)
                                bs = LnTrmLeft(Format(UnitkJh(BMh(dofy, Vhour)), "0"), 4)
                                gs = LnTrmLeft(Format(10 * ta(dofy, Vhour), "0"), 5)
                                ' Beam, global and temperature are joined with no separator. Their
                                ' fixed widths of 4 + 4 + 5 end before the TAB(14) column.
                                ts = bs & hsweg & gs
                                ' Dew point starts at column 14 and wind at column 19, both
                                ' multiplied by 10 and rounded to whole tenths.
                                PrintLine(FnrS, TAB(0), ts, TAB(14), Format(10 * td(dofy, Vhour), "0"), TAB(19), Format(10 * ff(dofy, Vhour), "0"))
                            Next
                        Next
                    Next
                Case Else
                    For RMon = 0 To 11
                        dgdm = mn_output_calc.DaysPM(RMon)
                        For Rdgdm = 0 To dgdm - 1
                            dofy = CShort(Rdgdm + tnr(RMon + 1, sy(RMon + 1)))
                            For Rhour = 0 To 23
                                hsweg = LnTrmLeft(Format(UnitkJh(Gh(dofy, Rhour)), "0"), 4)
                                bs = LnTrmLeft(Format(UnitkJh(Bm(dofy, Rhour)), "0"), 4)
                                gs = LnTrmLeft(Format(10 * ta(dofy, Rhour), "0"), 5)
                                ' The layout is the same as the other branch: beam, global,
                                ' temperature, then dew point and wind at columns 14 and 19.
                                ts = bs & hsweg & gs
                                PrintLine(FnrS, TAB(0), ts, TAB(14), Format(10 * td(dofy, Rhour), "0"), TAB(19), Format(10 * ff(dofy, Rhour), "0"))
                            Next
                        Next
                    Next
            End Select
            'close file
            FileClose(FnrS)

            'error handler
        Catch ex As System.Exception
            FileClose(FnrS)
            Throw New System.Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' saving MonthlyValues of various radiation Station-Model Rigi-Outputs
    ''' </summary>
    ''' <param name="FlNeigDeg">
    ''' Neig in Degree
    ''' </param>
    ''' <param name="monsavename">
    ''' Monthly Filename
    ''' </param>
    Public Sub UserOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal tempindex As Short, ByVal windindex As Short, ByVal druckindex As Short, ByVal useranz As Short, ByVal FlNeigDeg As Single, ByVal paramx As ParameterSet, ByVal monsavename As String)
        Dim Fnr As Short
        Dim line As String
        Dim SaveNr As Short
        Dim i, j, k, ParamAnz, anzlegspalt As Short
        Dim NewParamAnz As Short
        ' HourIndex and SaveTemp are module-level. With SaveTemp False, CountParam builds its
        ' header with semicolons instead of tabs.
        HourIndex = 0
        SaveTemp = False
        Try
            'open file
            Fnr = CShort(FreeFile())
            FileOpen(Fnr, monsavename, OpenMode.Output)

            ' Runs before ComposeUnitLine and CountParam, which build the header and unit rows.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            'compose Unitline 
            NewParamAnz = CShort(ComposeUnitLine(stramonindex, tempindex, windindex, druckindex, useranz, paramx))

            ' CountParam rebuilds HeadLine(0) to HeadLine(2) and returns the number of selected
            ' columns. It must run before the padding loop and before the header is printed.
            ParamAnz = CShort(CountParam(useranz, stramonindex, paramx))

            'insert empty lines
            k = ParamAnz + 1
            ' Pads the header and unit rows so each row has at least five semicolon-separated
            ' fields. With ParamAnz 2, k is 3 and j runs from 4 to 5, adding two semicolons, which
            ' gives "label ;p1;p2;;". With ParamAnz 4 or more the loop does not run.
            For j = k + 1 To 5
                HeadLine(1) &= ";"
                UnitLine(1) &= ";"
            Next

            'PrintLine
            PrintLine(Fnr, HeadLine(1))
            PrintLine(Fnr, UnitLine(1))
            ' A blank line separates the unit row from the thirteen data rows.
            PrintLine(Fnr, "")

            ' Rows 0 to 12 use the same thirteen indices as the other monthly writers. Each row
            ' gets the same padding as the header so that the fields line up.
            For SaveNr = 0 To 12
                'Compose   
                line = ComposeMonLine(SaveNr, useranz, stramonindex, tempindex, windindex, shf, FlNeigDeg, paramx)

                'insert Liner ";"
                i = k + 1
                ' Uses the same bound as the header padding loop: fields are added only while
                ' fewer than five are present.
                Do While (i <= 5)
                    line = line & ";"
                    i += 1
                Loop

                'PrintLine     
                PrintLine(Fnr, line)
            Next

            'empty line
            PrintLine(Fnr, "")

            'Legende
            anzlegspalt = CShort(ComposeLegende(Fnr, stramonindex, shf, shhf, shhif, ghmaxf, paramx))

            'Leginfo save
            For i = 0 To anzlegspalt
                ' The loop bound is inclusive, so LegLine entries 0 through anzlegspalt are
                ' written, which is anzlegspalt+1 lines.
                line = LegLine(i)
                If line.Length > 0 Then
                    ' Only one trailing semicolon is removed. Empty entries skip the check and are
                    ' printed as blank lines.
                    If InStr(Right(line, 1), ";", CompareMethod.Text) > 0 Then line = Left(line, line.Length - 1) ' remove last ;
                End If
                PrintLine(Fnr, line)
            Next
            FileClose(Fnr)
        Catch ex As System.Exception
            ' Closing here releases the file number before the error is raised again with only its
            ' message.
            FileClose(Fnr)
            Throw New System.Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' counts number of radiation Station-Model Rigi-Outputs also in Monthly-File
    ''' </summary>
    ''' <param name="useranz">
    ''' Count of Parameter selected by the user
    ''' </param>
    ''' <returns>number of Monthly Files</returns>
    Public Function CountParam(ByVal useranz As Short, ByVal StraMonIndex As Short, ByVal paramx As ParameterSet) As Object
        Dim i, f, Cnt As Short, st As String
        ' Each index from 7 to 44 has a single fd value, so it matches at most one position f. At
        ' most 38 names are stored, which fits the 40 slots.
        Dim monparam(39) As String '40
        ' Cnt starts at -1 and is incremented before each store, so it always points to the last
        ' filled slot.
        Cnt = -1

        ' SaveTemp decides whether the header uses tab or semicolon as its separator.
        If SaveTemp = True Then st = vbTab Else st = ";"

        ' HeadLine(0) holds the first-column label followed by the separator. It is copied into
        ' HeadLine(1) and HeadLine(2) as their starting text, and only HeadLine(1) then receives
        ' the parameter names.
        HeadLine(0) = Sprache_output.translate("lbl_Col1H") & " " & st

        HeadLine(1) = HeadLine(0)
        HeadLine(2) = HeadLine(0)

        ' Columns are ordered by selection position. For each position f from 1 to useranz, every
        ' index i from 7 to 44 whose fd(i) equals f is added. For example, fd(19)=1 and fd(8)=2
        ' puts Ta first and the Gh column second. Indices that share one position are added in
        ' ascending order of i.
        For f = 1 To useranz

            For i = 7 To 44
                If paramx.fd(i) = f Then
                    Select Case i
                        Case 7
                            Cnt += 1 : monparam(Cnt) = "el"
                        Case 8
                            Cnt += 1 : monparam(Cnt) = HeaderPrefix & "Gh" & _horizontalSuffixAlt
                        Case 9
                            Cnt += 1 : monparam(Cnt) = HeaderPrefix & "Dh" & DhSuffix
                        Case 10
                            Cnt += 1 : monparam(Cnt) = HeaderPrefix & "Bn" & HorizontalSuffix
                        Case 11
                            Cnt += 1 : monparam(Cnt) = HeaderPrefix & "Gk" & HorizontalSuffix
                        Case 12
                            Cnt += 1 : monparam(Cnt) = HeaderPrefix & "Dk" & HorizontalSuffixDh
                        Case 13
                            ' For StraMonIndex 1 or 4 the name takes the H_ prefix, otherwise G_.
                            ' The same rule applies to every other case that has an H_ and a G_
                            ' name.
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Lin" Else monparam(Cnt) = "G_Lin"
                        Case 14
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Lv" Else monparam(Cnt) = "G_Lv"
                        Case 15
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Lup" Else monparam(Cnt) = "G_Lup"
                        Case 16
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Ghr" Else monparam(Cnt) = "G_Ghr"
                        Case 17
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_R" Else monparam(Cnt) = "G_R"
                        Case 18
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Gex" Else monparam(Cnt) = "G_Gex"
                        Case 19
                            Cnt += 1 : monparam(Cnt) = "Ta"
                        Case 20
                            Cnt += 1 : monparam(Cnt) = "Td"
                        Case 21
                            Cnt += 1 : monparam(Cnt) = "Tp"
                        Case 22
                            Cnt += 1 : monparam(Cnt) = "RH"
                        Case 23
                            Cnt += 1 : monparam(Cnt) = "N"
                        Case 24
                            Cnt += 1 : monparam(Cnt) = "FF"
                        Case 25
                            Cnt += 1 : monparam(Cnt) = "DD"
                        Case 26
                            Cnt += 1 : monparam(Cnt) = "p"
                        Case 27
                            Cnt += 1 : monparam(Cnt) = "az"
                        Case 28
                            Cnt += 1 : monparam(Cnt) = "Lg"
                        Case 29
                            Cnt += 1 : monparam(Cnt) = "Ld"
                        Case 30
                            Cnt += 1 : monparam(Cnt) = "Ts"
                        Case 31
                            Cnt += 1 : monparam(Cnt) = "Mx"
                        Case 32
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Gn2" Else monparam(Cnt) = "G_Gn2"
                        Case 33
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Bh" Else monparam(Cnt) = "G_Bh"
                        Case 34
                            Cnt += 1 : monparam(Cnt) = "UVA"
                        Case 35
                            Cnt += 1 : monparam(Cnt) = "RR"
                        Case 36
                            Cnt += 1 : monparam(Cnt) = "D-RR"
                        Case 37
                            Cnt += 1 : monparam(Cnt) = "PAR"
                        Case 38
                            Cnt += 1 : If StraMonIndex = 1 Or StraMonIndex = 4 Then monparam(Cnt) = "H_Gn1" Else monparam(Cnt) = "G_Gn1"
                        Case 39
                            Cnt += 1 : monparam(Cnt) = "Sd"
                        Case 40
                            Cnt += 1 : monparam(Cnt) = "Snd"
                        Case 41
                            Cnt += 1 : monparam(Cnt) = "UVB"
                        Case 42
                            Cnt += 1 : monparam(Cnt) = "PV"
                        Case 43
                            Cnt += 1 : monparam(Cnt) = "PrecW"
                        Case 44
                            Cnt += 1 : monparam(Cnt) = "Tsky"
                    End Select
                End If
            Next
        Next f
        ' Every name except the last is followed by the separator. The last name is appended
        ' without one, so the header has no trailing separator until the caller pads it.
        For f = 0 To Cnt - 1
            HeadLine(1) &= Trim(monparam(f)) & st
        Next f
        HeadLine(1) &= Trim(monparam(Cnt))

        'return number of Monthly Files
        Return Cnt + 1
    End Function

End Module
