' Fills a station XML template with site metadata and model notes, then writes ten hourly value
' files beside it; a second routine writes a semicolon-separated monthly table with a legend.
' CCM_Output reads coordinates, option flags and the hourly arrays from module-level state rather
' than from its parameters, and saves the XML next to the hourly output name. It then writes each
' weather quantity to its own file in that folder. CCM_OutMon works the same way on the monthly
' arrays. Both routines replace a caught exception with a new one that carries only the message.
Imports System.Data.SQLite
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers

Partial Module OutPut3

    ''' <summary>
    ''' HourSaveName must end in a four-character extension such as ".dat", because both the XML
    ''' name and the output folder are derived from it by position.
    ''' </summary>
    Sub CCM_Output(ByVal HourSaveName As String, ByVal shf As Boolean, ByVal sindex As Long, ByVal sname As String, ByVal tzone As Single, _
                   ByVal Period_Adaption As Int16, ByVal Period_AdaptionR As Int16, ByVal styp As Int16, _
                   ByVal gen_variante As Int16, ByVal tempvariante As Int16, ByVal diffuse_model As Int16, _
                   ByVal gh_extra As Int16, ByVal ta_extra As Int16)
        Dim pfad, pf2, dummy As String
        Dim i, pfx, fT, fRh, fGh, fdh, fInv, fInw, fN, fDD, fFF, file2w, fRR As Int16
        Dim asn As String
        ' Cuts the last four characters, so "C:\out\site.dat" gives "C:\out\site"; the XML is
        ' later saved as "C:\out\site.xml".
        pfad = Left(HourSaveName, HourSaveName.Length - 4)
        pfx = pfad.LastIndexOf("\")
        ' Keeps everything up to and including the last backslash, so the example gives "C:\out\",
        ' the folder that receives all ten .w6 files.
        pf2 = Left(HourSaveName, pfx + 1)
        ' Takes the second comma-separated field of the entry assembly's full name, which has the
        ' form " Version=x.y.z.w" with a leading space; it is appended to the Notes text as it
        ' stands.
        Dim versionText As String = system.reflection.assembly.GetEntryAssembly.FullName.Split(",")(1)
        Dim cityName As String

        Try
            If styp = 6 Or styp = 7 Or styp = 17 Then
                If yearx > 2002 Then asn = yearx Else asn = ""
            Else
                If Period_AdaptionR = 0 Then
                End If
            End If

            ' Only the first Station, Narration, Continent, Country, City, Timezone, Lon, Lat,
            ' Height and DatasetID elements are edited; Description uses the last one, and every
            ' Notes element is rewritten below.
            Dim xml As XDocument = XDocument.Load(datadir & "mtstation.xml")
            Dim ee As XElement = xml.Descendants("Station").First  ' only one Station
            ' A site index of 1000 or less clears the wmo attribute instead of writing the number.
            If sindex > 1000 Then ee.Attribute("wmo").Value = sindex.ToString Else ee.Attribute("wmo").Value = "" ' from year 2000 (temp dataset)
            ee.Value = sname
            '
            Dim cc As XElement = xml.Descendants("Narration").First
            ' A lokal value outside 0 to 13 matches no case and leaves the text "free".
            Dim lok As String = "free"
            Select Case lokal
                Case 0
                    lok = "open"
                Case 1
                    lok = "depression"
                Case 2
                    lok = "cold hollow"
                Case 3
                    lok = "sea/lake"
                Case 4
                    lok = "city"
                Case 5
                    lok = "s incline"
                Case 6
                    lok = "w/e incline"
                Case 7
                    lok = "valley"
                Case 8
                    lok = "valley central alps"
                Case 9
                    lok = "Foehn valley"
                Case 10
                    lok = "valley alpine foothills"
                Case 11
                    lok = "s valley side"
                Case 12
                    lok = "w/e valley side"
                Case 13
                    lok = "summit"
            End Select
            cc.Value = lok & ", climate zone = " & Prn_Strahlungsregion
            '
            Dim wx As XElement = xml.Descendants("Continent").First
            ' A WorldPart of 0 or 1 both give Europe; a value outside 0 to 6 leaves the template's
            ' Continent text unchanged.
            If WorldPart = 0 Or WorldPart = 1 Then wx.Value = "Europe"
            If WorldPart = 2 Then wx.Value = "North America"
            If WorldPart = 3 Then wx.Value = "South America"
            If WorldPart = 4 Then wx.Value = "Africa"
            If WorldPart = 5 Then wx.Value = "Asia"
            If WorldPart = 6 Then wx.Value = "Oceania"
            '
            Dim wxc As XElement = xml.Descendants("Country").First
            ' Only WorldPart 0 looks up a country from latitude and longitude, and only six
            ' returned codes are named; every other code and every other world part writes "-".
            If WorldPart = 0 Then
                Select Case nation_europe(latitude, longitude, datadir)
                    Case 41
                        wxc.Value = "Switzerland"
                    Case 49
                        wxc.Value = "Germany"
                    Case 43
                        wxc.Value = "Austria"
                    Case 33
                        wxc.Value = "France"
                    Case 39
                        wxc.Value = "Italy"
                    Case 44
                        wxc.Value = "United Kingdom"
                    Case Else
                        wxc.Value = "-"
                End Select
            Else
                wxc.Value = "-"
            End If
            '
            cityName = sname
            Dim xlv As Int16 = Len(sname)
            Dim xin As Int16 = InStr(sname, " ")
            If xin > 0 Then
                If xin = (xlv - 2) Then
                    cityName = Left(sname, xin - 1)
                End If
            End If
            Dim wxcity As XElement = xml.Descendants("City").First
            wxcity.Value = cityName
            '
            Dim tmz As XElement = xml.Descendants("Timezone").First
            ' The whole hours and the minutes from the fraction are formatted separately: 5.5
            ' gives "+05:30" and -3.5 gives "-03:30". A zone of exactly 0 falls into the Else
            ' branch and gives "-00:00".
            If tzone > 0 Then
                tmz.Value = "+" & Format(Fix(tzone), "00") & ":" & Format((tzone - Fix(tzone)) * 60, "00")
            Else
                tmz.Value = "-" & Format(Fix(-tzone), "00") & ":" & Format((-tzone - Fix(-tzone)) * 60, "00")
            End If
            '
            Dim wxl As XElement = xml.Descendants("Lon").First
            wxl.Value = Format(longitude, "0.000")
            '
            Dim wxl2 As XElement = xml.Descendants("Lat").First
            wxl2.Value = Format(latitude, "0.000")
            '
            Dim wxh As XElement = xml.Descendants("Height").First
            wxh.Value = Format(altitude, "0") ' meter
            '
            Dim sid As XElement = xml.Descendants("DatasetID").First
            ' The same fixed dataset id is written for every site.
            sid.Attribute("id").Value = "1679216"
            '
            Dim desc As XElement = xml.Descendants("Description").Last
            ' Each styp picks one description; an styp not listed keeps the template's text, which
            ' the option summaries below are then appended to.
            If styp = 1 Then desc.Value = "TMY/DRY"
            If styp = 2 Or styp = 3 Or styp = 10 Then desc.Value = "generated data from monthly means measured at stations"
            If styp = 5 Then desc.Value = "interpolated and generated data for user defined sites"
            If styp = 6 Then desc.Value = "data based on imported hourly data"
            If styp = 7 Or styp = 17 Then desc.Value = "generated data from imported monthly means"
            If styp = 4 Or styp = 9 Then desc.Value = "interpolated and generated data for cities"
            '
            Dim sprServe As Int16 = Language
            Language = 2
            'set german language for coding technical data and load german constants

            Dim msti, ms, hstring1, hstringRS, hstringS As String
            Dim snr, hinloop, hinloopS As Int16
            ' msti collects the option summary as a comma-separated list. Each block below starts
            ' the list if it is still empty and otherwise appends ", " first.
            msti = "" : hstringRS = "" : hstringS = ""
            'checking what kind of special output data have to be coded into the m-file
            If shf Or (SHHF And Not SHHIF) Then
                ms = "Horizontbelastet" : Sprache_output.Menue_Bezeichnung(ms) : msti = ms
            End If
            If GhMaxF Then
                ms = "GhMaxDaten" : Sprache_output.Menue_Bezeichnung(ms)
                If Len(msti) = 0 Then
                    msti = ms
                Else
                    msti = msti & ", " & ms
                End If
            End If
            ' For gh_extra = 1, Gh_year picks yearly (0) or monthly (anything else) minimum. For
            ' any larger gh_extra, Gh_year 2 gives the yearly maximum and Gh_year 1 gives monthly
            ' extremes, except when gh_extra is 2. Every other case gives the monthly maximum, so
            ' gh_extra = 2 with Gh_year = 1 yields "monthly maximum".
            If gh_extra > 0 Then
                If gh_extra = 1 Then
                    If Gh_year = 0 Then
                        ms = translateX("10 y yearly minimum")
                    Else
                        ms = translateX("10 y monthly minimum")
                    End If
                ElseIf Gh_year = 2 Then
                    ms = translateX("10 y yearly maximum")
                ElseIf Gh_year = 1 And gh_extra <> 2 Then
                    ms = translateX("10 y monthly extremes (summer/winter different)")
                Else
                    ms = translateX("10 y monthly maximum")
                End If
                If Len(msti) = 0 Then
                    msti = "Gh = " & ms
                Else
                    msti = msti & ", " & "Gh = " & ms
                End If
            End If
            ' Same selection as for Gh, driven by ta_extra and Ta_year.
            If ta_extra > 0 Then
                If ta_extra = 1 Then
                    If Ta_year = 0 Then
                        ms = translateX("10 y yearly minimum")
                    Else
                        ms = translateX("10 y monthly minimum")
                    End If
                ElseIf Ta_year = 2 Then
                    ms = translateX("10 y yearly maximum")
                ElseIf Ta_year = 1 And ta_extra <> 2 Then
                    ms = translateX("10 y monthly extremes (summer/winter different)")
                Else
                    ms = translateX("10 y monthly maximum")
                End If
                If Len(msti) = 0 Then
                    msti = "Ta = " & ms
                Else
                    msti = msti & ", " & "Ta = " & ms
                End If
            End If
            If RandomSeed > 0 Then
                If Len(msti) = 0 Then
                    msti = "Random Seed = " & RandomSeed
                Else
                    msti = msti & ", " & "Random Seed = " & RandomSeed
                End If
            End If
            ' Any Fix_Albedo above -999 is listed with its value.
            If Fix_Albedo > -999 Then
                If Len(msti) = 0 Then
                    msti = "Albedo = " & Fix_Albedo
                Else
                    msti = msti & ", " & "Albedo = " & Fix_Albedo
                End If
            End If
            If imp_gh Or UseImportedTemperature Then
                ms = "cmd_actual" : Sprache_output.Menue_Bezeichnung(ms)
                If Len(msti) = 0 Then
                    msti = ms & " = " & translate("lbl_imported_data")
                Else
                    msti = msti & ", " & ms & " = " & translate("lbl_imported_data")
                End If
            End If

            ' Nearest-station text is built only for styp 5 and 10. Each half is skipped when that
            ' quantity comes from imported data.
            If styp = 10 Or styp = 5 Then
                If Not imp_gh Then
                    ' An NStatGhFlag of 90 replaces the station list with the
                    ' satellite-interpolation label.
                    If NStatGhFlag <> 90 Then
                        hstringRS = translate("lbl_tl_nearest") & ": Gh: "
                        snr = 0
                        If NStatGhFlag <> 99 Then
                            ' After the loop ends, snr is one past its last value, so the line
                            ' after the loop adds one more name without a trailing comma. A flag
                            ' of 3 or more lists stations 0, 1 and 2; a flag of 2 lists 0 and 1; a
                            ' flag of 1, or 99 (which skips the loop), lists only station 0.
                            For snr = 0 To Math.Min(1, NStatGhFlag - 2)
                                hstring1 = name_dist_nearest_site(NearestStationGh(snr)) & ", "
                                hstringRS = hstringRS & hstring1
                            Next snr
                        End If
                        hstring1 = name_dist_nearest_site(NearestStationGh(snr))
                        hstringRS = hstringRS & hstring1
                    Else
                        hstringRS = "Gh: " & translate("lbl_satinterpol")
                    End If
                End If
                If Not UseImportedTemperature Then
                    hstringS = translate("lbl_tl_nearest") & ": Ta: "
                    snr = 0
                    If NStatTaFlag <> 99 Then
                        ' Same counting as for Gh: at most three names, with the last one added
                        ' after the loop.
                        For snr = 0 To Math.Min(1, NStatTaFlag - 2)
                            hstring1 = name_dist_nearest_site(NearestStationTa(snr)) & ", "
                            hstringS = hstringS & hstring1
                        Next snr
                    End If
                    hstring1 = name_dist_nearest_site(NearestStationTa(snr))
                    hstringS = hstringS & hstring1
                End If
            End If
            '
            Language = sprServe 'reset language to the language chosen by the user for the m-file main sections

            ' Summaries are joined to the description with "; " in the fixed order options, Gh
            ' stations, Ta stations, and empty parts are skipped.
            If msti.Length > 0 Then desc.Value = desc.Value & "; " & msti
            If hstringRS.Length > 0 Then desc.Value = desc.Value & "; " & hstringRS
            If hstringS.Length > 0 Then desc.Value = desc.Value & "; " & hstringS
            '
            Dim nts As XElement = xml.Descendants("Notes").First()
            If tempvariante = 0 Then
                nts.Value = "Temperature Model: Standard, Meteonorm" & versionText
            Else
                nts.Value = "Temperature Model: 10 year extreme, Meteonorm" & versionText
            End If
            Dim n0 As Int16 = 0
            Dim dummy2 As String
            ' Any diffuse_model other than 0 is labelled BRL.
            If diffuse_model = 0 Then dummy2 = "Perez" Else dummy2 = "BRL"
            ' Notes are matched by document position. Zero-based positions 2 and 3, and 10 onward,
            ' get the radiation model. Position 0 keeps the temperature model; the rest get only
            ' the version text.
            For Each ntx As XElement In xml.Descendants("Notes")
                Select Case n0
                    Case 0
                    Case 1, 4, 5, 6, 7, 8, 9
                        ntx.Value = "Meteonorm " & versionText
                    Case Else
                        ntx.Value = "Radiation model: " & dummy2 & "; " & "Meteonorm " & versionText
                End Select
                n0 += 1
            Next ntx
            '
            xml.Save(pfad & ".xml")

            ' The ten hourly files have fixed names in the output folder, so each run overwrites
            ' the previous run's files there.
            fT = FreeFile()
            FileOpen(fT, pf2 & "Temperature_20000000.w6", OpenMode.Output) ' name change trial
            fRh = FreeFile()
            FileOpen(fRh, pf2 & "RelativeHumidity_20000001.w6", OpenMode.Output)
            fGh = FreeFile()
            FileOpen(fGh, pf2 & "DirectSolarRadiation_20000002.w6", OpenMode.Output)
            fdh = FreeFile()
            FileOpen(fdh, pf2 & "DiffuseSolarRadiation_20000003.w6", OpenMode.Output)
            fInw = FreeFile()
            FileOpen(fInw, pf2 & "LongWaveSkyRadiation_20000004.w6", OpenMode.Output)
            fInv = FreeFile()
            FileOpen(fInv, pf2 & "LongWaveEmission_20000005.w6", OpenMode.Output)
            fN = FreeFile()
            FileOpen(fN, pf2 & "CloudCoverage_20000006.w6", OpenMode.Output)
            fDD = FreeFile()
            FileOpen(fDD, pf2 & "WindDirection_20000007.w6", OpenMode.Output)
            fFF = FreeFile()
            FileOpen(fFF, pf2 & "WindVelocity_20000008.w6", OpenMode.Output)
            file2w = FreeFile()
            FileOpen(file2w, pf2 & "Precipitation_20000009.w6", OpenMode.Output)

            ' Months are walked in order with DaysPM days each. Each day's index comes from adding
            ' the day within the month to the offset that tnr returns for month i + 1 and sy(i +
            ' 1).
            For i = 0 To 11
                For newday As Integer = 0 To DaysPM(i) - 1
                    ' dofy is not declared here, so this loop overwrites a shared variable that
                    ' keeps the last day index after the routine returns.
                    dofy = newday + tnr(i + 1, sy(i + 1))
                    For hn As Integer = 0 To 23
                        ' Every line has the same five fields: day index, hour 0 to 23, two
                        ' literal zeros, and the value. The KoTrm argument is 1 for temperature,
                        ' humidity, wind speed and precipitation, 0 for radiation and wind
                        ' direction, and 3 for cloud cover.
                        PrintLine(fT, dofy, hn, "0", "0", KoTrm(ta(dofy, hn), 1))
                        PrintLine(fRh, dofy, hn, "0", "0", KoTrm(rh(dofy, hn), 1))
                        If shf Then
                            ' The first file gets the beam part as global minus diffuse. With shf
                            ' set, global and diffuse come from the Gkh and Dkh arrays.
                            PrintLine(fGh, dofy, hn, "0", "0", KoTrm(Gkh(dofy, hn) - Dkh(dofy, hn), 0))
                            PrintLine(fdh, dofy, hn, "0", "0", KoTrm(Dkh(dofy, hn), 0))
                        Else
                            PrintLine(fGh, dofy, hn, "0", "0", KoTrm(Gh(dofy, hn) - dh(dofy, hn), 0))
                            PrintLine(fdh, dofy, hn, "0", "0", KoTrm(dh(dofy, hn), 0))
                        End If
                        PrintLine(fInw, dofy, hn, "0", "0", KoTrm(ird(dofy, hn), 0))
                        ' The emission column is written with its sign flipped, so a stored -350
                        ' appears as 350.
                        PrintLine(fInv, dofy, hn, "0", "0", KoTrm(-iru(dofy, hn), 0))
                        ' Cloud values are divided by eight before writing, so 4 is written as
                        ' 0.5.
                        PrintLine(fN, dofy, hn, "0", "0", KoTrm(bew(dofy, hn) * 0.125, 3))
                        PrintLine(fDD, dofy, hn, "0", "0", KoTrm(dd(dofy, hn), 0))
                        PrintLine(fFF, dofy, hn, "0", "0", KoTrm(ff(dofy, hn), 1))
                        PrintLine(file2w, dofy, hn, "0", "0", KoTrm(ppt(dofy, hn), 1))

                    Next hn
                Next newday
            Next i
            ' The files are closed only on this normal path.
            FileClose(fT)
            FileClose(fRh)
            FileClose(fGh)
            FileClose(fdh)
            FileClose(fInw)
            FileClose(fInv)
            FileClose(fN)
            FileClose(fDD)
            FileClose(fFF)
            FileClose(file2w)

        Catch ex As Exception
            ' The rethrown exception keeps only the message text. The original exception type,
            ' inner exception and stack trace are not passed to the caller.
            Dim msg As String = ex.Message
            FileClose(fRR)
            Throw New Exception(msg)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one semicolon-separated text file: a header row, a units row, thirteen data rows for
    ''' indices 0 to 12, then a legend. The shf flag switches both the radiation columns and their
    ''' legend keys.
    ''' </summary>
    Public Sub CCM_OutMon(ByVal stramonindex As Int16, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)
        Dim iFileNr, i As Int16
        Dim leg1, leg2, leg3, leg4, hstring2, hstring3, hstring4, hstring5, hstring6, hstring7, hstring8, hstring9, hstring10, hstring11, hstring12 As String
        Dim gdho, gbho, Linw, Liym, rrmm As String
        Try
            iFileNr = FreeFile()
            FileOpen(iFileNr, monsavename, OpenMode.Output)
            ' Runs before the header line, which reads HeaderPrefix, HorizontalSuffix and
            ' HorizontalSuffixDh.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            ' monname(13) fills the top-left cell, so the monname array needs at least fourteen
            ' entries.
            PrintLine(iFileNr, monname(13), ";", "Ta", ";", "RH", ";", HeaderPrefix & "Bh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Lin", ";", "Lup", ";", "N", ";", "DD", ";", "FF", ";", "RR")
            PrintLine(iFileNr, "", ";", "[C]", ";", "[%]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[octas]", ";", "[grad]", ";", "[m/s]", ";", "[mm]")
            For i = 0 To 12
                ' With shf, the beam column is ghhmonth minus dhhmonth and the diffuse column is
                ' dhhmonth. Otherwise the columns use GlobalHorizontal minus DhMonth and DhMonth,
                ' so a month with 120 global and 45 diffuse shows 75 and 45.
                If shf Then
                    PrintLine(iFileNr, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(RelativeHumidity(i), 1), ";", Format(ghhmonth(i) - dhhmonth(i), "0"), ";", Format(dhhmonth(i), "0"), ";", Format(irdmon(i), "0"), ";", Format(irumon(i), "0"), ";", KoTrm(BeamIrradiance(i), 1), ";", Format(DegreeDays(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", Format(Precipitation(i), "0"))
                Else
                    PrintLine(iFileNr, monname(i), ";", KoTrm(AirTemperature(i), 1), ";", KoTrm(RelativeHumidity(i), 1), ";", Format(GlobalHorizontal(i) - DhMonth(i), "0"), ";", Format(DhMonth(i), "0"), ";", Format(irdmon(i), "0"), ";", Format(irumon(i), "0"), ";", KoTrm(BeamIrradiance(i), 1), ";", Format(DegreeDays(i), "0"), ";", KoTrm(WindSpeed(i), 1), ";", Format(Precipitation(i), "0"))
                End If
            Next i
            ' A blank line separates the data from the legend. Each legend line pairs a column key
            ' with its translated text, using ";" as in the table.
            PrintLine(iFileNr, "")
            PrintLine(iFileNr, translateX("Leg_Legende"))
            leg1 = translateX("Leg_G_Dh")
            leg2 = translateX("Leg_G_Dhhor")
            leg3 = translateX("Leg_G_Bh")
            leg4 = translateX("Leg_G_Bhhor")
            hstring2 = translateX("chk_WindR")
            hstring3 = translateX("chk_Windg")
            hstring5 = translateX("chk_RH")
            hstring10 = translateX("chk_BEW")
            hstring12 = translateX("chk_Lufttemp")
            Linw = translateX("Leg_G_Lin")
            Liym = translateX("Leg_G_Lup")
            rrmm = translateX("param_RR")
            PrintLine(iFileNr, "N:", ";", hstring10)
            PrintLine(iFileNr, "RR:", ";", rrmm)
            PrintLine(iFileNr, "FF:", ";", hstring3)
            PrintLine(iFileNr, "DD:", ";", hstring2)
            PrintLine(iFileNr, "Rh:", ";", hstring5)
            PrintLine(iFileNr, "Ta:", ";", hstring12)
            ' The legend keys follow the same shf choice as the data rows, so the horizon-labelled
            ' keys appear only when the horizon columns were written.
            If shf Then
                PrintLine(iFileNr, "G_Bhhor:", ";", leg4)
                PrintLine(iFileNr, "G_Dhhor:", ";", leg2)
            Else
                PrintLine(iFileNr, "G_Bh:", ";", leg3)
                PrintLine(iFileNr, "G_Dh:", ";", leg1)
            End If
            PrintLine(iFileNr, "Lin:", ";", Linw)
            PrintLine(iFileNr, "Lup:", ";", Liym)
            FileClose(iFileNr)
        Catch ex As Exception
            ' Closes the monthly file on failure, then rethrows with only the message, as
            ' CCM_Output does.
            Dim msg As String = ex.Message
            FileClose(iFileNr)
            Throw New Exception(msg)
        End Try
    End Sub

End Module
