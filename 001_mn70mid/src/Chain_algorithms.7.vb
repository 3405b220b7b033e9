' Fetches site weather data into the shared ModelData.globaldefinitions state, runs the
' calculation chain chosen by Formattyp, and derives quality estimates for the interpolated
' radiation, temperature, beam and tilted-plane values. calculate_min_pvscout unpacks one returned
' matrix into many global arrays and scalars. Interpolation_quality reads values of the kind that
' routine stores, such as NearestStationGh, NearestStationTa and gh_qualityM. Calculate2 calls
' Interpolation_quality between the main calculation and the output step, so the output sees the
' quality figures. reset_params fills the hourly arrays with the -999 missing marker before new
' data is loaded.
Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.CompilerServices
Imports mn7_output

Partial Public Module Chain_algorithms

    ''' <summary>
    ''' Gets the weather matrix from get_meteo_pvscout and spreads it into globals by fixed row and
    ''' column positions. Column 1231 holds the error code and thirteen-entry blocks, and row 167
    ''' holds daily series and scalar results.
    ''' </summary>
    Public Sub calculate_min_pvscout()
        Dim meteoX As New ModelData.mnd_class1.f1232_168s
        Dim horiname As String
        ' An empty horizon name is replaced by the "-999" marker, so the callee never receives an
        ' empty string.
        If ModelData.globaldefinitions.horiname.Length > 0 Then
            horiname = ModelData.globaldefinitions.horiname
        Else
            horiname = "-999"
        End If
        Dim hi, dofy, dofm As Short

        Dim scenX_aux As Short
        scenX_aux = ModelData.globaldefinitions.scenX
        ' The scenario index is passed on only when at least one of the two period adaption
        ' settings is 2 or more; otherwise scenario 0 is requested.
        If ModelData.globaldefinitions.Period_Adaption < 2 And ModelData.globaldefinitions.Period_AdaptionR < 2 Then scenX_aux = 0
        meteoX = ModelData.mnd_module2.get_meteo_pvscout(CStr(ModelData.globaldefinitions.SIndex), ModelData.globaldefinitions.SName, ModelData.globaldefinitions.latitude, ModelData.globaldefinitions.longitude, ModelData.globaldefinitions.altitude, ModelData.globaldefinitions.IZZone, ModelData.globaldefinitions.lokal, ModelData.globaldefinitions.imp2, ModelData.globaldefinitions.datadir, ModelData.globaldefinitions.outputdir, ModelData.globaldefinitions.timesys, ModelData.globaldefinitions.SHHIF, ModelData.globaldefinitions.FlNeigDeg, ModelData.globaldefinitions.FlAziDeg, ModelData.globaldefinitions.Fix_Albedo, ModelData.globaldefinitions.STyp, ModelData.globaldefinitions.Formattyp, ModelData.globaldefinitions.TL_varied, ModelData.globaldefinitions.tli, horiname, scenX_aux, ModelData.globaldefinitions.Period_Adaption, ModelData.globaldefinitions.Period_AdaptionR, ModelData.globaldefinitions.Tilt_model, ModelData.globaldefinitions.diffuse_model, ModelData.globaldefinitions.gen_variante, ModelData.globaldefinitions.tempvariante, ModelData.globaldefinitions.Ta_WiMo, ModelData.globaldefinitions.Ta_SoMo, ModelData.globaldefinitions.Gh_WiMo, ModelData.globaldefinitions.Gh_SoMo, ModelData.globaldefinitions.Ta_extr, ModelData.globaldefinitions.gh_extr, ModelData.globaldefinitions.Ta_year, ModelData.globaldefinitions.Gh_year, ModelData.globaldefinitions.RandomSeed, ModelData.globaldefinitions.importfilename, ModelData.globaldefinitions.yearx, ModelData.globaldefinitions.IZRM, "<pvscout-access-key>")

        ' This read is outside the Try, so an undersized matrix throws here without touching
        ' NotPossFlag.
        ModelData.globaldefinitions.errorcode = meteoX.fd(0, 1231)
        Try
            ' Copies rows 0 to 166 and columns 0 to 1229 as they are. Row 167 and columns 1230 and
            ' 1231 are not copied into hist_schmiede.
            For hi = 0 To 166
                For dofy = 0 To 1229
                    ModelData.globaldefinitions.hist_schmiede(hi, dofy) = meteoX.fd(hi, dofy)
                Next dofy
            Next hi
            ' Each quantity in column 1231 occupies 13 consecutive rows, starting at rows 1, 14,
            ' 27 and so on. For example, dofm 2 reads ddi from row 3 and rdi from row 16.
            For dofm = 0 To 12
                ModelData.globaldefinitions.ddi(dofm) = meteoX.fd(1 + dofm, 1231)
                ModelData.globaldefinitions.rdi(dofm) = meteoX.fd(14 + dofm, 1231)
                ModelData.globaldefinitions.ghhmonth(dofm) = meteoX.fd(27 + dofm, 1231)
                ModelData.globaldefinitions.dhhmonth(dofm) = meteoX.fd(40 + dofm, 1231)
                ' The global radiation block is copied into three further globals, so ghi, ghmonth
                ' and ghhmonth start equal.
                ModelData.globaldefinitions.ghi(dofm) = ModelData.globaldefinitions.ghhmonth(dofm)
                ModelData.globaldefinitions.DhMonth(dofm) = ModelData.globaldefinitions.dhhmonth(dofm)
                ModelData.globaldefinitions.ghmonth(dofm) = ModelData.globaldefinitions.ghhmonth(dofm)
                ModelData.globaldefinitions.rri(dofm) = meteoX.fd(53 + dofm, 1231)
                ModelData.globaldefinitions.sdi(dofm) = meteoX.fd(66 + dofm, 1231)
                ModelData.globaldefinitions.ffi(dofm) = meteoX.fd(79 + dofm, 1231)
                ModelData.globaldefinitions.tti(dofm) = meteoX.fd(92 + dofm, 1231)
                ModelData.globaldefinitions.tamindm(dofm) = meteoX.fd(105 + dofm, 1231)
                ModelData.globaldefinitions.tamaxdm(dofm) = meteoX.fd(118 + dofm, 1231)
                ModelData.globaldefinitions.minti(dofm) = meteoX.fd(131 + dofm, 1231)
                ModelData.globaldefinitions.maxti(dofm) = meteoX.fd(144 + dofm, 1231)

            Next dofm
            ' Row 167 carries two daily series: columns 0 to 365 for ghdm and columns 370 to 735
            ' for taday.
            For hi = 0 To 365
                ModelData.globaldefinitions.ghdm(hi) = meteoX.fd(167, hi)
                ModelData.globaldefinitions.taday(hi) = meteoX.fd(167, hi + 370)

            Next hi
            ' Six station entries each follow, Gh in columns 900 to 905 and Ta in columns 906 to
            ' 911. Interpolation_quality uses entry 0 of each as the nearest station.
            For hi = 0 To 5
                ModelData.globaldefinitions.NearestStationGh(hi) = meteoX.fd(167, 900 + hi)
                ModelData.globaldefinitions.NearestStationTa(hi) = meteoX.fd(167, 906 + hi)
            Next hi

            ModelData.globaldefinitions.NStatGhFlag = meteoX.fd(167, 912)
            ModelData.globaldefinitions.NStatTaFlag = meteoX.fd(167, 913)
            ModelData.globaldefinitions.snowdaysMorning = meteoX.fd(167, 914)
            ModelData.globaldefinitions.snmax = meteoX.fd(167, 915)
            ' IZRM and IZZone were passed in as arguments and are now overwritten with the values
            ' returned in the matrix.
            ModelData.globaldefinitions.IZRM = meteoX.fd(167, 916)
            ModelData.globaldefinitions.IZZone = meteoX.fd(167, 917)

            ModelData.globaldefinitions.gh_trendM = meteoX.fd(167, 918)
            ModelData.globaldefinitions.gh_variabilityM = meteoX.fd(167, 919)
            ModelData.globaldefinitions.gh_qualityM = meteoX.fd(167, 920)
            ModelData.globaldefinitions.gh_endperiodM = meteoX.fd(167, 921)
            ModelData.globaldefinitions.gh_durationM = meteoX.fd(167, 922)
            ModelData.globaldefinitions.gh_dist_nearest_statsM = meteoX.fd(167, 923)

            ModelData.globaldefinitions.tt_dist_nearest_statsM = meteoX.fd(167, 924)
            ModelData.globaldefinitions.SHF = If((meteoX.fd(167, 925)) = 0, False, True)
            ' This line sets the final SHF value: only -1 gives True, and every other value,
            ' nonzero ones included, gives False.
            If meteoX.fd(167, 925) = -1 Then ModelData.globaldefinitions.SHF = True Else ModelData.globaldefinitions.SHF = False
        Catch e As Exception
            ' On failure the flag is cleared and a new plain Exception carrying only the message
            ' is thrown, so callers do not see the original exception type.
            ModelData.globaldefinitions.NotPossFlag = 0
            Throw New Exception(e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the calculation chain for the current Formattyp, then the shared post-steps, then
    ''' writes the preview output when NotPossFlag is 0.
    ''' </summary>
    Public Sub Calculate2(ByVal snamex As String)

        Try

            ' The table path is built by simple concatenation, so datadir must already end with a
            ' path separator.
            ModelData.globaldefinitions.CMTabName = ModelData.globaldefinitions.datadir & "cmtable.rdm"


            Select Case ModelData.globaldefinitions.Formattyp
                Case 10, 2, 11, 24, 29, 36, 97
                    calculate_h_4facades()
                Case 5, 96 'tilt, moving tilt
                    calculate_h_standard()
                    ' For formats 5 and 96, the moving-tilt step runs after the standard
                    ' calculation only when ParamX(32) or ParamX(38) is positive.
                    If ModelData.globaldefinitions.ParamX(32) > 0 Or ModelData.globaldefinitions.ParamX(38) > 0 Then
                        calculate_h_tiltmove()
                    End If
                Case 17
                    calculate_h_spectral()
                Case 28
                    calculate_h_standard()
                Case 95
                    calculate_h_etu()
                Case 98
                    calculate_min()
                Case 105
                    calculate_h_short()
                Case Else
                    calculate_h_standard()
            End Select

            ' Must run after the format-specific calculation and before output_prev, which
            ' receives the quality values it sets.
            Interpolation_quality()

            ' This list matches the formats routed to calculate_h_4facades above, so calc_gkhel
            ' runs only for those.
            If ModelData.globaldefinitions.Formattyp = 2 Or ModelData.globaldefinitions.Formattyp = 10 Or ModelData.globaldefinitions.Formattyp = 11 Or ModelData.globaldefinitions.Formattyp = 24 Or ModelData.globaldefinitions.Formattyp = 29 Or ModelData.globaldefinitions.Formattyp = 36 Or ModelData.globaldefinitions.Formattyp = 97 Then
                calc_gkhel()
            End If
            OutPut.phpp_lastwerte()
            mn_main_calc.heating_degree_days()
            calc_dynbil_monthlymeans()
            winddir_proportion_main()
            If ModelData.globaldefinitions.NotPossFlag = 0 Then

                Dim sumtmp As Object = 0
                Dim paramcheck As New ModelData.mnd_class1.ParameterSet
                paramcheck.Initialize()
                ' Copies the first 45 entries of ParamX into the parameter set handed to the
                ' output routine.
                For i = 0 To 44
                    paramcheck.fd(i) = ModelData.globaldefinitions.ParamX(i)
                Next


                ' Format 95 is renamed to 13 after its calculation. Output and any later reader of
                ' Formattyp therefore see 13, and a second call would no longer take the
                ' calculate_h_etu branch.
                If ModelData.globaldefinitions.Formattyp = 95 Then ModelData.globaldefinitions.Formattyp = 13

                ' Formats 24 and 36 produce no preview output here.
                If ModelData.globaldefinitions.Formattyp <> 24 And ModelData.globaldefinitions.Formattyp <> 36 Then
                    mn7_output.output_x.output_prev(ModelData.globaldefinitions.latitude, ModelData.globaldefinitions.longitude, ModelData.globaldefinitions.altitude, ModelData.globaldefinitions.Formattyp, ModelData.globaldefinitions.outputdir & "montemp.prn", ModelData.globaldefinitions.DRYNr, ModelData.globaldefinitions.StraMonIndex, ModelData.globaldefinitions.TempIndex, ModelData.globaldefinitions.SName, CType(ModelData.globaldefinitions.NStatGhFlag, Short), CType(ModelData.globaldefinitions.NStatTaFlag, Short), CType(ModelData.globaldefinitions.NStatTdFlag, Short), CType(ModelData.globaldefinitions.NStatRRFlag, Short), CType(ModelData.globaldefinitions.NStatFFFlag, Short), CType(ModelData.globaldefinitions.NStatSDFlag, Short), CType(ModelData.globaldefinitions.NStatRDFlag, Short), ModelData.globaldefinitions.FlNeigDeg, ModelData.globaldefinitions.FlAziDeg, ModelData.globaldefinitions.nr_cold_days, ModelData.globaldefinitions.nr_hot_days, CType(ModelData.globaldefinitions.phpp_means_hot, Short), CType(ModelData.globaldefinitions.phpp_means_cold, Short), ModelData.globaldefinitions.Prn_Strahlungsregion, ModelData.globaldefinitions.Ta_extr, ModelData.globaldefinitions.gh_extr, ModelData.globaldefinitions.RandomSeed, ModelData.globaldefinitions.phpp_runs, CType(ModelData.globaldefinitions.imp_gh, Short), CType(ModelData.globaldefinitions.imp_ta, Short), ModelData.globaldefinitions.SIndex, ModelData.globaldefinitions.bn_quality, ModelData.globaldefinitions.gh_quality_Ip, ModelData.globaldefinitions.gh_qualityM, ModelData.globaldefinitions.gh_variabilityM, ModelData.globaldefinitions.gk_quality, ModelData.globaldefinitions.tt_quality_Ip, ModelData.globaldefinitions.gh_trendM, ModelData.globaldefinitions.SHF, ModelData.globaldefinitions.SHHF, ModelData.globaldefinitions.SHHIF, ModelData.globaldefinitions.GhMaxF, ModelData.globaldefinitions.Fix_Albedo, ModelData.globaldefinitions.STyp, ModelData.globaldefinitions.Period_Adaption, ModelData.globaldefinitions.Period_AdaptionR, ModelData.globaldefinitions.Language, ModelData.globaldefinitions.yearx, ModelData.globaldefinitions.SHFGT5, ModelData.globaldefinitions.lokal, ModelData.globaldefinitions.snmax, ModelData.globaldefinitions.snowdaysMorning, ModelData.globaldefinitions.datadir, ModelData.globaldefinitions.cdhcrit, ModelData.globaldefinitions.hdhcrit_low, ModelData.globaldefinitions.hdhcrit_up, ModelData.globaldefinitions.phpp_type, ModelData.globaldefinitions.Ta_extr, ModelData.globaldefinitions.Ta_year, ModelData.globaldefinitions.WindIndex, ModelData.globaldefinitions.DruckIndex, ModelData.globaldefinitions.useranz, paramcheck, ModelData.globaldefinitions.SKuerzel, ModelData.globaldefinitions.taminsia, ModelData.globaldefinitions.IZZone, ModelData.globaldefinitions.IZRM)
                End If
                ' When extreme-year radiation or temperature was requested, SIF is cleared after
                ' output.
                If ModelData.globaldefinitions.gh_extr > 0 Or ModelData.globaldefinitions.Ta_extr > 0 Then ModelData.globaldefinitions.SIF = 0
            End If
        Catch e As Exception
            ModelData.globaldefinitions.NotPossFlag = 0
            Throw New Exception(e.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Marks all hourly weather arrays as missing, using -999 and 0 for wet, for each day of the
    ''' year built from DaysPM, tnr and sy. It clears the minute arrays only for format 98.
    ''' </summary>
    Public Sub reset_params()

        'Wetterdaten auf -999 setzen und Hilfsarrays fuer Berechnungen loeschen
        For mth = 0 To 11
            ' The loop variable here is the month; the global dofm below is the day
            ' within that month.
            ModelData.globaldefinitions.dpm = DaysPM(mth)
            ' The shared globals dofm, dofy and hi serve as loop counters, so after this routine
            ' they hold their last loop values, not whatever a caller had stored.
            For ModelData.globaldefinitions.dofm = 0 To ModelData.globaldefinitions.dpm - 1
                ' The day of year is the day within the month plus an offset looked up from tnr
                ' for that month and the sy entry.
                ModelData.globaldefinitions.dofy = ModelData.globaldefinitions.dofm + ModelData.globaldefinitions.tnr(mth + 1, ModelData.globaldefinitions.sy(mth + 1))
                For ModelData.globaldefinitions.hi = 0 To 23
                    ModelData.globaldefinitions.ta(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.td(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.rh(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.dh(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.Gh(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.rh(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.wet(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = 0
                    ModelData.globaldefinitions.epy(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.ffx(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    ModelData.globaldefinitions.tgrd(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi) = -999
                    If ModelData.globaldefinitions.Formattyp = 98 Then
                        For i = 0 To 59
                            ' Minute slots are indexed hour times 60 plus minute, so hour 2,
                            ' minute 5 clears slot 125.
                            ModelData.globaldefinitions.ghmi(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi * 60 + i) = 0
                            ModelData.globaldefinitions.dhmi(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi * 60 + i) = 0
                            ModelData.globaldefinitions.gkmi(ModelData.globaldefinitions.dofy, ModelData.globaldefinitions.hi * 60 + i) = 0
                        Next
                    End If
                Next ModelData.globaldefinitions.hi
                ModelData.globaldefinitions.taday(ModelData.globaldefinitions.dofy) = -999
            Next ModelData.globaldefinitions.dofm
            ' Each month's data year is reset to the current yearx.
            ModelData.globaldefinitions.ydry(mth) = ModelData.globaldefinitions.yearx
        Next mth

        ModelData.globaldefinitions.SGF = False

    End Sub

    ''' <summary>
    ''' Passes the current tilt and azimuth in degrees to SetPlane_main.
    ''' </summary>
    Sub check_orientation()

        SetPlane_main(ModelData.globaldefinitions.FlNeigDeg, ModelData.globaldefinitions.FlAziDeg)

    End Sub


    ''' <summary>
    ''' Derives gh_quality_Ip from nearest-station distance, blended with an albedo and latitude
    ''' term when the distance is large. It then combines this with gh_qualityM and derives
    ''' tt_quality_Ip, bn_quality and gk_quality.
    ''' </summary>
    Public Sub Interpolation_quality()

        Dim maxdist, altidist, dist As Single
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''' Interpolations-Qualitaet             '''
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim exceed As Single
        ''''' Genauigkeit Ip (interpoliert horizontal, entspricht Global)
        ''''' Sintfall
        Dim alb_quality As Single
        Dim i1 As Short
        Dim fivalue As Short
        ' Covers 1080 longitude by 372 latitude cells at 1/3 degree steps from 62 degrees south.
        Dim alb(0 To 1079, 0 To 371) As Single
        Dim gf, latIndex, lonIndex As Short
        ' Station distance is used only for STyp above 3; otherwise dist stays 0, which gives the
        ' best grade of 1.
        If ModelData.globaldefinitions.STyp > 3 Then dist = dist_wmo_site(ModelData.globaldefinitions.NearestStationGh(0)) Else dist = 0
        If dist < 2 Then ModelData.globaldefinitions.gh_quality_Ip = 1
        ' Distance bands map to fixed grades. For example, dist 50 falls in the 20 to 60 band and
        ' gives 5.4.
        If dist >= 2 And dist < 20 Then ModelData.globaldefinitions.gh_quality_Ip = 3.2
        If dist >= 20 And dist < 60 Then ModelData.globaldefinitions.gh_quality_Ip = 5.4
        If dist >= 60 And dist < 100 Then ModelData.globaldefinitions.gh_quality_Ip = 6.4
        If dist >= 100 And dist < 200 Then ModelData.globaldefinitions.gh_quality_Ip = 6.9
        If dist >= 200 And dist < 400 Then ModelData.globaldefinitions.gh_quality_Ip = 7.5
        If dist >= 400 And dist < 800 Then ModelData.globaldefinitions.gh_quality_Ip = 7.8
        If dist >= 800 Then ModelData.globaldefinitions.gh_quality_Ip = 8
        ' The albedo blend is applied only between 62 degrees south and 62 degrees north.
        ' Elsewhere the distance grade stands alone.
        If Abs(ModelData.globaldefinitions.latitude) < 62 Then
            ' Denser regions get shorter limits. Inside the first box, dist 30 lies between 10 and
            ' 50, so exceed = 1 - 20/40 = 0.5.
            If ModelData.globaldefinitions.latitude > 27 And ModelData.globaldefinitions.latitude < 63 And ModelData.globaldefinitions.longitude > -19 And ModelData.globaldefinitions.longitude < 30 Then
                maxdist = 10
                altidist = 50
            ElseIf ModelData.globaldefinitions.latitude > -62 And ModelData.globaldefinitions.latitude < 62 And ModelData.globaldefinitions.longitude > -50 And ModelData.globaldefinitions.longitude < 50 Then
                maxdist = 20
                altidist = 100
            Else
                maxdist = 30
                altidist = 200
            End If
            If dist <= maxdist Then
                exceed = 1
            ElseIf dist > maxdist And dist < altidist Then
                exceed = 1 - (dist - maxdist) / (altidist - maxdist)
            Else
                exceed = 0
            End If
            ' The albedo file is read only when the distance grade is not fully trusted, that is
            ' when exceed is below 1.
            If exceed < 1 Then
                Try
                    fivalue = FreeFile()
                    FileOpen(fivalue, ModelData.globaldefinitions.datadir & "albedo_world.txt", OpenMode.Input, OpenAccess.Read)
                    For gf = 0 To 371
                        For i1 = 0 To 1079
                            ' If reading fails, the exception is discarded and unread cells keep
                            ' their initial zero, so alb_quality becomes 0.
                            Input(fivalue, alb(i1, gf)) 'laedt alle Albedowerte in Datenfeld;
                        Next i1
                    Next gf
                    FileClose(fivalue)
                Catch ex As Exception

                End Try
                ' Adding 0.5 before Fix rounds to the nearest third of a degree. Longitude 10
                ' gives Fix(190*3+0.5) = 570, and latitude 48 gives Fix(110*3+0.5) = 330.
                lonIndex = Fix((ModelData.globaldefinitions.longitude + 180) * 3 + 0.5)
                latIndex = Fix((ModelData.globaldefinitions.latitude + 62.0#) * 3 + 0.5)

                If lonIndex < 0 Then lonIndex = lonIndex + 1079
                If lonIndex > 1079 Then lonIndex = lonIndex - 1079
                If latIndex < 0 Then latIndex = 0
                If latIndex > 371 Then latIndex = 371

                alb_quality = alb(lonIndex, latIndex)
                Dim avgalb, latweight, albvariability, albquali_latlong As Single
                avgalb = 0.035
                ' latweight is built from a base value plus a slope beyond 30 degrees of latitude.
                ' The later region blocks overwrite it, so the last matching region decides.
                If Abs(ModelData.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                If ModelData.globaldefinitions.latitude < -30 Then latweight = -(30 + ModelData.globaldefinitions.latitude) * 0.00078125 + avgalb * 1 ' Stoerung fuer S-Hemisphaere beruecksichtigen
                If ModelData.globaldefinitions.latitude > 30 Then latweight = (ModelData.globaldefinitions.latitude - 30) * 0.00078125 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen

                avgalb = 0.028
                ' Europa equal
                If ModelData.globaldefinitions.latitude > -62 And ModelData.globaldefinitions.latitude < 62 And ModelData.globaldefinitions.longitude > -50 And ModelData.globaldefinitions.longitude < 50 Then
                    If Abs(ModelData.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                    If ModelData.globaldefinitions.latitude < -30 Then latweight = -(30 + ModelData.globaldefinitions.latitude) * 0.00078125 + avgalb * 1 ' Stoerung fuer S-Hemisphaere beruecksichtigen
                    If ModelData.globaldefinitions.latitude > 30 Then latweight = (ModelData.globaldefinitions.latitude - 30) * 0.00078125 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen
                End If

                avgalb = 0.028
                ' North Africa and Middle East
                If ModelData.globaldefinitions.latitude > 27 And ModelData.globaldefinitions.latitude < 62 And ModelData.globaldefinitions.longitude > -19 And ModelData.globaldefinitions.longitude < 30 Then
                    If Abs(ModelData.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                    If ModelData.globaldefinitions.latitude > 30 Then latweight = (ModelData.globaldefinitions.latitude - 30) * 0.000625 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen
                End If

                If alb_quality < 0.2 Then albvariability = 0
                ' Albedo from 0.2 to 0.8 maps linearly onto 0 to 0.08. For example, 0.5 gives
                ' 0.04, which the next block halves to 0.02 inside this region.
                If alb_quality >= 0.2 And alb_quality <= 0.8 Then albvariability = (alb_quality - 0.2) * 0.13333333333333333
                If alb_quality > 0.8 Then albvariability = 0.08
                ' North Africa and Middle East
                If ModelData.globaldefinitions.latitude > 27 And ModelData.globaldefinitions.latitude < 62 And ModelData.globaldefinitions.longitude > -19 And ModelData.globaldefinitions.longitude < 30 Then
                    albvariability = albvariability * 0.5
                End If
                If ModelData.globaldefinitions.latitude > 23 And ModelData.globaldefinitions.latitude <= 27 And ModelData.globaldefinitions.longitude > -19 And ModelData.globaldefinitions.longitude < 30 Then
                    ' Between 23 and 27 degrees north, the halving is phased in linearly, from
                    ' factor 1 at latitude 23 to 0.5 at latitude 27.
                    albvariability = albvariability * (1 - 0.5 * ((ModelData.globaldefinitions.latitude - 23) / 4))
                End If
                albquali_latlong = albvariability + latweight
                ' Blends the albedo term, scaled by 100, with the distance grade by exceed. For
                ' example, 0.05925*100*0.5 + 5.4*0.5 = 5.6625.
                ModelData.globaldefinitions.gh_quality_Ip = albquali_latlong * 100 * (1 - exceed) + ModelData.globaldefinitions.gh_quality_Ip * exceed
            End If
        End If
        ' A negative monthly quality is treated as missing and defaults to 3.
        If ModelData.globaldefinitions.gh_qualityM < 0 Then ModelData.globaldefinitions.gh_qualityM = 3
        If ModelData.globaldefinitions.gh_quality_Ip > 15 Then ModelData.globaldefinitions.gh_quality_Ip = 15

        ' Combines half the monthly quality and the interpolation quality as a root sum of
        ' squares. With gh_qualityM 3 and Ip 5.6625, this gives about 5.86.
        ModelData.globaldefinitions.gh_quality_Ip = CType(Sqrt((ModelData.globaldefinitions.gh_qualityM * 1 / 2) ^ 2 + ModelData.globaldefinitions.gh_quality_Ip ^ 2), Single)


        'If the quality in the monthly means is higher, you have more measured values even nearby and should climatefile-/Sintfall part show a higher quality
        'To have an impact you need a rule in the ifx.prn file
        If ModelData.globaldefinitions.gh_quality_Ip < ModelData.globaldefinitions.gh_qualityM Then ModelData.globaldefinitions.gh_quality_Ip = ModelData.globaldefinitions.gh_qualityM


        ''''''Genauigkeit Tagesmittel
        If ModelData.globaldefinitions.STyp > 3 And ModelData.globaldefinitions.STyp <> 10 Then dist = dist_wmo_site(ModelData.globaldefinitions.NearestStationTa(0)) Else dist = 0
        ' Temperature uses its own bands. STyp 10 is excluded from the distance lookup and gets
        ' dist 0, which gives 0.2.
        If dist < 2 Then ModelData.globaldefinitions.tt_quality_Ip = 0.2
        If dist >= 2 And dist < 20 Then ModelData.globaldefinitions.tt_quality_Ip = 0.5
        If dist >= 20 And dist < 60 Then ModelData.globaldefinitions.tt_quality_Ip = 0.8
        If dist >= 60 And dist < 100 Then ModelData.globaldefinitions.tt_quality_Ip = 1.1
        If dist >= 100 And dist < 200 Then ModelData.globaldefinitions.tt_quality_Ip = 1.5
        If dist >= 200 And dist < 400 Then ModelData.globaldefinitions.tt_quality_Ip = 2.3
        If dist >= 400 And dist < 800 Then ModelData.globaldefinitions.tt_quality_Ip = 2.4
        If dist >= 800 Then ModelData.globaldefinitions.tt_quality_Ip = 2.4

        ' Adds a fixed 0.2 term in quadrature. For example, 0.8 becomes sqrt(0.04 + 0.64), about
        ' 0.82.
        ModelData.globaldefinitions.tt_quality_Ip = CType(Sqrt(0.2 ^ 2 + ModelData.globaldefinitions.tt_quality_Ip ^ 2), Single)
        ' A positive imported monthly quality replaces both computed values, including the
        ' temperature value even when its own import quality is not positive.
        If ModelData.globaldefinitions.MonthlyImportDataQualityGh > 0 Then
            ModelData.globaldefinitions.gh_quality_Ip = ModelData.globaldefinitions.MonthlyImportDataQualityGh
            ModelData.globaldefinitions.tt_quality_Ip = ModelData.globaldefinitions.MonthlyImportDataQualityTa
        End If

        ' The radiation quality is floored at 2. 0.01745329 converts the tilt from degrees to
        ' radians, so the tilt adds at most its sine to gk_quality.
        If ModelData.globaldefinitions.gh_quality_Ip < 2 Then
            ModelData.globaldefinitions.bn_quality = 4.0#
            ModelData.globaldefinitions.gh_quality_Ip = 2
            ModelData.globaldefinitions.gk_quality = ModelData.globaldefinitions.gh_quality_Ip + Sin(ModelData.globaldefinitions.FlNeigDeg * 0.01745329)
        Else
            ' For example, gh_quality_Ip 5 gives bn 4 + 3*2 = 10, and at a 30 degree tilt gk = 5 +
            ' 4*0.6*0.5 = 6.2.
            ModelData.globaldefinitions.bn_quality = 4 + (ModelData.globaldefinitions.gh_quality_Ip - 2) * 2
            ModelData.globaldefinitions.gk_quality = ModelData.globaldefinitions.gh_quality_Ip + (ModelData.globaldefinitions.gh_quality_Ip - 1) * 0.6 * Sin(ModelData.globaldefinitions.FlNeigDeg * 0.01745329)
        End If
        ' Upper caps keep bn_quality at 25 or less and gk_quality at 20 or less.
        If ModelData.globaldefinitions.bn_quality > 25 Then ModelData.globaldefinitions.bn_quality = 25
        If ModelData.globaldefinitions.gk_quality > 20 Then ModelData.globaldefinitions.gk_quality = 20
    End Sub

End Module
