' Writes monthly irradiation and air temperature tables to semicolon-separated text files using
' the VB file I/O calls. Each writer opens the target file and calls SetBeginEndSign before
' building any label. It then prints a header row, a unit row, twelve month rows (indices 0 to
' 11), one more row at index 12, and a legend whose labels repeat the header labels. Every value
' passes through UniGX or UniTX before it is printed. The flag shf, and in StandardOutMon the tilt
' angle, decide which arrays fill the columns, so the header, data rows and legend must change
' together.
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers
Imports mn7_output.mn_output_calc
Imports mn7_output.Sprache_output

Partial Module OutPut3
	Private HeadLine(2) As String
	Private UnitLine(2) As String
	Private LegLine(41) As String
	Private MonZeile(12) As String
	''' <summary>
	''' Prefix and suffix strings placed around the base labels Gh, Dh, Gk, Dk and Bn. Both writers
	''' read them only after SetBeginEndSign has run, so the header and the legend of one file use
	''' the same text.
	''' </summary>
	Private HeaderPrefix As String
	Private HorizontalSuffix As String
	Private _horizontalSuffixAlt As String
	Private DhSuffix As String
	Private HorizontalSuffixDh As String
	Private HourIndex As Short
	Private SaveTemp As Boolean
	Private msgtitle As String
	Private Const HourAngleStep As Double = 0.261799593

#Region "mon-Output/Output Bild"
    ''' <summary>
    ''' Parameter use: sname is never read, and shhf, shhif and ghmaxf are only passed on to
    ''' SetBeginEndSign. The layout depends on flneigdeg and shf alone.
    ''' </summary>
    Sub StandardOutMon(ByVal flneigdeg As Single, ByVal sname As String, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim outid As Short
        Dim ty As Short
        Try
            outid = FreeFile()
            ' OpenMode.Output creates the file at monsavename or overwrites it, so each call
            ' replaces any earlier output at that path.
            FileOpen(outid, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Layouts, traced: tilt 0 with shf False gives four columns (Gh, Dh, Bn, Ta). Tilt 0
            ' with shf True gives six columns and adds the horizontal Gh, Dh and Bn values. Tilt
            ' 30 gives six columns (Gh, Dh, Gk, Dk, Bn, Ta) whatever shf is.
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(outid, monname(13), ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", HeaderPrefix + "Dh" + DhSuffix, ";", HeaderPrefix + "Gh" + HorizontalSuffix, ";", HeaderPrefix + "Dh" + HorizontalSuffixDh, ";", HeaderPrefix + "Bn" + HorizontalSuffix, ";", "Ta")
                    PrintLine(outid, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
                Else
                    PrintLine(outid, monname(13), ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", HeaderPrefix + "Dh" + DhSuffix, ";", HeaderPrefix + "Bn" + _horizontalSuffixAlt, ";", "Ta")
                    PrintLine(outid, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
                End If
            Else
                ' For a tilt above zero the header is the same for both shf values and always
                ' labels Bn with HorizontalSuffix. Only the data row changes, reading BmhMonth
                ' when shf is True and BmMonth when it is False.
                PrintLine(outid, monname(13), ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", HeaderPrefix + "Dh" + DhSuffix, ";", HeaderPrefix + "Gk" + HorizontalSuffix, ";", HeaderPrefix + "Dk" + HorizontalSuffixDh, ";", HeaderPrefix + "Bn" + HorizontalSuffix, ";", "Ta")
                PrintLine(outid, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
            End If
            ' Each branch here must match the header branch above. Otherwise a row has a different
            ' column count from its header. UniGX gets the month index, stramonindex and that
            ' month's DaysPM entry, so each converted value can depend on month length.
            For ty = 0 To 11
                If flneigdeg <= 0 Then
                    If shf = True Then
                        PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(ghhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(dhhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                    Else

                        PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                    End If
                Else
                    If shf = True Then
                        PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(gkmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DkMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                    Else
                        PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(gkmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DkMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                    End If
                End If
            Next
            ' The row at index 12 follows the twelve month rows and uses the same branches. Every
            ' array read here, including DaysPM and monname, therefore needs an element at index
            ' 12. monname also needs one at 13 for the header cell.
            ty = 12
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(ghhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(dhhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                Else
                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                End If
            Else
                If shf = True Then
                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(gkmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DkMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                Else
                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(gkmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DkMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                End If
            End If
            ' A blank line separates the table from the legend block.
            PrintLine(outid, "")
            PrintLine(outid, translateX("Leg_Legende"))
            ' All eleven legend texts are fetched before the branches, even though each layout
            ' prints only some of them.
            Dim buff1 As String
            buff1 = translateX("chk_Lufttemp")
            Dim buff2 As String
            buff2 = translateX("Leg_H_Ghhor")
            Dim buff3 As String
            buff3 = translateX("Leg_H_Dhhor")
            Dim buff4 As String
            buff4 = translateX("Leg_H_Gh")
            Dim buff5 As String
            buff5 = translateX("Leg_H_Dh")
            Dim buff6 As String
            buff6 = translateX("Leg_H_Bnhor")
            Dim buff7 As String
            buff7 = translateX("Leg_H_Bn")
            Dim buff8 As String
            buff8 = translateX("Leg_H_Gkhor")
            Dim buff9 As String
            buff9 = translateX("Leg_H_Dkhor")
            Dim buffa As String
            buffa = translateX("Leg_H_Gk")
            Dim buffb As String
            buffb = translateX("Leg_H_Dk")
            ' Legend labels are joined from the same prefix, base name and suffix as the header
            ' cells, so each legend entry names its column exactly. The Gh and Dh entries appear
            ' in every layout.
            PrintLine(outid, HeaderPrefix + "Gh" + _horizontalSuffixAlt + ":", ";", buff4)
            PrintLine(outid, HeaderPrefix + "Dh" + DhSuffix + ":", ";", buff5)
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(outid, HeaderPrefix + "Gh" + HorizontalSuffix + ":", ";", buff2)
                    PrintLine(outid, HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", ";", buff3)
                    PrintLine(outid, HeaderPrefix + "Bn" + HorizontalSuffix + ":", ";", buff6)
                Else
                    PrintLine(outid, HeaderPrefix + "Bn" + _horizontalSuffixAlt + ":", ";", buff7)
                End If
            Else
                If shf = True Then
                    PrintLine(outid, HeaderPrefix + "Gk" + HorizontalSuffix + ":", ";", buff8)
                    PrintLine(outid, HeaderPrefix + "Dk" + HorizontalSuffixDh + ":", ";", buff9)
                    PrintLine(outid, HeaderPrefix + "Bn" + HorizontalSuffix + ":", ";", buff6)
                Else
                    ' With shf False on a tilted plane, the texts come from the non-horizontal
                    ' keys (Leg_H_Gk, Leg_H_Dk, Leg_H_Bn). The shf True branch uses the keys
                    ' ending in hor.
                    PrintLine(outid, HeaderPrefix + "Gk" + HorizontalSuffix + ":", ";", buffa)
                    PrintLine(outid, HeaderPrefix + "Dk" + HorizontalSuffixDh + ":", ";", buffb)
                    PrintLine(outid, HeaderPrefix + "Bn" + HorizontalSuffix + ":", ";", buff7)
                End If
            End If
            PrintLine(outid, "Ta:", ";", buff1)
            ' The file is closed here on success. The Catch block closes it again on failure, so
            ' no error path leaves it open.
            FileClose(outid)
        Catch ex As Exception
            Dim msg As String
            msg = ex.Message
            FileClose(outid)
            ' Callers receive a new System.Exception carrying only the original message. The
            ' original exception type and stack trace are not passed on, so a caller cannot catch
            ' specific I/O exception types from this method.
            Throw New System.Exception(msg)
        End Try
    End Sub
#End Region

#Region "mon-Solinvest"
    ''' <summary>
    ''' Follows the same flow as StandardOutMon but never reads flneigdeg. It always writes the
    ''' horizontal layouts: six columns when shf is True and four when it is False. sname is not
    ''' read here either.
    ''' </summary>
    Sub AlrarioOutMon(ByVal flneigdeg As Single, ByVal sname As String, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim outid As Short
        Dim ty As Short

        Try
            outid = FreeFile()
            ' Like StandardOutMon, this overwrites any existing file at monsavename.
            FileOpen(outid, monsavename, OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            If shf = True Then
                PrintLine(outid, monname(13), ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", HeaderPrefix + "Dh" + DhSuffix, ";", HeaderPrefix + "Gh" + HorizontalSuffix, ";", HeaderPrefix + "Dh" + HorizontalSuffixDh, ";", HeaderPrefix + "Bn" + HorizontalSuffix, ";", "Ta")
                PrintLine(outid, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
            Else
                PrintLine(outid, monname(13), ";", HeaderPrefix + "Gh" + _horizontalSuffixAlt, ";", HeaderPrefix + "Dh" + DhSuffix, ";", HeaderPrefix + "Bn" + _horizontalSuffixAlt, ";", "Ta")
                PrintLine(outid, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]")
            End If
            ' Three extra lines (blank, "-", blank) sit between the unit row and the month rows.
            ' Anything that reads this file back must skip them before the data starts.
            PrintLine(outid, "")
            PrintLine(outid, "-")
            PrintLine(outid, "")
            ' The columns per row match the header chosen above: ghhmonth, dhhmonth and BmhMonth
            ' when shf is True, and BmMonth alone when it is False.
            For ty = 0 To 11
                If shf = True Then
                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(ghhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(dhhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                Else

                    PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
                End If
            Next
            ' The row at index 12 is written after the month loop with the same column choice, so
            ' the arrays need an element at index 12 here as well.
            ty = 12
            If shf = True Then
                PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(ghhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(dhhmonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
            Else
                PrintLine(outid, monname(ty), ";", UniGX(GlobalHorizontal(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(DhMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniGX(BmMonth(ty), ty, stramonindex, DaysPM(ty)), ";", UniTX(AirTemperature(ty), tempindex))
            End If
            PrintLine(outid, "")
            PrintLine(outid, translateX("Leg_Legende"))
            Dim buff1 As String
            buff1 = translateX("chk_Lufttemp")
            Dim buff2 As String
            buff2 = translateX("Leg_H_Ghhor")
            Dim buff3 As String
            buff3 = translateX("Leg_H_Dhhor")
            Dim buff4 As String
            buff4 = translateX("Leg_H_Gh")
            Dim buff5 As String
            buff5 = translateX("Leg_H_Dh")
            Dim buff6 As String
            buff6 = translateX("Leg_H_Bnhor")
            Dim buff7 As String
            buff7 = translateX("Leg_H_Bn")
            ' The legend has no Gk or Dk entries because this writer never prints tilted-plane
            ' columns. Its labels are built the same way as the header cells.
            PrintLine(outid, HeaderPrefix + "Gh" + _horizontalSuffixAlt + ":", ";", buff4)
            PrintLine(outid, HeaderPrefix + "Dh" + DhSuffix + ":", ";", buff5)
            If shf = True Then
                PrintLine(outid, HeaderPrefix + "Gh" + HorizontalSuffix + ":", ";", buff2)
                PrintLine(outid, HeaderPrefix + "Dh" + HorizontalSuffixDh + ":", ";", buff3)
                PrintLine(outid, HeaderPrefix + "Bn" + HorizontalSuffix + ":", ";", buff6)
            Else
                PrintLine(outid, HeaderPrefix + "Bn" + _horizontalSuffixAlt + ":", ";", buff7)
            End If
            PrintLine(outid, "Ta:", ";", buff1)
            FileClose(outid)
        Catch ex As Exception
            Dim msg As String = ex.Message
            FileClose(outid)
            ' As in StandardOutMon, the failure is rethrown as a plain System.Exception after the
            ' file is closed, and only the message is kept.
            Throw New System.Exception(msg)
        End Try
    End Sub
#End Region

End Module
