' Writes spectral UV monthly tables and an annual hour matrix of air temperature against global
' irradiance to text files, reading shared model arrays (monthly Gh, Ta and UV sums, hourly ta, Gh
' and Gkh) rather than the parameters. The two monthly writers emit the same thirteen rows of
' eleven values. One writes a short file with ";" items between values; the other writes a
' tab-delimited report with a header block, a column-aligned legend and unit notes, then hands the
' file name to onlyXstationSv. Each writer takes a free file number and opens it in Output mode,
' which replaces an existing file. It closes the file on success and on failure, and rethrows
' failures as a new Exception carrying only the message.
Imports System.Math
Imports System
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers


Partial Module OutPut3
    ''' <summary>
    ''' Writes the short monthly UV table. The tilt flneigdeg picks the column set: at 0 or below,
    ''' the last two columns are diffuse UVA and UVB (duvam, duvbm); above 0 they are the inclined
    ''' sums Guvim and guvibm.
    ''' </summary>
    Sub SpectralOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal tempindex As Short, ByVal flneigdeg As Single)
        'Schreiben der normalen Monatswerte im Filecat.Text Format mit Array 0 bis 12

        Dim i, filenr As Short
        Dim mmName As String
        Dim strHne, strTr As String
        Dim strUVA_clear, strUVB_clear, strUVE_clear, strUVE, strUVA, strUVB, strUV_Index, strUVA_Diff As String
        ' The shared HourIndex is reset before any value is formatted; all three writers here do
        ' this first.
        HourIndex = 0

        Try
            filenr = FreeFile()

            FileOpen(filenr, monsavename, OpenMode.Output)

            mmName = "Horizontbelastet"
            Sprache_output.Menue_Bezeichnung(mmName)

            ' SetBeginEndSign still sees the caller's stramonindex; the assignment below only
            ' changes the local ByVal copy, so every Gh value in this table is converted with
            ' index 4 whatever was passed.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            stramonindex = 4

            If flneigdeg <= 0 Then
                PrintLine(filenr, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", "Ta", ";", "UVAc", ";", "UVBc", ";", "UVEc", ";", "UVA", ";", "UVB", ";", "UVE", ";", "UV-Index", ";", "UVA diff", ";", "UVB diff")
            Else
                PrintLine(filenr, monname(13), ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", "Ta", ";", "UVAc", ";", "UVBc", ";", "UVEc", ";", "UVA", ";", "UVB", ";", "UVE", ";", "UV-Index", ";", "UVA incl", ";", "UVB incl")
            End If

            ' Units row: an empty first cell under the month label, then one unit per column in
            ' header order.
            PrintLine(filenr, "", ";", "[kWh/m2]", ";", "[C]", ";", "[Wh/m2]", ";", "[Wh/m2]", ";", "[Wh/m2]", ";", "[Wh/m2]", ";", "[Wh/m2]", ";", "[Wh/m2]", ";", "[-]", ";", "[Wh/m2]", ";", "[Wh/m2]")

            ' Indices 0 to 12 give thirteen rows, each labelled monname(i); every converter gets
            ' the row index and DaysPM(i) for that row. Format "0" rounds to a whole number, e.g.
            ' 123.6 becomes "124".
            For i = 0 To 12
                If flneigdeg <= 0 Then
                    ' The UV index column skips UnitWh and is simply 40 times Guvemm(i), e.g. 0.2
                    ' prints as "8".
                    PrintLine(filenr, monname(i), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", UniTX(AirTemperature(i), tempindex), ";", Format(UnitWh(gcuvam(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(gcuvbm(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(gcuvem(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(Guvam(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(guvbm(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(guvem(i), i, DaysPM(i)), "0"), ";", Format(40 * Guvemm(i), "0"), ";", Format(UnitWh(duvam(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(duvbm(i), i, DaysPM(i)), "0"))
                Else
                    PrintLine(filenr, monname(i), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", UniTX(AirTemperature(i), tempindex), ";", Format(UnitWh(gcuvam(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(gcuvbm(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(gcuvem(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(Guvam(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(guvbm(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(guvem(i), i, DaysPM(i)), "0"), ";", Format(40 * Guvemm(i), "0"), ";", Format(UnitWh(Guvim(i), i, DaysPM(i)), "0"), ";", Format(UnitWh(guvibm(i), i, DaysPM(i)), "0"))
                End If

            Next

            PrintLine(filenr, "")
            PrintLine(filenr, translateX("Leg_Legende"))

            strTr = translateX("chk_Lufttemp")
            strHne = translateX("Leg_H_Gh")
            strUVA_clear = translateX("Leg_H_UVAc")
            strUVB_clear = translateX("Leg_H_UVBc")
            strUVE_clear = translateX("Leg_H_UVEc")
            strUVA = translateX("Leg_H_UVAa")
            strUVB = translateX("Leg_H_UVBa")
            strUVE = translateX("Leg_H_UVEa")
            strUV_Index = translateX("Leg_UVInd")

            ' The legend text for the last columns must match the header chosen above, so it uses
            ' the same tilt test.
            If flneigdeg <= 0 Then
                strUVA_Diff = translateX("Leg_H_UVAd")
            Else
                strUVA_Diff = translateX("Leg_H_UVAi")
            End If


            PrintLine(filenr, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", strHne)
            PrintLine(filenr, "Ta:", ";", strTr)
            PrintLine(filenr, "UVAc:", ";", strUVA_clear)
            PrintLine(filenr, "UVBc:", ";", strUVB_clear)
            PrintLine(filenr, "UVEc:", ";", strUVE_clear)
            PrintLine(filenr, "UVA:", ";", strUVA)
            PrintLine(filenr, "UVB:", ";", strUVB)
            PrintLine(filenr, "UVE:", ";", strUVE)
            PrintLine(filenr, "UV Index:", ";", strUV_Index)
            If flneigdeg <= 0 Then
                PrintLine(filenr, "UVA diff:", ";", strUVA_Diff)
            Else
                PrintLine(filenr, "UVA incl:", ";", strUVA_Diff)
            End If

            FileClose(filenr)

        Catch ex As Exception
            ' The message is kept and the file number released before rethrowing; the new
            ' exception carries only that text, not the original type or stack.
            Dim message As String = ex.Message
            FileClose(filenr)
            Throw New Exception(message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the full tab-delimited monthly report and then derives station files from it. Here
    ''' flneigdeg is a Short, so the tilt test compares whole degrees.
    ''' </summary>
    Sub SpectralMonsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        'Schreiben aller Monatswerte im Filecat.Text Format mit Array 0 bis 12
        Dim monsavenumber As Short
        Dim i As Short
        Dim mmName As String
        Dim strHne, strTr As String
        Dim strUVA_clear, strUVB_clear, strUVE_clear, strUVE, strUVA, strUVB, strUV_Index, strUVA_Diff As String
        Dim tb As String = vbTab

        HourIndex = 0

        Try
            monsavenumber = FreeFile()

            FileOpen(monsavenumber, monsavename, OpenMode.Output)

            'Nur für die Bezeichnung
            mmName = "Horizontbelastet"
            Sprache_output.Menue_Bezeichnung(mmName)
            ' SetHorMaxComm writes into the already open file number, so its comment block comes
            ' before the column header; the imported-temperature flag it gets is read from the
            ' shared UseImportedTemperature.
            SetHorMaxComm(monsavenumber, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' As in SpectralOutMon, the local copy becomes 4 after SetBeginEndSign; this 4 is also
            ' the value onlyXstationSv receives at the end.
            stramonindex = 4

            If flneigdeg <= 0 Then
                PrintLine(monsavenumber, monname(13) & tb & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tb & "Ta" & tb & "UVAc" & tb & "UVBc" & tb & "UVEc" & tb & "UVA" & tb & "UVB" & tb & "UVE" & tb & "UV-Index" & tb & "UVA diff" & tb & "UVB diff")
            Else
                PrintLine(monsavenumber, monname(13) & tb & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tb & "Ta" & tb & "UVAc" & tb & "UVBc" & tb & "UVEc" & tb & "UVA" & tb & "UVB" & tb & "UVE" & tb & "UV-Index" & tb & "UVA incl" & tb & "UVB incl")
            End If

            ' Unlike the short table, there is no units row; an empty line follows the header
            ' instead.
            PrintLine(monsavenumber, "")

            For i = 0 To 12
                If flneigdeg <= 0 Then
                    PrintLine(monsavenumber, monname(i) & tb & UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)) & tb & UniTX(AirTemperature(i), tempindex) & tb & Format(UnitWh(gcuvam(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(gcuvbm(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(gcuvem(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(Guvam(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(guvbm(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(guvem(i), i, DaysPM(i)), "0") & tb & Format(40 * Guvemm(i), "0") & tb & Format(UnitWh(duvam(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(duvbm(i), i, DaysPM(i)), "0"))
                Else
                    PrintLine(monsavenumber, monname(i) & tb & UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)) & tb & UniTX(AirTemperature(i), tempindex) & tb & Format(UnitWh(gcuvam(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(gcuvbm(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(gcuvem(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(Guvam(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(guvbm(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(guvem(i), i, DaysPM(i)), "0") & tb & Format(40 * Guvemm(i), "0") & tb & Format(UnitWh(Guvim(i), i, DaysPM(i)), "0") & tb & Format(UnitWh(guvibm(i), i, DaysPM(i)), "0"))
                End If
                ' An empty line after index 11 sets row 12 apart from the twelve month rows.
                If i = 11 Then
                    PrintLine(monsavenumber, "")
                End If
            Next

            PrintLine(monsavenumber, "")
            PrintLine(monsavenumber, "================================================================================")
            PrintLine(monsavenumber, "")
            PrintLine(monsavenumber, translateX("Leg_Legende"))
            PrintLine(monsavenumber, "")

            strTr = translateX("chk_Lufttemp")
            strHne = translateX("Leg_H_Gh")
            strUVA_clear = translateX("Leg_H_UVAc")
            strUVB_clear = translateX("Leg_H_UVBc")
            strUVE_clear = translateX("Leg_H_UVEc")
            strUVA = translateX("Leg_H_UVAa")
            strUVB = translateX("Leg_H_UVBa")
            strUVE = translateX("Leg_H_UVEa")
            strUV_Index = translateX("Leg_UVInd")
            If flneigdeg <= 0 Then
                strUVA_Diff = translateX("Leg_H_UVAd")
            Else
                strUVA_Diff = translateX("Leg_H_UVAi")
            End If

            ' TAB(0) and TAB(12) start each label at the left edge and its legend text at column
            ' 12, so the explanations line up.
            PrintLine(monsavenumber, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(12), strHne)
            PrintLine(monsavenumber, TAB(0), "Ta:", TAB(12), strTr)
            PrintLine(monsavenumber, TAB(0), "UVAc:", TAB(12), strUVA_clear)
            PrintLine(monsavenumber, TAB(0), "UVBc:", TAB(12), strUVB_clear)
            PrintLine(monsavenumber, TAB(0), "UVEc:", TAB(12), strUVE_clear)
            PrintLine(monsavenumber, TAB(0), "UVA:", TAB(12), strUVA)
            PrintLine(monsavenumber, TAB(0), "UVB:", TAB(12), strUVB)
            PrintLine(monsavenumber, TAB(0), "UVE:", TAB(12), strUVE)
            PrintLine(monsavenumber, TAB(0), "UV Index:", TAB(12), strUV_Index)
            If flneigdeg <= 0 Then
                PrintLine(monsavenumber, TAB(0), "UVA diff:", TAB(12), strUVA_Diff)
            Else
                PrintLine(monsavenumber, TAB(0), "UVA incl:", TAB(12), strUVA_Diff)
            End If

            ' Menue_Bezeichnung is called before each print, and the text printed is whatever
            ' mmName holds after the call, followed by the unit.
            PrintLine(monsavenumber, "")
            mmName = "Strahlungin"
            Sprache_output.Menue_Bezeichnung(mmName)
            PrintLine(monsavenumber, mmName & "  [kWh/m²]")
            mmName = "Temperaturin"
            Sprache_output.Menue_Bezeichnung(mmName)
            PrintLine(monsavenumber, mmName & "  [°C]")
            PrintLine(monsavenumber, "UV in [Wh/m²] ")

            ' The file must be closed here, because onlyXstationSv is handed the same file name
            ' (with 1 as its first argument) rather than the open file number.
            FileClose(monsavenumber)

            'Für die Stationsdaten angepasste SV-Dateien
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim message As String = ex.Message
            FileClose(monsavenumber)
            Throw New Exception(message)
        End Try

    End Sub

    ''' <summary>
    ''' Counts every hour of the year into a grid of air-temperature bins by irradiance bins, then
    ''' writes it tab-delimited: one header row of temperatures, then one row per 10 W/m² irradiance
    ''' class.
    ''' </summary>
    Sub Matrixoutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal strahlindex As Short)
        'Produces the year matrix Ta against Gh 
        'Sonne < 45 W -> Null
        Dim Gh_ As Short
        Dim max_t As Short
        max_t = 45
        Dim min_t As Short
        min_t = -20
        Dim t As Short
        Dim monat As Short
        Dim dimars As Short
        ' 45 - (-20) + 1 = 66 temperature bins, indices 0 to 65. xas has upper bounds 66 and 127,
        ' but only 0..65 by 0..126 are used, and those cells are set to 0 before counting.
        dimars = max_t - min_t + 1
        Dim xas(dimars, 127) As Object
        Dim dimarsm1 As Short
        dimarsm1 = dimars - 1
        For t = 0 To dimarsm1
            For Gh_ = 0 To 126
                xas(t, Gh_) = 0
            Next Gh_
        Next t
        For monat = 0 To 11
            For tag As Integer = 0 To DaysPM(monat) - 1
                ' dofy is a shared variable: the row of the hourly arrays ta, Gh and Gkh for this
                ' day, found by adding the day number to the tnr entry for month monat + 1.
                dofy = tag + tnr(monat + 1, sy(monat + 1))
                For tint As Integer = 0 To 23
                    ' Round to 0.1, add 0.501, shift by 21. Bin t stands for t - 21 degrees,
                    ' rounding half up: 0.4 gives 21.901 and bin 21 (0 °C); 0.5 gives 22.001 and
                    ' bin 22 (1 °C); -20.0 gives bin 1; -20.6 gives 0.901 and bin 0.
                    t = Int(Round(ta(dofy, tint), 1) + 0.501 - min_t + 1)
                    If t < 0 Then
                        t = 0
                    End If
                    ' Anything warmer than bin 65 (44 °C), e.g. 45.0 giving 66.501, is counted in
                    ' bin 65.
                    If t > dimars - 1 Then
                        t = dimars - 1
                    End If
                    ' Hours with rounded Gh below 45 fall into irradiance bin 0. Otherwise (G +
                    ' 5.01 - 40) / 10 is truncated, so 45 to 54 give bin 1, 55 to 64 give bin 2,
                    ' and so on; bin k is labelled 10k + 40.
                    If Round(Gh(dofy, tint)) >= 45 Then
                        If flneigdeg <= 0 Then
                            If shf Then
                                ' With shf on a horizontal surface the bin comes from Gkh while
                                ' the 45 threshold was tested on Gh, so the quotient can be at or
                                ' below zero here; Fix truncates toward zero and the clamp below
                                ' turns any negative result into bin 0.
                                Gh_ = Fix((Round(Gkh(dofy, tint)) + 5.01 - 40) / 10) ' Fix should support negative values
                            Else
                                Gh_ = Fix((Round(Gh(dofy, tint)) + 5.01 - 40) / 10) ' Fix should support negative values
                            End If
                        Else
                            Gh_ = Fix((Round(Gh(dofy, tint)) + 5.01 - 40) / 10) ' Fix should support negative values
                        End If
                    Else
                        Gh_ = 0
                    End If
                    ' Bin 126 is labelled 1300 and also collects every rounded irradiance of 1295
                    ' or more.
                    If Gh_ > 126 Then Gh_ = 126
                    If Gh_ < 0 Then Gh_ = 0
                    ' Each hour adds exactly one count to its cell; a year with DaysPM summing to
                    ' 365 gives 8760 counts in total.
                    xas(t, Gh_) += 1
                Next tint
            Next tag
        Next monat
        Dim filenr As Short
        Dim v499 As String
        Dim tb As String
        Try
            filenr = FreeFile()
            FileOpen(filenr, hoursavename, OpenMode.Output)
            HourIndex = 0
            tb = vbTab
            v499 = "Ta Min = " & KoTrm(min_t, 1) & " Ta Max = " & KoTrm(max_t, 1)
            v499 = ""
            ' The header starts with an empty cell, then labels t + min_t - 1 for t = 1 to 65,
            ' i.e. -20 to 44 °C. Column 0, which collects colder hours, is not printed.
            For t = 1 To dimars - 1
                v499 = v499 & tb & Format(t + min_t - 1, "0")
            Next t
            PrintLine(filenr, v499)
            v499 = ""
            ' Rows run over irradiance bins 1 to 126, labelled 50 to 1300; bin 0 (under 45 W/m²)
            ' is not printed.
            For Gh_ = 1 To 126
                v499 = Format(Gh_ * 10 + 40, "0")
                For t = 1 To dimars - 1
                    ' Each counted hour is written as 60, so a cell holding 3 hours prints "180".
                    v499 = v499 & tb & Format(xas(t, Gh_) * 60, "0")
                Next t
                PrintLine(filenr, v499)
            Next Gh_
            FileClose(filenr)
        Catch ex As Exception
            Dim message As String = ex.Message
            FileClose(filenr)
            Throw New Exception(message)
        End Try
    End Sub


End Module
