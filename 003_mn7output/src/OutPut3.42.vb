' Writes monthly climate summaries to text files, built from the monthly arrays held in module
' state (AirTemperature, RelativeHumidity, BmMonth, DhMonth and the rest) and from the month names
' in monname. Three routines share one pattern: open a file handle from FreeFile, call
' SetBeginEndSign, write a header row, write 13 data rows for indices 0 to 12, and then write a
' translated legend. The shf flag selects the horizontal arrays (BmhMonth, dhhmonth, ghhmonth) or
' the plain monthly arrays, and it selects the matching legend text. The two save routines also
' write a settings block through SetHorMaxComm, and after closing the file they call
' onlyXstationSv with the same file name.
Imports System.Math
Imports System.IO
Imports ModelData
Imports mn7_dataconnection
Imports SelratorGUI
Imports mn7_solar_basic
Imports mnTemp
Imports mn7_units
Imports mn7_solar_irradiance

Partial Module OutPut3

    ''' <summary>
    ''' Writes a short semicolon-separated table with one header row, one units row and 13 data
    ''' rows, then a legend. Apart from stramonindex, the flags shhf, shhif and ghmaxf reach only
    ''' SetBeginEndSign, and shf also chooses which irradiance arrays and legend texts are written.
    ''' </summary>
    Sub IDAICE_OutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String) 'in Briefform

        Dim ii As Short
        Dim outs As Short            '* equivalent to file number

        Try
            ' FreeFile supplies an unused file number, and outs keeps it so both the normal path
            ' and the Catch block close the same handle.
            outs = FreeFile()
            ' OpenMode.Output creates the file or overwrites it, so an existing file with this
            ' name is replaced.
            FileOpen(outs, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
            ' This runs before the header row, which is the first place HeaderPrefix and
            ' HorizontalSuffix are read in this routine.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' monname(13) fills the first header column, and indices 0 to 12 are left for the data
            ' rows below, so monname needs at least 14 entries.
            PrintLine(outs, monname(13), ";", "Ta", ";", "Rh", ";", "FFE", ";", "FFN", ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffix)
            ' The units row leaves its first cell empty, so each unit lines up under its column
            ' header rather than under the month-name column.
            PrintLine(outs, "", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[m/s]", ";", "[W/m2]", ";", "[W/m2]")
            If shf Then
                ' With shf set, the two irradiance columns come from BmhMonth and dhhmonth. The
                ' other columns use the same arrays in both branches.
                For ii = 0 To 12
                    PrintLine(outs, monname(ii), ";", KoTrm(AirTemperature(ii), 1), ";", KoTrm(RelativeHumidity(ii), 0), ";", KoTrm(ffei(ii), 1), ";", KoTrm(ffni(ii), 1), ";", KoTrm(BmhMonth(ii), 0), ";", KoTrm(dhhmonth(ii), 0))
                Next
            Else
                ' Without shf, the same 13 rows use BmMonth and DhMonth. Each array must therefore
                ' have at least 13 elements.
                For ii = 0 To 12
                    PrintLine(outs, monname(ii), ";", KoTrm(AirTemperature(ii), 1), ";", KoTrm(RelativeHumidity(ii), 0), ";", KoTrm(ffei(ii), 1), ";", KoTrm(ffni(ii), 1), ";", KoTrm(BmMonth(ii), 0), ";", KoTrm(DhMonth(ii), 0))
                Next
            End If
            ' An empty line separates the data table from the legend.
            PrintLine(outs, "")
            ' The legend heading and labels come from translateX with fixed keys, so their wording
            ' depends on the active translation rather than on this code.
            PrintLine(outs, translateX("Leg_Legende"))
            Dim HDhhor = translateX("Leg_H_Dhhor")
            Dim HDh = translateX("Leg_H_Dh")
            Dim HBnhor = translateX("Leg_H_Bnhor")
            Dim HBn = translateX("Leg_H_Bn")
            Dim FFE = translateX("param_FFE")
            Dim FFN = translateX("param_FFN")
            Dim Ta = translateX("chk_Lufttemp")
            Dim RH = translateX("chk_RH")
            PrintLine(outs, "Ta:", ";", Ta)
            PrintLine(outs, "RH:", ";", RH)
            PrintLine(outs, "FFE:", ";", FFE)
            PrintLine(outs, "FFN:", ";", FFN)

            ' The legend follows the same shf choice as the data rows, so the explanation matches
            ' the columns that were actually written.
            If shf Then
                PrintLine(outs, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", HBnhor)
                PrintLine(outs, HeaderPrefix & "Dh" & HorizontalSuffix & ":", ";", HDhhor)
            Else
                PrintLine(outs, HeaderPrefix & "Bn" & HorizontalSuffix & ":", ";", HBn)
                PrintLine(outs, HeaderPrefix & "Dh" & HorizontalSuffix & ":", ";", HDh)
            End If
            ' The file is closed explicitly on success, because the Catch block closes it only on
            ' the error path.
            FileClose(outs)
        Catch ex As Exception
            ' Only the message text is kept, so callers receive a plain Exception that carries
            ' this message and not the original exception type.
            Dim errstr = ex.Message
            ' The handle is closed before the error is raised again, so a failed write does not
            ' leave the file number held open.
            FileClose(outs) '* close previously opened file
            Throw New Exception(errstr) '* reraise error
        End Try

    End Sub

    ''' <summary>
    ''' Writes a tab-separated monthly table under a title and a settings block, then writes a
    ''' legend with units. After closing the file, it passes the file name and the station and
    ''' quality settings to onlyXstationSv. The imported-temperature value given to SetHorMaxComm
    ''' and onlyXstationSv is CShort(UseImportedTemperature) from module state.
    ''' </summary>
    Sub IDAICE_MonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        Dim ii As Short
        Dim outs As Short            '* equivalent to file number
        Dim hilf As String
        Dim mn As String
        ' Chr(9) is the tab character, which separates the columns in every data row of this file.
        Dim sep = Chr(9)

        Try
            outs = FreeFile()
            FileOpen(outs, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
            ' Menue_Bezeichnung receives the key in mn and is called as a statement. The next
            ' lines print mn, so whatever mn holds after the call becomes the title line.
            mn = "prn_Auswertungstd" : Menue_Bezeichnung(mn)
            hilf = "" : PrintLine(outs, hilf)
            PrintLine(outs, mn)
            hilf = "" : PrintLine(outs, hilf)
            ' The settings block from SetHorMaxComm is written to the open handle between the
            ' title and the table, so the order of these calls fixes the order of sections in the
            ' file.
            SetHorMaxComm(outs, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' This is called after SetHorMaxComm and before the header string is built from
            ' HeaderPrefix and HorizontalSuffix.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' Each row is built as one string and printed with a single PrintLine call, so the
            ' tabs in sep are the only separators between columns.
            hilf = monname(13) & sep & "Ta" & sep & "Rh" & sep & "FFE" & sep & "FFN" & sep & HeaderPrefix & "Bn" & HorizontalSuffix & sep & HeaderPrefix & "Dh" & HorizontalSuffix : PrintLine(outs, hilf)
            hilf = "" : PrintLine(outs, hilf)
            If shf Then
                For ii = 0 To 12
                    ' An empty line is printed just before the row at index 12, which sets that
                    ' last row apart from the twelve above it. Indices 0 to 11 are printed without
                    ' a gap.
                    If ii = 12 Then hilf = "" : PrintLine(outs, hilf)
                    hilf = monname(ii) & sep & KoTrm(AirTemperature(ii), 1) & sep & KoTrm(RelativeHumidity(ii), 0) & sep & KoTrm(ffei(ii), 1) & sep & KoTrm(ffni(ii), 1) & sep & KoTrm(BmhMonth(ii), 0) & sep & KoTrm(dhhmonth(ii), 0) : PrintLine(outs, hilf)
                Next
            Else
                For ii = 0 To 12
                    If ii = 12 Then hilf = "" : PrintLine(outs, hilf)
                    hilf = monname(ii) & sep & KoTrm(AirTemperature(ii), 1) & sep & KoTrm(RelativeHumidity(ii), 0) & sep & KoTrm(ffei(ii), 1) & sep & KoTrm(ffni(ii), 1) & sep & KoTrm(BmMonth(ii), 0) & sep & KoTrm(DhMonth(ii), 0) : PrintLine(outs, hilf)
                Next
            End If
            hilf = "" : PrintLine(outs, hilf)
            ' The line of equals signs marks the end of the data section and the start of the
            ' legend.
            hilf = "================================================================================" : PrintLine(outs, hilf)
            hilf = "" : PrintLine(outs, hilf)

            ' The legend heading goes through translate, while every label below it goes through
            ' translateX.
            PrintLine(outs, translate("Leg_Legende"))
            Dim HDhhor = translateX("Leg_H_Dhhor")
            Dim HDh = translateX("Leg_H_Dh")
            Dim HBnhor = translateX("Leg_H_Bnhor")
            Dim HBn = translateX("Leg_H_Bn")
            Dim FFE = translateX("param_FFE")
            Dim FFN = translateX("param_FFN")
            Dim Ta = translateX("chk_Lufttemp")
            Dim RH = translateX("chk_RH")
            hilf = "" : PrintLine(outs, hilf)
            ' TAB(n) moves output to column n, so each line holds two label and text pairs
            ' starting at columns 1 and 40. If a translated text runs past column 40, the next
            ' label moves to a new line.
            PrintLine(outs, TAB(1), "Ta:", TAB(8), Ta, TAB(40), "RH:", TAB(48), RH)
            PrintLine(outs, TAB(1), "FFE:", TAB(8), FFE, TAB(40), "FFN:", TAB(48), FFN)
            If shf Then
                ' The irradiance labels include the prefix and suffix strings, so their texts
                ' start at column 12, which leaves more room than the two-letter labels above.
                PrintLine(outs, TAB(1), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(12), HBnhor)
                PrintLine(outs, TAB(1), HeaderPrefix & "Dh" & HorizontalSuffix & ":", TAB(12), HDhhor)
            Else
                PrintLine(outs, TAB(1), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(12), HBn)
                PrintLine(outs, TAB(1), HeaderPrefix & "Dh" & HorizontalSuffix & ":", TAB(12), HDh)
            End If
            hilf = "" : PrintLine(outs, hilf)
            ' The three unit lines reuse mn. Each key is passed to Menue_Bezeichnung and the
            ' result is printed with a fixed unit appended.
            mn = "Strahlungin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [W/m²]")
            mn = "Temperaturin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [°C]")
            mn = "Windgeschwin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [m/s]")
            ' The file is closed before onlyXstationSv runs, so all the lines above have been
            ' written when that call receives the same file name.
            FileClose(outs)
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim errstr = ex.Message
            FileClose(outs) '* close previously opened file
            Throw New Exception(errstr) '* reraise error
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same kind of tab-separated report, but with two tables. The first is a radiation
    ''' table with Gh, Bn, Dh, Lg, Ld and N columns. The second is a meteorological table with
    ''' temperature, dew point, humidity, pressure, degree days, wind, snow, precipitation, aod and
    ''' albedo. A legend with unit lines follows, and after closing the file it calls onlyXstationSv
    ''' just as IDAICE_MonSave does.
    ''' </summary>
    Sub TMY3MonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        Dim ii As Short
        Dim outs As Short            '* equivalent to file number
        Dim hilf1, mn As String
        ' Every column in both tables is separated by a tab.
        Dim sep = Chr(9)

        Try
            outs = FreeFile()
            FileOpen(outs, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default)
            mn = "prn_Auswertungstd" : Menue_Bezeichnung(mn)
            PrintLine(outs, " ")
            PrintLine(outs, mn)
            PrintLine(outs, " ")
            SetHorMaxComm(outs, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            PrintLine(outs, " ")
            ' The Dh header uses HorizontalSuffixDh, while the Gh and Bn headers use
            ' HorizontalSuffix, so the Dh column can carry a different suffix.
            hilf1 = monname(13) & sep & HeaderPrefix & "Gh" & HorizontalSuffix & sep & HeaderPrefix & "Bn" & HorizontalSuffix & sep & HeaderPrefix & "Dh" & HorizontalSuffixDh & sep & "Lg" & sep & "Ld" & sep & "N" : PrintLine(outs, hilf1)
            PrintLine(outs, " ")

            ' This loop checks shf on every row rather than once outside the loop. Index 12 is
            ' preceded by an empty line, as in IDAICE_MonSave.
            For ii = 0 To 12
                If ii = 12 Then PrintLine(outs, "")
                If shf Then
                    ' Format with "0" rounds to a whole number, so an irradiance of 123.6 is
                    ' written as "124". The Lg, Ld and N columns come from ghlumm, dhlumm and
                    ' BeamIrradiance in both branches.
                    hilf1 = monname(ii) & sep & Format(ghhmonth(ii), "0") & sep & Format(BmhMonth(ii), "0") & sep & Format(dhhmonth(ii), "0") & sep & Format(ghlumm(ii), "0") & sep & Format(dhlumm(ii), "0") & sep & Format(BeamIrradiance(ii), "0") : PrintLine(outs, hilf1)
                Else
                    hilf1 = monname(ii) & sep & Format(GlobalHorizontal(ii), "0") & sep & Format(BmMonth(ii), "0") & sep & Format(DhMonth(ii), "0") & sep & Format(ghlumm(ii), "0") & sep & Format(dhlumm(ii), "0") & sep & Format(BeamIrradiance(ii), "0") : PrintLine(outs, hilf1)
                End If
            Next

            PrintLine(outs, "")
            PrintLine(outs, "-------------------------------------------------------------------------------")
            PrintLine(outs, "")
            ' The second table has its own header row, with monname(13) in the first column again,
            ' so the two tables can be read as separate blocks.
            hilf1 = monname(13) & sep & "Ta" & sep & "Td" & sep & "RH" & sep & "p" & sep & "DD" & sep & "FF" & sep & "Snd" & sep & "RR" & sep & "aod" & sep & "albedo" : PrintLine(outs, hilf1)
            PrintLine(outs, "")
            For ii = 0 To 12
                If ii = 12 Then PrintLine(outs, "")
                ' Decimal places vary by column. Ta, Td, FF and Snd are passed to KoTrm with 1, RR
                ' with 0, aod with 3 and albedo with 2, while RH, p and DD go through Format "0".
                hilf1 = monname(ii) & sep & KoTrm(AirTemperature(ii), 1) & sep & KoTrm(tdi(ii), 1) & sep & Format(RelativeHumidity(ii), "0") & sep & Format(PressureMonthly(ii), "0") & sep & Format(DegreeDays(ii), "0") & sep & KoTrm(WindSpeed(ii), 1) & sep & KoTrm(snowmon(ii), 1) & sep & KoTrm(Precipitation(ii), 0) & sep & KoTrm(aotdbi(ii), 3) & sep & KoTrm(rho(ii), 2) : PrintLine(outs, hilf1)
            Next

            PrintLine(outs, "")
            PrintLine(outs, "================================================================================")
            PrintLine(outs, "")

            PrintLine(outs, translate("Leg_Legende"))
            Dim Gh = translateX("Leg_G_Gh")
            Dim Ghhor = translateX("Leg_G_Ghhor")
            Dim Dh = translateX("Leg_G_Dh")
            Dim Dhhor = translateX("Leg_G_Dhhor")
            Dim Bn = translateX("Leg_G_Bn")
            Dim Bnhor = translateX("Leg_G_Bnhor")
            Dim Windrichtung = translateX("chk_WindR")
            Dim Windgeschwin = translateX("chk_Windg")
            Dim Taupunkttemp = translateX("chk_TaupTemp")
            Dim RH = translateX("chk_RH")
            Dim BEW = translateX("chk_BEW")
            Dim Luftdruck = translateX("chk_LuftDr")
            Dim Ta = translateX("chk_Lufttemp")
            Dim GHlum = translateX("chk_GHlum")
            Dim DHlum = translateX("chk_DHlum")
            Dim RR = translateX("param_RR")

            ' With shf set, the labels Ghhor, Bhhor and Dhhor are used and the horizontal legend
            ' texts are printed. Otherwise the texts are printed under Gh, Bn and Dh.
            If shf Then
                PrintLine(outs, TAB(1), "Ghhor:", TAB(12), Ghhor)
                PrintLine(outs, TAB(1), "Bhhor:", TAB(12), Bnhor)
                PrintLine(outs, TAB(1), "Dhhor:", TAB(12), Dhhor)
            Else
                PrintLine(outs, TAB(1), "Gh:", TAB(12), Gh)
                PrintLine(outs, TAB(1), "Bn:", TAB(12), Bn)
                PrintLine(outs, TAB(1), "Dh:", TAB(12), Dh)
            End If

            ' From here on the legend lines are written whatever shf is, and they pair labels at
            ' columns 1 and 40 just as the meteorological table pairs its columns.
            PrintLine(outs, TAB(1), "N:", TAB(12), BEW)
            PrintLine(outs, TAB(1), "Lg:", TAB(12), GHlum, TAB(40), "Ld:", TAB(48), DHlum)
            PrintLine(outs, "")
            PrintLine(outs, TAB(1), "Ta:", TAB(12), Ta, TAB(40), "RH:", TAB(48), RH)
            PrintLine(outs, TAB(1), "Td:", TAB(12), Taupunkttemp, TAB(40), "DD:", TAB(48), Windrichtung)
            PrintLine(outs, TAB(1), "FF:", TAB(12), Windgeschwin, TAB(40), "p:", TAB(48), Luftdruck)
            ' The snow-depth label is translated here and again in the unit line below, from the
            ' same translateX key.
            PrintLine(outs, TAB(1), "Snd:", TAB(12), translateX("Snow depth"), TAB(40), "RR:", TAB(48), RR)
            PrintLine(outs, "")

            ' Four unit lines come from Menue_Bezeichnung keys. The snow-depth line is built
            ' directly from translateX, with "[mm]" appended.
            mn = "Strahlungin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [W/m²]")
            mn = "Temperaturin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [°C]")
            mn = "Druckin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [hPa]")
            mn = "Windgeschwin" : Menue_Bezeichnung(mn)
            PrintLine(outs, mn & "  [m/s]")
            mn = "Windgeschwin" : PrintLine(outs, translateX("Snow depth") & " in [mm]")

            FileClose(outs)
            ' The call receives the file name after FileClose, and it uses the same argument list
            ' as in IDAICE_MonSave, including stramonindex as the last argument.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim errstr = ex.Message
            FileClose(outs) '* close previously opened file
            Throw New Exception(errstr) '* reraise error
        End Try
    End Sub

End Module
