' Writes computed climate series to text files: monthly radiation and temperature tables, monthly
' and hourly files of temperature, radiation, wind and humidity, and an hourly UV table. Each
' writer opens the path under a FreeFile number, prints headers, then prints rows read from shared
' module arrays, and closes the file. Monthly rows run over indices 0 to 12, while hourly rows
' walk month, day and hour and map each day to an array row through tnr and sy. SetHorMaxComm
' precedes SetBeginEndSign, and onlyXstationSv runs after the close. Errors close the file and
' rethrow only the message.
Imports ModelData.stringkonstanten
Imports ModelData.globaldefinitions
Imports ModelData.mnd_class1
Imports ModelData.mnd_class1_global_strings
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' Writes the monthly horizontal-load table in this order: a comment block, a header row,
    ''' thirteen rows of Gh, Dh, a third radiation column and Ta, a legend and unit lines. It then
    ''' passes the closed file name to onlyXstationSv.
    ''' </summary>
    Public Sub StOpMonsave( _
   ByVal monsavename As String, _
   ByVal drynr As Int64, ByVal stramonindex As Int16, ByVal tempindex As Int16, _
   ByVal sname As String, ByVal NStatghFlag As Int16, ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16, _
   ByVal flneigdeg As Int16, ByVal flazideg As Int16, _
   ByVal nr_cold_days As Int16, ByVal nr_hot_days As Int16, _
   ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16, ByVal Prn_Strahlungsregion As String, _
   ByVal ta_extra As Int16, ByVal gh_extra As Int16, _
   ByVal randomseed As Int16, ByVal phpp_runs As Int16, _
   ByVal imp_gh As Int16, ByVal taimp As Int16, ByVal sindex As String, _
   ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
   ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Int16, _
   ByVal formattyp As Int16, ByVal styp As Int16, ByVal period_adaption As Int16, ByVal period_adaptionR As Int16, ByVal gen_variante As Int16, ByVal tempvariante As Int16, ByVal diffuse_model As Int16 _
   )

        Dim tmpst As String
        Dim tn As Int16
        Dim zei As Int16
        Dim sc As String = vbTab
        ' HourIndex is a shared counter that this method only resets. Spectraloutput also resets
        ' it before counting hours.
        HourIndex = 0
        Try
            ' FreeFile yields an unused file number. tn is kept so that both the normal path and
            ' the Catch block close the same file.
            tn = FreeFile()
            FileOpen(tn, monsavename, OpenMode.Output)
            tmpst = "Horizontbelastet"
            Call Menue_Bezeichnung(tmpst)
            ' SetHorMaxComm receives the open file number and writes the descriptive block above
            ' the table. It must therefore run after FileOpen and before the column header.
            Call SetHorMaxComm(tn, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, _
               Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' SetBeginEndSign takes the radiation index and the four surface flags. It runs before
            ' the header row, whose cells are assembled from HeaderPrefix and the suffix values.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' The header row holds the label from monname(13), the three radiation column names
            ' built from HeaderPrefix and suffixes, and Ta, all tab-separated.
            PrintLine(tn, monname(13) & sc & HeaderPrefix & "Gh" & _horizontalSuffixAlt & sc & HeaderPrefix & "Dh" & DhSuffix & sc & HeaderPrefix & "Gk" & HorizontalSuffix & sc & "Ta")
            PrintLine(tn, "")

            ' Rows 0 to 12 are labelled with monname(zei). The row at index 12 is preceded by a
            ' blank line, so it stands apart from the twelve rows above it.
            For zei = 0 To 12
                If zei = 12 Then PrintLine(tn, "")
                ' A positive flneigdeg fills the third column from gkmonth, and any other value
                ' fills it from ghhmonth. The header label stays the same either way. For example,
                ' flneigdeg = 30 selects gkmonth, while 0 or a negative value selects ghhmonth.
                If flneigdeg > 0 Then
                    ' Each radiation value goes through UniGX together with the month index,
                    ' stramonindex and the month's day count DaysPM(zei). Temperature goes through
                    ' UniTX with tempindex.
                    PrintLine(tn, monname(zei) & sc & _
                        UniGX(GlobalHorizontal(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                        UniGX(DhMonth(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                        UniGX(gkmonth(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                        UniTX(AirTemperature(zei), tempindex))
                Else
                    PrintLine(tn, monname(zei) & sc & _
                       UniGX(GlobalHorizontal(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                       UniGX(DhMonth(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                       UniGX(ghhmonth(zei), zei, stramonindex, DaysPM(zei)) & sc & _
                       UniTX(AirTemperature(zei), tempindex))
                End If
            Next

            PrintLine(tn, "")
            PrintLine(tn, "================================================================================")
            PrintLine(tn, "")
            PrintLine(tn, translate("Leg_Legende"))
            PrintLine(tn, "")

            ' Legend texts come from translateX. The Gh and Dh legend lines below are identical in
            ' both branches.
            Dim ta_st = translateX("chk_Lufttemp")
            Dim gh_hor_st = translateX("Leg_H_Ghhor")
            Dim gh_st = translateX("Leg_H_Gh")
            Dim gk_hor_st = translateX("Leg_H_Gkhor")
            Dim gk_st = translateX("Leg_H_Gk")
            Dim dh_st = translateX("Leg_H_Dh")
            ' With shf set, the third column is described with gk_hor_st, otherwise with gk_st.
            ' TAB(12) starts every description at the same column, so the labels line up.
            If shf Then
                PrintLine(tn, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(12), gh_st)
                PrintLine(tn, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(12), dh_st)
                PrintLine(tn, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(12), gk_hor_st)
            Else
                PrintLine(tn, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(12), gh_st)
                PrintLine(tn, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(12), dh_st)
                PrintLine(tn, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(12), gk_st)
            End If

            PrintLine(tn, TAB(0), "Ta:", TAB(12), ta_st)

            PrintLine(tn, "")

            ' tmpst is printed right after Menue_Bezeichnung, so whatever text that call leaves in
            ' it heads the unit line.
            tmpst = "Strahlungin"
            Call Menue_Bezeichnung(tmpst)
            PrintLine(tn, tmpst & "  [kWh/m²]")

            tmpst = "Temperaturin"
            Call Menue_Bezeichnung(tmpst)
            PrintLine(tn, tmpst & "  [°C]")


            ' Closing the file before onlyXstationSv means the table is complete on disk when that
            ' call receives the same file name.
            FileClose(tn)


            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, _
                imp_gh, UseImportedTemperature, _
                sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, _
                bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, _
                gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)


        Catch ex As Exception
            ' Only the message survives. The file number is closed and freed, then a new Exception
            ' carrying that text is thrown in place of the original exception type.
            Dim ext1 As String = ex.Message
            FileClose(tn)

            Throw New Exception(ext1)


        End Try

    End Sub

    ''' <summary>
    ''' Writes an hourly file of Ta, a radiation value, FF and RH, one line per hour for every day
    ''' of the twelve months, after Header writes the leading block. With DaysPM summing to 365,
    ''' this gives 8760 data lines.
    ''' </summary>
    Public Sub TPVSolOutput( _
        ByVal hoursavename As String, _
        ByVal shf As Boolean, ByVal formattyp As Int16, _
        ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Int16, ByVal paramx As ParameterSet, ByVal strahlindex As Int16)
        Dim monz As Int16
        Dim stunz As Int16
        Dim tn As Int16
        Dim tmpst As String
        Dim sc As String = vbTab
        Try
            tn = FreeFile()
            FileOpen(tn, hoursavename, OpenMode.Output)
            Call Header(tn, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)

            ' The column header is fixed: the radiation column is labelled Gh even when shf makes
            ' it carry Gkh.
            tmpst = "Ta" & sc & "Gh" & sc & "FF" & sc & "RH"
            PrintLine(tn, tmpst)

            ' shf chooses the radiation source: Gkh when set, Gh otherwise. The two loops are
            ' otherwise identical, so any change to the row layout must be made in both.
            If shf Then
                For monz = 0 To 11
                    ' tagz and dofy are not local to this method. The loops write shared
                    ' variables, which keep the values of the last day written after return.
                    For tagz = 0 To DaysPM(monz) - 1
                        ' dofy is the day within the month plus the value tnr gives for month monz
                        ' + 1. For example, the second day of March has monz = 2 and tagz = 1, so
                        ' dofy = 1 + tnr(3, sy(3)).
                        dofy = tagz + tnr(monz + 1, sy(monz + 1))
                        For stunz = 0 To 23
                            ' Format with "0" writes radiation as a whole number, so 512.6 becomes
                            ' 513. Temperature, wind and humidity go through KoTrm with 1.
                            tmpst = _
                                KoTrm(ta(dofy, stunz), 1) & sc & _
                                Format(Gkh(dofy, stunz), "0") & sc & _
                                KoTrm(ff(dofy, stunz), 1) & sc & _
                                KoTrm(rh(dofy, stunz), 1)

                            PrintLine(tn, tmpst)
                        Next
                    Next
                Next
            Else
                For monz = 0 To 11
                    For tagz = 0 To DaysPM(monz) - 1
                        dofy = tagz + tnr(monz + 1, sy(monz + 1))
                        For stunz = 0 To 23
                            tmpst = _
                                KoTrm(ta(dofy, stunz), 1) & sc & _
                                Format(Gh(dofy, stunz), "0") & sc & _
                                KoTrm(ff(dofy, stunz), 1) & sc & _
                                KoTrm(rh(dofy, stunz), 1)

                            PrintLine(tn, tmpst)
                        Next
                    Next
                Next
            End If

            FileClose(tn)
        Catch ex As Exception
            Dim ext1 As String = ex.Message
            FileClose(tn)
            Throw New Exception(ext1)

        End Try

    End Sub

    ''' <summary>
    ''' Writes a semicolon-separated monthly file of Ta, Gh, FF and RH for indices 0 to 12, with a
    ''' unit row and a legend. Unlike the tab-separated monthly writers, it prints no comment block.
    ''' </summary>
    Public Sub TPVSolOutMon( _
        ByVal stramonindex As Int16, _
        ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, _
        ByVal monsavename As String _
        )
        Dim monz As Int16
        Dim tn As Int16

        Try
            tn = FreeFile()
            FileOpen(tn, monsavename, OpenMode.Output)
            ' SetBeginEndSign again precedes the header row that is built from HeaderPrefix and
            ' HorizontalSuffix.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Each field and each ";" is a separate PrintLine argument, so the semicolons are
            ' printed as items of their own between the values.
            PrintLine(tn, monname(13), ";", _
                "Ta", ";", _
                HeaderPrefix & "Gh" & HorizontalSuffix, ";", _
                "FF", ";", _
                "RH")
            ' The unit row starts with an empty item so that its units sit under the data columns
            ' rather than under the label column.
            PrintLine(tn, "", ";", _
                "[C]", ";", _
                "[W/m2]", ";", _
                "[m/s]", ";", _
                "[%]")

            ' shf selects ghhmonth for the radiation column, otherwise GlobalHorizontal. Unlike
            ' the tab-separated writers, no blank line precedes the row at index 12.
            If shf Then
                For monz = 0 To 12

                    PrintLine(tn, monname(monz), ";", _
                      KoTrm(AirTemperature(monz), 1), ";", _
                      Format(ghhmonth(monz), "0"), ";", _
                      KoTrm(WindSpeed(monz), 1), ";", _
                      KoTrm(RelativeHumidity(monz), 1))

                Next
            Else
                For monz = 0 To 12

                    PrintLine(tn, monname(monz), ";", _
                    KoTrm(AirTemperature(monz), 1), ";", _
                    Format(GlobalHorizontal(monz), "0"), ";", _
                    KoTrm(WindSpeed(monz), 1), ";", _
                    KoTrm(RelativeHumidity(monz), 1))

                Next
            End If

            PrintLine(tn, "")
            PrintLine(tn, translateX("Leg_Legende"))

            Dim gh_st = translateX("Leg_G_Gh")
            Dim gh_hor_st = translateX("Leg_G_Ghhor")
            Dim ta_st = translateX("chk_Lufttemp")
            Dim ff_st = translateX("chk_Windg")
            Dim rh_st = translateX("chk_RH")


            ' Legend entries follow the same label, semicolon, text pattern as the data rows. The
            ' Gh entry comes last, and its text depends on shf.
            PrintLine(tn, "Ta" & ":", ";", ta_st)
            PrintLine(tn, "FF" & ":", ";", ff_st)
            PrintLine(tn, "RH" & ":", ";", rh_st)

            If shf Then
                PrintLine(tn, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gh_hor_st)
            Else
                PrintLine(tn, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gh_st)
            End If

            FileClose(tn)
        Catch ex As Exception
            Dim ext1 As String = ex.Message
            FileClose(tn)
            Throw New Exception(ext1)

        End Try

    End Sub


    ''' <summary>
    ''' Tab-separated monthly counterpart of TPVSolOutMon. It writes a comment block from
    ''' SetHorMaxComm, a header, thirteen rows with a blank line before index 12, a legend and unit
    ''' lines, then calls onlyXstationSv on the closed file.
    ''' </summary>
    Public Sub TPVSolMonSave( _
       ByVal monsavename As String, _
       ByVal drynr As Int64, ByVal stramonindex As Int16, _
       ByVal tempindex As Int16, _
       ByVal sname As String, ByVal NStatghFlag As Int16, ByVal NStatTaFlag As Int16, ByVal NStatTdFlag As Int16, ByVal NStatRRFlag As Int16, ByVal NStatFFFlag As Int16, ByVal NStatSdFlag As Int16, ByVal NStatRdFlag As Int16, _
       ByVal flneigdeg As Int16, ByVal flazideg As Int16, _
       ByVal nr_cold_days As Int16, ByVal nr_hot_days As Int16, ByVal phpp_means_hot As Int16, ByVal phpp_means_cold As Int16, ByVal Prn_Strahlungsregion As String, _
       ByVal ta_extra As Int16, ByVal gh_extra As Int16, _
       ByVal randomseed As Int16, ByVal phpp_runs As Int16, _
       ByVal imp_gh As Int16, ByVal taimp As Int16, ByVal sindex As String, _
       ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, _
       ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Int16, _
       ByVal formattyp As Int16, ByVal styp As Int16, ByVal period_adaption As Int16, ByVal period_adaptionR As Int16, ByVal gen_variante As Int16, ByVal tempvariante As Int16, ByVal diffuse_model As Int16 _
       )
        Dim tn As Int16
        Dim zei As Int16
        Dim sc As String = vbTab
        Dim tmpst As String

        Dim ta_st As String
        Dim gh_st As String
        Dim ff_st As String
        Dim rh_st As String
        Dim gh_hor_st As String

        Try
            tn = FreeFile()
            FileOpen(tn, monsavename, OpenMode.Output)

            Call SetHorMaxComm(tn, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, _
               Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' There is no unit row under this header. Units appear instead in the lines after the
            ' legend.
            PrintLine(tn, monname(13) & sc & _
                "Ta" & sc & _
                HeaderPrefix & "Gh" & HorizontalSuffix & sc & _
                "FF" & sc & _
                "RH")
            PrintLine(tn, "")

            ' shf picks ghhmonth or GlobalHorizontal for the Gh column, exactly as in
            ' TPVSolOutMon.
            If shf Then
                For zei = 0 To 12


                    If zei = 12 Then PrintLine(tn, "")
                    PrintLine(tn, monname(zei) & sc & _
                    KoTrm(AirTemperature(zei), 1) & sc & _
                    Format(ghhmonth(zei), "0") & sc & _
                    KoTrm(WindSpeed(zei), 1) & sc & _
                    KoTrm(RelativeHumidity(zei), 1))
                Next
            Else
                For zei = 0 To 12

                    If zei = 12 Then PrintLine(tn, "")
                    PrintLine(tn, monname(zei) & sc & _
                       KoTrm(AirTemperature(zei), 1) & sc & _
                       Format(GlobalHorizontal(zei), "0") & sc & _
                       KoTrm(WindSpeed(zei), 1) & sc & _
                       KoTrm(RelativeHumidity(zei), 1))
                Next
            End If

            PrintLine(tn, "")
            PrintLine(tn, "================================================================================")
            PrintLine(tn, "")
            PrintLine(tn, translate("Leg_Legende"))


            gh_st = translateX("Leg_G_Gh")
            gh_hor_st = translateX("Leg_G_Ghhor")
            ta_st = translateX("chk_Lufttemp")
            ff_st = translateX("chk_Windg")
            rh_st = translateX("chk_RH")

            PrintLine(tn, "")

            ' TAB(0) and TAB(12) place each label at the line start and its description at a fixed
            ' column.
            PrintLine(tn, TAB(0), "Ta:", TAB(12), ta_st)
            PrintLine(tn, TAB(0), "FF:", TAB(12), ff_st)
            PrintLine(tn, TAB(0), "RH:", TAB(12), rh_st)

            If shf Then

                PrintLine(tn, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), gh_hor_st)
            Else

                PrintLine(tn, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(12), gh_st)
            End If

            PrintLine(tn, "")

            ' Radiation is labelled in W/m² here, whereas StOpMonsave labels its radiation in
            ' kWh/m².
            tmpst = "Strahlungin"
            Call Menue_Bezeichnung(tmpst)
            PrintLine(tn, tmpst & "  [W/m²]")

            tmpst = "Temperaturin"
            Call Menue_Bezeichnung(tmpst)
            PrintLine(tn, tmpst & "  [°C]")

            tmpst = "Windgeschwin"
            Call Menue_Bezeichnung(tmpst)
            PrintLine(tn, tmpst & "  [m/s]")

            FileClose(tn)

            ' Called after FileClose with the same argument list that StOpMonsave passes, so both
            ' monthly files get the same follow-up step.
            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim ext1 As String = ex.Message
            FileClose(tn)
            Throw New Exception(ext1)

        End Try
    End Sub


    ''' <summary>
    ''' Writes an hourly UV table. Each row holds month, day, hour and a running hour count,
    ''' followed by Gh, Dh, Ta, the gcuva, gcuvb, gcuve, Guva, guvb and guve values, a
    ''' tilt-dependent pair and a UV index column.
    ''' </summary>
    Public Sub Spectraloutput( _
    ByVal hoursavename As String, _
    ByVal shf As Boolean, ByVal formattyp As Int16, _
    ByVal sname As String, ByVal flneigdeg As Single, ByVal flazideg As Single, ByVal useranz As Int16, ByVal paramx As ParameterSet, ByVal strahlindex As Int16)

        Dim monz As Int16
        Dim stunz As Int16
        Dim tn As Int16
        Dim tmpst As String
        Dim sc As String = vbTab
        Dim ktmpst As String
        Dim caption As String

        Try
            tn = FreeFile()
            FileOpen(tn, hoursavename, OpenMode.Output)


            ' HourIndex is reset before counting so that the hy column starts at 1 in every file,
            ' whatever earlier calls left in it.
            HourIndex = 0
            caption = "m" & sc & "d" & sc & "h" & sc & "hy"
            tmpst = caption & sc & _
              "G_Gh" & sc & _
              "G_Dh" & sc & _
              "Ta" & sc & _
              "UVAc" & sc & _
              "UVBc" & sc & _
              "UVEc" & sc & _
              "UVA" & sc & _
              "UVB" & sc & _
              "UVE"

            ' The header, unit row and data rows must make the same tilt choice. A positive
            ' flneigdeg adds the inclined pair guvi and guvib, otherwise the diffuse pair duva and
            ' duvb.
            If flneigdeg > 0 Then
                tmpst = tmpst & sc & _
                  "UVA incl" & sc & _
                  "UVB incl"
            Else
                tmpst = tmpst & sc & _
                  "UVA diff" & sc & _
                  "UVB diff"
            End If

            tmpst = tmpst & sc & _
              "UV-Index"


            PrintLine(tn, tmpst)

            ktmpst = "[-]" & sc & "[-]" & sc & "[-]" & sc & "[-]"
            tmpst = ktmpst & sc & _
             "[W/m2]" & sc & _
             "[W/m2]" & sc & _
             "[C]" & sc & _
             "[W/m2]" & sc & _
             "[W/m2]" & sc & _
             "[W/m2]" & sc & _
             "[W/m2]" & sc & _
             "[W/m2]" & sc & _
             "[W/m2]"

            ' Both branches add two [W/m2] units, so the unit row keeps the same column count as
            ' the header for either pair.
            If flneigdeg > 0 Then
                tmpst = tmpst & sc & _
                  "[W/m2]" & sc & _
                  "[W/m2]"
            Else
                tmpst = tmpst & sc & _
                  "[W/m2]" & sc & _
                  "[W/m2]"
            End If

            tmpst = tmpst & sc & _
              "[-]"
            PrintLine(tn, tmpst)

            For monz = 0 To 11
                For tagz = 0 To DaysPM(monz) - 1
                    dofy = tagz + tnr(monz + 1, sy(monz + 1))
                    ' ktmpst holds the 1-based month and day, each followed by a tab. It is built
                    ' once per day and prefixed to all 24 hour lines. For example, monz = 1 and
                    ' tagz = 4 give 2, tab, 5, tab.
                    ktmpst = (monz + 1) & sc & (tagz + 1) & sc


                    For stunz = 0 To 23
                        ' HourIndex counts every hour written across the year. With DaysPM summing
                        ' to 365, the last row reads 8760.
                        HourIndex = HourIndex + 1
                        ' The hour is written 1-based through stunz + 1, so a day's hours run from
                        ' 1 to 24. UVA and UVB values use KoTrm with 2, while gcuve and guve use
                        ' 3.
                        tmpst = ktmpst & (stunz + 1) & sc & HourIndex & sc & _
                                Format(Gh(dofy, stunz), "0") & sc & _
                                Format(dh(dofy, stunz), "0") & sc & _
                                KoTrm(ta(dofy, stunz), 1) & sc & _
                                KoTrm(gcuva(dofy, stunz), 2) & sc & _
                                KoTrm(gcuvb(dofy, stunz), 2) & sc & _
                                KoTrm(gcuve(dofy, stunz), 3) & sc & _
                                KoTrm(Guva(dofy, stunz), 2) & sc & _
                                KoTrm(guvb(dofy, stunz), 2) & sc & _
                                KoTrm(guve(dofy, stunz), 3)
                        If flneigdeg > 0 Then
                            tmpst = tmpst & sc & _
                              KoTrm(guvi(dofy, stunz), 2) & sc & _
                              KoTrm(guvib(dofy, stunz), 2)
                        Else
                            tmpst = tmpst & sc & _
                              KoTrm(duva(dofy, stunz), 2) & sc & _
                              KoTrm(duvb(dofy, stunz), 2)
                        End If
                        ' The UV-Index column is guve multiplied by 40. For example, guve = 0.15
                        ' gives 6.0, which is then passed to KoTrm with 1.
                        tmpst = tmpst & sc & _
                          KoTrm(guve(dofy, stunz) * 40, 1)

                        PrintLine(tn, tmpst)
                    Next
                Next
            Next

            ' The file is closed only after all 12 months have been written. Any earlier failure
            ' reaches the Catch block, which closes the same file number.
            FileClose(tn)
        Catch ex As Exception
            Dim ext1 As String = ex.Message
            FileClose(tn)
            Throw New Exception(ext1)

        End Try
    End Sub

End Module
