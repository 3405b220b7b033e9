' Writes the 13-row monthly table held in globaldefinitions to a text file in two layouts.
' TRY2OutMon writes a semicolon-separated header, a unit row, the data rows and a legend.
' TRY2Monsave writes a comment block from SetHorMaxComm, a tab-separated table, a column-aligned
' legend and unit lines, then passes the finished file to onlyXstationSv. Both methods read the
' same arrays in the same column order, and shf picks the Dh source array and the legend wording.
' Row labels come from monname, which Monatsname_X fills at indices 0 to 13, and legend text comes
' from translateX, translate and Menue_Bezeichnung.
Imports ModelData

Partial Module OutPut3

#Region "TRY2"
    ''' <summary>
    ''' Writes the semicolon-separated layout. stramonindex, shhf, shhif and ghmaxf are only passed
    ''' to SetBeginEndSign, while shf also picks the Dh column source and the legend lines.
    ''' OpenMode.Output creates the file or truncates an existing one at monsavename.
    ''' </summary>
    Public Sub TRY2OutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim LupMonat, LinMonat As String
        Dim i, fileno As Short
        Try
            ' FreeFile returns a file number that is not in use, so this output does not collide
            ' with other open files.
            fileno = CShort(FreeFile())
            FileOpen(fileno, monsavename, OpenMode.Output)

            ' Called before the header row is written, because that row builds two column titles
            ' from HeaderPrefix, HorizontalSuffix and HorizontalSuffixDh.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) heads the row-label column. The other ten titles follow in the order in
            ' which each data row fills its cells.
            PrintLine(fileno, globaldefinitions.monname(13), ";", "N", ";", "DD", ";", "FF", ";", "p", ";", "Ta", ";", "Rh", ";", HeaderPrefix & "Bh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lup", ";", "Lin")
            ' Unit row, with cells aligned to the header cells and an empty first cell under the
            ' label column.
            PrintLine(fileno, "", ";", "[octas]", ";", "[deg]", ";", "[m/s]", ";", "[hPa]", ";", "[C]", ";", "[%]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]")

            ' Indices 0 to 12 give 13 rows: monname(0..11) come from keys lbl_Col1_0..11 and
            ' monname(12) from lbl_Col1F in Monatsname_X. Format(x, "0") prints a whole number, so
            ' 412.6 is written as 413.
            For i = 0 To 12
                ' The two branches differ only in the ninth cell, which is dhhmonth when shf is
                ' set and DhMonth otherwise. The legend below switches to the matching Bhhor/Dhhor
                ' or Bh/Dh text.
                If shf Then
                    PrintLine(fileno, globaldefinitions.monname(i), ";", Format(globaldefinitions.BeamIrradiance(i), "0"), ";", Format(globaldefinitions.DegreeDays(i), "0"), ";", KoTrm(globaldefinitions.WindSpeed(i), 1), ";", Format(globaldefinitions.PressureMonthly(i), "0"), ";", KoTrm(globaldefinitions.AirTemperature(i), 1), ";", KoTrm(globaldefinitions.RelativeHumidity(i), 1), ";", Format(globaldefinitions.bkmonth(i), "0"), ";", Format(globaldefinitions.dhhmonth(i), "0"), ";", Format(globaldefinitions.irdmon(i), "0"), ";", Format(globaldefinitions.irumon(i), "0"))
                Else
                    PrintLine(fileno, globaldefinitions.monname(i), ";", Format(globaldefinitions.BeamIrradiance(i), "0"), ";", Format(globaldefinitions.DegreeDays(i), "0"), ";", KoTrm(globaldefinitions.WindSpeed(i), 1), ";", Format(globaldefinitions.PressureMonthly(i), "0"), ";", KoTrm(globaldefinitions.AirTemperature(i), 1), ";", KoTrm(globaldefinitions.RelativeHumidity(i), 1), ";", Format(globaldefinitions.bkmonth(i), "0"), ";", Format(globaldefinitions.DhMonth(i), "0"), ";", Format(globaldefinitions.irdmon(i), "0"), ";", Format(globaldefinitions.irumon(i), "0"))

                End If
            Next

            PrintLine(fileno, "")
            ' translateX replaces the degree sign and the accented lowercase letters it handles,
            ' so the legend lines avoid those characters.
            PrintLine(fileno, translateX("Leg_Legende"))
            translateX("Leg_G_Gh")
            translateX("Leg_G_Ghhor")
            Dim DhMonat As String = translateX("Leg_G_Dh")
            Dim DhHorMonat As String = translateX("Leg_G_Dhhor")
            Dim BhMonat As String = translateX("Leg_G_Bh")
            Dim BhHorMonat As String = translateX("Leg_G_Bhhor")
            Dim WindDirMonat As String = translateX("chk_WindR")
            Dim WindSpeedMonat As String = translateX("chk_Windg")
            translateX("chk_TaupTemp")
            Dim RhMonat As String = translateX("chk_RH")
            Dim CloudMonat As String = translateX("chk_BEW") '("Bewölkung")
            Dim PressureMonat As String = translateX("chk_LuftDr")
            Dim TempMonat As String = translateX("chk_Lufttemp")
            LinMonat = translateX("Leg_G_Lin")
            LupMonat = translateX("Leg_G_Lup")
            translateX("param_RR")

            ' Each legend line is a symbol cell followed by its translated description, using the
            ' same abbreviations as the header row.
            PrintLine(fileno, "N:", ";", CloudMonat)
            PrintLine(fileno, "DD:", ";", WindDirMonat)
            PrintLine(fileno, "FF:", ";", WindSpeedMonat & " ( ,v: vector)")
            PrintLine(fileno, "p:", ";", PressureMonat)
            PrintLine(fileno, "Ta:", ";", TempMonat)
            PrintLine(fileno, "Rh:", ";", RhMonat)

            ' Uses the same shf test as the data rows, so the legend describes whichever Dh array
            ' was written.
            If shf Then
                PrintLine(fileno, "G_Bhhor:", ";", BhHorMonat)
                PrintLine(fileno, "G_Dhhor:", ";", DhHorMonat)
            Else
                PrintLine(fileno, "G_Bh:", ";", BhMonat)
                PrintLine(fileno, "G_Dh:", ";", DhMonat)
            End If
            PrintLine(fileno, "Lup:", ";", LupMonat)
            PrintLine(fileno, "Lin:", ";", LinMonat)
            ' Closes the file on the success path. The Catch closes the same number if any earlier
            ' step throws.
            FileClose(fileno)
        Catch exc As Exception
            FileClose(fileno)
            ' Rethrows a new Exception that carries only the message, so callers get neither the
            ' original exception type nor its stack trace.
            Throw New Exception(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the tab-separated, human-readable layout. Many parameters are not read here and are
    ''' only forwarded unchanged to SetHorMaxComm before the table and to onlyXstationSv after the
    ''' file is closed.
    ''' </summary>
    Public Sub TRY2Monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, _
                           ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, _
                           ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, _
                           ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, _
                           ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
                           ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
                           ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        Dim LupMonat, LinMonat, unitLabel As String
        Dim fileno As Short
        Dim i As Short
        ' Chr(9) is the tab character that separates the cells of the header and the data rows.
        Dim tabstring As String = Chr(9)

        Try
            fileno = CShort(FreeFile())
            FileOpen(fileno, monsavename, OpenMode.Output)

            ' Receives the open file number and runs before any table line is written, so whatever
            ' it writes comes first in the file.
            Call SetHorMaxComm(fileno, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, _
                                Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(globaldefinitions.UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Builds the whole header as one tab-joined string. TRY2OutMon instead passes each
            ' cell and each ';' as separate PrintLine arguments.
            PrintLine(fileno, globaldefinitions.monname(13) & tabstring & "N" & tabstring & "DD" & tabstring & "FF" & tabstring & "p" & tabstring & "Ta" & tabstring & _
                        "Rh" & tabstring & HeaderPrefix & "Bh" & HorizontalSuffix & tabstring & HeaderPrefix & "Dh" & HorizontalSuffixDh & tabstring & "Lup" & tabstring & "Lin")

            PrintLine(fileno, "")

            For i = 0 To 12
                ' At i = 12 a blank line is written first, which separates the final monname(12)
                ' row from the twelve rows above it.
                If i = 12 Then
                    PrintLine(fileno, "")
                End If
                ' Picks the Dh source the same way as TRY2OutMon: dhhmonth when shf is set,
                ' DhMonth otherwise.
                If shf Then
                    PrintLine(fileno, globaldefinitions.monname(i) & tabstring & Format(globaldefinitions.BeamIrradiance(i), "0") & tabstring & Format(globaldefinitions.DegreeDays(i), "0") & tabstring & KoTrm(globaldefinitions.WindSpeed(i), 1) & tabstring & Format(globaldefinitions.PressureMonthly(i), "0") & tabstring & KoTrm(globaldefinitions.AirTemperature(i), 1) & tabstring & KoTrm(globaldefinitions.RelativeHumidity(i), 1) & tabstring & Format(globaldefinitions.bkmonth(i), "0") & tabstring & Format(globaldefinitions.dhhmonth(i), "0") & tabstring & Format(globaldefinitions.irdmon(i), "0") & tabstring & Format(globaldefinitions.irumon(i), "0"))
                Else
                    PrintLine(fileno, globaldefinitions.monname(i) & tabstring & Format(globaldefinitions.BeamIrradiance(i), "0") & tabstring & Format(globaldefinitions.DegreeDays(i), "0") & tabstring & KoTrm(globaldefinitions.WindSpeed(i), 1) & tabstring & Format(globaldefinitions.PressureMonthly(i), "0") & tabstring & KoTrm(globaldefinitions.AirTemperature(i), 1) & tabstring & KoTrm(globaldefinitions.RelativeHumidity(i), 1) & tabstring & Format(globaldefinitions.bkmonth(i), "0") & tabstring & Format(globaldefinitions.DhMonth(i), "0") & tabstring & Format(globaldefinitions.irdmon(i), "0") & tabstring & Format(globaldefinitions.irumon(i), "0"))

                End If
            Next

            PrintLine(fileno, "")
            ' This ruler line separates the table from the legend block.
            PrintLine(fileno, "================================================================================")
            PrintLine(fileno, "")
            ' Uses translate rather than translateX, so the legend title keeps any accented
            ' letters and degree signs.
            PrintLine(fileno, translate("Leg_Legende"))
            translateX("Leg_G_Gh")
            translateX("Leg_G_Ghhor")
            Dim DhMonat As String = translateX("Leg_G_Dh")
            Dim DhHorMonat As String = translateX("Leg_G_Dhhor")
            Dim BhMonat As String = translateX("Leg_G_Bh")
            Dim BhHorMonat As String = translateX("Leg_G_Bhhor")
            Dim WindDirMonat As String = translateX("chk_WindR")
            Dim WindSpeedMonat As String = translateX("chk_Windg")
            translateX("chk_TaupTemp")
            Dim RhMonat As String = translateX("chk_RH")
            Dim CloudMonat As String = translateX("chk_BEW") '("Bewölkung")
            Dim PressureMonat As String = translateX("chk_LuftDr")
            Dim TempMonat As String = translateX("chk_Lufttemp")
            LinMonat = translateX("Leg_G_Lin")
            LupMonat = translateX("Leg_G_Lup")
            ' TAB(n) moves the print position to column n. Descriptions start at column 12, and
            ' the N/DD and Ta/Rh lines place a second symbol and description at columns 40 and 48.
            PrintLine(fileno, TAB(0), "N:", TAB(12), CloudMonat, TAB(40), "DD:", TAB(48), WindDirMonat)
            PrintLine(fileno, TAB(0), "FF:", TAB(12), WindSpeedMonat & " ( ,v: vector)")
            PrintLine(fileno, TAB(0), "p:", TAB(12), PressureMonat)
            PrintLine(fileno, "")
            PrintLine(fileno, TAB(0), "Ta:", TAB(12), TempMonat, TAB(40), "Rh:", TAB(48), RhMonat)
            ' Uses the same shf test as the rows, so the legend matches the Dh array that was
            ' printed.
            If shf Then
                PrintLine(fileno, TAB(0), "G_Bhhor:", TAB(12), BhHorMonat)
                PrintLine(fileno, TAB(0), "G_Dhhor:", TAB(12), DhHorMonat)
            Else
                PrintLine(fileno, TAB(0), "G_Bh:", TAB(12), BhMonat)
                PrintLine(fileno, TAB(0), "G_Dh:", TAB(12), DhMonat)
            End If
            PrintLine(fileno, TAB(0), "Lup:", TAB(12), LupMonat)
            PrintLine(fileno, TAB(0), "Lin:", TAB(12), LinMonat)

            PrintLine(fileno, "")
            ' Menue_Bezeichnung takes unitLabel ByRef and replaces the key with its translation,
            ' so the variable must be reset to the next key before each call. These lines keep
            ' accents and append unit strings containing ° and ².
            unitLabel = "Strahlungin"
            Menue_Bezeichnung(unitLabel)
            PrintLine(fileno, unitLabel & "  [W/m²]")
            unitLabel = "Temperaturin"
            Menue_Bezeichnung(unitLabel)
            PrintLine(fileno, unitLabel & "  [°C]")
            unitLabel = "Druckin"
            Menue_Bezeichnung(unitLabel)
            PrintLine(fileno, unitLabel & "  [hPa]")
            unitLabel = "Windgeschwin"
            Menue_Bezeichnung(unitLabel)
            PrintLine(fileno, unitLabel & "  [m/s]")
            unitLabel = "Niederschlin"
            Menue_Bezeichnung(unitLabel)
            PrintLine(fileno, unitLabel & "  [mm]")

            ' The file is closed before onlyXstationSv runs, so everything written above is
            ' complete by the time monsavename is passed on.
            FileClose(fileno)

            ' Forwards mode 1, the station flags, the quality and trend values and stramonindex,
            ' none of which this method prints itself.
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(globaldefinitions.UseImportedTemperature), _
                    sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, _
                    bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch exc As Exception
            FileClose(fileno)
            ' Same rethrow as TRY2OutMon: only the message reaches the caller.
            Throw New Exception(exc.Message)
        End Try
    End Sub
#End Region

End Module
