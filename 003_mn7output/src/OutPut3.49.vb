' Writes a block of lines to the already-open file number fnum that records which generation
' options and data sources produced the output, reading only module-level settings. Each section
' tests its own flag or selector and prints one or two lines, so the length of the block varies
' with the settings. The order is fixed: horizon, GhMax, extreme radiation and temperature, seed,
' albedo, imported data, generation models, then the radiation and temperature periods. Labels
' come from translate, translateX and Menue_Bezeichnung.
Imports ModelData.globaldefinitions

Partial Module OutPut3

    Public Sub AddInfo_phpp_monsave3(ByVal fnum As Short)
        Dim txt As String
        Dim hilf As String

        ' Starts with an empty line to separate this block from whatever the caller wrote before.
        PrintLine(fnum, "")

        ' And binds tighter than Or, so this is true when SHF is set, or when SHHF is set without
        ' SHHIF; e.g. SHF=False, SHHF=True, SHHIF=True prints nothing.
        If SHF Or SHHF And (Not SHHIF) Then  'horizontbelasteter SHF
            txt = "Horizontbelastet"
            ' The line written is txt as it stands after Menue_Bezeichnung receives it.
            Menue_Bezeichnung(txt)
            PrintLine(fnum, txt)
        End If

        ' Same test as above, so both horizon lines appear together or not at all.
        If SHF Or SHHF And (Not SHHIF) Then  'horizontbelasteter SHF
            txt = "MitHori"
            Menue_Bezeichnung(txt)
            PrintLine(fnum, txt)
        End If

        If GhMaxF Then
            txt = "GhMaxDaten"
            Menue_Bezeichnung(txt)
            PrintLine(fnum, txt)
            txt = "MitGhmax"
            Menue_Bezeichnung(txt)
            PrintLine(fnum, txt)
        End If

        ' gh_extr selects extreme radiation: 1 prints the low case, 3 prints low for one season
        ' and high for the other on two lines, and any other positive value prints the high case.
        If gh_extr > 0 Then
            ' For PHPP
            If gh_extr = 1 Then
                txt = "chk_lowEx"
                Menue_Bezeichnung(txt)
                PrintLine(fnum, "Gh = " & txt)
            ElseIf gh_extr = 3 Then
                txt = "chk_lowEx"
                Menue_Bezeichnung(txt)
                hilf = translate("lbl_nov_apr")
                PrintLine(fnum, "Gh (" & hilf & ") = " & txt)
                txt = "chk_highEx"
                Menue_Bezeichnung(txt)
                hilf = translate("lbl_may_oct")
                PrintLine(fnum, "Gh (" & hilf & ") = " & txt)
            Else
                txt = "chk_highEx"
                Menue_Bezeichnung(txt)
                PrintLine(fnum, "Gh = " & txt)
            End If

        End If

        ' Same scheme as gh_extr, but the labels go through translateX directly rather than
        ' Menue_Bezeichnung.
        If Ta_extr > 0 Then
            ' For PHPP
            If Ta_extr = 1 Then
                PrintLine(fnum, "Ta = " & translateX("chk_lowEx"))
            ElseIf Ta_extr = 3 Then
                txt = translateX("chk_lowEx")
                hilf = translateX("lbl_nov_apr")
                PrintLine(fnum, "Ta (" & hilf & ") = " & txt)
                txt = translateX("chk_highEx")
                hilf = translateX("lbl_may_oct")
                PrintLine(fnum, "Ta (" & hilf & ") = " & txt)
            Else
                PrintLine(fnum, "Ta = " & translateX("chk_highEx"))
            End If
        End If

        ' A seed of 1 or less prints nothing; with five PHPP runs the range 1-5 is shown instead
        ' of the single seed value.
        If RandomSeed > 1 Then
            If phpp_runs = 5 Then
                PrintLine(fnum, "Random Seed = " & "1-5")
            Else
                PrintLine(fnum, "Random Seed = " & CStr(RandomSeed))
            End If
        End If

        ' Any value above -999 counts as a fixed albedo and is printed with two decimals, e.g. 0.2
        ' becomes 0.20.
        If Fix_Albedo > -999 Then
            PrintLine(fnum, "Albedo = " & Format(Fix_Albedo, "0.00"))
        End If
        If imp_gh Or UseImportedTemperature Then
            txt = "cmd_actual"
            Menue_Bezeichnung(txt)
            PrintLine(fnum, txt & " = " & translate("lbl_imported_data"))
        End If

        ' hilf collects radiation and temperature generation on one line; a gen_variante outside
        ' the listed cases leaves only the label and " = ".
        hilf = translate("lbl_rad_generation") & " = "
        Select Case gen_variante
            Case 1
                hilf &= translate("lbl_default")
            Case 2
                hilf &= translate("lbl_minute") & " (TimeSeries)"
            Case 3
                hilf &= "clear sky"
            Case 4
                hilf &= translate("variable months")

            Case 7
                hilf &= translate("lbl_minute") & " (Skartveit & Olseth)"
            Case 11
                hilf &= translate("lbl_minute") & " (Hofmann)"

        End Select

        hilf &= "; " & translate("lbl_temp_generation") & " = "
        Select Case tempvariante
            Case 0
                hilf &= translate("lbl_default")
            Case 1
                hilf &= translate("lbl_temp_extreme")
        End Select
        PrintLine(fnum, hilf)


        ' For a diffuse_model other than 0 or 1, hilf is not reassigned and still holds the
        ' generation line printed just above.
        Select Case diffuse_model
            Case 0
                hilf = translate("lbl_default") + " (Perez)"
            Case 1
                hilf = "BRL"
        End Select
        PrintLine(fnum, translate("lbl_diff_generation") & " = " + hilf)

        ' The tilt model line is left out for the listed Formattyp values, e.g. 3 or 8, and
        ' printed for others such as 5.
        If Not (Formattyp = 3 Or Formattyp = 4 Or (Formattyp >= 6 And Formattyp <= 9) Or Formattyp = 12 Or Formattyp = 13 Or Formattyp = 15 Or Formattyp = 16 Or Formattyp = 19 Or Formattyp = 21 Or Formattyp = 22 Or Formattyp = 90 Or Formattyp = 101) Then
            Select Case Tilt_model
                Case 0
                    hilf = translate("lbl_default") + " (Perez)"
                Case 1
                    hilf = "Hay"
                Case 2
                    hilf = "Gueymard"
                Case 3
                    hilf = "Skartveit & Olseth"
            End Select
            PrintLine(fnum, translate("lbl_tilt_generation") & " = " + hilf)
        End If

        ' The radiation source is chosen in priority order: imported data, then climate scenario
        ' (year 2020 or later with scenX 1 to 3), then the measured period for STyp 1, 3 or 10,
        ' else the fixed period picked by Period_AdaptionR.
        If imp_gh Then
            hilf = translate("lbl_Strahlung") + ": " & translate("lbl_imported_data") & " = " & CStr(yearx)
        Else
            If yearx >= 2020 And scenX > 0 Then
                If scenX = 1 Then hilf = translate("lbl_Strahlung") + ": scenario B1, year " + Format(yearx, "0")
                If scenX = 2 Then hilf = translate("lbl_Strahlung") + ": scenario A1B, year " + Format(yearx, "0")
                If scenX = 3 Then hilf = translate("lbl_Strahlung") + ": scenario A2, year " + Format(yearx, "0")
            Else
                If STyp = 1 Or STyp = 3 Or STyp = 10 Then
                    hilf = translate("lbl_Strahlung") + ": " & MeasurementPeriodGlobalRadiation
                Else
                    If Period_AdaptionR = 0 Then
                        hilf = translate("lbl_Strahlung") + ": " & translate("lbl_period_old") & " = " & "1981-90"
                    Else
                        hilf = translate("lbl_Strahlung") + ": " & translate("lbl_period_new") & " = " & "1991-2010"
                    End If
                End If
            End If
        End If
        PrintLine(fnum, hilf)

        ' Mirrors the radiation source logic for temperature, using UseImportedTemperature and
        ' Period_Adaption with their own period labels.
        If UseImportedTemperature Then
            hilf = translate("csLabel2") & ": " & translate("lbl_imported_data") & " = " & CStr(yearx)
        Else
            If yearx >= 2020 And scenX > 0 Then
                If scenX = 1 Then hilf = translate("csLabel2") + ": scenario B1, year " + Format(yearx, "0")
                If scenX = 2 Then hilf = translate("csLabel2") + ": scenario A1B, year " + Format(yearx, "0")
                If scenX = 3 Then hilf = translate("csLabel2") + ": scenario A2, year " + Format(yearx, "0")
            Else
                If STyp = 1 Or STyp = 3 Or STyp = 10 Then
                    hilf = translate("csLabel2") + ": " & MeasurementPeriodTemperature
                Else
                    If Period_Adaption = 0 Then
                        hilf = translate("csLabel2") + ": " & translate("lbl_period_old") & " = " & "1961-90"
                    Else
                        hilf = translate("csLabel2") + ": " & translate("lbl_period_new") & " = " & "2000-2009"
                    End If
                End If
            End If
        End If
        PrintLine(fnum, hilf)

    End Sub

End Module
