' Writes generated monthly and hourly weather series to text files: a semicolon-separated monthly
' table, a tab-separated monthly report and a fixed-width hourly file. Each writer takes a file
' number from FreeFile, opens the file for output, prints and closes it. On any exception it
' closes the file and throws a new exception that carries only the message. In every writer the
' shf flag chooses between two sets of module arrays for the three radiation columns. The monthly
' writers read HeaderPrefix, HorizontalSuffix and HorizontalSuffixDh after calling
' SetBeginEndSign, so column names and legend labels depend on the flags passed to it;
' SetBeginEndSign_Hour sets those same fields from the same kind of flags.
Option Strict Off
Option Explicit On

Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3
    ''' <summary>
    ''' Derives column-name pieces from the radiation flags. For HorizontalSuffix, shf wins over
    ''' ghmaxf, while _horizontalSuffixAlt ignores shf and shhf counts only when shhif and ghmaxf
    ''' are both False. Example: shf=True, shhf=False, ghmaxf=True gives HorizontalSuffix "hor" and
    ''' HorizontalSuffixDh "hor", but _horizontalSuffixAlt "max" and DhSuffix "min".
    ''' </summary>
    Public Sub SetBeginEndSign_Hour(ByVal shf As Boolean, ByVal shhf As Boolean, _
           ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal StrahlIndex As Short)
        If shf = True Or (shhf = True And shhif = False And ghmaxf = False) Then
            HorizontalSuffix = "hor"
        ElseIf ghmaxf = True Then
            HorizontalSuffix = "max"
        Else
            HorizontalSuffix = ""
        End If
        If shhf = True And shhif = False And ghmaxf = False Then
            _horizontalSuffixAlt = "hor"
        ElseIf ghmaxf = True Then
            _horizontalSuffixAlt = "max"
        Else
            _horizontalSuffixAlt = ""
        End If
        ' A "max" label becomes "min" for the diffuse column, and every other suffix passes
        ' through unchanged; the same mapping is applied to HorizontalSuffix just below.
        If _horizontalSuffixAlt = "max" Then
            DhSuffix = "min"
        Else
            DhSuffix = _horizontalSuffixAlt
        End If
        If HorizontalSuffix = "max" Then
            HorizontalSuffixDh = "min"
        Else
            HorizontalSuffixDh = HorizontalSuffix
        End If
        ' StrahlIndex 1 or 4 gives the prefix "H_". Any other value, including 0 or a negative
        ' number, gives "G_".
        If StrahlIndex = 1 Or StrahlIndex = 4 Then
            HeaderPrefix = "H_"
        Else
            HeaderPrefix = "G_"
        End If
    End Sub
    ''' <summary>
    ''' Writes the monthly table as semicolon-separated text: a header row, a units row, 13 data
    ''' rows for indices 0 to 12, then a legend. Because monname(13) fills the header's first cell,
    ''' monname needs at least 14 entries.
    ''' </summary>
    Public Sub MatchOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, _
           ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
           ByVal monsavename As String)
        Dim monnr As Short
        Try
            monnr = FreeFile()
            FileOpen(monnr, monsavename, OpenMode.Output)
            ' Called before the header because the radiation column names are built from
            ' HeaderPrefix and the suffix fields right after it.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            PrintLine(monnr, monname(13), ";", _
                                "Ta", ";", "Td", ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", _
                                HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", _
                                "N", ";", "FF")
            ' The first cell of the units row is empty, so each unit sits under its column name.
            PrintLine(monnr, "", ";", "[C]", ";", "[C]", ";", "[W/m2]", ";", _
                                 "[W/m2]", ";", "[W/m2]", ";", "[octas]", ";", "[kt]")
            Dim ik As Short
            ' Format "0" rounds every value to a whole number. Wind passes through Unitkn before
            ' rounding so that it matches the [kt] unit.
            For ik = 0 To 12
                ' With shf set, the three radiation columns come from ghhmonth, dhhmonth and
                ' BmhMonth; otherwise they come from GlobalHorizontal, DhMonth and BmMonth. Every
                ' other column is the same in both branches.
                If shf = True Then
                    PrintLine(monnr, monname(ik), ";", Format(AirTemperature(ik), "0"), ";", _
                              Format(tdi(ik), "0"), ";", Format(ghhmonth(ik), "0"), _
                              ";", Format(dhhmonth(ik), "0"), ";", Format(BmhMonth(ik), "0"), _
                              ";", Format(BeamIrradiance(ik), "0"), ";", Format(Unitkn(WindSpeed(ik)), "0"))
                Else
                    PrintLine(monnr, monname(ik), ";", Format(AirTemperature(ik), "0"), ";", _
                              Format(tdi(ik), "0"), ";", Format(GlobalHorizontal(ik), "0"), _
                              ";", Format(DhMonth(ik), "0"), ";", Format(BmMonth(ik), "0"), _
                              ";", Format(BeamIrradiance(ik), "0"), ";", Format(Unitkn(WindSpeed(ik)), "0"))
                End If
            Next ik
            PrintLine(monnr, "")
            PrintLine(monnr, Sprache_output.translateX("Leg_Legende"))
            Dim GGh As String = Sprache_output.translateX("Leg_G_Gh")
            Dim GGhhor As String = Sprache_output.translateX("Leg_G_Ghhor")
            Dim GDh As String = Sprache_output.translateX("Leg_G_Dh")
            Dim GDhhor As String = Sprache_output.translateX("Leg_G_Dhhor")
            Dim GBn As String = Sprache_output.translateX("Leg_G_Bn")
            Dim GBnhor As String = Sprache_output.translateX("Leg_G_Bnhor")
            Dim Lufttemp As String = Sprache_output.translateX("chk_Lufttemp")
            Dim TaupTemp As String = Sprache_output.translateX("chk_TaupTemp")
            Dim Bew As String = Sprache_output.translateX("chk_BEW")
            Dim Windg As String = Sprache_output.translateX("chk_Windg")
            PrintLine(monnr, "Ta:", ";", Lufttemp)
            PrintLine(monnr, "Td:", ";", TaupTemp)
            PrintLine(monnr, "N:", ";", Bew)
            PrintLine(monnr, "FF:", ";", Windg)
            ' The legend texts follow the same shf choice as the data rows. The labels are rebuilt
            ' from the same prefix and suffix fields, so they match the header cells.
            If shf = True Then
                PrintLine(monnr, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", GGhhor)
                PrintLine(monnr, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", GDhhor)
                PrintLine(monnr, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", GBnhor)
            Else
                PrintLine(monnr, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", GGh)
                PrintLine(monnr, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", GDh)
                PrintLine(monnr, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", GBn)
            End If
            FileClose(monnr)
        Catch ex As Exception
            Dim tmp As String = ex.Message
            ' The file number is released here too when writing fails. The rethrown exception
            ' keeps the message but not the original exception type or stack trace.
            FileClose(monnr)
            Throw New Exception(tmp)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the monthly report as tab-separated text. SetHorMaxComm gets the open file number and
    ''' the run settings before the table is written, and onlyXstationSv runs after the file is
    ''' closed. Many parameters are only passed through to those two calls.
    ''' </summary>
    Public Sub MatchMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, _
                ByVal tempindex As Short, ByVal sname As String, _
                ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, _
                ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, _
                ByVal NStatFFFlag As Short, _
                ByVal NStatSdFlag As Short, _
                ByVal NStatRdFlag As Short, _
                ByVal flneigdeg As Short, ByVal flazideg As Short, _
                ByVal nr_cold_days As Short, _
                ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, _
                ByVal phpp_means_cold As Short, _
                ByVal Prn_Strahlungsregion As String, _
                   ByVal ta_extra As Short, _
                ByVal gh_extra As Short, _
                ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, _
                ByVal taimp As Short, ByVal sindex As String, _
                ByVal bn_quality As Single, _
                ByVal gh_quality_Ip As Single, _
                ByVal gh_qualityM As Single, _
                ByVal gh_variability As Single, _
                ByVal gk_quality As Single, _
                ByVal tt_quality_Ip As Single, _
                ByVal gh_trendM As Single, ByVal shf As Boolean, _
                ByVal shhf As Boolean, _
                ByVal shhif As Boolean, _
                       ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, _
                       ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, _
                               ByVal period_adaptionR As Short, ByVal gen_variante As Short, _
                       ByVal tempvariante As Short, ByVal diffuse_model As Short)
        ' Write MonData to File
        Dim monnr As Short
        Dim ik As Short
        Dim his As String
        Dim mit_A As String
        Dim tabSep As String = vbTab

        Try
            monnr = FreeFile()
            FileOpen(monnr, monsavename, OpenMode.Output)
            SetHorMaxComm(monnr, sname, NStatghFlag, NStatTaFlag, _
                   NStatTdFlag, NStatRRFlag, NStatFFFlag, _
                   NStatSdFlag, NStatRdFlag, _
                   flneigdeg, flazideg, nr_cold_days, nr_hot_days, _
                          phpp_means_hot, _
                   Prn_Strahlungsregion, _
                   ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, _
                   CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, _
                   formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, _
                   period_adaptionR)
            ' This must come after SetHorMaxComm and before the header, so that the radiation
            ' column names use the prefix and suffixes for stramonindex and the flags.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' The header is built as one string with tab separators, while MatchOutMon passes
            ' separate items to PrintLine.
            his = monname(13) & tabSep & "Ta" & tabSep & "Td" & tabSep & _
                    HeaderPrefix & "Gh" & HorizontalSuffix & tabSep & _
                    HeaderPrefix & "Dh" & HorizontalSuffixDh & tabSep & HeaderPrefix & "Bn" & HorizontalSuffix & tabSep & _
                    "N" & tabSep & "FF"
            PrintLine(monnr, his)
            PrintLine(monnr, "")
            ' Rows 0 to 11 are written as one block, and row 12 is printed separately below, set
            ' off by blank lines. Temperatures go through KoTrm with argument 1, while the
            ' radiation and wind columns use Format "0".
            For ik = 0 To 11
                If shf = True Then
                    PrintLine(monnr, monname(ik) & tabSep & _
                            KoTrm(AirTemperature(ik), 1) & tabSep & _
                        KoTrm(tdi(ik), 1) & tabSep & _
                        Format(ghhmonth(ik), "0") & tabSep & _
                        Format(dhhmonth(ik), "0") & tabSep & _
                        Format(BmhMonth(ik), "0") & tabSep & _
                        Format(BeamIrradiance(ik), "0") & tabSep & _
                        Format(Unitkn(WindSpeed(ik)), "0"))
                Else
                    PrintLine(monnr, monname(ik) & tabSep & _
                              KoTrm(AirTemperature(ik), 1) & tabSep & _
                          KoTrm(tdi(ik), 1) & tabSep & _
                          Format(GlobalHorizontal(ik), "0") & tabSep & _
                          Format(DhMonth(ik), "0") & tabSep & _
                          Format(BmMonth(ik), "0") & tabSep & _
                          Format(BeamIrradiance(ik), "0") & tabSep & _
                          Format(Unitkn(WindSpeed(ik)), "0"))
                End If
            Next ik
            PrintLine(monnr, "")
            ' Reuses ik to print the entry at index 12, with the same shf choice as the loop.
            ik = 12
            If shf = True Then
                PrintLine(monnr, monname(ik) & tabSep & _
                        KoTrm(AirTemperature(ik), 1) & tabSep & _
                    KoTrm(tdi(ik), 1) & tabSep & _
                    Format(ghhmonth(ik), "0") & tabSep & _
                    Format(dhhmonth(ik), "0") & tabSep & _
                    Format(BmhMonth(ik), "0") & tabSep & _
                    Format(BeamIrradiance(ik), "0") & tabSep & _
                    Format(Unitkn(WindSpeed(ik)), "0"))
            Else
                PrintLine(monnr, monname(ik) & tabSep & _
                KoTrm(AirTemperature(ik), 1) & tabSep & _
            KoTrm(tdi(ik), 1) & tabSep & _
            Format(GlobalHorizontal(ik), "0") & tabSep & _
            Format(DhMonth(ik), "0") & tabSep & _
            Format(BmMonth(ik), "0") & tabSep & _
            Format(BeamIrradiance(ik), "0") & tabSep & _
            Format(Unitkn(WindSpeed(ik)), "0"))
            End If
            PrintLine(monnr, "")
            PrintLine(monnr, "================================================================================")
            PrintLine(monnr, "")
            PrintLine(monnr, Sprache_output.translateX("Leg_Legende"))
            Dim GGh As String = Sprache_output.translateX("Leg_G_Gh")
            Dim GGhhor As String = Sprache_output.translateX("Leg_G_Ghhor")
            Dim GDh As String = Sprache_output.translateX("Leg_G_Dh")
            Dim GDhhor As String = Sprache_output.translateX("Leg_G_Dhhor")
            Dim GBn As String = Sprache_output.translateX("Leg_G_Bn")
            Dim GBnhor As String = Sprache_output.translateX("Leg_G_Bnhor")
            Dim Lufttemp As String = Sprache_output.translateX("chk_Lufttemp")
            Dim TaupTemp As String = Sprache_output.translateX("chk_TaupTemp")
            Dim Bew As String = Sprache_output.translateX("chk_BEW")
            Dim Windg As String = Sprache_output.translateX("chk_Windg")
            ' Tab(n) moves to a fixed print column, so labels start the line and column 40, and
            ' descriptions start at columns 12 and 48. If a description already runs past the next
            ' tab column, PrintLine moves that field to the following line.
            PrintLine(monnr, Tab(0), "Ta:", Tab(12), Lufttemp, Tab(40), "Td:", Tab(48), TaupTemp)
            PrintLine(monnr, Tab(0), "N:", Tab(12), Bew, Tab(40), "FF:", Tab(48), Windg)
            If shf = True Then
                PrintLine(monnr, Tab(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", Tab(12), GGhhor)
                PrintLine(monnr, Tab(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", Tab(12), GDhhor)
                PrintLine(monnr, Tab(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", Tab(12), GBnhor)
            Else
                PrintLine(monnr, Tab(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", Tab(12), GGh)
                PrintLine(monnr, Tab(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", Tab(12), GDh)
                PrintLine(monnr, Tab(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", Tab(12), GBn)
            End If
            PrintLine(monnr, "")


            ' Each unit line hands a key to Menue_Bezeichnung, then prints whatever mit_A holds
            ' after that call, followed by the unit.
            mit_A = "Strahlungin"
            Sprache_output.Menue_Bezeichnung(mit_A)
            PrintLine(monnr, mit_A & "  [W/m²]")
            mit_A = "Temperaturin"
            Sprache_output.Menue_Bezeichnung(mit_A)
            PrintLine(monnr, mit_A & "  [°C]")
            mit_A = "Windgeschwin"
            Sprache_output.Menue_Bezeichnung(mit_A)
            PrintLine(monnr, mit_A & "  [kt]")

            ' The file is closed before onlyXstationSv is called because that call receives the
            ' file's path, not the open file number, so the written content is flushed first.
            FileClose(monnr)
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, _
                NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                imp_gh, CShort(UseImportedTemperature), _
                sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, _
                phpp_means_hot, nr_hot_days, _
                bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, _
                gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, _
                period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim tmp As String = ex.Message
            FileClose(monnr)
            Throw New Exception(tmp)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the hourly series as fixed-width lines for every day of months 0 to 11. Each day
    ''' takes six lines, and each line holds four consecutive hours.
    ''' </summary>
    Public Sub MatchOutput(ByVal hoursavename As String, ByVal shf As Boolean)
        Dim hfnr As Short
        Dim ik As Short
        Dim h As Short
        Dim hpos As Short
        Dim stream(3) As String
        Dim his As String
        Dim stag As Integer
        Dim shfx As String
        Dim IV As String

        Try
            hfnr = FreeFile()
            FileOpen(hfnr, hoursavename, OpenMode.Output)
            For ik = 0 To 11
                For stag = 0 To DaysPM(ik) - 1
                    ' dofy is the day index into the hourly arrays: the day within the month plus
                    ' the offset tnr gives for month ik+1 and sy(ik+1). dofy and hi are declared
                    ' outside this method, so their last values stay set after it returns.
                    dofy = stag + tnr(ik + 1, sy(ik + 1))
                    For h = 0 To 5
                        ' The line key is stag + ik*50 + 1 at width 3. For example, ik=2, stag=0
                        ' gives 101, and ik=11, stag=30 gives 581. Keys of different months stay
                        ' apart while DaysPM stays below 50.
                        Dim dtyp As String = LnTrmLeft(stag + ik * 50 + 1, 3)
                        ' Left turns the Short h into text and keeps one character, the digit 0 to
                        ' 5 that marks which four-hour group the line holds.
                        shfx = Left(h, 1)
                        IV = dtyp & shfx
                        For hpos = 0 To 3
                            ' hi runs from 0 to 23 across the six lines of a day; for example, h=2
                            ' and hpos=3 give hour 11.
                            hi = h * 4 + hpos
                            ' Temperature is written in tenths at width 4. Dew point is written in
                            ' tenths after adding 50, at width 3, so a dew point of -5.3 becomes
                            ' 10*44.7 = 447.
                            stream(hpos) = LnTrmLeft(Format(10.0F * ta(dofy, hi), "0"), 4) & _
                                         LnTrmLeft(Format(10.0F * (td(dofy, hi) + 50.0F), "0"), 3)

                            If shf = True Then
                                stream(hpos) = stream(hpos) & LnTrmLeft(Format(Gkh(dofy, hi), "0"), 3) & _
                                    LnTrmLeft(Format(Dkh(dofy, hi), "0"), 3) & _
                                    LnTrmLeft(Format(BMh(dofy, hi), "0"), 3)
                            Else
                                stream(hpos) = stream(hpos) & LnTrmLeft(Format(Gh(dofy, hi), "0"), 3) & _
                                    LnTrmLeft(Format(dh(dofy, hi), "0"), 3) & _
                                    LnTrmLeft(Format(Bm(dofy, hi), "0"), 3)
                            End If

                            ' Cloud cover is indexed by dofy, like every other value here. The
                            ' wind goes through Unitkn, as in the monthly table's [kt] column.
                            stream(hpos) = stream(hpos) & Format(bew(dofy, hi), "0") & _
                                         LnTrmLeft(Format(Unitkn(ff(dofy, hi)), "0"), 2)
                        Next hpos
                        ' When every field fits its width, a block is 19 characters
                        ' (4+3+3+3+3+1+2) and a line is 4 + 4*19 = 80. Cloud cover has no fixed
                        ' width, so a value of 10 or more shifts every later field on the line.
                        his = IV & stream(0) & stream(1) & stream(2) & stream(3)
                        PrintLine(hfnr, his)
                    Next h
                Next stag
            Next ik
            FileClose(hfnr)
        Catch ex As Exception
            Dim tmp As String = ex.Message
            ' Uses the same close-and-rethrow handling as the monthly writers, so the hourly file
            ' number is also released on failure.
            FileClose(hfnr)
            Throw New Exception(tmp)
        End Try
    End Sub

End Module
