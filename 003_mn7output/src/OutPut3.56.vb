Imports ModelData.globaldefinitions

Partial Module OutPut3

#Region "Export Monatswerte 96"

    ''' <summary>
    ''' Writes the monthly file of code 96, the only file that code writes: the comment block, one
    ''' tab-separated table of Gh, Dh, Bn (monthly means in W/m2), Ta, RH, FF and sunshine
    ''' duration with a unit line, twelve month rows and the yearly row, then a translated legend.
    ''' Station notes are added to the finished file through onlyXstationSv.
    ''' </summary>
    ''' <param name="shfgt5">sunshine duration with the horizon (sdich) is written</param>
    Public Sub output_bravarex_monsave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                                       ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short, ByVal shfgt5 As Boolean)
        Dim fnr As Short
        Dim n As Short
        Dim tb As String = vbTab
        Dim sdx As Single
        Dim x As String

        Try
            fnr = FreeFile()
            FileOpen(fnr, monsavename, OpenMode.Output)

            SetHorMaxComm(fnr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)
            ' Runs before the header, which reads HeaderPrefix and the suffix fields.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' shf picks the radiation arrays (ghhmonth, dhhmonth, BmhMonth or GlobalHorizontal,
            ' DhMonth, BmMonth) and the suffixes; shfgt5 alone picks the sunshine column.
            If shf Then
                x = monname(13) & tb & HeaderPrefix & "Gh" & HorizontalSuffix & tb & HeaderPrefix & "Dh" & HorizontalSuffixDh & tb & HeaderPrefix & "Bn" & HorizontalSuffix
            Else
                x = monname(13) & tb & HeaderPrefix & "Gh" & _horizontalSuffixAlt & tb & HeaderPrefix & "Dh" & DhSuffix & tb & HeaderPrefix & "Bn" & _horizontalSuffixAlt
            End If
            If shfgt5 Then
                x = x & tb & "Ta" & tb & "RH" & tb & "FF" & tb & "Sdhor"
            Else
                x = x & tb & "Ta" & tb & "RH" & tb & "FF" & tb & "Sd"
            End If
            PrintLine(fnr, x)
            ' Code 96 always runs with the W/m2 and degree C indexes, so the values are written as
            ' stored, like the other W/m2 layouts (codes 8 and 99).
            PrintLine(fnr, tb & "[W/m2]" & tb & "[W/m2]" & tb & "[W/m2]" & tb & "[C]" & tb & "[%]" & tb & "[m/s]" & tb & "[h]")
            PrintLine(fnr, "")

            For n = 0 To 12
                ' A blank line sets the yearly row apart from the months.
                If n = 12 Then PrintLine(fnr, "")

                ' Sunshine: sdich with shfgt5, else sdi when styp is 1 and drynr is below 23,
                ' otherwise sdic.
                If shfgt5 Then
                    sdx = sdich(n)
                ElseIf styp = 1 And drynr < 23 Then
                    sdx = sdi(n)
                Else
                    sdx = sdic(n)
                End If

                If shf Then
                    x = monname(n) & tb & Format(ghhmonth(n), "0") & tb & Format(dhhmonth(n), "0") & tb & Format(BmhMonth(n), "0")
                Else
                    x = monname(n) & tb & Format(GlobalHorizontal(n), "0") & tb & Format(DhMonth(n), "0") & tb & Format(BmMonth(n), "0")
                End If
                x = x & tb & KoTrm(AirTemperature(n), 1) & tb & Format(RelativeHumidity(n), "0") & tb & KoTrm(WindSpeed(n), 1) & tb & Format(sdx, "0")
                PrintLine(fnr, x)
            Next

            PrintLine(fnr, "")
            PrintLine(fnr, translateX("Leg_Legende"))
            PrintLine(fnr, "")

            ' Legend labels at column 0 and texts at column 10, as in the other monthly files. The
            ' radiation texts are the H_ (energy) or G_ (mean irradiance) ones, after HeaderPrefix.
            If shf Then
                PrintLine(fnr, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Ghhor"))
                PrintLine(fnr, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Dhhor"))
                PrintLine(fnr, TAB(0), HeaderPrefix & "Bn" & HorizontalSuffix & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Bnhor"))
            Else
                PrintLine(fnr, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Gh"))
                PrintLine(fnr, TAB(0), HeaderPrefix & "Dh" & DhSuffix & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Dh"))
                PrintLine(fnr, TAB(0), HeaderPrefix & "Bn" & _horizontalSuffixAlt & ":", TAB(10), translateX("Leg_" & HeaderPrefix & "Bn"))
            End If
            PrintLine(fnr, TAB(0), "Ta:", TAB(10), translateX("chk_Lufttemp"))
            PrintLine(fnr, TAB(0), "RH:", TAB(10), translateX("chk_RH"))
            PrintLine(fnr, TAB(0), "FF:", TAB(10), translateX("chk_Windg"))
            PrintLine(fnr, TAB(0), "Sd:", TAB(10), translateX("param_Sd"))

            ' The file is closed first because onlyXstationSv is given the file name.
            FileClose(fnr)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim errmsg As String = ex.Message
            FileClose(fnr)
            Throw New Exception(errmsg)
        End Try

    End Sub

#End Region

End Module
