Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

#Region "Export Monatswerte User"

    ''' <summary>
    ''' Writes the monthly file of the user-defined format (code 5): the comment block, a header
    ''' and a unit line for the parameters chosen in paramx, the twelve month rows, the yearly row
    ''' and the legend. Columns, units and values come from the same Compose routines as
    ''' UserOutMon, but with SaveTemp set, so every field is tab-separated. Station notes are then
    ''' added to the finished file through onlyXstationSv.
    ''' </summary>
    ''' <param name="useranz">Count of parameters selected by the user</param>
    ''' <param name="paramx">paramx.fd(i) is the column position of parameter i, 0 when not chosen</param>
    ''' <param name="WindIndex">unit of the wind speed column</param>
    Public Sub UserMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                           ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short,
                           ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet, ByVal WindIndex As Short)
        Dim Fnr As Short
        Dim line As String
        Dim SaveNr, i, anzlegspalt As Short

        ' With SaveTemp set, CountParam, ComposeUnitLine, ComposeMonLine and ComposeLegende join the
        ' fields with a tab instead of ";".
        SaveTemp = True
        Try
            Fnr = FreeFile()
            FileOpen(Fnr, monsavename, OpenMode.Output)

            SetHorMaxComm(Fnr, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Must run before CountParam, whose column names read HeaderPrefix and the suffix fields.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' output_m passes no pressure unit; DruckIndex holds the one read with the user format,
            ' the same value the preview receives.
            ComposeUnitLine(stramonindex, tempindex, WindIndex, DruckIndex, useranz, paramx)
            CountParam(useranz, stramonindex, paramx)

            PrintLine(Fnr, HeadLine(1))
            PrintLine(Fnr, UnitLine(1))
            PrintLine(Fnr, "")

            For SaveNr = 0 To 12
                ' A blank line sets the yearly row (index 12) apart from the months.
                If SaveNr = 12 Then PrintLine(Fnr, "")
                PrintLine(Fnr, ComposeMonLine(SaveNr, useranz, stramonindex, tempindex, WindIndex, shf, flneigdeg, paramx))
            Next

            PrintLine(Fnr, "")

            ' ComposeLegende prints the title and leaves the entries in LegLine(1 to anzlegspalt);
            ' LegLine(0) stays empty and gives the blank line under the title.
            anzlegspalt = CShort(ComposeLegende(Fnr, stramonindex, shf, shhf, shhif, ghmaxf, paramx))
            For i = 0 To anzlegspalt
                line = LegLine(i)
                If line.EndsWith(vbTab) Then line = Left(line, line.Length - 1) ' remove last tab
                PrintLine(Fnr, line)
            Next

            ' The file is closed first because onlyXstationSv is given the file name.
            FileClose(Fnr)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)
        Catch ex As Exception
            Dim errmsg As String = ex.Message
            FileClose(Fnr)
            Throw New Exception(errmsg)
        End Try

    End Sub

#End Region

End Module
