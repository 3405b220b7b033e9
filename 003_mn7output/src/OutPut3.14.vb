' Writes climate output files from the module's shared hourly and monthly arrays. HumidMonSave
' counts every hour of the year into a table of mx against air temperature and prints it as a
' fixed-width grid, then passes the file name on to onlyXstationSv. HumidOutput writes one
' tab-separated line per hour, and sia2028_outmon writes a semicolon-separated monthly table
' followed by a translated legend. The hourly writers walk months 0 to 11 and their days through
' DaysPM, tnr and sy to find the day index into the hourly arrays, so those arrays must be filled
' first. GeoKoord2 separately turns latitude and longitude into LaKoY and LaKoX.
Option Strict Off
Option Explicit On

Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports ModelData.mnd_class1
Imports System.IO

Partial Module OutPut3
    ''' <summary>
    ''' Counts hours per mx bin (columns) and air temperature bin (rows) over all days, writes the
    ''' grid below the header from SetHorMaxComm, then calls onlyXstationSv on the same file. Most
    ''' parameters are only passed through to those two calls.
    ''' </summary>
    Public Sub HumidMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short,
                          ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short,
                          ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short,
                          ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short,
                          ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short,
                          ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short,
                          ByVal randomseed As Short,
                          ByVal phpp_runs As Short, ByVal imp_gh As Short,
                          ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single,
                          ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single,
                          ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                          ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                          ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short,
                          ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short,
                          ByVal diffuse_model As Short)
        Dim hmax, m As Short
        Dim h, j1, index As Short
        Dim zs As String
        Dim zs1, zs2 As String
        Dim Stationsdatei As Short
        Dim Hmin As Short
        ' The column index is the floored mx clamped to 0..32. The row index is the floored air
        ' temperature plus 25, clamped to 0..69, so values outside that range are counted in the
        ' edge bins.
        Const anzahlsp As Short = 33
        Const anzahlzl As Short = 70
        Dim HumiDia(anzahlsp - 1, anzahlzl - 1) As Single
        Dim Startposition As Short
        ' The start values keep at least columns 0..10 and rows 25..45 (labels 0.5 to 20.5) in the
        ' printed grid. The loop can only widen these bounds, never narrow them.
        Startposition = 10
        Dim Endposition As Short
        Endposition = 45
        Dim minposition As Short
        minposition = 25
        Try
            For index = 0 To 11
                dpm = DaysPM(index)
                For Tag As Integer = 0 To dpm - 1
                    ' dofy and dpm are shared module variables. dofy is the day index into the
                    ' hourly arrays: the day within the month plus the tnr offset for that month.
                    dofy = Tag + tnr(index + 1, sy(index + 1))
                    For h = 0 To 23
                        ' Int floors the value. For example, ta = -3.7 gives 21.3, so row 21,
                        ' which prints as 21 - 25 + 0.5 = -3.5, the middle of [-4, -3). Likewise
                        ' mx = 7.2 gives column 7, labelled 7.5.
                        hmax = Int(mx(dofy, h))
                        Hmin = Int(ta(dofy, h) + 25)
                        If (hmax < 0) Then hmax = 0
                        If (Hmin < 0) Then Hmin = 0
                        If (hmax > 32) Then hmax = 32
                        If (Hmin > 69) Then Hmin = 69
                        ' Clamping happens before indexing and before the bounds are updated, so
                        ' every hour lands inside the array and the printed range never exceeds
                        ' it.
                        HumiDia(hmax, Hmin) += 1
                        If hmax > Startposition Then Startposition = hmax
                        If Hmin > Endposition Then Endposition = Hmin
                        If Hmin < minposition Then minposition = Hmin
                    Next h
                Next Tag
            Next index

            ' The file is opened only after all counting is done.
            Stationsdatei = FreeFile()

            FileOpen(Stationsdatei, monsavename, OpenMode.Output)
            Call SetHorMaxComm(Stationsdatei, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag,
                    NStatFFFlag, NStatSdFlag, NStatRdFlag,
                    flneigdeg, flazideg, nr_cold_days, nr_hot_days,
                    phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs,
                    imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            zs = " Ta  "
            ' The header row lists the bin midpoints m + 0.5 for columns 0..Startposition, each
            ' right-aligned in a 5-character field.
            For m = 0 To Startposition
                zs = zs & Space(5 - Len(CStr(m + 0.5))) & CStr(m + 0.5)
            Next m
            PrintLine(Stationsdatei, zs)

            ' Rows run from the warmest bin down to the coldest, so temperature falls down the
            ' page. Cells with no hours print as 0.
            For j1 = Endposition To minposition Step -1
                zs1 = Space(5 - Len(CStr(j1 - 25 + 0.5))) & CStr(j1 - 25 + 0.5)
                For m = 0 To Startposition
                    zs2 = Format(HumiDia(m, j1), "0")
                    zs1 = zs1 & Space(5 - Len(zs2)) & zs2
                Next m
                PrintLine(Stationsdatei, zs1)
            Next j1
            FileClose(Stationsdatei)
            ' This call comes after FileClose and receives the same file name, so onlyXstationSv
            ' sees the finished file.
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag,
                NStatRdFlag, imp_gh, UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold,
                phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra,
                formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            ' On any failure the file number is closed and a plain Exception carrying only the
            ' message is thrown. The original exception type and stack trace are not kept.
            Dim errMsg As String = ex.Message
            FileClose(Stationsdatei)
            Throw New Exception(errMsg)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one tab-separated line per hour: month, day and hour (all 1-based), the running hour
    ''' count, a radiation value, then ta, td, rh, tatf, mx, prs, epy and ppt. FileMode.Create
    ''' replaces any existing file.
    ''' </summary>
    Public Sub HumidOutput(ByVal hoursavename As String,
                      ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String,
                      ByVal flneigdeg As Single, ByVal flazideg As Single,
                      ByVal useranz As Short, ByVal paramx As ParameterSet, ByVal strahlindex As Short)
        Dim h As String
        Dim i As Short
        Dim sep As String = vbTab
        Dim datePrefix As String
        Dim fs As New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)
        Dim s As New StreamWriter(fs)
        Dim n As Short
        Try
            For i = 0 To 11
                For Tag As Integer = 0 To DaysPM(i) - 1
                    dofy = Tag + tnr(i + 1, sy(i + 1))

                    ' The month and day fields are built once per day and reused for its 24 lines.
                    datePrefix = i + 1 & sep & Tag + 1 & sep
                    For h1 As Integer = 0 To 23
                        ' n counts across the whole year and is never reset, so the first line
                        ' gets 1 and the last gets the sum of DaysPM times 24.
                        n = n + 1

                        ' This is the same as shf Or flneigdeg > 0. A set flag or a tilted plane
                        ' writes Gkh, otherwise horizontal Gh is written; all other columns are
                        ' identical in both branches.
                        If shf Or (Not shf And flneigdeg > 0) Then
                            h = datePrefix & h1 + 1 & sep & n & sep & Format(Gkh(dofy, h1), "0") & sep &
                                     KoTrm(ta(dofy, h1), 1) & sep &
                                     KoTrm(td(dofy, h1), 1) & sep & Format(rh(dofy, h1), "0") & sep &
                                     KoTrm(tatf(dofy, h1), 1) & sep &
                                     KoTrm(mx(dofy, h1), 1) & sep &
                                     KoTrm(prs(dofy, h1), 1) & sep & KoTrm(epy(dofy, h1), 1) & sep & KoTrm(ppt(dofy, h1), 1)
                        Else

                            h = datePrefix & h1 + 1 & sep & n & sep & Format(Gh(dofy, h1), "0") & sep &
                                     KoTrm(ta(dofy, h1), 1) & sep &
                                     KoTrm(td(dofy, h1), 1) & sep & Format(rh(dofy, h1), "0") & sep &
                                     KoTrm(tatf(dofy, h1), 1) & sep &
                                     KoTrm(mx(dofy, h1), 1) & sep &
                                     KoTrm(prs(dofy, h1), 1) & sep & KoTrm(epy(dofy, h1), 1) & sep & KoTrm(ppt(dofy, h1), 1)
                        End If
                        s.WriteLine(h)

                    Next h1
                Next Tag
            Next i
            s.Flush()
            s.Close()
        Catch ex As Exception
            Throw
        Finally
            ' Close runs again in Finally so the writer and its stream are released on error too.
            ' Closing an already closed StreamWriter has no effect.
            s.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Maps latitude and longitude in degrees to LaKoY and LaKoX with fixed polynomials. Each angle
    ''' is converted to arc-seconds, shifted by a constant and scaled by 1/10000, and the polynomial
    ''' result is divided by 1000.
    ''' </summary>
    Friend Sub GeoKoord2()
        Dim ys As Double
        Dim xs As Double
        ' Worked case: latitude 169028.66/3600 ≈ 46.9524 and longitude 26782.5/3600 ≈ 7.4396 give
        ' ys = xs = 0, so LaKoY = 200.14707 and LaKoX = 600.07237. The other terms only contribute
        ' away from that point.
        ys = (latitude * 3600 - 169028.66) / 10000
        xs = (longitude * 3600 - 26782.5) / 10000
        ' LaKoY contains only even powers of xs, so for a fixed ys it is the same on both sides of
        ' xs = 0.
        LaKoY = 200147.07 + 308807.95 * ys + 3745.25 * Math.Pow(xs, 2) + 76.63 * Math.Pow(ys, 2) -
              194.56 * Math.Pow(xs, 2) * ys + 119.79 * Math.Pow(ys, 3)
        LaKoY = LaKoY / 1000
        ' Every term here has an odd power of xs, so for a fixed ys the offset from 600072.37
        ' changes sign with xs.
        LaKoX = 600072.37 + 211455.93 * xs - 10938.51 * xs * ys - 0.36 * xs * Math.Pow(ys, 2) -
              44.54 * Math.Pow(xs, 3)
        LaKoX = LaKoX / 1000

    End Sub
    ''' <summary>
    ''' Writes a semicolon-separated monthly table: a name row, a unit row, a blank line, rows for
    ''' indices 0 to 12, then a legend built from translateX texts. Temperatures go through UniTX
    ''' with tempindex, and radiation through UniGX with the month index, stramonindex and that
    ''' month's DaysPM.
    ''' </summary>
    Public Sub sia2028_outmon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                         ByVal monsavename As String, ByVal tempindex As Short, ByVal styp As Short)
        Dim i As Short
        Dim Stationsdatei As Short
        Try
            Stationsdatei = FreeFile()
            FileOpen(Stationsdatei, monsavename, OpenMode.Output)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' The first header cell is monname(13), which lies outside the 0..12 rows printed
            ' below.
            PrintLine(Stationsdatei, monname(13), ";", "Ta", ";",
                            "Tf", ";", "Td", ";", "mx", ";",
                            "RR", ";", "PP", ";", "RH", ";", "FF", ";",
                            "DD", ";", "N", ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", HeaderPrefix & "Dh" & DhSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";",
                            "GvE", ";", "GvS", ";", "GvW", ";", "GvN", ";", "Lin", ";", "Lv", ";", "eh")
            PrintLine(Stationsdatei, "", ";", "[C]", ";", "[C]", ";", "[C]", ";", "[g/kg]", ";", "[mm]", ";", "[hPa]", ";",
                      "[%]", ";", "[m/s]", ";", "[grad]", ";", "[octas]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";",
                      "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[-]")
            PrintLine(Stationsdatei, "")
            For i = 0 To 12
                ' shf selects the horizontal radiation source: ghhmonth, dhhmonth and BmhMonth
                ' when set, and GlobalHorizontal, DhMonth and BmMonth otherwise. All other columns
                ' are the same in both branches.
                If shf Then
                    PrintLine(Stationsdatei, monname(i), ";", UniTX(AirTemperature(i), tempindex), ";", UniTX(tpsi(i), tempindex), ";",
                              UniTX(tdi(i), tempindex), ";", KoTrm(mxmon(i), 2), ";", KoTrm(Precipitation(i), 0), ";", KoTrm(PressureMonthly(i), 1), ";",
                              KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(DegreeDays(i), 0), ";",
                              KoTrm(BeamIrradiance(i), 1), ";", UniGX(ghhmonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(dhhmonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(BmhMonth(i), i, stramonindex, DaysPM(i)), ";",
                              UniGX(MonthlyGkValues(1, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(2, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(3, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(4, i), i, stramonindex, DaysPM(i)), ";",
                              UniGX(irdmon(i), i, stramonindex, DaysPM(i)), ";", UniGX(irvmon(i), i, stramonindex, DaysPM(i)), ";",
                              Format(moneh(i), "0.00"))
                Else
                    PrintLine(Stationsdatei, monname(i), ";", UniTX(AirTemperature(i), tempindex), ";", UniTX(tpsi(i), tempindex), ";",
                              UniTX(tdi(i), tempindex), ";", KoTrm(mxmon(i), 2), ";", KoTrm(Precipitation(i), 0), ";", KoTrm(PressureMonthly(i), 1), ";",
                    KoTrm(RelativeHumidity(i), 1), ";", KoTrm(WindSpeed(i), 1), ";", KoTrm(DegreeDays(i), 0), ";",
                              KoTrm(BeamIrradiance(i), 1), ";", UniGX(GlobalHorizontal(i), i, stramonindex, DaysPM(i)), ";", UniGX(DhMonth(i), i, stramonindex, DaysPM(i)), ";", UniGX(BmMonth(i), i, stramonindex, DaysPM(i)), ";",
                              UniGX(MonthlyGkValues(1, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(2, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(3, i), i, stramonindex, DaysPM(i)), ";", UniGX(MonthlyGkValues(4, i), i, stramonindex, DaysPM(i)), ";",
                              UniGX(irdmon(i), i, stramonindex, DaysPM(i)), ";", UniGX(irvmon(i), i, stramonindex, DaysPM(i)), ";",
                              Format(moneh(i), "0.00"))
                End If
            Next i

            PrintLine(Stationsdatei, "")
            PrintLine(Stationsdatei, translateX("Leg_Legende"))

            Dim gtaeStr, ghStr, dhStr, hbnStr As String
            gtaeStr = translateX("chk_Lufttemp")
            ghStr = translateX("Leg_G_Gh")
            dhStr = translateX("Leg_G_Dh")
            hbnStr = translateX("Leg_H_Bn")
            ghStr = translateX("Leg_G_Gh")

            Dim gvStr, glinStr, glvStr As String
            Dim ehStr As String
            gvStr = translateX("Leg_G_Gv")
            glinStr = translateX("Leg_G_Lin")
            glvStr = translateX("Leg_G_Lv")
            ehStr = translateX("chk_EH")

            Dim rhStr, windgStr, westStr, TPSiStr, TTiStr, mxStr, ppStr, bnStr As String
            Dim rrStr As String
            rhStr = translateX("chk_RH")
            windgStr = translateX("chk_Windg")
            westStr = translateX("Westen")
            TPSiStr = translateX("chk_TaupTemp")
            TTiStr = translateX("chk_FeuchtTemp")
            mxStr = translateX("chk_Mx")
            rrStr = translateX("param_RR")
            ppStr = translateX("chk_LuftDr")
            bnStr = translateX("chk_BEW")
            ' Each legend line pairs a header code with its translated label, using the same
            ' semicolon separator as the table.
            PrintLine(Stationsdatei, "Ta:", ";", gtaeStr)
            PrintLine(Stationsdatei, "Td:", ";", TPSiStr)
            PrintLine(Stationsdatei, "Tf:", ";", TTiStr)
            PrintLine(Stationsdatei, "mx:", ";", mxStr)
            PrintLine(Stationsdatei, "RH:", ";", rhStr)
            PrintLine(Stationsdatei, "RR:", ";", rrStr)
            PrintLine(Stationsdatei, "FF:", ";", windgStr)
            PrintLine(Stationsdatei, "DD:", ";", windgStr)
            PrintLine(Stationsdatei, "PP:", ";", ppStr)
            PrintLine(Stationsdatei, "N:", ";", bnStr)
            PrintLine(Stationsdatei, "G_Gh:", ";", ghStr)
            PrintLine(Stationsdatei, "G_Dh:", ";", dhStr)
            PrintLine(Stationsdatei, "G_Bn:", ";", hbnStr)
            ' The direction letter is added with a leading space for E, S and N. For west, the
            ' text translated from Westen is appended as it stands.
            PrintLine(Stationsdatei, "GvE:", ";", gvStr & " E")
            PrintLine(Stationsdatei, "GvS:", ";", gvStr & " S")
            PrintLine(Stationsdatei, "GvW:", ";", gvStr & westStr)
            PrintLine(Stationsdatei, "GvN:", ";", gvStr & " N")
            PrintLine(Stationsdatei, "G_Lin:", ";", glinStr)
            PrintLine(Stationsdatei, "G_Lv:", ";", glvStr)
            PrintLine(Stationsdatei, "eh:", ";", ehStr)
            FileClose(Stationsdatei)
        Catch ex As Exception
            ' As in HumidMonSave, only the message survives the rethrow.
            Dim errMsg As String = ex.Message
            FileClose(Stationsdatei)
            Throw New Exception(errMsg)
        End Try
    End Sub

End Module
