' Writes monthly summaries to text files in two layouts: HeliosOutMon writes a semicolon-separated
' table, and HeliosMonSave writes a tab-separated report with a settings block, two tables and an
' aligned legend. Both read the same shared arrays indexed by month (MonthlyGkValues, MonDkHel,
' irdmon, irvmon, moneh, MonBeam, AirTemperature and others). In these arrays indices 0 to 11 are
' the table rows, index 12 is a closing row, and monname(13) labels the first header cell. Each
' writer takes its own FreeFile number and calls SetBeginEndSign with the caller's flags before
' printing any table header. Each closes the file on success and on failure.
Imports ModelData.globaldefinitions

Partial Module OutPut3


    ''' <summary>
    ''' Writes a file in index order: a name row, a unit row, thirteen data rows and a translated
    ''' legend. OpenMode.Output replaces any existing file at monsavename.
    ''' </summary>
    Sub HeliosOutMon _
        (ByVal stramonindex As Short, _
        ByVal shf As Boolean, _
        ByVal shhf As Boolean, _
        ByVal shhif As Boolean, _
        ByVal ghmaxf As Boolean, _
        ByVal monsavename As String, _
        ByVal styp As Short)

        Dim Bezngh, BezngvE, Bezndh, Bez_eh, Bez_ev, Bez_Bn As String
        Dim Bez_ta, Bez_rh, Bez_ff As String
        Dim Bez_envdE, Bez_envdS As String
        Dim Bez_FFaS As String
        Dim Westen As String
        Dim i, m As Short
        Dim hfile2 As Short

        Try

            ' The file number is kept in hfile2 so the Catch block closes the same file that was
            ' opened.
            hfile2 = FreeFile()
            ' Open output file.
            FileOpen(hfile2, monsavename, OpenMode.Output)

            ' Gets the same month index and flags as in HeliosMonSave and runs before the header
            ' lines that use HeaderPrefix and HorizontalSuffix.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' Header row: monname(13), then eighteen column names, each preceded by a separate ";"
            ' argument. Their order must match the unit row and the data rows below.
            PrintLine(hfile2, _
                monname(13), _
                ";", _
                HeaderPrefix + "Gh" + HorizontalSuffix, _
                ";", _
                "GvE", _
                ";", _
                "GvS", _
                ";", _
                "GvW", _
                ";", _
                "GvN", _
                ";", _
                HeaderPrefix + "Dh", _
                ";", _
                "G_Lin", _
                ";", _
                "G_Lv", _
                ";", _
                " eh", _
                ";", _
                " ev ", _
                ";", _
                HeaderPrefix + "Bn" + HorizontalSuffix, _
                ";", _
                "Ta", _
                ";", _
                "RH", _
                ";", _
                "FF", _
                ";", _
                "FFaS", _
                ";", _
                "FFaW", _
                ";", _
                "FFaN", _
                ";", _
                "FFaE")

            ' The empty first cell shifts every unit under its column name; eh and ev are marked
            ' dimensionless with [ ].
            PrintLine(hfile2, "", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[W/m2]", ";", _
                "[ ]", ";", _
                "[ ]", ";", _
                "[W/m2]", ";", _
                "[C]", ";", _
                "[%]", ";", _
                "[m/s]", ";", _
                "[%]", ";", _
                "[%]", ";", _
                "[%]", ";", _
                "[%]")

            ' m only mirrors i, so each row uses the same expression as the index-12 row written
            ' after the loop.
            For i = 0 To 11
                m = i
                ' MonthlyGkValues columns 0 to 4 fill Gh, GvE, GvS, GvW and GvN by position. The
                ' ev cell is derived, not stored, as 0.5 + 0.5 * moneh: an eh of 0.40 prints as
                ' 0.70, and an eh of 0 prints as 0.50. The "0" format rounds the radiation and FFa
                ' values to whole numbers.
                PrintLine(hfile2, monname(m), ";", _
               Format(MonthlyGkValues(0, m), "0"), ";", Format(MonthlyGkValues(1, m), "0"), ";", _
               Format(MonthlyGkValues(2, m), "0"), ";", Format(MonthlyGkValues(3, m), "0"), ";", _
               Format(MonthlyGkValues(4, m), "0"), ";", _
               Format(MonDkHel(m), "0"), ";", _
               Format(irdmon(m), "0"), ";", Format(irvmon(m), "0"), ";", _
               Format(moneh(m), "0.00"), ";", _
               Format(0.5 + 0.5 * moneh(m), "0.00"), ";", Format(MonBeam(m), "0"), ";", _
               KoTrm(AirTemperature(m), 1), ";", _
               KoTrm(RelativeHumidity(m), 1), ";", KoTrm(WindSpeed(m), 1), ";", _
               Format(FFAS(m), "0"), ";", _
               Format(FFAW(m), "0"), ";", Format(FFAN(m), "0"), ";", _
               Format(FFAE(m), "0"))
            Next i
            ' Index 12 is written after the loop with the same cells. Every array read here
            ' therefore needs at least 13 entries, and monname needs 14 for the header.
            m = 12
            PrintLine(hfile2, monname(m), ";", _
                Format(MonthlyGkValues(0, m), "0"), ";", Format(MonthlyGkValues(1, m), "0"), ";", _
                Format(MonthlyGkValues(2, m), "0"), ";", Format(MonthlyGkValues(3, m), "0"), ";", _
                Format(MonthlyGkValues(4, m), "0"), ";", _
                Format(MonDkHel(m), "0"), ";", _
                Format(irdmon(m), "0"), ";", Format(irvmon(m), "0"), ";", _
                Format(moneh(m), "0.00"), ";", _
                Format(0.5 + 0.5 * moneh(m), "0.00"), ";", Format(MonBeam(m), "0"), ";", _
                KoTrm(AirTemperature(m), 1), ";", _
                KoTrm(RelativeHumidity(m), 1), ";", KoTrm(WindSpeed(m), 1), ";", _
                Format(FFAS(m), "0"), ";", _
                Format(FFAW(m), "0"), ";", Format(FFAN(m), "0"), ";", _
                Format(FFAE(m), "0"))

            PrintLine(hfile2, "")
            ' Each legend line pairs a short column code with the text that translateX returns for
            ' its key.
            PrintLine(hfile2, translateX("Leg_Legende"))

            Bezngh = translateX("Leg_G_Gh")
            BezngvE = translateX("Leg_G_Gv")
            Bezndh = translateX("Leg_G_Dh")
            Bez_envdE = translateX("Leg_G_Lin")
            Bez_envdS = translateX("Leg_G_Lv")
            Bez_eh = translateX("chk_EH")
            Bez_ev = translateX("chk_EV")
            Bez_Bn = translateX("Leg_G_Bn")
            Bez_ta = translateX("chk_Lufttemp")
            Bez_rh = translateX("chk_RH")
            Bez_ff = translateX("chk_Windg")
            Bez_FFaS = translateX("Leg_FFa")
            Westen = translateX("Westen")

            PrintLine(hfile2, "Gh:", ";", Bezngh)
            ' The vertical columns reuse one translated text and add a direction; the west line
            ' appends the translated Westen string as it stands.
            PrintLine(hfile2, "GvE:", ";", BezngvE + " E")
            PrintLine(hfile2, "GvS:", ";", BezngvE + " S")
            PrintLine(hfile2, "GvW:", ";", BezngvE + Westen)
            PrintLine(hfile2, "GvN:", ";", BezngvE + " N")
            PrintLine(hfile2, "Dh:", ";", Bezndh)
            PrintLine(hfile2, "G_Lin:", ";", Bez_envdE)
            PrintLine(hfile2, "G_Lv:", ";", Bez_envdS)
            PrintLine(hfile2, "eh:", ";", Bez_eh)
            PrintLine(hfile2, "ev:", ";", Bez_ev)
            PrintLine(hfile2, "Bn:", ";", Bez_Bn)
            PrintLine(hfile2, "Ta:", ";", Bez_ta)
            PrintLine(hfile2, "RH:", ";", Bez_rh)
            PrintLine(hfile2, "FF:", ";", Bez_ff)
            ' The four FFa lines reuse the Leg_FFa text with the same direction endings as the Gv
            ' lines.
            PrintLine(hfile2, "FFaS:", ";", Bez_FFaS + " S")
            PrintLine(hfile2, "FFaW:", ";", Bez_FFaS + Westen)
            PrintLine(hfile2, "FFaN:", ";", Bez_FFaS + " N")
            PrintLine(hfile2, "FFaE:", ";", Bez_FFaS + " E")

            '---Schreiben der Hor hfile2 files
            FileClose(hfile2)

        Catch ex As Exception
            ' On any failure the file is closed and a new exception carrying only the message is
            ' thrown. Callers therefore see a plain System.Exception without the original
            ' exception type or stack trace.
            Dim Fehlertext As String
            Fehlertext = ex.Message()
            FileClose(hfile2)
            Throw New System.Exception(Fehlertext)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a tab-separated report: a translated title, a settings block from SetHorMaxComm, two
    ''' monthly tables split by a dashed rule, a legend aligned with TAB positions, and unit notes.
    ''' </summary>
    Sub HeliosMonSave _
        (ByVal monsavename As String, _
        ByVal drynr As Long, _
        ByVal stramonindex As Short, _
        ByVal tempindex As Short, _
        ByVal sname As String, _
        ByVal NStatghFlag As Short, _
        ByVal NStatTaFlag As Short, _
        ByVal NStatTdFlag As Short, _
        ByVal NStatRRFlag As Short, _
        ByVal NStatFFFlag As Short, _
        ByVal NStatSdFlag As Short, _
        ByVal NStatRdFlag As Short, _
        ByVal flneigdeg As Short, _
        ByVal flazideg As Short, _
        ByVal nr_cold_days As Short, _
        ByVal nr_hot_days As Short, _
        ByVal phpp_means_hot As Short, _
        ByVal phpp_means_cold As Short, _
        ByVal Prn_Strahlungsregion As String, _
        ByVal ta_extra As Short, _
        ByVal gh_extra As Short, _
        ByVal randomseed As Short, _
        ByVal phpp_runs As Short, _
        ByVal imp_gh As Short, _
        ByVal taimp As Short, _
        ByVal sindex As String, _
        ByVal bn_quality As Single, _
        ByVal gh_quality_Ip As Single, _
        ByVal gh_qualityM As Single, _
        ByVal gh_variability As Single, _
        ByVal gk_quality As Single, _
        ByVal tt_quality_Ip As Single, _
        ByVal gh_trendM As Single, _
        ByVal shf As Boolean, _
        ByVal shhf As Boolean, _
        ByVal shhif As Boolean, _
        ByVal ghmaxf As Boolean, _
        ByVal fix_albedo As Short, _
        ByVal formattyp As Short, _
        ByVal styp As Short, _
        ByVal period_adaption As Short, _
        ByVal period_adaptionR As Short, _
        ByVal gen_variante As Short, _
        ByVal tempvariante As Short, _
        ByVal diffuse_model As Short)


        Dim Bezngh, BezngvE, Bezndh, Bez_eh, Bez_ev, Bez_Bn As String
        Dim Bez_ta, Bez_rh, Bez_ff As String
        Dim Bez_envdE, Bez_envdS, delimiter As String
        Dim Bez_FFaS As String
        Dim Westen As String
        Dim hfile2 As Short
        Dim kopfuebsn As String

        Dim m, n As Short

        Try

            ' Unlike HeliosOutMon, every table row here is built as one concatenated string,
            ' joined by the tab held in delimiter.
            hfile2 = FreeFile()
            ' Open output file.
            delimiter = vbTab

            FileOpen(hfile2, monsavename, OpenMode.Output)

            ' The title is held as a key and passed to Menue_Bezeichnung, then printed between
            ' blank lines. The unit notes at the end follow the same key-then-print pattern.
            kopfuebsn = "prn_Auswertungstd"
            Menue_Bezeichnung(kopfuebsn)
            PrintLine(hfile2, "")
            PrintLine(hfile2, kopfuebsn)
            PrintLine(hfile2, "")

            ' SetHorMaxComm receives the open file number, so its output falls between the title
            ' and the first table. The imported-temperature argument is the shared
            ' UseImportedTemperature value converted with CShort, not a parameter of this method.
            SetHorMaxComm(hfile2, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, imp_gh, CShort(UseImportedTemperature), _
               shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, diffuse_model, styp, _
                period_adaption, period_adaptionR)

            ' Called after the settings block and before the first header, which uses
            ' HeaderPrefix, HorizontalSuffix and HorizontalSuffixDh.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)

            ' First table header, columns Gh through eh. The Dh column alone takes
            ' HorizontalSuffixDh.
            PrintLine(hfile2, monname(13) + delimiter + HeaderPrefix + "Gh" + HorizontalSuffix + delimiter + HeaderPrefix + "GvE" + HorizontalSuffix + delimiter + HeaderPrefix + "GvS" + HorizontalSuffix + delimiter + HeaderPrefix + "GvW" + HorizontalSuffix + delimiter + HeaderPrefix + "GvN" + HorizontalSuffix + delimiter + HeaderPrefix + "Dh" + HorizontalSuffixDh + delimiter + "G_Lin" + delimiter + "G_Lv" + delimiter + " eh")
            PrintLine(hfile2, "")

            For n = 0 To 11
                ' Rows start at index 9 and wrap: n = 0 gives m = 9, n = 2 gives 11, n = 3 gives 0
                ' and n = 11 gives 8. Each of the twelve indices appears once, in a different
                ' order from HeliosOutMon.
                m = (n + 9) Mod 12
                ' These cells match the first nine columns of HeliosOutMon, except that eh is
                ' formatted by KoTrm with 2 instead of the "0.00" format.
                PrintLine(hfile2, _
                  monname(m) + delimiter + _
                  Format(MonthlyGkValues(0, m), "0") + delimiter + Format(MonthlyGkValues(1, m), "0") + delimiter + _
                  Format(MonthlyGkValues(2, m), "0") + delimiter + Format(MonthlyGkValues(3, m), "0") + delimiter + _
                  Format(MonthlyGkValues(4, m), "0") + delimiter + _
                  Format(MonDkHel(m), "0") + _
                  delimiter + Format(irdmon(m), "0") + delimiter + Format(irvmon(m), "0") + delimiter + _
                  KoTrm(moneh(m), 2))
            Next n
            ' Index 12 is written last, after the twelve reordered rows, as in HeliosOutMon.
            m = 12
            PrintLine(hfile2, _
                 monname(m) + delimiter + _
                 Format(MonthlyGkValues(0, m), "0") + delimiter + Format(MonthlyGkValues(1, m), "0") + delimiter + _
                 Format(MonthlyGkValues(2, m), "0") + delimiter + Format(MonthlyGkValues(3, m), "0") + delimiter + _
                 Format(MonthlyGkValues(4, m), "0") + delimiter + _
                 Format(MonDkHel(m), "0") + _
                 delimiter + Format(irdmon(m), "0") + delimiter + Format(irvmon(m), "0") + delimiter + _
                 KoTrm(moneh(m), 2))

            PrintLine(hfile2, "")
            PrintLine(hfile2, "-------------------------------------------------------------------------------")
            PrintLine(hfile2, "")
            ' The second table carries the columns left out of the first, from ev to FFaE, under
            ' the same first-cell label monname(13).
            PrintLine(hfile2, monname(13) + delimiter + " ev " + _
                delimiter + HeaderPrefix + "Bn" + HorizontalSuffix + delimiter + "Ta" + delimiter + "RH" + delimiter + "FF" + _
                delimiter + "FFaS" + delimiter + "FFaW" + delimiter + "FFaN" + delimiter + "FFaE")

            PrintLine(hfile2, "")
            For n = 0 To 11
                m = (n + 9) Mod 12
                ' ev is again derived as 0.5 + 0.5 * moneh; for example, a moneh of 0.30 gives
                ' 0.65, formatted here by KoTrm with 2.
                PrintLine(hfile2, _
                   monname(m) + delimiter + KoTrm(0.5 + 0.5 * moneh(m), 2) + delimiter + _
                   Format(MonBeam(m), "0") + delimiter + _
                   KoTrm(AirTemperature(m), 1) + delimiter + _
                   KoTrm(RelativeHumidity(m), 1) + delimiter + KoTrm(WindSpeed(m), 1) + delimiter + _
                   Format(FFAS(m), "0") + delimiter + _
                   Format(FFAW(m), "0") + delimiter + Format(FFAN(m), "0") + delimiter + _
                   Format(FFAE(m), "0"))
            Next n
            ' The closing row for index 12 again follows the reordered months, so both tables end
            ' on the same row.
            m = 12
            PrintLine(hfile2, _
                     monname(m) + delimiter + KoTrm(0.5 + 0.5 * moneh(m), 2) + delimiter + _
                     Format(MonBeam(m), "0") + delimiter + _
                     KoTrm(AirTemperature(m), 1) + delimiter + _
                     KoTrm(RelativeHumidity(m), 1) + delimiter + KoTrm(WindSpeed(m), 1) + delimiter + _
                     Format(FFAS(m), "0") + delimiter + _
                     Format(FFAW(m), "0") + delimiter + Format(FFAN(m), "0") + delimiter + _
                     Format(FFAE(m), "0"))

            PrintLine(hfile2, "")
            PrintLine(hfile2, "================================================================================")
            PrintLine(hfile2, "")
            PrintLine(hfile2, translate("Leg_Legende"))
            Bezngh = translateX("Leg_G_Gh")
            BezngvE = translateX("Leg_G_Gv")
            Bezndh = translateX("Leg_G_Dh")
            Bez_envdE = translateX("Leg_G_Lin")
            Bez_envdS = translateX("Leg_G_Lv")
            Bez_eh = translateX("chk_EH")
            Bez_ev = translateX("chk_EV")
            Bez_Bn = translateX("Leg_G_Bn")
            Bez_ta = translateX("chk_Lufttemp")
            Bez_rh = translateX("chk_RH")
            Bez_ff = translateX("chk_Windg")
            Bez_FFaS = translateX("Leg_FFa")
            Westen = translateX("Westen")

            ' The legend uses TAB positions instead of the delimiter: codes start at column 0 and
            ' their texts at column 12, so texts line up in the file.
            PrintLine(hfile2, "")
            PrintLine(hfile2, TAB(0), "Gh:", TAB(12), Bezngh)
            PrintLine(hfile2, TAB(0), "GvE:", TAB(12), BezngvE + " E")
            PrintLine(hfile2, TAB(0), "GvS:", TAB(12), BezngvE + " S")
            PrintLine(hfile2, TAB(0), "GvW:", TAB(12), BezngvE + Westen)
            PrintLine(hfile2, TAB(0), "GvN:", TAB(12), BezngvE + " N")
            PrintLine(hfile2, TAB(0), "Dh:", TAB(12), Bezndh)
            PrintLine(hfile2, TAB(0), "G_Lin:", TAB(12), Bez_envdE)
            PrintLine(hfile2, TAB(0), "G_Lv:", TAB(12), Bez_envdS)
            ' eh and ev share one legend line, ev's pair from column 40 as in the lines below.
            PrintLine(hfile2, TAB(0), "eh:", TAB(12), Bez_eh, TAB(40), "ev:", TAB(48), Bez_ev)
            PrintLine(hfile2, TAB(0), "Bn:", TAB(12), Bez_Bn)
            PrintLine(hfile2, TAB(0), "Ta:", TAB(12), Bez_ta)
            ' Further pairs share a line, with the second code at column 40 and its text at column
            ' 48, so the legend takes fewer lines than in HeliosOutMon.
            PrintLine(hfile2, TAB(0), "RH:", TAB(12), Bez_rh, TAB(40), "FF:", TAB(48), Bez_ff)
            PrintLine(hfile2, TAB(0), "FFaS:", TAB(12), Bez_FFaS + " S", TAB(40), "FFaW:", TAB(48), Bez_FFaS + Westen)
            PrintLine(hfile2, TAB(0), "FFaN:", TAB(12), Bez_FFaS + " N", TAB(40), "FFaE:", TAB(48), Bez_FFaS + " E")


            PrintLine(hfile2, "")
            ' Three unit notes: each key is handed to Menue_Bezeichnung, and its unit in brackets
            ' is appended to the printed text.
            kopfuebsn = "Strahlungin"
            Menue_Bezeichnung(kopfuebsn)
            PrintLine(hfile2, kopfuebsn + "  [W/m²]")
            kopfuebsn = "Temperaturin"
            Menue_Bezeichnung(kopfuebsn)
            PrintLine(hfile2, kopfuebsn + "  [°C]")
            kopfuebsn = "Windgeschwin"
            Menue_Bezeichnung(kopfuebsn)
            PrintLine(hfile2, kopfuebsn + "  [m/s]")

            '---Schreiben der Hor hfile2 files
            FileClose(hfile2)
        Catch ex As Exception
            ' Same error path as HeliosOutMon: close the file, then throw a new exception with
            ' only the original message.
            Dim Fehlertext As String
            Fehlertext = ex.Message()
            FileClose(hfile2)
            Throw New System.Exception(Fehlertext)
        End Try
    End Sub

End Module
