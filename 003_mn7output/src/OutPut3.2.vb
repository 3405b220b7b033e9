' Exports the module's monthly radiation and air-temperature arrays to text files in two layouts:
' a tab-separated table and a semicolon-separated one. Both routines run in the same order. They
' claim a free file number, write a parameter block, call SetBeginEndSign, then write a column
' header, twelve month rows (indices 0 to 11), a blank line and a summary row at index 12. A
' localized legend and unit lines follow, then the file is closed and its name is passed to
' onlyXstationSv. Cell values come from shared arrays formatted by UniGX and UniTX, and labels
' come from monname and Menue_Bezeichnung.
Imports ModelData
Partial Module OutPut3 'Split classes (partial extension) - because of too big Files are not supported by VB6 Editor


#Region "Declarations"

#End Region

#Region "Export Monatswerte"

    ''' <summary>
    ''' Writes the tab-separated monthly table to monsavename, replacing any existing file because
    ''' it opens in Output mode. Two inputs choose among four column layouts. flneigdeg &lt;= 0
    ''' means a horizontal layout and anything above 0 adds the Gk/Dk columns. shf picks the
    ''' Bmh-based or Bm-based beam column and, for the horizontal case, adds the ghh/dhh columns.
    ''' Several parameters are forwarded unchanged to SetHorMaxComm and onlyXstationSv rather than
    ''' used here.
    ''' </summary>
    Public Sub StandardMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                               ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, diffuse_model As Long)
        ' Declared before Try so the Catch block can still reach the file number and close it.
        Dim PMc0, Monat As Short
        Try
            ' Export Standardseitig
            Dim tabSign As String = vbTab

            ' FreeFile returns a file number not currently in use, so this routine does not
            ' collide with other open handles.
            PMc0 = FreeFile()
            FileOpen(PMc0, monsavename, OpenMode.Output)

            ' The parameter block goes to the file before the table. The temperature-import
            ' argument is the module-level UseImportedTemperature converted with CShort, not the
            ' taimp parameter.
            SetHorMaxComm(PMc0, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Runs before any header or row text is built, using the same stramonindex and flag
            ' values that shape the output below.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The header must keep the same column count and order as the rows written in the
            ' loop. For flneigdeg = 0 with shf True there are six columns: Gh, Dh, the second Gh
            ' and Dh pair, Bn and Ta. With shf False there are four: Gh, Dh, Bn and Ta.
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(PMc0, monname(13) & tabSign & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tabSign & HeaderPrefix & "Dh" & DhSuffix & tabSign & HeaderPrefix & "Gh" & HorizontalSuffix & tabSign & HeaderPrefix & "Dh" & HorizontalSuffixDh & tabSign & HeaderPrefix & "Bn" & HorizontalSuffix & tabSign & "Ta")
                Else
                    PrintLine(PMc0, monname(13) & tabSign & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tabSign & HeaderPrefix & "Dh" & DhSuffix & tabSign & HeaderPrefix & "Bn" & _horizontalSuffixAlt & tabSign & "Ta")
                End If
            Else
                ' In the tilted case the header is the same whether shf is True or False. Only the
                ' data source for the Bn column changes in the rows.
                PrintLine(PMc0, monname(13) & tabSign & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tabSign & HeaderPrefix & "Dh" & DhSuffix & tabSign & HeaderPrefix & "Gk" & HorizontalSuffix & tabSign & HeaderPrefix & "Dk" & HorizontalSuffixDh & tabSign & HeaderPrefix & "Bn" & HorizontalSuffix & tabSign & "Ta")
            End If

            ' A blank line separates the header from the month rows.
            PrintLine(PMc0, "")
            'Werte Berechnen
            For Monat = 0 To 11
                ' This mirrors the header branches case by case. The first cell is monname(Monat),
                ' each radiation cell is UniGX(value, Monat, stramonindex, DaysPM(Monat)), and the
                ' last cell is UniTX of the air temperature with tempindex.
                If flneigdeg <= 0 Then
                    If shf = True Then
                        PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(ghhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(dhhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                    Else
                        PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                    End If
                Else
                    ' With shf True the beam column reads BmhMonth, otherwise BmMonth. The Gk and
                    ' Dk columns appear in both branches.
                    If shf = True Then
                        PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(gkmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DkMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                    Else
                        PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(gkmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DkMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                    End If
                End If
            Next Monat

            ' After a blank line, index 12 is written with the same layout as a month row.
            ' monname, DaysPM and every value array must therefore hold at least 13 entries. For
            ' example, DaysPM(12) and GlobalHorizontal(12) are read here.
            PrintLine(PMc0, "")
            Monat = 12
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(ghhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(dhhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                Else
                    PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                End If
            Else
                If shf = True Then
                    PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(gkmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DkMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                Else
                    PrintLine(PMc0, monname(Monat) & tabSign & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(gkmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(DkMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & tabSign & UniTX(AirTemperature(Monat), tempindex))
                End If
            End If

            ' A blank line separates the table from the legend.
            PrintLine(PMc0, "")

            ' Each key string goes through Menue_Bezeichnung before it is printed. Whatever that
            ' routine leaves in the variable is the text written, so the legend follows the
            ' current language setting.
            Dim ErgText As String = "Leg_Legende"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, ErgText)
            PrintLine(PMc0, "")

            ' All legend texts are looked up up front, even those the chosen layout will not
            ' print. The branches below then only select among them.
            Dim ErgTextTa As String = "chk_Lufttemp"
            Menue_Bezeichnung(ErgTextTa)
            Dim ErgTextGhHor As String = "Leg_H_Ghhor"
            Menue_Bezeichnung(ErgTextGhHor)
            Dim ErgTextDhHor As String = "Leg_H_Dhhor"
            Menue_Bezeichnung(ErgTextDhHor)
            Dim ErgTextGh As String = "Leg_H_Gh"
            Menue_Bezeichnung(ErgTextGh)
            Dim ErgTextDh As String = "Leg_H_Dh"
            Menue_Bezeichnung(ErgTextDh)
            Dim ErgTextBnHor As String = "Leg_H_Bnhor"
            Menue_Bezeichnung(ErgTextBnHor)
            Dim ErgTextBn As String = "Leg_H_Bn"
            Menue_Bezeichnung(ErgTextBn)
            Dim ErgTextGkHor As String = "Leg_H_Gkhor"
            Menue_Bezeichnung(ErgTextGkHor)
            Dim ErgTextDkHor As String = "Leg_H_Dkhor"
            Menue_Bezeichnung(ErgTextDkHor)
            Dim ErgTextGk As String = "Leg_H_Gk"
            Menue_Bezeichnung(ErgTextGk)
            Dim ErgTextDk As String = "Leg_H_Dk"
            Menue_Bezeichnung(ErgTextDk)
            ' TAB(0) starts the label at the left margin and TAB(10) aligns every description at
            ' column 10. The Gh and Dh entries are written for every layout because those two
            ' columns are always present.
            PrintLine(PMc0, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), ErgTextGh)
            PrintLine(PMc0, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(10), ErgTextDh)
            ' The legend uses the same flneigdeg and shf branching as the table, so it names the
            ' columns the file actually contains.
            If flneigdeg <= 0 Then
                If shf = True Then
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), ErgTextGhHor)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), ErgTextDhHor)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), ErgTextBnHor)
                Else
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & _horizontalSuffixAlt & ":", TAB(10), ErgTextBn)
                End If
            Else
                ' Unlike the tilted header, the tilted legend changes with shf. With shf True it
                ' uses the horizontal descriptions for Gk, Dk and Bn, and with shf False the plain
                ' ones.
                If shf = True Then
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(10), ErgTextGkHor)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Dk" & HorizontalSuffix & ":", TAB(10), ErgTextDkHor)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), ErgTextBnHor)
                Else
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Gk" & HorizontalSuffix & ":", TAB(10), ErgTextGk)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Dk" & HorizontalSuffix & ":", TAB(10), ErgTextDk)
                    PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), ErgTextBn)
                End If
            End If

            ' Ta is listed last in every layout, matching its position as the final column.
            PrintLine(PMc0, TAB(0), "Ta:", TAB(10), ErgTextTa)

            PrintLine(PMc0, "")

            ' The unit lines follow the legend: radiation in kWh/m² and temperature in °C, each
            ' after its localized label.
            ErgText = "Strahlungin"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, ErgText & "  [kWh/m²]")
            ErgText = "Temperaturin"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, (ErgText & "  [°C]"))

            ' Closing flushes all written lines before the file name is handed on to
            ' onlyXstationSv.
            FileClose(PMc0)

            ' onlyXstationSv receives the file name, not the handle, together with the quality,
            ' flag and period parameters. The first argument is always 1 here.
            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch msg As Exception
            ' Only the message text survives. The caller receives a plain Exception without the
            ' original exception type or stack trace.
            Dim errmsg As String = msg.Message
            ' Releases the file number before the error is rethrown, so a failed export does not
            ' leave the handle open.
            FileClose(PMc0)
            Throw New Exception(errmsg)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a semicolon-separated monthly table. Unlike StandardMonSave, the column layout
    ''' depends only on shf, and flneigdeg is just forwarded. With shf True the rows hold ghh, dhh
    ''' and Bmh values, and with shf False they hold GlobalHorizontal, Dh and Bm. Both layouts have
    ''' four columns including Ta. One parameter block is written before the table through
    ''' SetHorMaxComm1, and another after the unit lines through SetHorMaxComm.
    ''' </summary>
    Public Sub AlrarioMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal ghimp As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                            ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, diffuse_model As Long)
        ' Declared outside Try so the Catch block can close the file number.
        Dim PMc0, Monat As Short
        Try
            ' Export Standardseitig
            Dim semic As String = ";"


            ' A fresh file number from FreeFile. Output mode truncates any existing file at
            ' monsavename.
            PMc0 = FreeFile()
            FileOpen(PMc0, monsavename, OpenMode.Output)

            ' The beginning of the file uses SetHorMaxComm1, while SetHorMaxComm is called near
            ' the end, before the file is closed. The gh-import argument passed here is imp_gh,
            ' not the ghimp parameter.
            SetHorMaxComm1(PMc0, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The header and every data row must switch on shf in the same way so the
            ' semicolon-separated columns line up.
            If shf = True Then
                PrintLine(PMc0, monname(13) & semic & HeaderPrefix & "Gh" & HorizontalSuffix & semic & HeaderPrefix & "Dh" & HorizontalSuffixDh & semic & HeaderPrefix & "Bn" & HorizontalSuffix & semic & "Ta")
            Else
                PrintLine(PMc0, monname(13) & semic & HeaderPrefix & "Gh" & _horizontalSuffixAlt & semic & HeaderPrefix & "Dh" & DhSuffix & semic & HeaderPrefix & "Bn" & _horizontalSuffixAlt & semic & "Ta")
            End If

            PrintLine(PMc0, "")
            'Werte Berechnen
            For Monat = 0 To 11
                ' Each row is monname(Monat), three UniGX radiation cells and one UniTX
                ' temperature cell, all separated by semicolons.
                If shf = True Then
                    PrintLine(PMc0, monname(Monat) & semic & UniGX(ghhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(dhhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniTX(AirTemperature(Monat), tempindex))
                Else
                    PrintLine(PMc0, monname(Monat) & semic & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniTX(AirTemperature(Monat), tempindex))
                End If
            Next Monat

            PrintLine(PMc0, "")
            ' Index 12 is written after a blank line using the same column choice as the month
            ' rows, so the arrays must reach index 12.
            Monat = 12
            If shf = True Then
                PrintLine(PMc0, monname(Monat) & semic & UniGX(ghhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(dhhmonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(BmhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniTX(AirTemperature(Monat), tempindex))
            Else
                PrintLine(PMc0, monname(Monat) & semic & UniGX(GlobalHorizontal(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(DhMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniGX(BmMonth(Monat), Monat, stramonindex, DaysPM(Monat)) & semic & UniTX(AirTemperature(Monat), tempindex))
            End If


            PrintLine(PMc0, "")

            ' The legend is built as in StandardMonSave, but without the Gk and Dk texts, because
            ' this layout never writes those columns.
            Dim ErgText As String = "Leg_Legende"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, ErgText)
            PrintLine(PMc0, "")

            Dim ErgTextTa As String = "chk_Lufttemp"
            Menue_Bezeichnung(ErgTextTa)
            Dim ErgTextGhHor As String = "Leg_H_Ghhor"
            Menue_Bezeichnung(ErgTextGhHor)
            Dim ErgTextDhHor As String = "Leg_H_Dhhor"
            Menue_Bezeichnung(ErgTextDhHor)
            Dim ErgTextGh As String = "Leg_H_Gh"
            Menue_Bezeichnung(ErgTextGh)
            Dim ErgTextDh As String = "Leg_H_Dh"
            Menue_Bezeichnung(ErgTextDh)
            Dim ErgTextBnHor As String = "Leg_H_Bnhor"
            Menue_Bezeichnung(ErgTextBnHor)
            Dim ErgTextBn As String = "Leg_H_Bn"
            Menue_Bezeichnung(ErgTextBn)
            ' The Gh and Dh entries with the alternate suffix are written whatever shf is. With
            ' shf True, three further horizontal entries follow.
            PrintLine(PMc0, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), ErgTextGh)
            PrintLine(PMc0, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(10), ErgTextDh)
            If shf = True Then
                PrintLine(PMc0, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), ErgTextGhHor)
                PrintLine(PMc0, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), ErgTextDhHor)
                PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), ErgTextBnHor)
            Else
                PrintLine(PMc0, TAB(0), HeaderPrefix & "Bn" & _horizontalSuffixAlt & ":", TAB(10), ErgTextBn)
            End If

            ' Ta closes the legend, matching the last column.
            PrintLine(PMc0, TAB(0), "Ta:", TAB(10), ErgTextTa)

            PrintLine(PMc0, "")

            ' The unit lines give radiation in kWh/m² and temperature in °C.
            ErgText = "Strahlungin"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, ErgText & "  [kWh/m²]")
            ErgText = "Temperaturin"
            Menue_Bezeichnung(ErgText)
            PrintLine(PMc0, ErgText & "  [°C]")

            ' A second parameter block is appended after the unit lines. The file therefore
            ' carries SetHorMaxComm1 output at the top and SetHorMaxComm output at the bottom.
            SetHorMaxComm(PMc0, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' The file must be closed, and so flushed, before onlyXstationSv is given its name.
            FileClose(PMc0)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch msg As Exception
            ' The error is passed on as a new Exception carrying only the message, after the file
            ' number has been released.
            Dim errmsg As String = msg.Message
            FileClose(PMc0)
            Throw New Exception(errmsg)
        End Try

    End Sub


#End Region

End Module
