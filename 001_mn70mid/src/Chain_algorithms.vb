Imports ModelData

Partial Public Module Chain_algorithms


    ''' <summary>
    ''' Runs the library call with formattyp 30 and tempvariante 1, then puts the caller's values
    ''' back.
    ''' </summary>
    Sub calculate_ttx()
        Dim formattyp_alt, tempvariante_alt As Short
        Dim im_GKS As Boolean
        Try
            'This procedure calculates operating temperature according to IEC 61215 and ttx temperautures according to IEC 62789 for the current location.
            formattyp_alt = formattyp
            tempvariante_alt = tempvariante

            formattyp = 30
            tempvariante = 1

            ' Strict bounds: a site exactly on a border, such as latitude 48, gets im_GKS False.
            If longitude > -125 And longitude < -65 And latitude > 25 And latitude < 48 Then
                im_GKS = True
            Else
                im_GKS = False


            End If

            ' RandomSeed stays 1 after this call; unlike formattyp and tempvariante it is not
            ' restored.
            RandomSeed = 1

            Dim pa31 As ModelData.mnd_class1.pa3 = ModelData.mnd_module1.get_ttx_pvd(latitude, longitude, altitude, IZZone, lokal, datadir, im_GKS, globaldefinitions.RandomSeed, "ef86aa4b-6bad-48ce-a9c3-bef2484e1481")

            formattyp = formattyp_alt
            tempvariante = tempvariante_alt


            Dim dummy1 As Single = pa31.fd(0)
            Dim dummy2 As Single = pa31.fd(1)
            Dim dummy4 As Single = pa31.fd(2)

        Catch ex As Exception
            formattyp = formattyp_alt
            tempvariante = tempvariante_alt
            Throw

        End Try

    End Sub

    Sub calculate_h_4facades()

        Dim h_locname As String
        If horiname.Length > 0 Then
            h_locname = horiname
        Else
            ' An empty horizon name is passed to the library as "-999".
            h_locname = "-999"
        End If

        Dim IndexMonth As Short
        Dim SceneIndex As Short

        Dim min1 As Single, max1 As Single

        'sceneindex auf norm
        SceneIndex = scenX


        'potenzielle Rechenzeitbeschleunigung: falls Anpassung im horizontalen Fl. ausgeschlossen -> kein Variation erforderlich (SceneIndex =0)
        If Period_Adaption < 2 And Period_AdaptionR < 2 Then
            ' With both adaption periods below 2, scene 0 is used regardless of scenX.
            SceneIndex = 0
        End If

        Try
            errorcode = ModelData.mnd_module2.get_meteo_gk4_h(CStr(SIndex), SName, latitude, longitude, altitude, IZZone, lokal, imp2,
                        datadir, outputdir, timesys, SHHIF, FlNeigDeg, FlAziDeg, Fix_Albedo, STyp, formattyp, TL_varied, tli, h_locname,
                        SceneIndex, Period_Adaption, Period_AdaptionR, Tilt_model, diffuse_model, gen_variante, tempvariante,
                  Ta_WiMo, Ta_SoMo, Gh_WiMo, Gh_SoMo, Ta_extr, gh_extr, Ta_year, Gh_year, RandomSeed, importfilename, yearx,
                  IZRM, "d7febd49-f742-4912-990b-055a7180f4e5")
            For IndexMonth = 0 To 11

                dpm = DaysPM(IndexMonth)
                Dim dpm1 As Short = dpm - 1

                'Mittelung der meteo daten auf Tageswerte
                For dofm = 0 To dpm1 'alle Tage im month durchlaufen 

                    ' dofm is 0-based, so the month's first day sits at the tnr offset.
                    dofy = dofm + tnr(IndexMonth + 1, sy(IndexMonth + 1))
                    taday(dofy) = 0

                    ghdm(dofy) = 0

                    'Initialisierung
                    min1 = 50
                    ' Extremes are bounded by these seeds: a day entirely above 50 reports 50 as
                    ' its minimum, one entirely below -40 reports -40 as its maximum.
                    max1 = -40

                    'do for all hx of day

                    For hi = 0 To 23

                        'alle Tagesmitlewert day
                        taday(dofy) += globaldefinitions.ta(dofy, hi)

                        'and gh day
                        ghdm(dofy) += globaldefinitions.Gh(dofy, hi)


                        'Der kleinste Tageswert day
                        If globaldefinitions.ta(dofy, hi) < min1 Then
                            min1 = globaldefinitions.ta(dofy, hi)
                        End If


                        'Der größte Tageswert day
                        If globaldefinitions.ta(dofy, hi) > max1 Then
                            max1 = globaldefinitions.ta(dofy, hi)
                        End If


                    Next 'ende hi

                    taminday(dofy) = min1
                    tamaxday(dofy) = max1
                    'Tagesmittelwert
                    taday(dofy) /= 24
                    ' Hourly sum to mean: a sum of 240 gives 10.
                    ghdm(dofy) /= 24

                Next 'ende Tag

                'Mittelung der meteo daten auf Monatswerte month
                min1 = 50
                max1 = -40
                ' tamindm holds the mean of daily minima, minti the lowest one: minima 2, 4 and 6
                ' give 4 and 2.
                tamindm(IndexMonth) = 0
                tamaxdm(IndexMonth) = 0

                For dofm = 0 To dpm1 'alle Tage im month durchlaufen

                    'Die Zeitnummer dofy auf den Tag gelegt

                    dofy = dofm + tnr(IndexMonth + 1, sy(IndexMonth + 1))

                    'Der kleinste Tagesminimalwert
                    If taminday(dofy) < min1 Then min1 = taminday(dofy)

                    'Der größte Tagesmaximalwert
                    If tamaxday(dofy) > max1 Then max1 = tamaxday(dofy)

                    'alle Tageswerte tmin und tmax
                    tamindm(IndexMonth) += taminday(dofy)

                    tamaxdm(IndexMonth) += tamaxday(dofy)

                Next 'ende Tag

                'month
                tamindm(IndexMonth) /= dpm
                tamaxdm(IndexMonth) /= dpm

                minti(IndexMonth) = min1
                'month
                maxti(IndexMonth) = max1

            Next 'ende Monat

            ' Runs only after all twelve months are reduced.
            winddir_proportion_main()


        Catch ex As Exception
            ' Callers get a plain Exception carrying only the message, without the original type
            ' or stack trace.
            Throw New Exception(ex.Message)

        End Try
    End Sub


End Module
