' Writes the generated meteorological data to the file named by fstr. The branch is chosen by
' save_option: 0 calls output_x.output_m with the full set of station, quality and adaption
' values. Any other value calls output_x.output_h, except that Formattyp 98 first packs the hourly
' and per-minute arrays into two containers and then picks a resolution-specific writer. Both
' branches first add a Tilt_model suffix to the file name and copy ParamX into a ParameterSet. The
' Sub reads and changes module-level state such as Formattyp, which it does not declare.
Imports ModelData.globaldefinitions

Partial Public Module Chain_algorithms

    Sub cmd_save_sub(ByVal save_option As Short, ByVal fstr As String)

        If save_option = 0 Then


            '**********************************************************************************************
            'Filename anpassen Variante 2 ist sowieso extra
            If gen_variante <> 2 Then
                ' Unless gen_variante is 2, a suffix goes in front of the last four characters,
                ' which are taken to be the extension. For example, "data.dat" with Tilt_model 2
                ' becomes "data_gueymard.dat". Any other Tilt_model leaves the name unchanged.
                ' fstr must have at least four characters, because Left is called with Len(fstr) -
                ' 4.
                Select Case Tilt_model

                    Case 1
                        fstr = Left(fstr, Len(fstr) - 4) + "_hay" + Right(fstr, 4)

                    Case 2
                        fstr = Left(fstr, Len(fstr) - 4) + "_gueymard" + Right(fstr, 4)

                    Case 3
                        fstr = Left(fstr, Len(fstr) - 4) + "_skartveit" + Right(fstr, 4)

                End Select
            End If

            'Save the meteo database
            Try

                ' calc_gkhel runs only for these seven format codes, and it runs before the output
                ' call.
                If (Formattyp = 2 Or Formattyp = 10 Or Formattyp = 11 Or Formattyp = 24 Or Formattyp = 29 Or Formattyp = 36 Or Formattyp = 97) Then
                    calc_gkhel()
                End If

                Dim param As New ModelData.mnd_class1.ParameterSet
                param.Initialize()

                ' Copies elements 0 to 44 of ParamX, which is 45 values, into the parameter set
                ' handed to the writer.
                For i = 0 To 44
                    param.fd(i) = ParamX(i)
                Next
                ' Formattyp is not local to this Sub, so the change from 95 to 13 persists after
                ' it returns.
                If Formattyp = 95 Then
                    Formattyp = 13
                End If
                Call mn7_output.output_x.output_m(latitude, longitude, altitude, Formattyp, fstr, DRYNr, _
                        StraMonIndex, TempIndex, _
                         SName, NStatGhFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSDFlag, NStatRDFlag, _
                               CShort(FlNeigDeg), CShort(FlAziDeg), CShort(nr_cold_days), CShort(nr_hot_days), _
                               phpp_means_hot, phpp_means_cold, Prn_Strahlungsregion, Ta_extr, gh_extr, RandomSeed, phpp_runs, _
                               imp_gh, imp_ta, CStr(SIndex), _
                         bn_quality, gh_quality_Ip, gh_qualityM, gh_variabilityM, gk_quality, _
                         tt_quality_Ip, gh_trendM, SHF, SHHF, SHHIF, GhMaxF, CShort(Fix_Albedo), STyp, Period_Adaption, _
                         Period_AdaptionR, Language, gen_variante, tempvariante, diffuse_model, yearx, SHFGT5, lokal, snmax, CSng(snowdaysMorning), datadir, useranz, param, WindIndex, MNReg, SKuerzel, taminsia, IZZone, CSng(IZRM))

            Catch ex As Exception
                ' The exception is rethrown as a plain Exception that carries only the original
                ' message.
                Throw New Exception(ex.Message)
            End Try

        Else

            ' Applies the same file-name suffix rule as the save_option 0 branch.
            If gen_variante <> 2 Then

                Select Case Tilt_model

                    Case 1
                        fstr = Left(fstr, Len(fstr) - 4) + "_hay" + Right(fstr, 4)

                    Case 2
                        fstr = Left(fstr, Len(fstr) - 4) + "_gueymard" + Right(fstr, 4)

                    Case 3
                        fstr = Left(fstr, Len(fstr) - 4) + "_skartveit" + Right(fstr, 4)

                End Select
            End If


            Dim kopfzeile As Short

            Try


                Dim param As New ModelData.mnd_class1.ParameterSet
                param.Initialize()

                For i = 0 To 44
                    param.fd(i) = ParamX(i)
                Next

                ' Only save_option 1 sets the kopfzeile flag passed to output_h. Every other
                ' nonzero option passes 0.
                If save_option = 1 Then
                    kopfzeile = 1
                Else
                    kopfzeile = 0
                End If

                If Formattyp = 95 Then
                    Formattyp = 13
                End If

                ' For Formattyp 98, the day-and-hour arrays are flattened into one hourly series
                ' and one minute series covering the whole year.
                If Formattyp = 98 Then 'GMP3 Calc
                    Dim gmp3_format_m15 As New ModelData.mnd_class1.HourlyData
                    gmp3_format_m15.Initialize()
                    Dim gmp3_format_m1 As New ModelData.mnd_class1.MinuteData
                    gmp3_format_m1.Initialize()
                    Dim mo As Short
                    Dim minu As Short
                    For mo = 0 To 11
                        ' dpm, dofm, dofy and hi are not declared in this Sub, so these loops
                        ' overwrite shared variables.
                        dpm = DaysPM(mo)
                        For dofm = 0 To dpm - 1
                            ' The day of year is the day of the month plus an offset looked up in
                            ' tnr, using the month and the value sy gives for that month.
                            dofy = (dofm + tnr(mo + 1, sy(mo + 1)))
                            For hi = 0 To 23
                                ' The hourly slot is dofy * 24 + hi. For example, dofy 31 and hi 5
                                ' give slot 749.
                                gmp3_format_m15.fd(0, dofy * 24 + hi) = Gh(dofy, hi)
                                gmp3_format_m15.fd(1, dofy * 24 + hi) = td(dofy, hi)
                                gmp3_format_m15.fd(2, dofy * 24 + hi) = ff(dofy, hi)
                                For minu = 0 To 59
                                    ' The minute slot is (dofy * 24 + hi) * 60 + minu. The source
                                    ' arrays are indexed by day and by minute of day, hi * 60 +
                                    ' minu. For example, dofy 31, hi 5 and minu 10 give 44950 here
                                    ' and 310 in the source.
                                    gmp3_format_m1.fd(0, (dofy * 24 + hi) * 60 + minu) = ghmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(1, (dofy * 24 + hi) * 60 + minu) = dhmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(2, (dofy * 24 + hi) * 60 + minu) = gkmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(3, (dofy * 24 + hi) * 60 + minu) = dkmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(4, (dofy * 24 + hi) * 60 + minu) = gcsmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(5, (dofy * 24 + hi) * 60 + minu) = pvmi(dofy, (hi) * 60 + minu)
                                    gmp3_format_m1.fd(6, (dofy * 24 + hi) * 60 + minu) = tami(dofy, (hi) * 60 + minu)
                                Next minu
                            Next hi
                        Next dofm
                    Next mo
                    ' save_option 5, 4, 3 and 2 select the writer. Any other value, such as 1,
                    ' writes nothing for Formattyp 98.
                    If save_option = 5 Then
                        Call mn7_output.output_x.output_minuX(fstr, SName, StrahlIndex, gmp3_format_m1, gmp3_format_m15)

                    ElseIf save_option = 4 Then
                        Call mn7_output.output_x.output_10minuX(fstr, SName, StrahlIndex, gmp3_format_m1, gmp3_format_m15)

                    ElseIf save_option = 3 Then
                        Call mn7_output.output_x.output_15minuX(fstr, SName, StrahlIndex, gmp3_format_m1, gmp3_format_m15)

                    ElseIf save_option = 2 Then
                        Call mn7_output.output_x.output_60minuX(fstr, SName, StrahlIndex, gmp3_format_m1, gmp3_format_m15)

                    End If
                Else
                    ' Fix_Albedo and chkKopfzeilen are passed as Booleans that are true when the
                    ' value is nonzero.
                    Call mn7_output.output_x.output_h(latitude, longitude, altitude, Formattyp, fstr, FlNeigDeg, SHF, SHHF, SHHIF, GhMaxF, (Fix_Albedo <> 0), Language, yearx, _
                       SName, FlAziDeg, useranz, param, StrahlIndex, STyp, SIndex, SKuerzel, datadir, kopfzeile, _
                       DruckIndex, TempIndex, WindIndex, chkKopfzeilen <> 0, DRYNr, SHFGT5, IZZone, CSng(IZRM), Period_Adaption, Period_AdaptionR, _
                gen_variante, tempvariante, diffuse_model, gh_extr, Ta_extr)

                End If
            Catch ex As Exception
                ' This rethrow works like the one in the save_option 0 branch and keeps only the
                ' message.
                Throw New Exception(ex.Message)
            End Try




        End If 'save-option<>0

    End Sub


End Module
