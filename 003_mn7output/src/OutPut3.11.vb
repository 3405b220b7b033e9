' Writes one site's monthly climate table as a semicolon-separated text file: a header and unit
' row, twelve month rows, a yearly summary row, a translated legend, and a footer with snow and
' wind loads. Before any table output, the site's country code selects the snow and wind load
' interpolation, so both values are ready for the footer. Each month row also carries an
' astronomical day length worked out from the sun's hour angle. The shf flag and the station type
' decide which radiation and sunshine arrays fill the table, and the site position comes from
' shared module state.
Imports ModelData

Partial Module OutPut3

    ''' <summary>
    ''' The caller must have filled the monthly arrays and set latitude, longitude and altitude
    ''' before calling. Any failure closes the file and is raised again as a plain Exception that
    ''' carries only the original message.
    ''' </summary>
    Public Sub TravOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal styp As Short, ByVal drynr As Long, ByVal lokal As Short, ByVal snmax As Single, ByVal snowdaysmorning As Single, ByVal datadir As String)
        Dim j, k As Short
        Try
            k = FreeFile()
            FileOpen(k, monsavename, OpenMode.Output)
            ' Called before anything is printed, with the same display flags the caller passed in,
            ' so whatever it sets up is in place for the header row.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)
            Dim wss As Single
            Dim laenge As Single
            Dim damax As Short
            Dim languageextra1 As String
            Dim languageextra2 As String
            Dim languageextra3 As String
            Dim languageextra5 As String
            Dim languageextra6 As String
            Dim languageextra7 As String
            Dim languageextra9 As String
            Dim languageextra10 As String
            Dim languageextra11 As String
            Dim languageextra12 As String
            Dim languageextra13 As String
            Dim languageextra15 As String
            Dim languageextra16 As String
            ' -999 remains as the printed load whenever no branch below assigns one, for example
            ' for a country code that matches no case.
            Dim snow As Single = -999

            Dim wind As Single = -999
            Dim z As Short = 0

            z = MathHelpers.nation_europe(latitude, longitude, datadir)
            ' Codes 41 and 423 go straight to the _ch interpolations. Other sites near the border
            ' are tested against the _ch area next.
            If z = 41 Or z = 423 Then
                snow = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                wind = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)
            Else
                If MathHelpers.NearCH(longitude, latitude) Then
                    ' Fills LaKoX and LaKoY from the current latitude and longitude, and InOutCH
                    ' reads them on the next line, so this call must come first.
                    GeoKoord2()
                    If MathHelpers.InOutCH(LaKoX, LaKoY, datadir) Then
                        snow = InterPolation.snowlast_ch(datadir, latitude, longitude, altitude)
                        wind = InterPolation.windlast_ch(datadir, latitude, longitude, altitude)
                    Else
                        ' Sites near the border but outside the _ch area fall back to their own
                        ' code. Only code 49 sets a wind load, and it passes lokal to windlast_de.
                        Select Case z
                            Case 43
                                snow = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                            Case 33
                                snow = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                            Case 49
                                snow = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                                wind = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                        End Select
                    End If
                Else
                    ' Same code dispatch as the branch above, used for sites that are not near the
                    ' border.
                    Select Case z
                        Case 43
                            snow = InterPolation.snowlast_at(datadir, latitude, longitude, altitude)
                        Case 33
                            snow = InterPolation.snowlast_fr(datadir, latitude, longitude, altitude)
                        Case 49
                            snow = InterPolation.snowlast_de(datadir, latitude, longitude, altitude)
                            wind = InterPolation.windlast_de(datadir, latitude, longitude, altitude, lokal)
                    End Select
                End If
            End If

            ' monname(13) labels the header column. The horizontal-radiation and sunshine headers
            ' get HeaderPrefix and HorizontalSuffix.
            PrintLine(k, monname(13), ";", "Ta", ";", "Ta min", ";", "Ta dmin", ";", "Ta dmax", ";", "Ta max", ";", "RH", ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "SDm" & HorizontalSuffix, ";", "SDd" & HorizontalSuffix, ";", "SD astr.", ";", "RR", ";", "RD", ";", "FF", ";", "DD")
            PrintLine(k, "", ";", "[C]", ";", "[C]", ";", "[C]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[kWh/m2]", ";", "[h]", ";", "[h]", ";", "[h]", ";", "[mm]", ";", "[d]", ";", "[m/s]", ";", "[deg]")
            For j = 0 To 11
                damax = mn_output_calc.DaysPM(j)
                ' Both the hour angle and the declination are taken on this single day of month j,
                ' so one date stands for the whole month. dofy and d are shared state overwritten
                ' on each pass.
                dofy = 15 + tnr(j + 1, sy(j + 1))
                wss = Sonne.get_wss(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)
                d = Sonne.get_declination(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy)
                ' And binds tighter than Or, so this reads (d>0 And lat>0 And wss=0) Or (d<0 And
                ' lat<0 And wss=0). A zero hour angle with declination and latitude of the same
                ' sign means the sun never sets, giving 24 h.
                If d > 0 And latitude > 0 And wss = 0 Or d < 0 And latitude < 0 And wss = 0 Then
                    laenge = 24
                Else
                    ' Day length is 24·wss/π, so wss = π/2 gives 12 h. A zero wss that fell
                    ' through the test above gives 0 h.
                    laenge = 24 * (wss / (Math.PI))
                End If

                If shf = False Then
                    ' For this station type below this drynr, sdi fills the monthly column. The
                    ' daily column always uses sdic / damax.
                    If styp = 1 And drynr < 34 Then
                        ' The daily sunshine column is the monthly total divided by the days in
                        ' the month, e.g. 155 h / 31 = 5.0 h.
                        PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", mn_output_calc.KoTrm(minti(j), 1), ";", mn_output_calc.KoTrm(tamindm(j), 1), ";", mn_output_calc.KoTrm(tamaxdm(j), 1), ";", mn_output_calc.KoTrm(maxti(j), 1), ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(GlobalHorizontal(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdi(j), "0"), ";", mn_output_calc.KoTrm(sdic(j) / damax, 1), ";", mn_output_calc.KoTrm(laenge, 1), ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
                    Else
                        PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", mn_output_calc.KoTrm(minti(j), 1), ";", mn_output_calc.KoTrm(tamindm(j), 1), ";", mn_output_calc.KoTrm(tamaxdm(j), 1), ";", mn_output_calc.KoTrm(maxti(j), 1), ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(GlobalHorizontal(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdic(j), "0"), ";", mn_output_calc.KoTrm(sdic(j) / damax, 1), ";", mn_output_calc.KoTrm(laenge, 1), ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
                    End If
                Else
                    ' With shf set, radiation comes from ghhmonth and both sunshine columns from
                    ' sdich.
                    PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", mn_output_calc.KoTrm(minti(j), 1), ";", mn_output_calc.KoTrm(tamindm(j), 1), ";", mn_output_calc.KoTrm(tamaxdm(j), 1), ";", mn_output_calc.KoTrm(maxti(j), 1), ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(ghhmonth(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdich(j), "0"), ";", mn_output_calc.KoTrm(sdich(j) / damax, 1), ";", mn_output_calc.KoTrm(laenge, 1), ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
                End If
            Next
            ' After the loop j has stepped past 11 and equals 12, so this row reads index 12 of
            ' every array as the yearly values. For styp 1 it always uses sdi, whatever shf says.
            If styp = 1 Then
                ' The daily sunshine here is the yearly total over 365 days, e.g. 1825 h gives 5.0
                ' h. The minimum/maximum and day-length columns stay blank.
                PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", " ", ";", " ", ";", " ", ";", " ", ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(GlobalHorizontal(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdi(j), "0"), ";", mn_output_calc.KoTrm(sdi(j) / 365, 1), ";", " ", ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
            Else
                If shf = False Then
                    ' For other station types, shf picks sdic or sdich, just as it does in the
                    ' month rows.
                    PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", " ", ";", " ", ";", " ", ";", " ", ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(GlobalHorizontal(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdic(j), "0"), ";", mn_output_calc.KoTrm(sdic(j) / 365, 1), ";", " ", ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
                Else
                    PrintLine(k, monname(j), ";", mn_output_calc.KoTrm(AirTemperature(j), 1), ";", " ", ";", " ", ";", " ", ";", " ", ";", Format(RelativeHumidity(j), "0"), ";", Format(MathHelpers.UnitkWh(ghhmonth(j), j, mn_output_calc.DaysPM(j)), "0"), ";", Format(sdich(j), "0"), ";", mn_output_calc.KoTrm(sdich(j) / 365, 1), ";", " ", ";", Format(Precipitation(j), "0"), ";", mn_output_calc.KoTrm(rdi(j), 1), ";", mn_output_calc.KoTrm(WindSpeed(j), 1), ";", Format(DegreeDays(j), "0"))
                End If
            End If

            PrintLine(k, "")

            ' Each legend line pairs a column code from the header with its translated
            ' description. Ta min and Ta max are marked as approximate.
            PrintLine(k, Sprache_output.translateX("Leg_Legende"))
            languageextra1 = Sprache_output.translateX("chk_Lufttemp")
            languageextra2 = Sprache_output.translateX("param_RR")
            languageextra3 = Sprache_output.translateX("param_Sd")
            languageextra5 = Sprache_output.translateX("chk_Windg")
            languageextra6 = Sprache_output.translateX("chk_RH")
            languageextra7 = Sprache_output.translateX("chk_RD")
            languageextra9 = Sprache_output.translateX("chk_lowEx")
            languageextra10 = Sprache_output.translateX("chk_highEx")
            languageextra11 = Sprache_output.translateX("param_MinTa")
            languageextra12 = Sprache_output.translateX("param_MaxTa")
            languageextra13 = Sprache_output.translateX("Astronom")
            languageextra16 = Sprache_output.translateX("chk_WindR")

            PrintLine(k, "Ta:", ";", languageextra1)
            PrintLine(k, "RH:", ";", languageextra6)
            PrintLine(k, "Ta min:", ";", languageextra9 & " (approx.)")
            PrintLine(k, "Ta max:", ";", languageextra10 & " (approx.)")
            PrintLine(k, "Ta dmin:", ";", languageextra11)
            PrintLine(k, "Ta dmax:", ";", languageextra12)
            PrintLine(k, "SD:", ";", languageextra3)
            PrintLine(k, "RR:", ";", languageextra2)
            PrintLine(k, "RD:", ";", languageextra7)
            PrintLine(k, "FF:", ";", languageextra5)
            PrintLine(k, "SD astr.:", ";", languageextra3 & ", " & languageextra13)
            PrintLine(k, "DD:", ";", languageextra16)
            languageextra15 = Sprache_output.translateX("Leg_H_Gh")
            PrintLine(k, "H_Gh:", ";", languageextra15)

            PrintLine(k, "")
            ' Two decimals are printed for the snow load and whole days for snowdaysmorning. An
            ' unassigned load prints from its -999 start value.
            PrintLine(k, Sprache_output.translate("Snow load") & " (DE/AT/CH/FR): " & mn_output_calc.KoTrm(snow, 2) & " [kN/m2], " & Sprache_output.translate("days with snow") & ": " & Format(snowdaysmorning, "0") & " [" & Sprache_output.translate("days") & "]")
            ' Only the _ch and _de paths set a wind load, which matches the DE/CH label.
            PrintLine(k, Sprache_output.translate("Wind load") & " (DE/CH): " & mn_output_calc.KoTrm(wind, 2) & " [kN/m2]")
            PrintLine(k, Sprache_output.translate("Approximate data of snow and wind loads data based on national legislation"))

            FileClose(k)
        Catch ex As Exception
            Dim outtext As String = ex.Message
            ' Closes the handle opened above so the file is not left locked before the error is
            ' passed on.
            FileClose(k)
            Throw New Exception(outtext)
        End Try
    End Sub

End Module
