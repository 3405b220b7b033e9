Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.CompilerServices
Imports mn7_output

Partial Public Module Chain_algorithms

    Public Sub calculate_min_pvscout()
        Dim meteoX As New mnd_70.mnd_class1.f1232_168s
        Dim horiname As String
        If mnd_70.globaldefinitions.horiname.Length > 0 Then
            horiname = mnd_70.globaldefinitions.horiname
        Else
            horiname = "-999"
        End If
        Dim hi, dofy, dofm As Short

        Dim scenX_aux As Short
        scenX_aux = mnd_70.globaldefinitions.scenX
        ' The scenario is passed on only when at least one period adaption is 2 or more; otherwise
        ' 0 is sent.
        If mnd_70.globaldefinitions.Period_Adaption < 2 And mnd_70.globaldefinitions.Period_AdaptionR < 2 Then scenX_aux = 0
        meteoX = mnd_70.mnd_module2.get_meteo_pvscout(CStr(mnd_70.globaldefinitions.SIndex), mnd_70.globaldefinitions.SName, mnd_70.globaldefinitions.latitude, mnd_70.globaldefinitions.longitude, mnd_70.globaldefinitions.altitude, mnd_70.globaldefinitions.IZZone, mnd_70.globaldefinitions.lokal, mnd_70.globaldefinitions.imp2, mnd_70.globaldefinitions.datadir, mnd_70.globaldefinitions.outputdir, mnd_70.globaldefinitions.timesys, mnd_70.globaldefinitions.SHHIF, mnd_70.globaldefinitions.FlNeigDeg, mnd_70.globaldefinitions.FlAziDeg, mnd_70.globaldefinitions.Fix_Albedo, mnd_70.globaldefinitions.STyp, mnd_70.globaldefinitions.Formattyp, mnd_70.globaldefinitions.TL_varied, mnd_70.globaldefinitions.tli, horiname, scenX_aux, mnd_70.globaldefinitions.Period_Adaption, mnd_70.globaldefinitions.Period_AdaptionR, mnd_70.globaldefinitions.Tilt_model, mnd_70.globaldefinitions.diffuse_model, mnd_70.globaldefinitions.gen_variante, mnd_70.globaldefinitions.tempvariante, mnd_70.globaldefinitions.Ta_WiMo, mnd_70.globaldefinitions.Ta_SoMo, mnd_70.globaldefinitions.Gh_WiMo, mnd_70.globaldefinitions.Gh_SoMo, mnd_70.globaldefinitions.Ta_extr, mnd_70.globaldefinitions.gh_extr, mnd_70.globaldefinitions.Ta_year, mnd_70.globaldefinitions.Gh_year, mnd_70.globaldefinitions.RandomSeed, mnd_70.globaldefinitions.importfilename, mnd_70.globaldefinitions.yearx, mnd_70.globaldefinitions.IZRM, "<pvscout-access-key>")

        ' The error code is read before the Try, so it is set even if the copy below fails.
        mnd_70.globaldefinitions.errorcode = meteoX.fd(0, 1231)
        Try
            For hi = 0 To 166
                For dofy = 0 To 1229
                    mnd_70.globaldefinitions.hist_schmiede(hi, dofy) = meteoX.fd(hi, dofy)
                Next dofy
            Next hi
            For dofm = 0 To 12
                ' Column 1231 holds monthly blocks of 13 values each (indices 0-12). Quantity k
                ' starts at row 1 + 13k, so the offsets must stay 13 apart.
                mnd_70.globaldefinitions.ddi(dofm) = meteoX.fd(1 + dofm, 1231)
                mnd_70.globaldefinitions.rdi(dofm) = meteoX.fd(14 + dofm, 1231)
                mnd_70.globaldefinitions.ghhmonth(dofm) = meteoX.fd(27 + dofm, 1231)
                mnd_70.globaldefinitions.dhhmonth(dofm) = meteoX.fd(40 + dofm, 1231)
                mnd_70.globaldefinitions.ghi(dofm) = mnd_70.globaldefinitions.ghhmonth(dofm)
                mnd_70.globaldefinitions.DhMonth(dofm) = mnd_70.globaldefinitions.dhhmonth(dofm)
                mnd_70.globaldefinitions.ghmonth(dofm) = mnd_70.globaldefinitions.ghhmonth(dofm)
                mnd_70.globaldefinitions.rri(dofm) = meteoX.fd(53 + dofm, 1231)
                mnd_70.globaldefinitions.sdi(dofm) = meteoX.fd(66 + dofm, 1231)
                mnd_70.globaldefinitions.ffi(dofm) = meteoX.fd(79 + dofm, 1231)
                mnd_70.globaldefinitions.tti(dofm) = meteoX.fd(92 + dofm, 1231)
                mnd_70.globaldefinitions.tamindm(dofm) = meteoX.fd(105 + dofm, 1231)
                mnd_70.globaldefinitions.tamaxdm(dofm) = meteoX.fd(118 + dofm, 1231)
                mnd_70.globaldefinitions.minti(dofm) = meteoX.fd(131 + dofm, 1231)
                mnd_70.globaldefinitions.maxti(dofm) = meteoX.fd(144 + dofm, 1231)

            Next dofm
            For hi = 0 To 365
                mnd_70.globaldefinitions.ghdm(hi) = meteoX.fd(167, hi)
                ' Row 167 holds daily gh at columns 0-365 and daily temperature from column 370;
                ' single scalars follow from column 900.
                mnd_70.globaldefinitions.taday(hi) = meteoX.fd(167, hi + 370)

            Next hi
            For hi = 0 To 5
                mnd_70.globaldefinitions.NearestStationGh(hi) = meteoX.fd(167, 900)
                mnd_70.globaldefinitions.NearestStationTa(hi) = meteoX.fd(167, 906)
            Next hi

            mnd_70.globaldefinitions.NStatGhFlag = meteoX.fd(167, 912)
            mnd_70.globaldefinitions.NStatTaFlag = meteoX.fd(167, 913)
            mnd_70.globaldefinitions.snowdaysMorning = meteoX.fd(167, 914)
            mnd_70.globaldefinitions.snmax = meteoX.fd(167, 915)
            mnd_70.globaldefinitions.IZRM = meteoX.fd(167, 916)
            mnd_70.globaldefinitions.IZZone = meteoX.fd(167, 917)

            mnd_70.globaldefinitions.gh_trendM = meteoX.fd(167, 918)
            mnd_70.globaldefinitions.gh_variabilityM = meteoX.fd(167, 919)
            mnd_70.globaldefinitions.gh_qualityM = meteoX.fd(167, 920)
            mnd_70.globaldefinitions.gh_endperiodM = meteoX.fd(167, 921)
            mnd_70.globaldefinitions.gh_durationM = meteoX.fd(167, 922)
            mnd_70.globaldefinitions.gh_dist_nearest_statsM = meteoX.fd(167, 923)

            mnd_70.globaldefinitions.tt_dist_nearest_statsM = meteoX.fd(167, 924)
            mnd_70.globaldefinitions.SHF = If((meteoX.fd(167, 925)) = 0, False, True)
            ' SHF ends True only for a stored value of exactly -1; any other value, including 1,
            ' leaves it False.
            If meteoX.fd(167, 925) = -1 Then mnd_70.globaldefinitions.SHF = True Else mnd_70.globaldefinitions.SHF = False
        Catch e As Exception
            ' Callers get a plain Exception with the message only; the original type and stack
            ' trace are not kept.
            Dim txt As String = e.Message
            mnd_70.globaldefinitions.NotPossFlag = 0
            Throw New Exception(txt)
        End Try
    End Sub

    Public Sub Calculate2(ByVal snamex As String)

        Try

            ' Plain concatenation, so datadir must end with a path separator.
            mnd_70.globaldefinitions.CMTabName = mnd_70.globaldefinitions.datadir & "cmtable.rdm"


            Select Case mnd_70.globaldefinitions.Formattyp
                Case 10, 2, 11, 24, 29, 36, 97
                    calculate_h_4facades()
                Case 5, 96 'tilt, moving tilt
                    calculate_h_standard()
                    ' Tilt movement runs on top of the standard result and only when ParamX(32) or
                    ' ParamX(38) is positive.
                    If mnd_70.globaldefinitions.ParamX(32) > 0 Or mnd_70.globaldefinitions.ParamX(38) > 0 Then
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

            Interpolation_quality()

            ' This list must match the first Case of the Select above, or calc_gkhel runs for the
            ' wrong formats.
            If mnd_70.globaldefinitions.Formattyp = 2 Or mnd_70.globaldefinitions.Formattyp = 10 Or mnd_70.globaldefinitions.Formattyp = 11 Or mnd_70.globaldefinitions.Formattyp = 24 Or mnd_70.globaldefinitions.Formattyp = 29 Or mnd_70.globaldefinitions.Formattyp = 36 Or mnd_70.globaldefinitions.Formattyp = 97 Then
                calc_gkhel()
            End If
            OutPut.phpp_lastwerte()
            mn_main_calc.heating_degree_days()
            calc_dynbil_monthlymeans()
            winddir_proportion_main()
            If mnd_70.globaldefinitions.NotPossFlag = 0 Then

                Dim sumtmp As Object = 0
                Dim paramcheck As New mnd_70.mnd_class1.f42s
                paramcheck.Initialize()
                For i = 0 To 44
                    paramcheck.fd(i) = mnd_70.globaldefinitions.ParamX(i)
                Next


                ' Formattyp 95 is rewritten to 13 in the global itself, so output and any later
                ' code see 13.
                If mnd_70.globaldefinitions.Formattyp = 95 Then mnd_70.globaldefinitions.Formattyp = 13

                ' Formats 24 and 36 write no montemp.prn.
                If mnd_70.globaldefinitions.Formattyp <> 24 And mnd_70.globaldefinitions.Formattyp <> 36 Then
                    mn7_output.output_x.output_prev(mnd_70.globaldefinitions.latitude, mnd_70.globaldefinitions.longitude, mnd_70.globaldefinitions.altitude, mnd_70.globaldefinitions.Formattyp, mnd_70.globaldefinitions.outputdir & "montemp.prn", mnd_70.globaldefinitions.DRYNr, mnd_70.globaldefinitions.StraMonIndex, mnd_70.globaldefinitions.TempIndex, mnd_70.globaldefinitions.SName, CType(mnd_70.globaldefinitions.NStatGhFlag, Short), CType(mnd_70.globaldefinitions.NStatTaFlag, Short), CType(mnd_70.globaldefinitions.NStatTdFlag, Short), CType(mnd_70.globaldefinitions.NStatRRFlag, Short), CType(mnd_70.globaldefinitions.NStatFFFlag, Short), CType(mnd_70.globaldefinitions.NStatSDFlag, Short), CType(mnd_70.globaldefinitions.NStatRDFlag, Short), mnd_70.globaldefinitions.FlNeigDeg, mnd_70.globaldefinitions.FlAziDeg, mnd_70.globaldefinitions.nr_cold_days, mnd_70.globaldefinitions.nr_hot_days, CType(mnd_70.globaldefinitions.phpp_means_hot, Short), CType(mnd_70.globaldefinitions.phpp_means_cold, Short), mnd_70.globaldefinitions.Prn_Strahlungsregion, mnd_70.globaldefinitions.Ta_extr, mnd_70.globaldefinitions.gh_extr, mnd_70.globaldefinitions.RandomSeed, mnd_70.globaldefinitions.phpp_runs, CType(mnd_70.globaldefinitions.imp_gh, Short), CType(mnd_70.globaldefinitions.imp_ta, Short), mnd_70.globaldefinitions.SIndex, mnd_70.globaldefinitions.bn_quality, mnd_70.globaldefinitions.gh_quality_Ip, mnd_70.globaldefinitions.gh_qualityM, mnd_70.globaldefinitions.gh_variabilityM, mnd_70.globaldefinitions.gk_quality, mnd_70.globaldefinitions.tt_quality_Ip, mnd_70.globaldefinitions.gh_trendM, mnd_70.globaldefinitions.SHF, mnd_70.globaldefinitions.SHHF, mnd_70.globaldefinitions.SHHIF, mnd_70.globaldefinitions.GhMaxF, mnd_70.globaldefinitions.Fix_Albedo, mnd_70.globaldefinitions.STyp, mnd_70.globaldefinitions.Period_Adaption, mnd_70.globaldefinitions.Period_AdaptionR, mnd_70.globaldefinitions.Language, mnd_70.globaldefinitions.yearx, mnd_70.globaldefinitions.SHFGT5, mnd_70.globaldefinitions.lokal, mnd_70.globaldefinitions.snmax, mnd_70.globaldefinitions.snowdaysMorning, mnd_70.globaldefinitions.datadir, mnd_70.globaldefinitions.cdhcrit, mnd_70.globaldefinitions.hdhcrit_low, mnd_70.globaldefinitions.hdhcrit_up, mnd_70.globaldefinitions.phpp_type, mnd_70.globaldefinitions.Ta_extr, mnd_70.globaldefinitions.Ta_year, mnd_70.globaldefinitions.WindIndex, mnd_70.globaldefinitions.DruckIndex, mnd_70.globaldefinitions.useranz, paramcheck, mnd_70.globaldefinitions.SKuerzel, mnd_70.globaldefinitions.taminsia, mnd_70.globaldefinitions.IZZone, mnd_70.globaldefinitions.IZRM)
                End If
                ' Extreme-value runs clear SIF, but only when the calculation was marked possible.
                If mnd_70.globaldefinitions.gh_extr > 0 Or mnd_70.globaldefinitions.Ta_extr > 0 Then mnd_70.globaldefinitions.SIF = 0
            End If
        Catch e As Exception
            Dim txt As String = e.Message
            mnd_70.globaldefinitions.NotPossFlag = 0
            Throw New Exception(txt)
        End Try
    End Sub

    Public Sub reset_params()

        'Wetterdaten auf -999 setzen und Hilfsarrays fuer Berechnungen loeschen
        For dofm = 0 To 11
            ' The loop variable here is the month; the global dofm below is reused as the day
            ' within that month.
            mnd_70.globaldefinitions.dpm = DaysPM(dofm)
            For mnd_70.globaldefinitions.dofm = 0 To mnd_70.globaldefinitions.dpm - 1
                ' tnr and sy are indexed by month + 1, so they are 1-based by month.
                mnd_70.globaldefinitions.dofy = mnd_70.globaldefinitions.dofm + mnd_70.globaldefinitions.tnr(dofm + 1, mnd_70.globaldefinitions.sy(dofm + 1))
                For mnd_70.globaldefinitions.hi = 0 To 23
                    ' -999 marks a missing value; wet is reset to 0 instead.
                    mnd_70.globaldefinitions.ta(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.td(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.rh(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.dh(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.Gh(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.rh(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.wet(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = 0
                    mnd_70.globaldefinitions.epy(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.ffx(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    mnd_70.globaldefinitions.tgrd(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi) = -999
                    ' Minute arrays are cleared only for format 98. Index hi * 60 + i runs 0 to
                    ' 1439 per day, e.g. 23 * 60 + 59 = 1439.
                    If mnd_70.globaldefinitions.Formattyp = 98 Then
                        For i = 0 To 59
                            mnd_70.globaldefinitions.ghmi(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi * 60 + i) = 0
                            mnd_70.globaldefinitions.dhmi(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi * 60 + i) = 0
                            mnd_70.globaldefinitions.gkmi(mnd_70.globaldefinitions.dofy, mnd_70.globaldefinitions.hi * 60 + i) = 0
                        Next
                    End If
                Next mnd_70.globaldefinitions.hi
                mnd_70.globaldefinitions.taday(mnd_70.globaldefinitions.dofy) = -999
            Next mnd_70.globaldefinitions.dofm
            mnd_70.globaldefinitions.ydry(dofm) = mnd_70.globaldefinitions.yearx
        Next dofm

        mnd_70.globaldefinitions.SGF = False

    End Sub

    Sub check_orientation()

        SetPlane_main(mnd_70.globaldefinitions.FlNeigDeg, mnd_70.globaldefinitions.FlAziDeg)

    End Sub


    ''' <summary>
    ''' Rates interpolation accuracy of radiation (gh, bn, gk) and daily temperature from
    ''' nearest-station distance and, for radiation, ground albedo.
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
        Dim alb(0 To 1079, 0 To 371) As Single
        Dim gf, gnord1, gnord As Short
        ' Station distance is used only for STyp above 3. Otherwise dist stays 0 and the best
        ' class, 1, applies.
        If mnd_70.globaldefinitions.STyp > 3 Then dist = dist_wmo_site(mnd_70.globaldefinitions.NearestStationGh(0)) Else dist = 0
        If dist < 2 Then mnd_70.globaldefinitions.gh_quality_Ip = 1
        If dist >= 2 And dist < 20 Then mnd_70.globaldefinitions.gh_quality_Ip = 3.2
        If dist >= 20 And dist < 60 Then mnd_70.globaldefinitions.gh_quality_Ip = 5.4
        If dist >= 60 And dist < 100 Then mnd_70.globaldefinitions.gh_quality_Ip = 6.4
        If dist >= 100 And dist < 200 Then mnd_70.globaldefinitions.gh_quality_Ip = 6.9
        If dist >= 200 And dist < 400 Then mnd_70.globaldefinitions.gh_quality_Ip = 7.5
        If dist >= 400 And dist < 800 Then mnd_70.globaldefinitions.gh_quality_Ip = 7.8
        If dist >= 800 Then mnd_70.globaldefinitions.gh_quality_Ip = 8
        ' Albedo blending applies only within |62| degrees, the latitude span of the albedo grid.
        If Abs(mnd_70.globaldefinitions.latitude) < 62 Then
            If mnd_70.globaldefinitions.latitude > 27 And mnd_70.globaldefinitions.latitude < 63 And mnd_70.globaldefinitions.longitude > -19 And mnd_70.globaldefinitions.longitude < 30 Then
                maxdist = 10
                altidist = 50
            ElseIf mnd_70.globaldefinitions.latitude > -62 And mnd_70.globaldefinitions.latitude < 62 And mnd_70.globaldefinitions.longitude > -50 And mnd_70.globaldefinitions.longitude < 50 Then
                maxdist = 20
                altidist = 100
            Else
                maxdist = 30
                altidist = 200
            End If
            ' Weight of the distance class: 1 up to maxdist, falling linearly to 0 at altidist.
            ' Example: maxdist 20, altidist 100, dist 60 gives 1 - 40/80 = 0.5.
            If dist <= maxdist Then
                exceed = 1
            ElseIf dist > maxdist And dist < altidist Then
                exceed = 1 - (dist - maxdist) / (altidist - maxdist)
            Else
                exceed = 0
            End If
            ' The albedo grid is loaded only when the nearest station lies beyond maxdist.
            If exceed < 1 Then
                ' Any read error is swallowed and the unread cells stay 0. That gives alb_quality
                ' 0 and albvariability 0, so only latweight feeds the blend.
                Try
                    fivalue = FreeFile()
                    FileOpen(fivalue, mnd_70.globaldefinitions.datadir & "albedo_world.txt", OpenMode.Input, OpenAccess.Read)
                    For gf = 0 To 371
                        For i1 = 0 To 1079
                            ' The file is read longitude-fastest, one latitude row of 1080 values
                            ' after another; changing the loop order would transpose the grid.
                            Input(fivalue, alb(i1, gf)) 'laedt alle Albedowerte in Datenfeld;
                        Next i1
                    Next gf
                    FileClose(fivalue)
                Catch ex As Exception

                End Try
                ' Grid column is longitude rounded to a third of a degree from -180, e.g. 8.5
                ' gives Fix(188.5 * 3 + 0.5) = 566. The file holds 1080 columns for 360 degrees
                ' and 372 rows for latitudes -62 to 62.
                gnord = Fix((mnd_70.globaldefinitions.longitude + 180) * 3 + 0.5)
                gnord1 = Fix((mnd_70.globaldefinitions.latitude + 62.0#) * 3 + 0.5)

                ' Out-of-range columns wrap by 1079, not 1080, so longitude 180 gives 1080 and
                ' becomes column 1.
                If gnord < 0 Then gnord = gnord + 1079
                If gnord > 1079 Then gnord = gnord - 1079
                ' Latitude is clamped rather than wrapped. Latitude 61.9 gives 372 and is held at
                ' row 371.
                If gnord1 < 0 Then gnord1 = 0
                If gnord1 > 371 Then gnord1 = 371

                alb_quality = alb(gnord, gnord1)
                Dim avgalb, latweight, albvariability, albquali_latlong As Single
                ' Outside |30| degrees latitude the base term rises by 0.00078125 per degree.
                ' Latitude 50 gives 20 * 0.00078125 + 0.035 = 0.050625.
                avgalb = 0.035
                If Abs(mnd_70.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                If mnd_70.globaldefinitions.latitude < -30 Then latweight = -(30 + mnd_70.globaldefinitions.latitude) * 0.00078125 + avgalb * 1 ' Stoerung fuer S-Hemisphaere beruecksichtigen
                If mnd_70.globaldefinitions.latitude > 30 Then latweight = (mnd_70.globaldefinitions.latitude - 30) * 0.00078125 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen

                ' The boxes below are checked in order and the later, smaller box overrides the
                ' earlier one.
                avgalb = 0.028
                ' Europa equal
                If mnd_70.globaldefinitions.latitude > -62 And mnd_70.globaldefinitions.latitude < 62 And mnd_70.globaldefinitions.longitude > -50 And mnd_70.globaldefinitions.longitude < 50 Then
                    If Abs(mnd_70.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                    If mnd_70.globaldefinitions.latitude < -30 Then latweight = -(30 + mnd_70.globaldefinitions.latitude) * 0.00078125 + avgalb * 1 ' Stoerung fuer S-Hemisphaere beruecksichtigen
                    If mnd_70.globaldefinitions.latitude > 30 Then latweight = (mnd_70.globaldefinitions.latitude - 30) * 0.00078125 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen
                End If

                avgalb = 0.028
                ' North Africa and Middle East
                If mnd_70.globaldefinitions.latitude > 27 And mnd_70.globaldefinitions.latitude < 62 And mnd_70.globaldefinitions.longitude > -19 And mnd_70.globaldefinitions.longitude < 30 Then
                    If Abs(mnd_70.globaldefinitions.latitude) <= 30 Then latweight = avgalb
                    ' Inside this box the slope is only 0.000625 per degree, and there is no
                    ' southern branch.
                    If mnd_70.globaldefinitions.latitude > 30 Then latweight = (mnd_70.globaldefinitions.latitude - 30) * 0.000625 + avgalb * 1 ' Stoerung fuer N-Hemisph. beruecksichtigen
                End If

                ' Variability is 0 below albedo 0.2 and rises linearly to 0.08 at 0.8, since 0.6 *
                ' 0.1333 = 0.08.
                If alb_quality < 0.2 Then albvariability = 0
                If alb_quality >= 0.2 And alb_quality <= 0.8 Then albvariability = (alb_quality - 0.2) * 0.13333333333333333
                If alb_quality > 0.8 Then albvariability = 0.08
                ' North Africa and Middle East
                If mnd_70.globaldefinitions.latitude > 27 And mnd_70.globaldefinitions.latitude < 62 And mnd_70.globaldefinitions.longitude > -19 And mnd_70.globaldefinitions.longitude < 30 Then
                    albvariability = albvariability * 0.5
                End If
                ' Transition band: the factor falls from 1 at latitude 23 to 0.5 at 27, e.g. 0.75
                ' at latitude 25.
                If mnd_70.globaldefinitions.latitude > 23 And mnd_70.globaldefinitions.latitude <= 27 And mnd_70.globaldefinitions.longitude > -19 And mnd_70.globaldefinitions.longitude < 30 Then
                    albvariability = albvariability * (1 - 0.5 * ((mnd_70.globaldefinitions.latitude - 23) / 4))
                End If
                albquali_latlong = albvariability + latweight
                ' The albedo estimate is a fraction, so it is scaled by 100 and weighted by 1 -
                ' exceed. Example: 0.06 with exceed 0.5 and distance class 5.4 gives 6 * 0.5 + 5.4
                ' * 0.5 = 5.7.
                mnd_70.globaldefinitions.gh_quality_Ip = albquali_latlong * 100 * (1 - exceed) + mnd_70.globaldefinitions.gh_quality_Ip * exceed
            End If
        End If
        ' A negative monthly quality is treated as 3 before the combination.
        If mnd_70.globaldefinitions.gh_qualityM < 0 Then mnd_70.globaldefinitions.gh_qualityM = 3
        If mnd_70.globaldefinitions.gh_quality_Ip > 15 Then mnd_70.globaldefinitions.gh_quality_Ip = 15

        ' Half the monthly-mean uncertainty is added in quadrature. With M = 3 and Ip = 5.4 this
        ' gives sqrt(2.25 + 29.16) = 5.60.
        mnd_70.globaldefinitions.gh_quality_Ip = CType(Sqrt((mnd_70.globaldefinitions.gh_qualityM * 1 / 2) ^ 2 + mnd_70.globaldefinitions.gh_quality_Ip ^ 2), Single)


        'If the quality in the monthly means is higher, you have more measured values even nearby and should climatefile-/Sintfall part show a higher quality
        'To have an impact you need a rule in the ifx.prn file
        If mnd_70.globaldefinitions.gh_quality_Ip < mnd_70.globaldefinitions.gh_qualityM Then mnd_70.globaldefinitions.gh_quality_Ip = mnd_70.globaldefinitions.gh_qualityM


        ''''''Genauigkeit Tagesmittel
        If mnd_70.globaldefinitions.STyp > 3 And mnd_70.globaldefinitions.STyp <> 10 Then dist = dist_wmo_site(mnd_70.globaldefinitions.NearestStationTa(0)) Else dist = 0
        If dist < 2 Then mnd_70.globaldefinitions.tt_quality_Ip = 0.2
        If dist >= 2 And dist < 20 Then mnd_70.globaldefinitions.tt_quality_Ip = 0.5
        If dist >= 20 And dist < 60 Then mnd_70.globaldefinitions.tt_quality_Ip = 0.8
        If dist >= 60 And dist < 100 Then mnd_70.globaldefinitions.tt_quality_Ip = 1.1
        If dist >= 100 And dist < 200 Then mnd_70.globaldefinitions.tt_quality_Ip = 1.5
        If dist >= 200 And dist < 400 Then mnd_70.globaldefinitions.tt_quality_Ip = 2.3
        If dist >= 400 And dist < 800 Then mnd_70.globaldefinitions.tt_quality_Ip = 2.4
        If dist >= 800 Then mnd_70.globaldefinitions.tt_quality_Ip = 2.4

        ' A fixed 0.2 is added in quadrature, so even the nearest class gives sqrt(0.04 + 0.04) =
        ' 0.28.
        mnd_70.globaldefinitions.tt_quality_Ip = CType(Sqrt(0.2 ^ 2 + mnd_70.globaldefinitions.tt_quality_Ip ^ 2), Single)
        ' Imported monthly quality replaces both results. Only the Gh value is tested, so the Ta
        ' value is taken as is, even 0.
        If mnd_70.globaldefinitions.MonthlyImportDataQualityGh > 0 Then
            mnd_70.globaldefinitions.gh_quality_Ip = mnd_70.globaldefinitions.MonthlyImportDataQualityGh
            mnd_70.globaldefinitions.tt_quality_Ip = mnd_70.globaldefinitions.MonthlyImportDataQualityTa
        End If

        ' Radiation quality is floored at 2, and then beam quality is fixed at 4.
        If mnd_70.globaldefinitions.gh_quality_Ip < 2 Then
            mnd_70.globaldefinitions.bn_quality = 4.0#
            mnd_70.globaldefinitions.gh_quality_Ip = 2
            mnd_70.globaldefinitions.gk_quality = mnd_70.globaldefinitions.gh_quality_Ip + Sin(mnd_70.globaldefinitions.FlNeigDeg * 0.01745329)
        Else
            ' Example: Ip 5 at 30 degrees tilt gives bn 4 + 3 * 2 = 10 and gk 5 + 4 * 0.6 * 0.5 =
            ' 6.2. 0.01745329 converts degrees to radians.
            mnd_70.globaldefinitions.bn_quality = 4 + (mnd_70.globaldefinitions.gh_quality_Ip - 2) * 2
            mnd_70.globaldefinitions.gk_quality = mnd_70.globaldefinitions.gh_quality_Ip + (mnd_70.globaldefinitions.gh_quality_Ip - 1) * 0.6 * Sin(mnd_70.globaldefinitions.FlNeigDeg * 0.01745329)
        End If
        If mnd_70.globaldefinitions.bn_quality > 25 Then mnd_70.globaldefinitions.bn_quality = 25
        If mnd_70.globaldefinitions.gk_quality > 20 Then mnd_70.globaldefinitions.gk_quality = 20
    End Sub

End Module
