' Writes monthly climate and radiation summaries to text files, one table per call. Each public
' routine gets a free file number, opens the target for output and calls SetBeginEndSign with the
' same flags before any header line that uses HeaderPrefix. It then writes one row per month at
' indices 0 to 11 and an annual row at index 12, followed by a legend of translated labels, and
' closes the file. The shf flag chooses between the ghhmonth/dhhmonth arrays and the
' GlobalHorizontal/DhMonth arrays. GalneLio_outmon computes its means from hourly and daily
' functions, while WacMonSave and WacOutMon only format monthly arrays already held by the module.
Imports SelratorGUI
Imports System.Math
Imports ModelData

Partial Module OutPut3

#Region "Monatsmittel Strahlung"

    ''' <summary>
    ''' Writes a semicolon-separated table of monthly means: mean solar elevation over daylight
    ''' hours, kt as monthly global over ghex, rho from rhody, air temperature, tli, gcsi minus mean
    ''' diffuse, bkmonth, mean diffuse, and monthly diffuse and global. Of the parameters, only the
    ''' flags and the file name are read.
    ''' </summary>
    Public Sub GalneLio_outmon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal tempindex As Short)


        Dim monr As Short
        Dim pf As Short = 0

        ' Each array has 13 slots; index 12 collects the annual value, which is first summed from
        ' the months and then divided by 12.
        Dim mittelsw(12) As Single
        Dim mittelgsw(12) As Single
        Dim mitteltagdif(12) As Single
        Dim kmday(12) As Single

        Try          'Monatsmittel

            ' pf stays 0 until FreeFile succeeds, and the Catch block closes whatever number pf
            ' holds at that point.
            pf = FreeFile()
            FileOpen(pf, monsavename, OpenMode.Output)

            ' Called before the header lines because they are built with HeaderPrefix.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' monname(13) labels the month column; monname(0..11) label the month rows and
            ' monname(12) labels the annual row.
            PrintLine(pf, monname(13), ";", "hs ", ";", "kt", ";", "rho", ";", "Ta", ";", "TL", ";", HeaderPrefix & "Bhcs", ";", HeaderPrefix & "Bh", ";", HeaderPrefix & "Dhcs", ";", HeaderPrefix & "Dh", ";", HeaderPrefix & "Gh")
            PrintLine(pf, "", ";", "[°]", ";", "[-]", ";", "[-]", ";", "[°C]", ";", "[-]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]", ";", "[W/m2]")

            Dim idayh As Integer

            ' The annual accumulators start at zero so that months 0 to 11 can each add their mean
            ' before the final division.
            mittelsw(12) = 0
            mittelgsw(12) = 0
            mitteltagdif(12) = 0
            kmday(12) = 0

            ' Runs 13 times. Passes 0 to 11 compute and print one month, and the pass at 12 turns
            ' the sums into averages and prints the annual row.
            For monr = 0 To 12   'am Monatsende noch Monatsendwerte

                If monr < 12 Then

                    ' dpm and dofy are not declared in this routine, so they are shared variables
                    ' and keep the last month's values after the call.
                    dpm = DaysPM(monr)
                    mittelsw(monr) = 0
                    Dim summe As Single = 0
                    mittelgsw(monr) = 0
                    mitteltagdif(monr) = 0
                    kmday(monr) = 0

                    Dim k As Integer

                    For k = 0 To dpm - 1    '12. 2. 0 - 58, nicht Schaltjahr: 0-58, an Schaltjahr: 0 - 59

                        ' dofy is day k of the month, offset by the tnr entry for month monr+1 in
                        ' the row chosen by sy(monr+1).
                        dofy = k + tnr(monr + 1, sy(monr + 1))

                        For idayh = 0 To 23
                            ' Only hours with positive elevation count. hs_spez returns radians,
                            ' and 57.29577951 (180/π) converts them to degrees, so 0.5236 rad
                            ' becomes 30.0°. summe counts these daylight hours for the elevation
                            ' mean.
                            If hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, idayh, True) > 0 Then
                                mittelsw(monr) = mittelsw(monr) + hs_spez(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, idayh, True) * 57.29577951
                                summe = summe + 1
                                ' Diffuse is summed only over daylight hours but divided by all
                                ' hours later. Night hours therefore count as zero in the mean.
                                mitteltagdif(monr) = mitteltagdif(monr) + gdif(dofy, idayh)
                            End If

                        Next
                        ' rhody is taken once per day, so its mean divides by dpm alone.
                        mittelgsw(monr) = mittelgsw(monr) + rhody(dofy)

                    Next
                    mittelgsw(monr) = mittelgsw(monr) / dpm
                    ' Mean over every hour of the month. For a 30-day month the divisor is 720.
                    mitteltagdif(monr) = mitteltagdif(monr) / (dpm * 24)
                    ' A month with no daylight hour (summe = 0) reports 0 instead of dividing by
                    ' zero.
                    If summe > 0 Then
                        mittelsw(monr) = mittelsw(monr) / summe
                    Else
                        mittelsw(monr) = 0
                    End If

                    ' kt is monthly global divided by ghex, taken from ghhmonth when shf is set.
                    ' For example 150 / 300 gives 0.5. A ghex of zero or below gives 0.
                    If ghex(monr) > 0 Then
                        If shf Then
                            kmday(monr) = ghhmonth(monr) / ghex(monr)

                        Else
                            kmday(monr) = GlobalHorizontal(monr) / ghex(monr)

                        End If
                    Else
                        kmday(monr) = 0
                    End If

                    'gesamt
                    mittelsw(12) = mittelsw(12) + mittelsw(monr)
                    ' Monthly means are added unweighted, so each month counts equally in the
                    ' annual value whatever its day count.
                    kmday(12) = kmday(12) + kmday(monr)
                    mittelgsw(12) = mittelgsw(12) + mittelgsw(monr)
                    mitteltagdif(12) = mitteltagdif(12) + mitteltagdif(monr)

                Else

                    ' The annual value is the plain average of the 12 monthly means. Monthly kt
                    ' values averaging 0.45 give 0.45 regardless of month length.
                    mittelsw(12) = mittelsw(12) / 12
                    kmday(12) = kmday(12) / 12
                    mittelgsw(12) = mittelgsw(12) / 12
                    mitteltagdif(12) = mitteltagdif(12) / 12

                End If

                ' Both branches write the same columns except the last two: diffuse and global
                ' come from dhhmonth/ghhmonth when shf is set and from DhMonth/GlobalHorizontal
                ' otherwise. The clear-sky beam column is gcsi minus the mean diffuse computed
                ' above.
                If shf = True Then
                    PrintLine(pf, monname(monr), ";", KoTrm(mittelsw(monr), 1), ";", KoTrm(kmday(monr), 3), ";", KoTrm(mittelgsw(monr), 3), ";",
                                     KoTrm(AirTemperature(monr), 1), ";", KoTrm(tli(monr), 1), ";", KoTrm(gcsi(monr) - mitteltagdif(monr), 1), ";", KoTrm(bkmonth(monr), 1), ";",
                                     KoTrm(mitteltagdif(monr), 1), ";", KoTrm(dhhmonth(monr), 1), ";", KoTrm(ghhmonth(monr), 1))

                Else

                    PrintLine(pf, monname(monr), ";", KoTrm(mittelsw(monr), 1), ";", KoTrm(kmday(monr), 3), ";", KoTrm(mittelgsw(monr), 3), ";",
                                     KoTrm(AirTemperature(monr), 1), ";", KoTrm(tli(monr), 1), ";", KoTrm(gcsi(monr) - mitteltagdif(monr), 1), ";", KoTrm(bkmonth(monr), 1), ";",
                                     KoTrm(mitteltagdif(monr), 1), ";", KoTrm(DhMonth(monr), 1), ";", KoTrm(GlobalHorizontal(monr), 1))

                End If
            Next

            PrintLine(pf, "")

            ' Legend text comes from translateX keys, so its wording follows the active
            ' translation. rho and TL are written as fixed text.
            PrintLine(pf, translateX("Leg_Legende"))  '"Legende:"
            Dim gghlable, gdhlable As String
            Dim Talable As String
            Dim hblable As String
            Dim gcslable As String

            Talable = translateX("chk_Lufttemp") ' "Lufttemperatur" 'sonst ta
            gghlable = translateX("Leg_G_Gh") ' "Globalstrahlung Horizontalfläche" 'sonst lg
            gdhlable = translateX("Leg_G_Dh") '"Diffusstrahlung Horizontalfläche" 'sonst lg
            hblable = translateX("Leg_H_Bh") ' " Direktstrahlung Normalenfläche"
            gcslable = translateX("lbl_clearsky") ' "Globalstrahlung bei klarem Himmel Horizontalfläche" 'sons be

            PrintLine(pf, "G_Gh:", ";", gghlable)
            PrintLine(pf, "G_Gcs:", ";", gcslable)
            PrintLine(pf, "G_Dh:", ";", gdhlable)
            PrintLine(pf, "G_Bh:", ";", hblable)

            PrintLine(pf, "Ta:", ";", Talable)

            PrintLine(pf, "rho:", ";", "Albedo")
            PrintLine(pf, "TL:", ";", "Linke turbidity")

            ' Closes on success. The Catch block closes the file on failure.
            FileClose(pf)

        Catch ex As Exception
            ' The new exception carries only the message text, so the original exception type and
            ' stack trace are not passed on.
            Dim errtext As String = ex.Message
            FileClose(pf)
            Throw New Exception(errtext)
        End Try

    End Sub


    ''' <summary>
    ''' Writes the tab-separated report: a heading, a settings block from SetHorMaxComm, 12 monthly
    ''' rows, a blank line, the annual row, a separator, an aligned legend and unit lines. After
    ''' closing the file it passes the same file name to onlyXstationSv. Most parameters are only
    ''' forwarded to those two calls.
    ''' </summary>
    Public Sub WacMonSave(ByVal monsavename As String, ByVal drynr As Long,
                          ByVal stramonindex As Short, ByVal tempindex As Short,
                          ByVal sname As String, ByVal NStatghFlag As Short,
                          ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short,
                          ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short,
                          ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short,
                          ByVal flneigdeg As Short, ByVal flazideg As Short,
                          ByVal nr_cold_days As Short, ByVal nr_hot_days As Short,
                          ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short,
                          ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short,
                          ByVal gh_extra As Short, ByVal randomseed As Short,
                          ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String,
                          bn_quality As Single, gh_quality_Ip As Single, gh_qualityM As Single, gh_variability As Single,
                          gk_quality As Single, tt_quality_Ip As Single, gh_trendM As Single,
                          ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                          ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short,
                          ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

        'Monatsmittel gewichtet (Ergebnisdatei *.std)

        Dim monatr As Short
        Dim pf As Short = 0

        Dim XLine As String

        Dim T As String = vbTab
        ' name is assigned again before the legend, so the value used there is the later one.
        Dim name As String = translateX("Leg_G_Lin")

        Dim labelxx As String

        Try  'Wichtiges Menü 

            pf = FreeFile()
            FileOpen(pf, monsavename, OpenMode.Output)

            ' The key is handed to Menue_Bezeichnung, and labelxx is then printed as the report
            ' heading.
            labelxx = "prn_Auswertungstd"
            Menue_Bezeichnung(labelxx)

            XLine = ""

            PrintLine(pf, XLine)
            PrintLine(pf, labelxx)
            PrintLine(pf, XLine)
            ' UseImportedTemperature is passed in the slot next to imp_gh instead of the taimp
            ' parameter.
            Call SetHorMaxComm(pf, sname, NStatghFlag, NStatTaFlag, NStatTdFlag,
                                NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag,
                                flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot,
                                Prn_Strahlungsregion, ta_extra, gh_extra, randomseed,
                                phpp_runs, imp_gh, CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf,
                                fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model,
                                       styp, period_adaption, period_adaptionR)

            ' Must run before the header line, which concatenates HeaderPrefix.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Column order here must match the value order in the row lines below. G_Lin is filled
            ' from irdmon.
            XLine = monname(13) & T & HeaderPrefix & "Gh" & HorizontalSuffix & T & HeaderPrefix & "Dh" & HorizontalSuffixDh & T & "N" & T & "Ta" & T & "RH" & T & "FF" & T & "DD" & T & "RR" & T & "G_Lin"

            PrintLine(pf, XLine)

            XLine = ""
            PrintLine(pf, XLine)

            If shf Then
                ' Only months 0 to 11 are written here. The annual row at index 12 follows after a
                ' blank line.
                For monatr = 0 To 11 'am Monatsende noch Monatsendwerte

                    ' The N column is filled from BeamIrradiance. Format "0" rounds to a whole
                    ' number, while KoTrm is used for the columns that keep one digit.
                    XLine = monname(monatr) & T & Format(ghhmonth(monatr), "0") & T & Format(dhhmonth(monatr), "0") & T & KoTrm(BeamIrradiance(monatr), 1) & T & KoTrm(AirTemperature(monatr), 1) & T & Format(RelativeHumidity(monatr), "0") & T & KoTrm(WindSpeed(monatr), 1) & T & Format(DegreeDays(monatr), "0") & T & Format(Precipitation(monatr), "0") & T & Format(irdmon(monatr), "0")

                    PrintLine(pf, XLine)

                Next
            Else
                For monatr = 0 To 11 'am Monatsende noch Monatsendwerte

                    XLine = monname(monatr) & T & Format(GlobalHorizontal(monatr), "0") & T & Format(DhMonth(monatr), "0") & T & KoTrm(BeamIrradiance(monatr), 1) & T & KoTrm(AirTemperature(monatr), 1) & T & Format(RelativeHumidity(monatr), "0") & T & KoTrm(WindSpeed(monatr), 1) & T & Format(DegreeDays(monatr), "0") & T & Format(Precipitation(monatr), "0") & T & Format(irdmon(monatr), "0")

                    PrintLine(pf, XLine)

                Next

            End If

            '"Gesamt"
            XLine = ""
            PrintLine(pf, XLine)

            ' Index 12 selects the annual entries of every monthly array.
            monatr = 12

            If shf Then

                XLine = monname(monatr) & T & Format(ghhmonth(monatr), "0") & T & Format(dhhmonth(monatr), "0") &
                    T & KoTrm(BeamIrradiance(monatr), 1) & T & KoTrm(AirTemperature(monatr), 1) & T & Format(RelativeHumidity(monatr), "0") & T & KoTrm(WindSpeed(monatr), 1) &
                    T & Format(DegreeDays(monatr), "0") & T & Format(Precipitation(monatr), "0") & T & Format(irdmon(monatr), "0")

                PrintLine(pf, XLine)

            Else

                XLine = monname(monatr) & T & Format(GlobalHorizontal(monatr), "0") & T & Format(DhMonth(monatr), "0") &
                    T & KoTrm(BeamIrradiance(monatr), 1) & T & KoTrm(AirTemperature(monatr), 1) & T & Format(RelativeHumidity(monatr), "0") & T & KoTrm(WindSpeed(monatr), 1) &
                     T & Format(DegreeDays(monatr), "0") & T & Format(Precipitation(monatr), "0") & T & Format(irdmon(monatr), "0")

                PrintLine(pf, XLine)

            End If

            XLine = ""
            PrintLine(pf, XLine)

            ' Separator line between the table and the legend.
            XLine = "================================================================================"  'First legend:

            PrintLine(pf, XLine)

            XLine = ""
            PrintLine(pf, XLine)

            ' This heading uses translate, while every other label uses translateX.
            PrintLine(pf, translate("Leg_Legende")) '"Legende:"

            Dim gghlable, ghhlable, gdhlable, dhhlable As String
            Dim Talable, Windlable, RHlable, Bewlable As String
            Dim RRlable, WindRlable As String

            gghlable = translateX("Leg_G_Gh") ' "Globalstrahlung Horizontalfläche" 'sonst lg
            ghhlable = translateX("Leg_G_Ghhor") '"Globalstrahlung Horizontalfläche"
            gdhlable = translateX("Leg_G_Dh") '"Diffusstrahlung Horizontalfläche" 'sonst lg
            dhhlable = translateX("Leg_G_Dhhor") ' "Diffusstrahlung Horizontalfläche" 'sonst lg

            Talable = translateX("chk_Lufttemp") ' "Lufttemperatur" 'sonst ta
            Windlable = translateX("chk_Windg") ' "Windgeschwindigkeit" ' sonst ff
            RHlable = translateX("chk_RH") '"Relative Feuchte" ' sonst fe
            name = translateX("Leg_G_Lin")

            RRlable = translateX("param_RR") ' "Niederschlag" ' sonst rr
            WindRlable = translateX("chk_WindR") ' "Windrichtung" ' sonst ffr
            RHlable = translateX("chk_RH") ' "Relative Feuchte" ' sonst fe
            Bewlable = translateX("chk_BEW") '"Bewölkung" ' sonst bew

            XLine = ""

            PrintLine(pf, XLine)

            ' TAB(n) places text at fixed print columns: codes at 0, their text at 10, and a
            ' second code and text pair at 40 and 48.
            PrintLine(pf, TAB(0), "Ta:", TAB(10), Talable)


            ' The legend for the radiation codes follows the same shf choice as the table rows.
            If shf Then
                PrintLine(pf, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), ghhlable)
                PrintLine(pf, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), dhhlable)
            Else
                PrintLine(pf, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), gghlable)
                PrintLine(pf, TAB(0), HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", TAB(10), gdhlable)
            End If

            PrintLine(pf, TAB(0), "N:", TAB(10), Bewlable, TAB(40), "RH:", TAB(48), RHlable)
            PrintLine(pf, TAB(0), "FF:", TAB(10), Windlable, TAB(40), "DD:", TAB(48), WindRlable)

            PrintLine(pf, TAB(0), "RR:", TAB(10), RRlable, TAB(40), "G_Lin:", TAB(48), name)

            XLine = ""

            PrintLine(pf, XLine)

            ' Each unit line reuses labelxx as a key for Menue_Bezeichnung and prints the result
            ' with its unit.
            labelxx = "Strahlungin"
            Menue_Bezeichnung(labelxx)

            PrintLine(pf, labelxx & "  [W/m²]")

            labelxx = "Temperaturin"
            Menue_Bezeichnung(labelxx)

            PrintLine(pf, labelxx & "  [°C]")

            labelxx = "Windgeschwin"
            Menue_Bezeichnung(labelxx)

            PrintLine(pf, labelxx & "  [m/s]")

            ' The file is closed before onlyXstationSv runs, so that call gets the finished file
            ' under the same name.
            FileClose(pf)


            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag,
                           NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag,
                           imp_gh, CShort(UseImportedTemperature), sindex, flneigdeg, flazideg,
                           nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days,
                           bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality,
                           tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp,
                           period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim errtext As String = ex.Message
            FileClose(pf)
            Throw New Exception(errtext)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the same monthly table as WacMonSave, but semicolon-separated. The annual row comes
    ''' from the same loop as the months, and a unit row is added. There is no settings block, no
    ''' aligned legend and no onlyXstationSv call.
    ''' </summary>
    Public Sub WacOutMon(ByVal stramonindex As Short, ByVal shf As Boolean,
                         ByVal shhf As Boolean, ByVal shhif As Boolean,
                         ByVal ghmaxf As Boolean, ByVal monsavename As String)

        'Monatsmittel gewichtet (Ergebnisdatei *.std)

        Dim monatr As Short
        Dim pf As Short

        Try


            pf = FreeFile()
            FileOpen(pf, monsavename, OpenMode.Output)

            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' The column order must match the value order in the row lines below and the units in
            ' the next line.
            PrintLine(pf, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "N", ";", "Ta", ";", "RH", ";", "FF", ";", "DD", ";", "RR", ";", "G_Lin")

            PrintLine(pf, "", ";", "[W/m2]", ";", "[W/m2]", ";", "[Octas]", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[grad]", ";", "[mm]", ";", "[W/m2]")

            If shf Then
                ' Running to 12 includes the annual row directly after December with no blank line
                ' in between.
                For monatr = 0 To 12 'am Monatsende noch Monatsendwerte
                    PrintLine(pf, monname(monatr), ";", Format(ghhmonth(monatr), "0"), ";", Format(dhhmonth(monatr), "0"), ";", KoTrm(BeamIrradiance(monatr), 1), ";", KoTrm(AirTemperature(monatr), 1), ";", Format(RelativeHumidity(monatr), "0"), ";", KoTrm(WindSpeed(monatr), 1), ";", Format(DegreeDays(monatr), "0"), ";", Format(Precipitation(monatr), "0"), ";", Format(irdmon(monatr), "0"))
                Next
            Else
                For monatr = 0 To 12 'am Monatsende noch Monatsendwerte
                    PrintLine(pf, monname(monatr), ";", Format(GlobalHorizontal(monatr), "0"), ";", Format(DhMonth(monatr), "0"), ";", KoTrm(BeamIrradiance(monatr), 1), ";", KoTrm(AirTemperature(monatr), 1), ";", Format(RelativeHumidity(monatr), "0"), ";", KoTrm(WindSpeed(monatr), 1), ";", Format(DegreeDays(monatr), "0"), ";", Format(Precipitation(monatr), "0"), ";", Format(irdmon(monatr), "0"))
                Next
            End If

            PrintLine(pf, "")

            PrintLine(pf, translateX("Leg_Legende")) '"Legende:"

            Dim gghlable, ghhlable, gdhlable, dhhlable As String
            Dim Talable, Windlable, RHlable, Bewlable As String
            Dim RRlable, WindRlable As String

            gghlable = translateX("Leg_G_Gh") ' "Globalstrahlung Horizontalfläche" 'sonst lg
            ghhlable = translateX("Leg_G_Ghhor") '"Globalstrahlung Horizontalfläche"
            gdhlable = translateX("Leg_G_Dh") '"Diffusstrahlung Horizontalfläche" 'sonst lg
            dhhlable = translateX("Leg_G_Dhhor") ' "Diffusstrahlung Horizontalfläche" 'sonst lg

            Talable = translateX("chk_Lufttemp") ' "Lufttemperatur" 'sonst ta
            Windlable = translateX("chk_Windg") ' "Windgeschwindigkeit" ' sonst ff

            RRlable = translateX("param_RR") ' "Niederschlag" ' sonst rr
            WindRlable = translateX("chk_WindR") ' "Windrichtung" ' sonst ffr
            RHlable = translateX("chk_RH") ' "Relative Feuchte" ' sonst fe
            Bewlable = translateX("chk_BEW") '"Bewölkung" ' sonst bew

            PrintLine(pf, "Ta:", ";", Talable)

            ' The radiation legend entries follow the same shf choice as the rows.
            If shf Then
                PrintLine(pf, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", ghhlable)
                PrintLine(pf, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", dhhlable)
            Else
                PrintLine(pf, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gghlable)
                PrintLine(pf, HeaderPrefix & "Dh" & HorizontalSuffixDh & ":", ";", gdhlable)
            End If
            ' Legend entries are single semicolon-separated pairs, matching the table's delimiter,
            ' without TAB positioning.
            PrintLine(pf, "N:", ";", Bewlable)
            PrintLine(pf, "RH:", ";", RHlable)
            PrintLine(pf, "FF:", ";", Windlable)
            PrintLine(pf, "DD:", ";", WindRlable)
            PrintLine(pf, "RR:", ";", RRlable)

            FileClose(pf)

        Catch ex As Exception
            ' The file is closed on failure, and only the message text is passed on in a new
            ' exception.
            Dim errtext As String = ex.Message
            FileClose(pf)
            Throw New Exception(errtext)
        End Try

    End Sub


#End Region 'Monatsmittel Strahlung

End Module
