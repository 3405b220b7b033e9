' Writes a monthly summary report to a text file. The report has a heading and a settings block, a
' tab-separated table of monthly radiation and illuminance values, and a second table of
' temperature, dew point, humidity, pressure, degree days and wind. A translated legend with units
' closes it. The shf flag picks which set of radiation arrays fills the first table and which
' legend labels go with it. After the file is closed, onlyXstationSv is called with the same file
' name and many of the same settings, so any work it does on that file comes after this report is
' complete.
Imports ModelData.globaldefinitions
Imports mn7_dataconnection.LocalisationHelper
Imports ModelData.OutputDefinitions
Imports mn7_dataconnection.LocalisationHelper.Language
Imports System.Math


Partial Module OutPut3

    ''' <summary>
    ''' Most parameters are not used here directly but are passed on to SetHorMaxComm and
    ''' onlyXstationSv. Inside this method, only shf changes what is written. On any failure the
    ''' open file number is closed and a new Exception carrying just the original message is thrown.
    ''' </summary>
    Public Sub ESPMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)
        Dim e As Short, i As Short
        Dim ausgabeZeile As String, txt As String
        Dim Legende_Ld As String = ""
        Dim Legende_Lg As String = ""
        Dim TabChar As String = vbTab
        Dim s1 As String

        Try
            ' FreeFile returns a file number not yet in use. OpenMode.Output creates the file or
            ' overwrites an existing one, so earlier content at monsavename is lost.
            e = FreeFile() ' Ausgabedatei entstehen lassen
            FileOpen(e, monsavename, OpenMode.Output)

            ' txt is passed to Menue_Bezeichnung before it is printed, so whatever text that call
            ' leaves in txt becomes the report heading.
            txt = "prn_Auswertungstd" : Menue_Bezeichnung(txt) : PrintLine(e, " ")
            PrintLine(e, (txt)) : PrintLine(e, " ")

            ' Writes the settings block to the same file number e, so it appears between the
            ' heading and the tables.
            Call SetHorMaxComm(e, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, UseImportedTemperature, shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)

            ' Runs after the settings block and before any table is written, using the month index
            ' and the same four flags.
            Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            PrintLine(e, " ")
            '*****************************************
            '*******************************
            '        schreibe Monatssummen  
            ausgabeZeile = monname(13) & TabChar & HeaderPrefix _
                & "Gh" & HorizontalSuffix & TabChar _
                          & HeaderPrefix & "Bn" & HorizontalSuffix & TabChar _
                          & HeaderPrefix & "Dh" & HorizontalSuffixDh & TabChar _
                          & "Lg" & TabChar _
                          & "Ld" & TabChar _
                          & "N"


            ' The first column heading comes from monname(13), while the data rows use monname(0)
            ' to monname(12). HeaderPrefix and the horizontal suffixes decorate the three
            ' radiation column names.
            PrintLine(e, ausgabeZeile)
            PrintLine(e, " ")

            ' Thirteen rows are written (indices 0 to 12). A blank line is printed just before
            ' index 12, which sets that last row apart from the first twelve.
            For i = 0 To 12
                If i = 12 Then
                    PrintLine(e, "")
                End If
                ' When shf is true, the first three columns come from ghhmonth, BmhMonth and
                ' dhhmonth. Otherwise they come from GlobalHorizontal, BmMonth and DhMonth. The
                ' Lg, Ld and N columns use the same arrays in both cases. Format with "0" rounds
                ' to a whole number, so 123.6 is written as "124".
                If shf = True Then
                    ausgabeZeile = monname(i) & TabChar _
                     & Format(ghhmonth(i), "0") & TabChar _
                     & Format(BmhMonth(i), "0") & TabChar _
                     & Format(dhhmonth(i), "0") & TabChar _
                     & Format(ghlumm(i), "0") & TabChar _
                     & Format(dhlumm(i), "0") & TabChar _
                     & Format(BeamIrradiance(i), "0")


                    PrintLine(e, ausgabeZeile)
                Else
                    ausgabeZeile = monname(i) & TabChar _
                      & Format(GlobalHorizontal(i), "0") & TabChar _
                      & Format(BmMonth(i), "0") & TabChar _
                      & Format(DhMonth(i), "0") & TabChar _
                      & Format(ghlumm(i), "0") & TabChar _
                      & Format(dhlumm(i), "0") & TabChar _
                      & Format(BeamIrradiance(i), "0")

                    PrintLine(e, ausgabeZeile)
                End If
            Next

            ' A dashed line separates the radiation table from the meteorological table.
            PrintLine(e, "") : PrintLine(e, "-------------------------------------------------------------------------------") : PrintLine(e, "")

            ausgabeZeile = monname(13) & TabChar _
                          & "Ta" & TabChar _
                          & "Td" & TabChar _
                          & "RH" & TabChar _
                          & "p" & TabChar _
                          & "DD" & TabChar _
                          & "FF"

            PrintLine(e, ausgabeZeile) : PrintLine(e, "")

            ' The second table uses the same thirteen-row layout, including the blank line before
            ' index 12.
            For i = 0 To 12
                If i = 12 Then
                    PrintLine(e, "")
                End If
                ' Ta, Td and FF go through KoTrm with 1 as the second argument. RH, p and DD are
                ' rounded to whole numbers with Format "0".
                ausgabeZeile = monname(i) & TabChar _
                             & KoTrm(AirTemperature(i), 1) & TabChar _
                             & KoTrm(tdi(i), 1) & TabChar _
                             & Format(RelativeHumidity(i), "0") & TabChar _
                             & Format(PressureMonthly(i), "0") & TabChar _
                             & Format(DegreeDays(i), "0") & TabChar _
                             & KoTrm(WindSpeed(i), 1)
                PrintLine(e, ausgabeZeile)
            Next

            ' A double line marks the end of the data and the start of the legend.
            PrintLine(e, "") : PrintLine(e, "================================================================================") : PrintLine(e, "")
            Dim Legende_Ghor As String
            Dim Legende_Gh As String

            Dim Legende_Dhor As String
            Dim Legende_Dh As String

            Dim Legende_Bnor As String
            Dim Legende_Bn As String


            Dim Legende_Wind_r As String
            Dim Legende_Wind_g As String
            Dim Legende_Taupkt As String
            Dim Legende_RH As String
            Dim Legende_N As String
            Dim Legende_P As String
            Dim Legende_Temp As String


            ' Each legend text is looked up by key through translateX, so the legend follows the
            ' current language while the column codes stay fixed.
            PrintLine(e, translateX("Leg_Legende"))

            Legende_Gh = translateX("Leg_G_Gh")
            Legende_Ghor = translateX("Leg_G_Ghhor")
            Legende_Dh = translateX("Leg_G_Dh")
            Legende_Dhor = translateX("Leg_G_Dhhor")
            Legende_Bn = translateX("Leg_G_Bn")
            Legende_Bnor = translateX("Leg_G_Bnhor")
            Legende_Wind_r = translateX("chk_WindR")
            Legende_Wind_g = translateX("chk_Windg")
            Legende_Taupkt = translateX("chk_TaupTemp")
            Legende_RH = translateX("chk_RH")
            Legende_N = translateX("chk_BEW")
            Legende_P = translateX("chk_LuftDr")

            Legende_Temp = translateX("chk_Lufttemp")
            Legende_Lg = translateX("chk_GHlum")
            Legende_Ld = translateX("chk_DHlum")


            ' The legend codes follow the same shf test as the first table, so the labels match
            ' the columns actually written.
            If shf = True Then
                ' TAB(1) and TAB(12) put the code in column 1 and its text in column 12. Later
                ' lines add a second pair at columns 40 and 48, giving two legend entries per
                ' line.
                PrintLine(e, TAB(1), "Ghhor:", TAB(12), Legende_Ghor)
                PrintLine(e, TAB(1), "Bhhor:", TAB(12), Legende_Bnor)
                PrintLine(e, TAB(1), "Dhhor:", TAB(12), Legende_Dhor)
            Else
                PrintLine(e, TAB(1), "Gh:", TAB(12), Legende_Gh)
                PrintLine(e, TAB(1), "Bn:", TAB(12), Legende_Bn)
                PrintLine(e, TAB(1), "Dh:", TAB(12), Legende_Dh)
            End If


            PrintLine(e, TAB(1), "N:", TAB(12), Legende_N)
            PrintLine(e, TAB(1), "Lg:", TAB(12), Legende_Lg, TAB(40), "Ld:", TAB(48), Legende_Ld)
            PrintLine(e, "")

            PrintLine(e, TAB(1), "Ta:", TAB(12), Legende_Temp, TAB(40), "RH:", TAB(48), Legende_RH)
            PrintLine(e, TAB(1), "Td:", TAB(12), Legende_Taupkt, TAB(40), "DD:", TAB(48), Legende_Wind_r)
            PrintLine(e, TAB(1), "FF:", TAB(12), Legende_Wind_g, TAB(40), "p:", TAB(48), Legende_P)
            PrintLine(e, "")

            ' Each unit line is a Menue_Bezeichnung result for a key followed by a fixed unit in
            ' brackets.
            txt = "Strahlungin"
            Call Menue_Bezeichnung(txt)
            PrintLine(e, txt & "  [W/m²]")

            txt = "Temperaturin"
            Call Menue_Bezeichnung(txt)
            PrintLine(e, txt & "  [°C]")

            txt = "Druckin"
            Call Menue_Bezeichnung(txt)
            PrintLine(e, txt & "  [hPa]")

            txt = "Windgeschwin"
            Call Menue_Bezeichnung(txt)
            PrintLine(e, txt & "  [m/s]")

            txt = "Windgeschwin"
            ' The file is closed before onlyXstationSv runs, and that routine gets the file name
            ' rather than the file number.
            FileClose(e)


            Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            ' Only the message is kept. The exception thrown afterwards does not carry the
            ' original exception type or its inner exception.
            s1 = ex.Message
            ' Closes the file number taken from FreeFile so that a failed write does not leave the
            ' file open.
            FileClose(e)
            Throw New Exception(s1)
        End Try
    End Sub
End Module
