' Writes a site's computed climate data to four output files: an hourly fixed-column file, an
' hourly comma-separated file, a monthly ground-temperature file and a semicolon-separated monthly
' table in imperial units. Each writer reads shared module arrays (hourly values indexed by day of
' year and hour, monthly values indexed 0 to 12) that must already be filled. Each writer opens
' its own file handle, closes it on success or failure, and rethrows any error as a new exception
' that carries only the message.
Option Strict Off
Option Explicit On

Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

    Sub HeliosOutput(ByVal HourSaveName As String)
        Dim i11 As Short
        Dim i13 As Short
        Dim i14 As Short
        Dim al1 As String
        Try
            i11 = FreeFile()
            FileOpen(i11, HourSaveName, OpenMode.Output)
            al1 = "1900"
            i13 = 0
            Do
                ' The year is written starting at month index 9 and wraps around: i13 = 0..2 gives
                ' months 9, 10, 11, and i13 = 3..11 gives months 0..8.
                i14 = (i13 + 9) Mod 12
                For i As Integer = 0 To DaysPM(i14) - 1
                    ' The day of the year is the day in the month plus a month offset from tnr. It
                    ' indexes every hourly array below.
                    dofy = i + tnr(i14 + 1, sy(i14 + 1))
                    '06.03.2009, Pvgis hour format does not fit -> change
                    al1 = "1900" + LnTrm(CStr(dofy + 1), 4) + LnTrm(CStr(i + 1), 4) + LnTrm(CStr(i14 + 1), 4)
                    For i15 As Integer = 0 To 23
                        ' Each hourly line is placed at fixed TAB columns, so any change of width
                        ' or order shifts every later field. The column after ehx is 0.5 + 0.5 *
                        ' ehx. For ehx = 0.4 that gives 0.7, which "#.00" prints as ".70", with no
                        ' leading zero.
                        PrintLine(i11, TAB(0), al1, TAB(18), LnTrm(CStr(i15 + 1), 3), TAB(21), LnTrP(Format(GkHel(0, dofy, i15), "0"), 5), TAB(27), LnTrP(Format(GkHel(1, dofy, i15), "0"), 5), TAB(33), LnTrP(Format(GkHel(2, dofy, i15), "0"), 5), TAB(39), LnTrP(Format(GkHel(3, dofy, i15), "0"), 5), TAB(45), LnTrP(Format(GkHel(4, dofy, i15), "0"), 5), TAB(51), LnTrP(Format(DkHel(dofy, i15), "0"), 5), TAB(57), LnTrP(Format(ird(dofy, i15), "0"), 5), TAB(63), LnTrP(Format(irv(dofy, i15), "0"), 5), TAB(69), LnTrm(Format(ta(dofy, i15), "0.0"), 6), TAB(75), LnTrm(Format(rh(dofy, i15), "0.0"), 6), TAB(81), LnTrm(Format(ff(dofy, i15), "#.0"), 6), TAB(87), LnTrm(Format(ehx(dofy, i15), "#.00"), 5), TAB(92), LnTrm(Format(0.5 + 0.5 * ehx(dofy, i15), "#.00"), 5), TAB(97), LnTrP(Format(FFaSh(dofy, i15), "0"), 3), TAB(101), LnTrP(Format(FFaWh(dofy, i15), "0"), 3), TAB(105), LnTrP(Format(FFaNh(dofy, i15), "0"), 3), TAB(109), LnTrP(Format(FFaEh(dofy, i15), "0"), 3), TAB(113), LnTrP(Format(BnHel(dofy, i15), "0"), 5))
                    Next
                Next
                i13 = i13 + 1
            Loop Until i13 > 11
            FileClose(i11)
        Catch p1 As Exception
            ' Only the message survives. The original exception type and stack trace are dropped
            ' when the new exception is thrown.
            Dim be As String = p1.Message
            FileClose(i11)
            Throw New Exception(be)
        End Try
    End Sub

    Sub NemetHour(ByVal HourSaveName As String)
        Dim i11 As Short
        Dim i13 As Short
        Dim vk1 As String = "," 'Komma
        Dim ftxt1 As String = "" 'file text

        ' The last four characters of the given name are replaced, so "site.dat" becomes
        ' "site.csv". A name shorter than four characters makes Left throw before the Try block.
        ftxt1 = Microsoft.VisualBasic.Left(HourSaveName, Len(HourSaveName) - 4) + ".csv"
        Try
            i11 = FreeFile()
            FileOpen(i11, ftxt1, OpenMode.Output)
            PrintLine(i11, "m" + vk1 + "d" + vk1 + "h" + vk1 + "Ta" + vk1 + "Gh" + vk1 + "GvE" + vk1 + "GvS" + vk1 + "GvW" + vk1 + "GvN") 'header line
            ' Unlike HeliosOutput, months here run in calendar order 0..11. Month, day and hour
            ' are written one-based.
            For i13 = 0 To 11
                For i14 As Integer = 0 To DaysPM(i13) - 1
                    dofy = i14 + tnr(i13 + 1, sy(i13 + 1))
                    For i15 As Integer = 0 To 23
                        ' The five GkHel components (indices 0 to 4) are written in that order
                        ' under the headers Gh, GvE, GvS, GvW and GvN.
                        PrintLine(i11, Format(i13 + 1, "0") + vk1 + Format(i14 + 1, "0") _
                                       + vk1 + Format(i15 + 1, "0") _
                                       + vk1 + Format(ta(dofy, i15), "0.0") _
                                       + vk1 + Format(GkHel(0, dofy, i15), "0.0") _
                                       + vk1 + Format(GkHel(1, dofy, i15), "0.0") _
                                       + vk1 + Format(GkHel(2, dofy, i15), "0.0") _
                                       + vk1 + Format(GkHel(3, dofy, i15), "0.0") _
                                       + vk1 + Format(GkHel(4, dofy, i15), "0.0"))

                    Next
                Next
            Next
            FileClose(i11)
        Catch p1 As Exception
            Dim be As String = p1.Message
            FileClose(i11)
            Throw New Exception(be)
        End Try
    End Sub

    Sub NemetMon(ByVal HourSaveName As String)
        Dim i11 As Short
        Dim i13 As Short
        Dim i14 As Short
        Dim ftxt1 As String = ""
        Dim vk1 As String = vbTab 'txtdel
        Dim tmon1(12) As Single
        Try
            i11 = FreeFile()
            ' As in NemetHour, the last four characters of the name are dropped, and "_ground.txt"
            ' is added.
            ftxt1 = Microsoft.VisualBasic.Left(HourSaveName, Len(HourSaveName) - 4) + "_ground.txt"
            FileOpen(i11, ftxt1, OpenMode.Output)
            PrintLine(i11, "m" + vk1 + "Tm1m")
            For i13 = 0 To 11

                ' This shifts the month into the sine phase: months 0 to 4 map to 7 to 11, and
                ' months 5 to 11 map to 0 to 6. So month 5 sits at the mean, month 8 at the peak,
                ' and month 2 at the trough.
                If i13 < 5 Then
                    i14 = i13 + 7
                Else
                    i14 = i13 - 5
                End If
                ' The value is the mean from AirTemperature(12) plus 0.6 times half the difference
                ' AirTemperature(7) − AirTemperature(1), scaled by the sine. Example: with mean
                ' 10, AirTemperature(7) = 20 and AirTemperature(1) = 0, the amplitude is 6. Month
                ' 8 gives 16.0, month 2 gives 4.0, and month 0 gives 10 − 3 = 7.0. Element 12 of
                ' tmon1 is never filled.
                tmon1(i13) = CSng(AirTemperature(12) + (AirTemperature(7) - AirTemperature(1)) / 2 * 0.6 * Math.Sin(Math.PI * i14 / 6))
                PrintLine(i11, Format(i13 + 1, "0") + vk1 + Format(tmon1(i13), "0.0"))
            Next
            FileClose(i11)
        Catch p1 As Exception
            Dim be As String = p1.Message
            FileClose(i11)
            Throw New Exception(be)
        End Try
    End Sub


    Sub DOEOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim ioutFile As Short
        Dim al As Short

        Try
            ioutFile = FreeFile()

            FileOpen(ioutFile, monsavename, OpenMode.Output)
            ' This runs before the header lines, which use HeaderPrefix and the horizontal
            ' suffixes. shhf, shhif and ghmaxf are used only by this call.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            PrintLine(ioutFile, monname(13), ";", "Ta", ";", "Tp", ";", "Td", ";", "DD", ";", "FF", ";", "p", ";", "N", ";", HeaderPrefix + "Gh" + HorizontalSuffix, ";", HeaderPrefix + "Bn" + HorizontalSuffix, "; ", HeaderPrefix + "Dh" + HorizontalSuffixDh)
            PrintLine(ioutFile, "", ";", "[F]", ";", "[F]", ";", "[F]", ";", "[deg]", ";", "[kt]", ";", "[1/100 inch Hg]", ";", "[octas]", ";", "[btu/ft2 h]", ";", "[btu/ft2 h]", "; ", "[btu/ft2 h]")

            ' There are thirteen rows, labelled monname(0) to monname(12). monname(13) was already
            ' used as the header's first cell.
            For al = 0 To 12
                ' shf chooses between the horizontal monthly radiation series (ghhmonth, BmhMonth,
                ' dhhmonth) and GlobalHorizontal, BmMonth and DhMonth. The legend below follows
                ' the same flag.
                If shf Then
                    ' Values are converted with UnitF for the temperatures, Unitkn with one
                    ' decimal for wind speed, 100 × UnitHg for hundredths of an inch of mercury,
                    ' and UnitBtu for radiation, to match the units row.
                    PrintLine(ioutFile, monname(al), ";", Format(UnitF(AirTemperature(al)), "0"), ";", Format(UnitF(tpsi(al)), "0"), ";", Format(UnitF(tdi(al)), "0"), ";", Format(DegreeDays(al), "0"), ";", KoTrm(Unitkn(WindSpeed(al)), 1), ";", Format(100 * UnitHg(PressureMonthly(al)), "0"), ";", Format(BeamIrradiance(al), "0"), ";", Format(UnitBtu(ghhmonth(al)), "0"), ";", Format(UnitBtu(BmhMonth(al)), "0"), ";", Format(UnitBtu(dhhmonth(al)), "0"))
                Else
                    PrintLine(ioutFile, monname(al), ";", Format(UnitF(AirTemperature(al)), "0"), ";", Format(UnitF(tpsi(al)), "0"), ";", Format(UnitF(tdi(al)), "0"), ";", Format(DegreeDays(al), "0"), ";", KoTrm(Unitkn(WindSpeed(al)), 1), ";", Format(100 * UnitHg(PressureMonthly(al)), "0"), ";", Format(BeamIrradiance(al), "0"), ";", Format(UnitBtu(GlobalHorizontal(al)), "0"), ";", Format(UnitBtu(BmMonth(al)), "0"), ";", Format(UnitBtu(DhMonth(al)), "0"))
                End If
            Next

            PrintLine(ioutFile, "")
            PrintLine(ioutFile, translateX("Leg_Legende"))
            Dim sGh As String = translateX("Leg_G_Gh")
            Dim sGhhor As String = translateX("Leg_G_Ghhor")
            Dim sDh As String = translateX("Leg_G_Dh")
            Dim sDhhor As String = translateX("Leg_G_Dhhor")
            Dim sBn As String = translateX("Leg_G_Bn")
            Dim sBnhor As String = translateX("Leg_G_Bnhor")
            Dim schkWindR As String = translateX("chk_WindR")
            Dim schkWindg As String = translateX("chk_Windg")
            Dim schkTaupTemp As String = translateX("chk_TaupTemp")
            Dim schkFeuchTemp As String = translateX("chk_FeuchtTemp")
            Dim schkBEW As String = translateX("chk_BEW")
            Dim schkLuftDr As String = translateX("chk_LuftDr")
            Dim schkLufttemp As String = translateX("chk_Lufttemp")

            ' The legend labels are looked up through translateX, so the text follows the current
            ' language while the symbols stay fixed.
            PrintLine(ioutFile, "Ta:", ";", schkLufttemp)
            PrintLine(ioutFile, "Tp:", ";", schkFeuchTemp)
            PrintLine(ioutFile, "Td:", ";", schkTaupTemp)
            PrintLine(ioutFile, "DD:", ";", schkWindR)
            PrintLine(ioutFile, "FF:", ";", schkWindg)
            PrintLine(ioutFile, "p:", ";", schkLuftDr)
            PrintLine(ioutFile, "N:", ";", schkBEW)

            If shf Then
                PrintLine(ioutFile, "Ghhor:", ";", sGhhor)
                PrintLine(ioutFile, "Bhhor:", ";", sBnhor)
                PrintLine(ioutFile, "Dhhor:", ";", sDhhor)
            Else
                PrintLine(ioutFile, "Gh:", ";", sGh)
                PrintLine(ioutFile, "Bn:", ";", sBn)
                PrintLine(ioutFile, "Dh:", ";", sDh)

            End If
            FileClose(ioutFile)
        Catch p1 As Exception
            Dim be As String = p1.Message
            FileClose(ioutFile)
            Throw New Exception(be)
        End Try
    End Sub


End Module
