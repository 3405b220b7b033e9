' Writes one site's monthly climate summary to a text file as a bracketed section of "key = value"
' lines, with each monthly key followed by twelve comma-separated values. The output comes from
' the site name, lokal, styp, skuerzel, fix_albedo and taminsia parameters, together with shared
' module-level arrays and values (location, temperature, irradiance components, degree days, wind,
' humidity). In one case the method first replaces the shared temperature and irradiance arrays
' with the matching row of the sia_dry table from the SQLite data store. The file then carries
' those tabulated values instead of the ones already in memory.
Imports ModelData.MathHelpers
Imports ModelData.globaldefinitions
Imports mn7_dataconnection
Imports System.Data.SQLite

Partial Module OutPut3

	Sub LESOMonsave(ByVal monsavename As String, ByVal drynr As Int64, ByVal stramonindex As Short, ByVal tempindex As Short, ByVal sname As String, ByVal NStatghFlag As Short, ByVal NStatTaFlag As Short, ByVal NStatTdFlag As Short, _
					ByVal NStatRRFlag As Short, ByVal NStatFFFlag As Short, ByVal NStatSdFlag As Short, ByVal NStatRdFlag As Short, ByVal flneigdeg As Short, ByVal flazideg As Short, ByVal nr_cold_days As Short, ByVal nr_hot_days As Short, ByVal phpp_means_hot As Short, ByVal phpp_means_cold As Short, ByVal Prn_Strahlungsregion As String, ByVal ta_extra As Short, ByVal gh_extra As Short, ByVal randomseed As Short, ByVal phpp_runs As Short, ByVal imp_gh As Short, ByVal taimp As Short, ByVal sindex As String, ByVal bn_quality As Single, ByVal gh_quality_Ip As Single, ByVal gh_qualityM As Single, ByVal gh_variability As Single, ByVal gk_quality As Single, ByVal tt_quality_Ip As Single, ByVal gh_trendM As Single, ByVal shf As Boolean, _
			ByVal shhf As Boolean, ByVal shhif As Boolean, ByVal ghmaxf As Boolean, ByVal fix_albedo As Short, ByVal formattyp As Short, ByVal styp As Short, ByVal period_adaption As Short, ByVal period_adaptionR As Short, ByVal gen_variante As Short, ByVal tempvariante As Short, ByVal diffuse_model As Short, ByVal mnreg As Short, ByVal lokal As Short, ByVal skuerzel As String, ByVal taminsia As Single, ByVal snmax As Single, ByVal snowdaysmorning As Single)

		' named holds the file number from FreeFile; i is the month index 0 to 11 in the table
		' copy loop.
		Dim named, i As Short
		Dim sitsua As String

		Try
			' FreeFile supplies a file number not currently in use, and Output mode creates the
			' file or truncates an existing one.
			named = FreeFile()
			FileOpen(named, monsavename, OpenMode.Output)
			PrintLine(named, "[" & sname & "]")
			PrintLine(named, "Référence = METEONORM")
			' The country line depends only on NearCH for the shared longitude and latitude, not
			' on any parameter.
			If NearCH(longitude, latitude) Then PrintLine(named, "Pays = CH") Else PrintLine(named, "Pays = INTERNATIONAL")
			PrintLine(named, "Altitude = " & Format(altitude, "0"))

			Select Case mnreg
				Case 1
				Case 2
				Case 3
				Case 4
				Case 5
				Case 6
				Case 7
				Case 8
				Case 9
				Case 10
				Case 11
				Case Else
			End Select
			' Preset so that any lokal value outside 0 to 13 still writes "F" as the situation.
			sitsua = "F"
			' Several lokal values collapse to the same letter: 1 and 2 give "M", and 7 through 12
			' give "T".
			Select Case lokal
				Case 0
					sitsua = "F"
				Case 1
					sitsua = "M"
				Case 2
					sitsua = "M"
				Case 3
					sitsua = "U"
				Case 4
					sitsua = "*"
				Case 5
					sitsua = "S"
				Case 6
					sitsua = "W/E"
				Case 7
					sitsua = "T"
				Case 8
					sitsua = "T"
				Case 9
					sitsua = "T"
				Case 10
					sitsua = "T"
				Case 11
					sitsua = "T"
				Case 12
					sitsua = "T"
				Case 13
					sitsua = "G"
			End Select
			' All three must hold: site class 1, a site key ending in "DN", and fix_albedo equal
			' to the -999 marker.
			If styp = 1 And Right(skuerzel, 2) = "DN" And fix_albedo = -999 Then
				' Snapshots of the shared arrays, so a failure part way through the copy below can
				' be undone.
				Dim savedTa, savedGh, savedGk As Array
				Try
					Using dataConnection As SQLiteConnection = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
					dataConnection.Open()
					' The whole table is loaded and then filtered in memory by DataTable.Select
					' rather than by SQL.
					Dim sql As String = "SELECT * FROM sia_dry"
					Using dataAdapter As New System.Data.SQLite.SQLiteDataAdapter(sql, dataConnection)
					Dim data As New DataTable("data")
					dataAdapter.Fill(data)
					' Single quotes are doubled for DataTable expression syntax; a key O'X becomes
					' the filter Kuerzel = 'O''X'.
					Dim strExpre As String = "Kuerzel = '" & Replace(skuerzel, "'", "''") & "'"
					Dim strsort As String = "Kuerzel DESC"
					' Use the Select method to find all rows matching the filter.
					Dim foundRows() As DataRow
					' Only foundRows(0) is read below; with an equality filter every returned row
					' has the same key, so the sort does not change which key is used.
					foundRows = data.Select(strExpre, strsort, DataViewRowState.CurrentRows)

					' With no matching row the shared arrays and taminsia keep their incoming
					' values.
					If foundRows.Length > 0 Then
						savedTa = CType(AirTemperature.Clone(), Array)
						savedGh = CType(GlobalHorizontal.Clone(), Array)
						savedGk = CType(MonthlyGkValues.Clone(), Array)
						' Column 12 of each of the five rows is the annual slot; it is zeroed here
						' and then used as the accumulator for the mean.
						MonthlyGkValues(0, 12) = 0.0
						MonthlyGkValues(1, 12) = 0.0
						MonthlyGkValues(2, 12) = 0.0
						MonthlyGkValues(3, 12) = 0.0
						MonthlyGkValues(4, 12) = 0.0
						For i = 0 To 11
							' The row holds blocks of 13 columns starting at column 2, and the
							' loop reads 12 of them per block; for i = 0 it reads temperature from
							' column 2, row 0 from 15, row 1 from 28, row 2 from 41, row 3 from 54
							' and row 4 from 67.
							AirTemperature(i) = foundRows(0)(2 + i)
							' GlobalHorizontal and MonthlyGkValues row 0 receive the same column,
							' so the two stay equal for this site.
							GlobalHorizontal(i) = foundRows(0)(2 + i + 13)
							MonthlyGkValues(0, i) = foundRows(0)(2 + i + 13)
							MonthlyGkValues(1, i) = foundRows(0)(2 + i + 26)
							MonthlyGkValues(2, i) = foundRows(0)(2 + i + 39)
							MonthlyGkValues(3, i) = foundRows(0)(2 + i + 52)
							MonthlyGkValues(4, i) = foundRows(0)(2 + i + 65)
							MonthlyGkValues(0, 12) += MonthlyGkValues(0, i)
							MonthlyGkValues(1, 12) += MonthlyGkValues(1, i)
							MonthlyGkValues(2, 12) += MonthlyGkValues(2, i)
							MonthlyGkValues(3, 12) += MonthlyGkValues(3, i)
							MonthlyGkValues(4, 12) += MonthlyGkValues(4, i)
						Next i
						' The annual slot becomes the plain mean of the twelve monthly values;
						' twelve months summing to 1200 give 100.
						MonthlyGkValues(0, 12) /= 12
						MonthlyGkValues(1, 12) /= 12
						MonthlyGkValues(2, 12) /= 12
						MonthlyGkValues(3, 12) /= 12
						MonthlyGkValues(4, 12) /= 12
						' The ttmink column overrides the taminsia argument, so the "Ta Min" line
						' reflects the table for these sites.
						taminsia = foundRows(0).Item("ttmink")
					End If
					End Using
					End Using
				Catch ex As Exception
					' savedGk is assigned after savedTa and savedGh, so a non-Nothing savedGk
					' means all three snapshots exist. The exception is not rethrown, and the file
					' is written from whatever the arrays hold. On success the replaced values
					' stay in the shared arrays after this method returns.
					If savedGk IsNot Nothing Then
						Array.Copy(savedTa, AirTemperature, savedTa.Length)
						Array.Copy(savedGh, GlobalHorizontal, savedGh.Length)
						Array.Copy(savedGk, MonthlyGkValues, savedGk.Length)
					End If
				End Try
			End If
			' From here on every line is written unconditionally, in a fixed order of keys.
			PrintLine(named, "Situation = " & sitsua)
			' Minimum temperature and monthly temperatures go through KoTrm with argument 1, and
			' wind speed below uses the same call.
			PrintLine(named, "Ta Min = " & KoTrm(taminsia, 1))
			PrintLine(named, "Te Mth = " & KoTrm(AirTemperature(0), 1) & "," & KoTrm(AirTemperature(1), 1) & "," & KoTrm(AirTemperature(2), 1) & "," & KoTrm(AirTemperature(3), 1) & "," & KoTrm(AirTemperature(4), 1) & "," & KoTrm(AirTemperature(5), 1) & "," & KoTrm(AirTemperature(6), 1) & "," & KoTrm(AirTemperature(7), 1) _
										 & "," & KoTrm(AirTemperature(8), 1) & "," & KoTrm(AirTemperature(9), 1) & "," & KoTrm(AirTemperature(10), 1) & "," & KoTrm(AirTemperature(11), 1))
			' Each month's value is passed to UnitMJm2m1 with its month index and its day count
			' from DaysPM. The result is then rounded to a whole number by the "0" format.
			PrintLine(named, "GH Mth = " & Format(UnitMJm2m1(MonthlyGkValues(0, 0), 0, DaysPM(0)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 1), 1, DaysPM(1)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 2), 2, DaysPM(2)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 3), 3, DaysPM(3)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 4), 4, DaysPM(4)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 5), 5, DaysPM(5)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 6), 6, DaysPM(6)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 7), 7, DaysPM(7)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 8), 8, DaysPM(8)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 9), 9, DaysPM(9)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 10), 10, DaysPM(10)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(0, 11), 11, DaysPM(11)), "0"))
			' The component lines are written in row order 0, 2, 1, 3, 4: GS comes from row 2 and
			' GE from row 1. The two lines must not be swapped by position.
			PrintLine(named, "GS Mth = " & Format(UnitMJm2m1(MonthlyGkValues(2, 0), 0, DaysPM(0)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 1), 1, DaysPM(1)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 2), 2, DaysPM(2)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 3), 3, DaysPM(3)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 4), 4, DaysPM(4)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 5), 5, DaysPM(5)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 6), 6, DaysPM(6)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 7), 7, DaysPM(7)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 8), 8, DaysPM(8)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 9), 9, DaysPM(9)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 10), 10, DaysPM(10)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(2, 11), 11, DaysPM(11)), "0"))
			PrintLine(named, "GE Mth = " & Format(UnitMJm2m1(MonthlyGkValues(1, 0), 0, DaysPM(0)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 1), 1, DaysPM(1)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 2), 2, DaysPM(2)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 3), 3, DaysPM(3)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 4), 4, DaysPM(4)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 5), 5, DaysPM(5)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 6), 6, DaysPM(6)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 7), 7, DaysPM(7)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 8), 8, DaysPM(8)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 9), 9, DaysPM(9)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 10), 10, DaysPM(10)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(1, 11), 11, DaysPM(11)), "0"))
			PrintLine(named, "GW Mth = " & Format(UnitMJm2m1(MonthlyGkValues(3, 0), 0, DaysPM(0)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 1), 1, DaysPM(1)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 2), 2, DaysPM(2)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 3), 3, DaysPM(3)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 4), 4, DaysPM(4)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 5), 5, DaysPM(5)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 6), 6, DaysPM(6)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 7), 7, DaysPM(7)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 8), 8, DaysPM(8)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 9), 9, DaysPM(9)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 10), 10, DaysPM(10)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(3, 11), 11, DaysPM(11)), "0"))
			PrintLine(named, "GN Mth = " & Format(UnitMJm2m1(MonthlyGkValues(4, 0), 0, DaysPM(0)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 1), 1, DaysPM(1)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 2), 2, DaysPM(2)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 3), 3, DaysPM(3)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 4), 4, DaysPM(4)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 5), 5, DaysPM(5)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 6), 6, DaysPM(6)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 7), 7, DaysPM(7)), "0") _
										 & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 8), 8, DaysPM(8)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 9), 9, DaysPM(9)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 10), 10, DaysPM(10)), "0") & "," & Format(UnitMJm2m1(MonthlyGkValues(4, 11), 11, DaysPM(11)), "0"))
			' JC and degree-day arrays are concatenated with default string conversion and no
			' explicit format, so their decimal separator follows the current culture.
			PrintLine(named, "JC10 = " & JC10(0) & "," & JC10(1) & "," & JC10(2) & "," & JC10(3) & "," & JC10(4) & "," & JC10(5) & "," & JC10(6) & "," & JC10(7) & "," & JC10(8) & "," & JC10(9) & "," & JC10(10) & "," & JC10(11))
			PrintLine(named, "JC12 = " & JC12(0) & "," & JC12(1) & "," & JC12(2) & "," & JC12(3) & "," & JC12(4) & "," & JC12(5) & "," & JC12(6) & "," & JC12(7) & "," & JC12(8) & "," & JC12(9) & "," & JC12(10) & "," & JC12(11))
			PrintLine(named, "JC14 = " & JC14(0) & "," & JC14(1) & "," & JC14(2) & "," & JC14(3) & "," & JC14(4) & "," & JC14(5) & "," & JC14(6) & "," & JC14(7) & "," & JC14(8) & "," & JC14(9) & "," & JC14(10) & "," & JC14(11))
			PrintLine(named, "DJ18/10 = " & DJ10(0) & "," & DJ10(1) & "," & DJ10(2) & "," & DJ10(3) & "," & DJ10(4) & "," & DJ10(5) & "," & DJ10(6) & "," & DJ10(7) & "," & DJ10(8) & "," & DJ10(9) & "," & DJ10(10) & "," & DJ10(11))
			' The "DJ20/12" line takes its values from DayNumber12.
			PrintLine(named, "DJ20/12 = " & DayNumber12(0) & "," & DayNumber12(1) & "," & DayNumber12(2) & "," & DayNumber12(3) & "," & DayNumber12(4) & "," & DayNumber12(5) & "," & DayNumber12(6) & "," & DayNumber12(7) & "," & DayNumber12(8) & "," & DayNumber12(9) & "," & DayNumber12(10) & "," & DayNumber12(11))
			PrintLine(named, "DJ22/14 = " & DJ14(0) & "," & DJ14(1) & "," & DJ14(2) & "," & DJ14(3) & "," & DJ14(4) & "," & DJ14(5) & "," & DJ14(6) & "," & DJ14(7) & "," & DJ14(8) & "," & DJ14(9) & "," & DJ14(10) & "," & DJ14(11))
			PrintLine(named, "Wind_Speed = " & KoTrm(WindSpeed(0), 1) & "," & KoTrm(WindSpeed(1), 1) & "," & KoTrm(WindSpeed(2), 1) & "," & KoTrm(WindSpeed(3), 1) & "," & KoTrm(WindSpeed(4), 1) & "," & KoTrm(WindSpeed(5), 1) & "," & KoTrm(WindSpeed(6), 1) & "," & KoTrm(WindSpeed(7), 1) _
										 & "," & KoTrm(WindSpeed(8), 1) & "," & KoTrm(WindSpeed(9), 1) & "," & KoTrm(WindSpeed(10), 1) & "," & KoTrm(WindSpeed(11), 1))
			' Relative humidity is rounded to whole numbers with the "0" format.
			PrintLine(named, "Rel_Hum = " & Format(RelativeHumidity(0), "0") & "," & Format(RelativeHumidity(1), "0") & "," & Format(RelativeHumidity(2), "0") & "," & Format(RelativeHumidity(3), "0") & "," & Format(RelativeHumidity(4), "0") & "," & Format(RelativeHumidity(5), "0") & "," & Format(RelativeHumidity(6), "0") _
											 & "," & Format(RelativeHumidity(7), "0") & "," & Format(RelativeHumidity(8), "0") & "," & Format(RelativeHumidity(9), "0") & "," & Format(RelativeHumidity(10), "0") & "," & Format(RelativeHumidity(11), "0"))
			' The file is closed only on this success path; the Catch below closes it on failure.
			FileClose(named)

		Catch ex As Exception
			' Only the message is kept, so callers receive a plain Exception without the original
			' type or stack trace.
			Dim msg As String
			msg = ex.Message
			' Closing the file here releases the file number before the error propagates.
			FileClose(named)
			Throw New Exception(msg)
		End Try

	End Sub

End Module
