' Writes the module's monthly climate summaries to text files using the Visual Basic
' FreeFile/FileOpen/PrintLine file API. Three routines share one pattern: take a free file number,
' open the target for output, call SetBeginEndSign before any header that uses HeaderPrefix and
' the suffixes is written, print rows for month indexes 0–11 plus a summary row at index 12,
' append a legend, then close the file. Everything printed comes from module-level monthly arrays
' along with monname, DaysPM and the translate/translateX lookups, so those must be filled before
' a call. On any error the file number is closed and a new Exception carrying only the original
' message is thrown.
Imports SelraTorGUI
Imports System.IO
Imports System.Xml.Serialization
Imports ModelData.globaldefinitions
Imports mn7_dataconnection
Imports ModelData

Partial Module OutPut3

  ''' <summary>
  ''' Writes the PHPP monthly table to montemp.prn in outputdir, overwriting any earlier file. The
  ''' year row is the plain mean of the twelve monthly values rather than a day-weighted one. The
  ''' parameters monsavename and tyear are accepted but not read, and the early-exit test uses the
  ''' global Ta_year, not tyear.
  ''' </summary>
  Public Sub phppOutMon3l(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String, ByVal tyear As Short, ByVal Ta_extr As Short)

    Dim tiar(12), dhhar(14) As Single
    Dim fileNum As Short
    Dim mon As Short

    'output for PHPP (monthly averages)
    'ASC-File montemp.prn

    Try
      ' The number is reserved before the early exit, so the Catch block always has a value to
      ' close.
      fileNum = FreeFile()

      ' When Ta_year is 1 and Ta_extr is 3, no file is opened or written at all, and any existing
      ' montemp.prn is left untouched.
      If Ta_year = 1 And Ta_extr = 3 Then
        Exit Sub
      End If


      ' OpenMode.Output truncates the file, so each run replaces the previous table.
      FileOpen(fileNum, outputdir & "montemp.prn", OpenMode.Output)

      Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

      If Ta_year = 1 And Ta_extr = 3 Then
        PrintLine(fileNum, "")
        PrintLine(fileNum, translate("lbl_worstcase"))
      End If

      ' Each ";" is passed as its own item, so readers can split the lines on semicolons;
      ' monname(13) serves as the header of the first column.
      PrintLine(fileNum, monname(13), ";", "Ta", ";", "H_GvN", ";", "H_GvE", ";", "H_GvS", ";", "H_GvW", ";", "H_Gh", ";", "Td", ";", "Tsky", ";", "FF")
      PrintLine(fileNum, "", ";", "[C]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]", ";", "[C]", ";", "[m/s]")

      ' These accumulate the raw phpp_array values (index 1 to 8 in the first dimension, third
      ' index fixed at 1) before any unit conversion, so the year row is converted only once,
      ' after averaging.
      Dim Ta_mon_y, GvN_mon_y, GvE_mon_y, GvS_mon_y, GvW_mon_y, Gh_mon_y, Td_mon_y, Tsky_mon_y As Single

      Ta_mon_y = 0.0 : GvN_mon_y = 0.0 : GvE_mon_y = 0.0 : GvS_mon_y = 0.0 : GvW_mon_y = 0.0 : Gh_mon_y = 0.0 : Td_mon_y = 0.0 : Tsky_mon_y = 0.0

      For mon = 0 To 11
        ' Temperatures go through KoTrm with 1 decimal. The five radiation columns are converted
        ' by UnitkWh using the month index and its day count, then rounded to whole numbers by the
        ' "0" format. Wind is read from WindSpeed, not from phpp_array.
        PrintLine(fileNum, monname(mon), ";", KoTrm(phpp_array(1, mon, 1), 1), ";", Format(MathHelpers.UnitkWh(phpp_array(2, mon, 1), mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(phpp_array(3, mon, 1), mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(phpp_array(4, mon, 1), mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(phpp_array(5, mon, 1), mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(phpp_array(6, mon, 1), mon, DaysPM(mon)), "0"), ";", KoTrm(phpp_array(7, mon, 1), 1), ";", KoTrm(phpp_array(8, mon, 1), 1), ";", KoTrm(WindSpeed(mon), 1))
        Ta_mon_y += phpp_array(1, mon, 1)
        GvN_mon_y += phpp_array(2, mon, 1)
        GvE_mon_y += phpp_array(3, mon, 1)
        GvS_mon_y += phpp_array(4, mon, 1)
        GvW_mon_y += phpp_array(5, mon, 1)
        Gh_mon_y += phpp_array(6, mon, 1)
        Td_mon_y += phpp_array(7, mon, 1)
        Tsky_mon_y += phpp_array(8, mon, 1)
      Next

      ' Index 12 selects the summary label in monname and the summary entry in DaysPM and
      ' WindSpeed for the final row.
      mon = 12

      ' Dividing by 12 gives an unweighted mean, e.g. monthly Ta values summing to 102.0 give 8.5
      ' whatever the month lengths.
      Ta_mon_y /= 12
      GvN_mon_y /= 12
      GvE_mon_y /= 12
      GvS_mon_y /= 12
      GvW_mon_y /= 12
      Gh_mon_y /= 12
      Td_mon_y /= 12
      Tsky_mon_y /= 12

      ' Radiation means are still in raw units here, so UnitkWh is applied with mon = 12 and
      ' DaysPM(12). The wind value is WindSpeed(12) as stored, not an average of the months.
      PrintLine(fileNum, monname(mon), ";", KoTrm(Ta_mon_y, 1), ";", Format(MathHelpers.UnitkWh(GvN_mon_y, mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(GvE_mon_y, mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(GvS_mon_y, mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(GvW_mon_y, mon, DaysPM(mon)), "0"), ";", Format(MathHelpers.UnitkWh(Gh_mon_y, mon, DaysPM(mon)), "0"), ";", KoTrm(Td_mon_y, 1), ";", KoTrm(Tsky_mon_y, 1), ";", KoTrm(WindSpeed(mon), 1))


      PrintLine(fileNum, "")
      PrintLine(fileNum, translateX("Leg_Legende"))

      ' Language 1 gets a fixed legend; any other value builds it from translated labels, with the
      ' facade albedos appended in English.
      If Language = 1 Then
        PrintLine(fileNum, "Ta:;Aussenlufttemperatur in C, Monatsmittelwerte")
        PrintLine(fileNum, "H_GvE:;Globalstrahlung auf die Ostfassade, berechnet mit Albedo 0.175")
        PrintLine(fileNum, "H_GvS:;Globalstrahlung auf die Südfassade, berechnet mit Albedo 0.25")
        PrintLine(fileNum, "H_GvW:;Globalstrahlung auf die Westfassade, berechnet mit Albedo 0.175")
        PrintLine(fileNum, "H_GvN;Globalstrahlung auf die Nordfassade, berechnet mit Albedo 0.1")
        PrintLine(fileNum, "H_Gh:;Globalstrahlung auf die Horizontale")
        PrintLine(fileNum, "Td:;monatsmittlere Taupunkttemperatur")
        PrintLine(fileNum, "Tsky;monatsmittlere aequivalente Himmelstemperatur")
        PrintLine(fileNum, "FF;monatsmittlere Windgeschwindigkeit")

      Else
        Dim LG_Ghkw As String = translateX("Leg_H_Gk")
        Dim LG_Gghor As String = translateX("Leg_G_Gkhor")

        Dim LA_lufttemp = translateX("chk_Lufttemp")

        PrintLine(fileNum, "Ta:", ";", LA_lufttemp)
        ' shf switches between the two translated radiation captions; the headers use the same
        ' HeaderPrefix and HorizontalSuffix as the table. The legend lists Gh first and then E, S,
        ' W, N, unlike the column order.
        If shf Then
          PrintLine(fileNum, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", LG_Gghor)
          PrintLine(fileNum, HeaderPrefix & "GvE" & HorizontalSuffix & ":", ";", LG_Gghor & " on Eastern facade (albedo 0.175)")
          PrintLine(fileNum, HeaderPrefix & "GvS" & HorizontalSuffix & ":", ";", LG_Gghor & " on Southern facade (albedo 0.25)")
          PrintLine(fileNum, HeaderPrefix & "GvW" & HorizontalSuffix & ":", ";", LG_Gghor & " on Western facade (albedo 0.175)")
          PrintLine(fileNum, HeaderPrefix & "GvN" & HorizontalSuffix & ":", ";", LG_Gghor & " on Northern facade (albedo 0.1)")
        Else
          PrintLine(fileNum, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", LG_Ghkw)
          PrintLine(fileNum, HeaderPrefix & "GvE" & HorizontalSuffix & ":", ";", LG_Ghkw & " on Eastern facade (albedo 0.175)")
          PrintLine(fileNum, HeaderPrefix & "GvS" & HorizontalSuffix & ":", ";", LG_Ghkw & " on Southern facade (albedo 0.25)")
          PrintLine(fileNum, HeaderPrefix & "GvW" & HorizontalSuffix & ":", ";", LG_Ghkw & " on Western facade (albedo 0.175)")
          PrintLine(fileNum, HeaderPrefix & "GvN" & HorizontalSuffix & ":", ";", LG_Ghkw & " on Northern facade (albedo 0.1)")

        End If

        PrintLine(fileNum, "Td:;" & translateX("chk_TaupTemp"))
        PrintLine(fileNum, "Tsky;" & translateX("csLabel2") & " sky")
        PrintLine(fileNum, "FF;" & translateX("chk_Windg"))
      End If

      FileClose(fileNum)

    Catch ex2 As Exception
      ' Only the message survives; the original exception type and inner details are not passed on
      ' to the caller.
      Dim errMsg As String = (ex2.Message)
      FileClose(fileNum)
      Throw New Exception(errMsg)
    End Try
  End Sub

  ''' <summary>
  ''' Writes a tab-separated monthly report to monsavename: a title, a header block from
  ''' SetHorMaxComm, thirteen data rows, a legend, and unit notes. Afterwards it passes most of the
  ''' same settings to onlyXstationSv. Several parameters (drynr, tempindex, taimp, sname aside from
  ''' the header call) are only forwarded or not read; UseImportedTemperature is taken from shared
  ''' state.
  ''' </summary>
  Public Sub SAMMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short, ByVal tempindex As Short,
                        ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short,
                        ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short,
                        ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short,
                        ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short,
                        ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short,
                        ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short,
                        ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single,
                        ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean,
                        ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short)

    ' The tab column separator for the table.
    Dim sep As String = vbTab
    Dim sline As String
    Dim fileNum As Short

    Try
      fileNum = FreeFile()

      ' The caller-supplied path is overwritten without a check.
      FileOpen(fileNum, monsavename, OpenMode.Output)

      ' The key string is handed to Menue_Bezeichnung before printing, so the title line is
      ' whatever text the variable holds after that call.
      Dim monatisch_gemittlete_auswertung_str As String = "prn_Auswertungstd"
      Menue_Bezeichnung(monatisch_gemittlete_auswertung_str)

      PrintLine(fileNum, " ")  ' Ausdruckstitel
      PrintLine(fileNum, monatisch_gemittlete_auswertung_str)  ' Ausdruckstitel
      PrintLine(fileNum, " ")  ' Ausdruckstitel

      ' The header block goes into the already open file before the column titles. It receives
      ' phpp_means_hot but not phpp_means_cold.
      SetHorMaxComm(fileNum, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag,
                    NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days,
                    phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed,
                    phpp_runs, imp_gh, UseImportedTemperature,
                    shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, period_adaption, period_adaptionR)


      ' Must precede the header line below, which is built from HeaderPrefix, HorizontalSuffix and
      ' HorizontalSuffixDh.
      Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

      PrintLine(fileNum, " ")  ' Titel

      sline = monname(13) & sep & HeaderPrefix & "Gh" & HorizontalSuffix & sep & HeaderPrefix & "Bn" & HorizontalSuffix & sep & HeaderPrefix & "Dh" & HorizontalSuffixDh & sep & _
                      "Ta" & sep & "Td" & sep & "RH" & sep & "p" & sep & "FF" & sep & "DD" & sep & "Snd"

      PrintLine(fileNum, sline)  ' Titel
      PrintLine(fileNum, " ")  ' Titel

      ' Runs to 12 inclusive; the blank line printed when mon reaches 12 sets the summary row
      ' apart from the twelve months.
      For mon As Short = 0 To 12
        If mon = 12 Then
          PrintLine(fileNum, "")  ' Titel
        End If
        ' dpm is shared state, not a local, so it keeps the day count of index 12 after the loop
        ' ends.
        dpm = DaysPM(mon)
        ' shf picks the ghhmonth/BmhMonth/dhhmonth arrays over GlobalHorizontal/BmMonth/DhMonth;
        ' all other columns are the same in both branches. UniGX results are joined as returned,
        ' with no further formatting.
        If shf Then
          sline = monname(mon) & sep & MathHelpers.UniGX(ghhmonth(mon), mon, stramonindex, dpm) & sep & MathHelpers.UniGX(BmhMonth(mon), mon, stramonindex, dpm) & sep & MathHelpers.UniGX(dhhmonth(mon), mon, stramonindex, dpm) & sep & KoTrm(AirTemperature(mon), 1) & sep & KoTrm(tdi(mon), 1) & sep & Format(RelativeHumidity(mon), "0") & sep & Format(PressureMonthly(mon), "0") & sep & KoTrm(WindSpeed(mon), 1) & sep & KoTrm(DegreeDays(mon), 0) & sep & KoTrm(snowmon(mon), 1)
          PrintLine(fileNum, sline)
        Else
          sline = monname(mon) & sep & MathHelpers.UniGX(GlobalHorizontal(mon), mon, stramonindex, dpm) & sep & MathHelpers.UniGX(BmMonth(mon), mon, stramonindex, dpm) & sep & MathHelpers.UniGX(DhMonth(mon), mon, stramonindex, dpm) & sep & KoTrm(AirTemperature(mon), 1) & sep & KoTrm(tdi(mon), 1) & sep & Format(RelativeHumidity(mon), "0") & sep & Format(PressureMonthly(mon), "0") & sep & KoTrm(WindSpeed(mon), 1) & sep & KoTrm(DegreeDays(mon), 0) & sep & KoTrm(snowmon(mon), 1)
          PrintLine(fileNum, sline)
        End If
      Next

      PrintLine(fileNum, "")  ' Titel
      PrintLine(fileNum, "================================================================================")  ' Titel
      PrintLine(fileNum, "")  ' Titel

      Dim LG_Legende As String = translate("Leg_Legende")        'Legende:
      PrintLine(fileNum, LG_Legende)  ' Titel

      Dim LG_Gkw As String = translateX("Leg_G_Gh")
      Dim LG_Ghhor As String = translateX("Leg_G_Ghhor")
      Dim LG_Dkw As String = translateX("Leg_G_Dh")
      Dim LG_Dhhor As String = translateX("Leg_G_Dhhor")
      Dim LG_Bn As String = translateX("Leg_G_Bn")
      Dim LG_Bnhor As String = translateX("Leg_G_Bnhor")

      Dim LA_Windr As String = translateX("chk_WindR")
      Dim LA_Windg As String = translateX("chk_Windg")
      Dim LA_TaupTemp As String = translateX("chk_TaupTemp")
      Dim LA_relFeuchte As String = translateX("chk_RH")
      Dim LA_Luftdruck As String = translateX("chk_LuftDr")
      Dim LA_lufttemp As String = translateX("chk_Lufttemp")

      ' TAB positions 1, 12, 40 and 48 give a two-pair layout: code and text on the left, a second
      ' code and text from column 40.
      If shf Then
        PrintLine(fileNum, TAB(1), "Ghhor:", TAB(12), LG_Ghhor)
        PrintLine(fileNum, TAB(1), "Bhhor:", TAB(12), LG_Bnhor)
        PrintLine(fileNum, TAB(1), "Dhhor:", TAB(12), LG_Dhhor)
      Else
        PrintLine(fileNum, TAB(1), "Gh:", TAB(12), LG_Gkw)
        PrintLine(fileNum, TAB(1), "Bn:", TAB(12), LG_Bn)
        PrintLine(fileNum, TAB(1), "Dh:", TAB(12), LG_Dkw)
      End If

      PrintLine(fileNum, TAB(1), "Ta:", TAB(12), LA_lufttemp, TAB(40), "RH:", TAB(48), LA_relFeuchte)
      PrintLine(fileNum, TAB(1), "Td:", TAB(12), LA_TaupTemp, TAB(40), "DD:", TAB(48), LA_Windr)
      PrintLine(fileNum, TAB(1), "FF:", TAB(12), LA_Windg, TAB(40), "p:", TAB(48), LA_Luftdruck)
      PrintLine(fileNum, TAB(1), "Snd:", TAB(12), translateX("Snow depth"))
      PrintLine(fileNum, "")  ' Titel

      ' Each unit line follows the same pattern as the title: the key goes through
      ' Menue_Bezeichnung and a fixed unit is appended.
      Dim LP_Strahlung As String = "Strahlungin"        'Strahlung in
      Menue_Bezeichnung(LP_Strahlung)

      PrintLine(fileNum, LP_Strahlung & "  [kWh/m²]")

      Dim LP_Temp As String = "Temperaturin"        'Temperatur in
      Menue_Bezeichnung(LP_Temp)

      PrintLine(fileNum, LP_Temp & "  [°C]")

      Dim LP_Luftdruck As String = "Druckin"        'Luftdruck in
      Menue_Bezeichnung(LP_Luftdruck)

      PrintLine(fileNum, LP_Luftdruck & "  [hPa]")

      Dim LP_FF As String = "Windgeschwin"        'Windgeschw. in
      Menue_Bezeichnung(LP_FF)

      PrintLine(fileNum, LP_FF & "  [m/s]")

      LP_FF = "Windgeschwin"
      PrintLine(fileNum, translateX("Snow depth") & " in [mm]")


      ' The file is closed before onlyXstationSv runs, so that routine sees the finished file
      ' under the same name.
      FileClose(fileNum)

      ' The leading 1 and the full set of station flags, quality values and period settings are
      ' passed as they came in; any error it raises is caught below, like the writing errors.
      Call onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag,
                    NStatFFFlag, NStatSdFlag, NStatRdFlag, imp_gh, UseImportedTemperature, sindex,
                    flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days,
                    bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip,
                    gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

    Catch ex2 As Exception
      Dim errMsg As String = (ex2.Message)
      FileClose(fileNum)
      Throw New Exception(errMsg)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the same thirteen monthly rows as SAMMonSave, but as semicolon-separated items with a
  ''' units row and a short legend, without the header block or the follow-up call. DegreeDays is
  ''' formatted with "0" here rather than passed through KoTrm.
  ''' </summary>
  Public Sub SAMOutMon(ByVal stramonindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String)

    Dim mon As Short
    Dim fileNum As Short

    'output of Ghh, Bn, Dhh, TempL, TempD, RH, Druck, Wg, WR, Snow for all months


    Try
      fileNum = FreeFile()


      FileOpen(fileNum, monsavename, OpenMode.Output)

      Call SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

      ' Same column set and order as the tab report, so both files can be read with one column
      ' mapping.
      PrintLine(fileNum, monname(13), ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", HeaderPrefix & "Bn" & HorizontalSuffix, ";", HeaderPrefix & "Dh" & HorizontalSuffixDh, ";", "Ta", ";", "Td", ";", "RH", ";", "p", ";", "FF", ";", "DD", ";", "Snd")
      PrintLine(fileNum, "", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[kWh/m2]", ";", "[C]", ";", "[C]", ";", "[%]", ";", "[hPa]", ";", "[m/s]", ";", "[deg]", ";", "[mm]")


      ' The branch is chosen once outside the loop; the two loops differ only in which three
      ' radiation arrays they read. Index 12 is written right after month 11 with no blank line.
      If shf Then
        For mon = 0 To 12
          dpm = DaysPM(mon)
          PrintLine(fileNum, monname(mon), ";", MathHelpers.UniGX(ghhmonth(mon), mon, stramonindex, dpm), ";", MathHelpers.UniGX(BmhMonth(mon), mon, stramonindex, dpm), ";", MathHelpers.UniGX(dhhmonth(mon), mon, stramonindex, dpm), ";", KoTrm(AirTemperature(mon), 1), ";", KoTrm(tdi(mon), 1), ";", Format(RelativeHumidity(mon), "0"), ";", Format(PressureMonthly(mon), "0"), ";", KoTrm(WindSpeed(mon), 1), ";", Format(DegreeDays(mon), "0"), ";", KoTrm(snowmon(mon), 1))
        Next
      Else
        For mon = 0 To 12
          dpm = DaysPM(mon)
          PrintLine(fileNum, monname(mon), ";", MathHelpers.UniGX(GlobalHorizontal(mon), mon, stramonindex, dpm), ";", MathHelpers.UniGX(BmMonth(mon), mon, stramonindex, dpm), ";", MathHelpers.UniGX(DhMonth(mon), mon, stramonindex, dpm), ";", KoTrm(AirTemperature(mon), 1), ";", KoTrm(tdi(mon), 1), ";", Format(RelativeHumidity(mon), "0"), ";", Format(PressureMonthly(mon), "0"), ";", KoTrm(WindSpeed(mon), 1), ";", Format(DegreeDays(mon), "0"), ";", KoTrm(snowmon(mon), 1))
        Next
      End If

      PrintLine(fileNum, "")

      'Legende
      PrintLine(fileNum, translateX("Leg_Legende"))  ' Titel

      Dim LG_Gkw As String = translateX("Leg_G_Gh")
      Dim LG_Ghhor As String = translateX("Leg_G_Ghhor")
      Dim LG_Dkw As String = translateX("Leg_G_Dh")
      Dim LG_Dhhor As String = translateX("Leg_G_Dhhor")
      Dim LG_Bn As String = translateX("Leg_G_Bn")
      Dim LG_Bnhor As String = translateX("Leg_G_Bnhor")

      Dim LA_Windr As String = translateX("chk_WindR")
      Dim LA_Windg As String = translateX("chk_Windg")
      Dim LA_TaupTemp As String = translateX("chk_TaupTemp")
      Dim LA_relFeuchte As String = translateX("chk_RH")
      Dim LA_Luftdruck As String = translateX("chk_LuftDr")
      Dim LA_lufttemp As String = translateX("chk_Lufttemp")

      ' The legend codes follow shf so they match the radiation arrays actually written above.
      If shf Then
        PrintLine(fileNum, "Ghhor:", ";", LG_Ghhor)
        PrintLine(fileNum, "Bhhor:", ";", LG_Bnhor)
        PrintLine(fileNum, "Dhhor:", ";", LG_Dhhor)
      Else
        PrintLine(fileNum, "Gh:", ";", LG_Gkw)
        PrintLine(fileNum, "Bn:", ";", LG_Bn)
        PrintLine(fileNum, "Dh:", ";", LG_Dkw)
      End If

      PrintLine(fileNum, "Ta:", ";", LA_lufttemp)
      PrintLine(fileNum, "RH:", ";", LA_relFeuchte)
      PrintLine(fileNum, "Td:", ";", LA_TaupTemp)
      PrintLine(fileNum, "DD:", ";", LA_Windr)
      PrintLine(fileNum, "FF:", ";", LA_Windg)
      PrintLine(fileNum, "p:", ";", LA_Luftdruck)
      PrintLine(fileNum, "Snd:", ";", translateX("Snow depth"))


      ' Closing happens only on success; the Catch path closes the file itself before rethrowing.
      FileClose(fileNum)

    Catch ex2 As Exception
      Dim errMsg As String = (ex2.Message)
      FileClose(fileNum)
      Throw New Exception(errMsg)
    End Try

  End Sub

End Module
