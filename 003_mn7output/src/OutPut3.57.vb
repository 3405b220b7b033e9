Imports ModelData.globaldefinitions

Partial Module OutPut3

    ''' <summary>
    ''' Writes the ";"-separated monthly preview of code 8: the columns of PvSystMonSave (Gh, Dh,
    ''' Ta, FF) with a unit line, rows 0 to 12 and a translated legend. Radiation is the monthly
    ''' mean in W/m2, rounded as in the saved file.
    ''' </summary>
    Sub PvsystOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim datei As Short
        Dim MN As Short

        Try
            datei = FreeFile()
            FileOpen(datei, monsavename, OpenMode.Output)

            ' Runs before the header, which reads HeaderPrefix and the suffix fields.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            PrintLine(datei, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Ta", ";", "FF")
            PrintLine(datei, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[C]", ";", "[m/s]")

            ' shf picks ghhmonth and dhhmonth instead of GlobalHorizontal and DhMonth, as in
            ' PvSystMonSave; the legend below follows the same switch.
            For MN = 0 To 12
                If shf Then
                    PrintLine(datei, monname(MN), ";", Format(ghhmonth(MN), "0"), ";", Format(dhhmonth(MN), "0"), ";", KoTrm(AirTemperature(MN), 1), ";", KoTrm(WindSpeed(MN), 1))
                Else
                    PrintLine(datei, monname(MN), ";", Format(GlobalHorizontal(MN), "0"), ";", Format(DhMonth(MN), "0"), ";", KoTrm(AirTemperature(MN), 1), ";", KoTrm(WindSpeed(MN), 1))
                End If
            Next MN

            PrintLine(datei, "")
            PrintLine(datei, translateX("Leg_Legende"))
            PrintLine(datei, "Ta:", ";", translateX("chk_Lufttemp"))
            PrintLine(datei, "FF:", ";", translateX("chk_Windg"))
            If shf Then
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", translateX("Leg_G_Ghhor"))
                PrintLine(datei, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", translateX("Leg_G_Dhhor"))
            Else
                PrintLine(datei, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", translateX("Leg_G_Gh"))
                PrintLine(datei, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", translateX("Leg_G_Dh"))
            End If

            FileClose(datei)
        Catch ex As Exception
            ' The file is closed before rethrowing; only the message is carried on.
            Dim message As String = ex.Message
            FileClose(datei)
            Throw New Exception(message)
        End Try
    End Sub

End Module
