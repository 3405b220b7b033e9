' Writes climate data to text in three layouts: an hourly tab-separated VIP-Climate file with a
' header block, a tab-separated monthly table with a translated legend, and a semicolon-separated
' monthly table. All three read module-level arrays filled elsewhere. Hourly values are indexed by
' day of year and hour, and monthly values by indices 0 to 12. In every method the shf flag
' chooses between two radiation series (Gkh/ghhmonth or Gh/GlobalHorizontal) and the matching
' header suffix. The monthly writers call SetBeginEndSign before any header line is written. Each
' method closes its output on failure and rethrows a plain Exception carrying only the original
' message.
Imports System.IO
Imports ModelData.globaldefinitions
Imports ModelData.MathHelpers


Partial Module OutPut3

#Region "Vip-Energy"

    ''' <summary>
    ''' Overwrites savename with one line per hour of the year, built from ta, rh, ff, dd and either
    ''' Gkh or Gh.
    ''' </summary>
    Public Sub VipEnergyoutput(ByVal savename As String, ByVal shf As Boolean)

        Dim j As Short
        Dim k As Integer
        Dim i As Integer
        Dim strh As String
        Dim idd As String

        ' This default label survives only when yearx >= 2020 and scenX > 0 but scenX is not 1, 2
        ' or 3, for example scenX = 4. Every other path overwrites it.
        Dim year As String = "1991-2010"
        Dim monfs As FileStream = Nothing
        Dim monstr As StreamWriter = Nothing

        Try

            ' With imported global radiation, the label is the single year in yearx. This takes
            ' priority over any scenario setting.
            If imp_gh = True Then
                year = CType(yearx, String)
            ElseIf yearx >= 2020 And scenX > 0 Then
                If scenX = 1 Then
                    year = Format(yearx, "0") 'scenario
                End If
                If scenX = 2 Then
                    year = Format(yearx, "0") 'scenario
                End If
                If scenX = 3 Then
                    year = Format(yearx, "0") 'scenario
                End If
            Else
                ' A Period_Adaption of 0 labels the older 1961-90 normal period. Any other value
                ' selects 2000-2009.
                If Period_Adaption = 0 Then
                    year = "1961-90"
                Else
                    year = "2000-2009"
                End If
            End If


            ' Counts written hours from 1 upward, so it ends at 24 times the sum of DaysPM(0) to
            ' DaysPM(11). That total stays well inside the Short range.
            Dim hourOfYear As Short = 0
            monfs = New FileStream(savename, FileMode.Create, FileAccess.Write, FileShare.Write)
            monstr = New StreamWriter(monfs)
            '***** Data
            Dim TB As String = vbTab
            Dim SName2 As String
            ' InStr is 1-based and returns 0 when " (" is absent. For "Bern (CH)", k2 = 5 and Left
            ' keeps the first 4 characters, giving "Bern".
            Dim k2 As Short = InStr(SName, " (")
            If k2 > 0 Then
                SName2 = Microsoft.VisualBasic.Left(SName, k2 - 1)
            Else
                SName2 = SName
            End If

            monstr.WriteLine("VIP-Climate file rev 4.0")
            monstr.WriteLine("Meteonorm")
            monstr.WriteLine("Company :(name)")
            monstr.WriteLine("Created :(by)")
            monstr.WriteLine("Description :" & SName2)
            monstr.WriteLine("Descriptionid :" & SName2 & " " & year)
            monstr.WriteLine("Year :" & year)
            monstr.WriteLine("Latitude :" & Format(latitude, "0.00"))
            monstr.WriteLine("Longitude :" & Format(longitude, "0.00"))
            ' The leap-year flag follows yearx even when the year label is a period: 2024 gives
            ' Yes, while 2023 and 2100 give No.
            If yearx Mod 4 = 0 And (yearx <> 2100) Then
                monstr.WriteLine("Leapyear :Yes")
            Else
                monstr.WriteLine("Leapyear :No")
            End If
            monstr.WriteLine("")
            monstr.WriteLine("")
            monstr.WriteLine("")
            monstr.WriteLine("Desription data fields")
            monstr.WriteLine("HoY = Hour of year")
            monstr.WriteLine("DoY = Day of year")
            monstr.WriteLine("Date = Day of month")
            monstr.WriteLine("HoD = Hour of day")
            monstr.WriteLine("T  = Temperature oC")
            monstr.WriteLine("RH = Rel humidity %")
            monstr.WriteLine("WS = Windspeed m/s")
            monstr.WriteLine("SR = Solar radiation W/m2")
            monstr.WriteLine("WD = Winddirection degrees from North to East")
            monstr.WriteLine("")
            ' Column order here must match the order in which each data line below is
            ' concatenated.
            strh = "HoY" & TB & "DoY" & TB & "Date" & TB & "HoD" & TB & "T" & TB & "RH" & TB & "WS" & TB & "SR" & TB & "WD"
            monstr.WriteLine(strh)
            For j = 0 To 11
                For k = 0 To DaysPM(j) - 1
                    ' dofy is a module-level, 0-based day-of-year index: day k of month j plus the
                    ' offset tnr holds for month j+1 and its sy entry. If that offset is 31 for
                    ' February, its first day gives dofy = 31, written as DoY 32.
                    dofy = CType(k + (tnr(j + 1, sy(j + 1))), Short)
                    ' Day of year is written 1-based, and the day of month is k + 1. This prefix
                    ' is reused for all 24 hours of the day.
                    idd = CType(dofy + 1, String) & TB & CType(k + 1, String) & TB
                    For i = 0 To 23
                        hourOfYear = hourOfYear + 1
                        ' Both branches differ only in the SR column: Gkh when shf is set,
                        ' otherwise Gh.
                        If shf = True Then
                            ' Temperature goes through KoTrm with argument 1. Humidity, wind
                            ' speed, radiation and direction are rounded to whole numbers by
                            ' Format "0".
                            strh = CType(hourOfYear, String) & TB & idd & CType(i + 1, String) & TB & KoTrm(ta(dofy, i), 1) & TB & Format(rh(dofy, i), "0") & TB & Format(ff(dofy, i), "0") & TB & Format(Gkh(dofy, i), "0") & TB & Format(dd(dofy, i), "0")
                        Else
                            strh = CType(hourOfYear, String) & TB & idd & CType(i + 1, String) & TB & KoTrm(ta(dofy, i), 1) & TB & Format(rh(dofy, i), "0") & TB & Format(ff(dofy, i), "0") & TB & Format(Gh(dofy, i), "0") & TB & Format(dd(dofy, i), "0")
                        End If
                        monstr.WriteLine(strh)
                    Next
                Next
            Next
            ' Closing the StreamWriter also closes the underlying FileStream, so monfs needs no
            ' separate close here.
            monstr.Flush()
            monstr.Close()



        Catch ex As Exception
            ' The writer is closed in preference to the stream because closing it also closes
            ' monfs. monfs is closed directly only when the writer was never created.
            If monstr IsNot Nothing Then
                monstr.Close()
            ElseIf monfs IsNot Nothing Then
                monfs.Close()
            End If
            Throw New Exception(ex.Message)
        End Try
    End Sub

    'saves only one monthly average file
    Public Sub VipEnergyMonSave(ByVal monsavename As String, ByVal drynr As Long, ByVal stramonindex As Short,
                               ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short,
                               ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, ByVal NStatRRFlag As Short,
                               ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short,
                               ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short,
                               ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short,
                               ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short,
                               ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal ghimp As Short,
                               ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single,
                               ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single,
                               ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single,
                               ByVal gh_trendM As Single, ByVal shf As Boolean, ByVal shhf As Boolean,
                               ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short,
                               ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short,
                               ByVal period_adaptionR As Short, ByVal gen_variante As Short,
                               ByVal tempvariante As Short, ByVal diffuse_model As Long, ByVal windindex As Short)

        Dim months As Short
        Dim n As Short
        Dim o As String
        Dim TB As String = vbTab

        Try
            ' Uses the legacy VB file-number I/O. FreeFile supplies a number not yet in use, and
            ' every later PrintLine and FileClose must use the same n.
            n = FreeFile()
            FileOpen(n, monsavename, OpenMode.Output)

            ' The run settings go to SetHorMaxComm on file n ahead of the table. imp_gh and
            ' UseImportedTemperature are module-level Booleans here, and CShort turns True into
            ' -1.
            SetHorMaxComm(n, sname, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, flneigdeg, flazideg, nr_cold_days, nr_hot_days, phpp_means_hot, Prn_Strahlungsregion, ta_extra, gh_extra, randomseed, phpp_runs, CShort(imp_gh), CShort(UseImportedTemperature), shf, shhf, shhif, ghmaxf, fix_albedo, formattyp, gen_variante, tempvariante, CType(diffuse_model, Short), styp, period_adaption, period_adaptionR)

            ' Must run before the header lines, which read HeaderPrefix and the suffix values.
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            '***** Data
            If shf = True Then
                ' monname(13) serves as the first header cell, in place of a fixed column title.
                PrintLine(n, monname(13) & TB & "Ta" & TB & "Rh" & TB & "FF" & TB & HeaderPrefix & "Gh" & HorizontalSuffix & TB & "DD") 'Monname 13 ersetzt die Zeile
            Else
                PrintLine(n, monname(13) & TB & "Ta" & TB & "Rh" & TB & "FF" & TB & HeaderPrefix & "Gh" & _horizontalSuffixAlt & TB & "DD") 'Monname 13 ersetzt die Zeile
            End If
            PrintLine(n, "")
            ' Indices 0 to 11 are the monthly rows, and index 12 is a further row, so DaysPM and
            ' every monthly array need at least 13 entries. The blank line written after index 11
            ' sets row 12 apart.
            For months = 0 To 12
                If shf = True Then
                    PrintLine(n, monname(months) & TB & UniTX(AirTemperature(months), tempindex) & TB & Format(RelativeHumidity(months), "0") & TB & UniFX(WindSpeed(months), windindex) & TB & UniGX(ghhmonth(months), months, stramonindex, CType(DaysPM(months), Short)) & TB & Format(DegreeDays(months), "0"))
                Else
                    PrintLine(n, monname(months) & TB & UniTX(AirTemperature(months), tempindex) & TB & Format(RelativeHumidity(months), "0") & TB & UniFX(WindSpeed(months), windindex) & TB & UniGX(GlobalHorizontal(months), months, stramonindex, CType(DaysPM(months), Short)) & TB & Format(DegreeDays(months), "0"))
                End If

                If months = 11 Then
                    PrintLine(n, "")
                End If
            Next months

            PrintLine(n, "")
            ' o goes in as a lookup key and is printed afterwards, so this relies on
            ' Menue_Bezeichnung replacing o with its display text.
            o = "Leg_Legende"
            Call Menue_Bezeichnung(o)
            PrintLine(n, o)
            PrintLine(n, "")

            Dim lt_lgd As String = translateX("chk_Lufttemp")
            Dim rf_lgd As String = translateX("chk_RH")
            Dim wg_lgd As String = translateX("chk_Windg")
            Dim gh_hor_lgd As String = translateX("Leg_H_Ghhor")
            Dim gh_lgd As String = translateX("Leg_H_Gh")
            Dim dd_lgd As String = translateX("chk_WindR")
            ' Legend labels start in column 0 and their descriptions in column 10.
            PrintLine(n, TAB(0), HeaderPrefix & "Ta" & HorizontalSuffix & ":", TAB(10), lt_lgd)
            PrintLine(n, TAB(0), HeaderPrefix & "Rh" & HorizontalSuffix & ":", TAB(10), rf_lgd)
            PrintLine(n, TAB(0), HeaderPrefix & "FF" & HorizontalSuffix & ":", TAB(10), wg_lgd)
            If shf = True Then
                PrintLine(n, TAB(0), HeaderPrefix & "Gh" & HorizontalSuffix & ":", TAB(10), gh_hor_lgd)
            Else
                PrintLine(n, TAB(0), HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", TAB(10), gh_lgd)
            End If
            ' The wind-direction legend always uses HorizontalSuffix, whatever shf is.
            PrintLine(n, TAB(0), HeaderPrefix & "DD" & HorizontalSuffix & ":", TAB(10), dd_lgd)
            PrintLine(n, "")

            o = "Strahlungin"
            Menue_Bezeichnung(o)
            ' Unit lines are printed for radiation, temperature and wind only.
            PrintLine(n, o & "  [kWh/m²]")

            o = "Temperaturin"
            Menue_Bezeichnung(o)
            PrintLine(n, o & "  [°C]")

            o = "Windgeschwin"
            Menue_Bezeichnung(o)
            PrintLine(n, o & "  [m/s]")

            ' The file is closed before onlyXstationSv receives its name, so that call sees the
            ' finished table.
            FileClose(n)

            onlyXstationSv(1, monsavename, NStatghFlag, NStatTaFlag, NStatTdFlag, NStatRRFlag, NStatFFFlag, NStatSdFlag, NStatRdFlag, CShort(imp_gh), CShort(UseImportedTemperature), sindex, flneigdeg, flazideg, nr_cold_days, phpp_runs, phpp_means_cold, phpp_means_hot, nr_hot_days, bn_quality, gh_quality_Ip, gh_qualityM, gh_variability, gk_quality, tt_quality_Ip, gh_trendM, gh_extra, formattyp, styp, period_adaption, period_adaptionR, stramonindex)

        Catch ex As Exception
            Dim msg As String = ex.Message
            ' Releases file number n before rethrowing, so a failed write does not keep it open.
            FileClose(n)
            Throw New Exception(msg)
        End Try

    End Sub

    'Monate TXT Viop-energy
    Public Sub VipEnergyOutMon(ByVal flneigdeg As Single, ByVal sname As String, ByVal stramonindex As Short,
                               ByVal tempindex As Short, ByVal shf As Boolean, ByVal shhf As Boolean,
                               ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal monsavename As String,
                               ByVal windindex As Short)

        ' Writes the same monthly values as VipEnergyMonSave, but with ";" separators, a units row
        ' and a "-" marker line, and without the settings header or unit footer.
        Dim months As Short
        Dim n As Short

        Try
            n = FreeFile()
            FileOpen(n, monsavename, OpenMode.Output)
            SetBeginEndSign(stramonindex, shf, shhf, shhif, ghmaxf)


            '***** Data
            If shf = True Then
                PrintLine(n, monname(13), ";", "Ta", ";", "Rh", ";", "FF", ";", HeaderPrefix & "Gh" & HorizontalSuffix, ";", "DD") 'Monname 13 ersetzt die Zeile
                ' The units row is identical in both branches. Only the Gh header cell above it
                ' changes with shf.
                PrintLine(n, "", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[kWh/m2]", ";", "[Grad]")
            Else
                PrintLine(n, monname(13), ";", "Ta", ";", "Rh", ";", "FF", ";", HeaderPrefix & "Gh" & _horizontalSuffixAlt, ";", "DD") 'Monname 13 ersetzt die Zeile
                PrintLine(n, "", ";", "[C]", ";", "[%]", ";", "[m/s]", ";", "[kWh/m2]", ";", "[Grad]")
            End If

            PrintLine(n, "")
            ' A lone "-" sits between two blank lines, separating the header from the data rows.
            PrintLine(n, "-")
            PrintLine(n, "")
            ' Unlike VipEnergyMonSave, no blank line is written before index 12, so all 13 rows
            ' are contiguous.
            For months = 0 To 12
                If shf = True Then
                    PrintLine(n, monname(months), ";", UniTX(AirTemperature(months), tempindex), ";", Format(RelativeHumidity(months), "0"), ";", UniFX(WindSpeed(months), windindex), ";", UniGX(ghhmonth(months), months, stramonindex, CType(DaysPM(months), Short)), ";", Format(DegreeDays(months), "0"))
                Else
                    PrintLine(n, monname(months), ";", UniTX(AirTemperature(months), tempindex), ";", Format(RelativeHumidity(months), "0"), ";", UniFX(WindSpeed(months), windindex), ";", UniGX(GlobalHorizontal(months), months, stramonindex, CType(DaysPM(months), Short)), ";", Format(DegreeDays(months), "0"))
                End If

            Next months

            PrintLine(n, "")
            ' The legend title is translated directly with translateX instead of through
            ' Menue_Bezeichnung.
            PrintLine(n, translateX("Leg_Legende"))

            Dim lt_lgd As String = translateX("chk_Lufttemp")
            Dim rf_lgd As String = translateX("chk_RH")
            Dim wg_lgd As String = translateX("chk_Windg")
            Dim gh_hor_lgd As String = translateX("Leg_H_Ghhor")
            Dim gh_lgd As String = translateX("Leg_H_Gh")
            Dim dd_lgd As String = translateX("chk_WindR")
            ' Only the Gh legend label carries HeaderPrefix and a suffix. Ta, Rh, FF and DD use
            ' plain labels.
            PrintLine(n, "Ta:", ";", lt_lgd)
            PrintLine(n, "Rh:", ";", rf_lgd)
            PrintLine(n, "FF:", ";", wg_lgd)
            If shf = True Then
                PrintLine(n, HeaderPrefix & "Gh" & HorizontalSuffix & ":", ";", gh_hor_lgd)
            Else
                PrintLine(n, HeaderPrefix & "Gh" & _horizontalSuffixAlt & ":", ";", gh_lgd)
            End If
            PrintLine(n, "DD:", ";", dd_lgd)
            FileClose(n)

        Catch ex As Exception
            Dim msg As String = ex.Message
            ' Closes n before rethrowing, as in VipEnergyMonSave.
            FileClose(n)
            Throw New Exception(msg)
        End Try

    End Sub

#End Region

End Module
