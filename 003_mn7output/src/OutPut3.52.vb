' Writes one year of hourly weather and irradiance data to a comma-separated file. The file starts
' with a location header and a column-name line, then has one row for every hour of every day.
' Values come from module-level arrays indexed by day of year and hour, along with the shared
' latitude, longitude, altitude, IZZone and yearx. The `shf` flag picks between two sets of
' irradiance arrays.
Imports System.IO
Imports ModelData.MathHelpers
Imports ModelData.GlobalDefinitions
Imports ModelData.mnd_class1
Imports mn7_output.mn_output_calc

Partial Module OutPut3


#Region "SAM"

    Public Sub SAMOutput(ByVal hoursavename As String, ByVal shf As Boolean, ByVal formattyp As Short, ByVal sname As String, ByVal flneigdeg As Single, ByVal FLazideg As Single, ByVal useranz As Short, ByVal paramx As ParameterSet, ByVal strahlindex As Short, ByVal styp As Short, ByVal sindex As Long, ByVal SKuerzel As String)


        Dim jj, ss, sw As String
        Dim scname, height, us, zone As String
        Dim stationName As String
        Dim stnnr As String
        Dim sr, st As String
        Dim ss8, ss9, ss10, ss11, ss12, ss13, ss14, ss15, ss16, ss17 As String

        Dim trennzeichen As String = "," 'vbTab
        Dim header As String

        ' Location ID rule: for styp 1, 4, 5, 6 or 7 the ID is "999", except styp 1 with sindex
        ' above 270, which takes the first six characters of SKuerzel. Any other styp uses the
        ' first eight digits of sindex, so 123456789 gives "12345678".
        If styp = 1 Or styp = 4 Or styp = 5 Or styp = 6 Or styp = 7 Then
            If styp = 1 And sindex > 270 Then


                stnnr = Left(SKuerzel, 6)
            Else
                stnnr = "999"
            End If
        Else
            stnnr = Left(CStr(sindex), 8)
        End If

        ' FileMode.Create overwrites any existing file at this path.
        Dim fs2 As New FileStream(hoursavename, FileMode.Create, FileAccess.Write, FileShare.Write)
        Dim ss7 As New System.IO.StreamWriter(fs2)

        Try


            'Define the header for the SAM CSV formatted File 
            'Source,Location ID,City,State,Country,Latitude,Longitude,Time Zone,Elevation

            'Create header for CSV file
            header = "Source,Location ID,City,State,Country,Latitude,Longitude,Time Zone,Elevation"
            ss7.WriteLine(header)


            us = ""


            ' Only points inside this box (latitude above 25, longitude between -125 and -50) get
            ' a country code. Latitude 45 and longitude -90 gives "US", while latitude 52 at the
            ' same longitude gives "CA".
            If latitude > 25 And longitude > -125 And longitude < -50 Then
                If latitude < 49 Then
                    us = "US"
                Else
                    us = "CA"
                End If
            End If


            'Location ID, Station Name, State
            sw = Right(sname, 3)

            ' A name ending in a space plus two characters is split. "Denver CO" gives stationName
            ' "Denver" and sw "CO". Otherwise the whole name is kept and sw is empty.
            If Left(sw, 1) = " " Then
                sw = Right(sw, 2)
                stationName = Left(sname, Len(sname) - 3)
            Else
                stationName = sname
                sw = ""
            End If

            ' Outside the box, the two-character suffix goes into the Country field and State stays
            ' empty.
            If us = "" Then
                us = sw
                sw = ""
            End If

            ' The name goes through both helpers before it is shortened, since a comma left in it
            ' would add a column to the row.
            scname = MathHelpers.clear_specialsigns(stationName)

            scname = MathHelpers.clear_commas(scname)

            'Check to see if name is too long and shorten it for SAM
            If Len(scname) > 21 Then


                scname = Left(scname, 21)
            End If

            height = Format(altitude, "0")
            zone = Format(IZZone, "0")

            'Output: Line 1
            header = "MN7" & trennzeichen & stnnr & trennzeichen & scname & trennzeichen & sw & trennzeichen & us & trennzeichen & _
                        KoTrm(latitude, 3) & trennzeichen & KoTrm(longitude, 3) & trennzeichen & zone & trennzeichen & height
            ss7.WriteLine(header)

            'Output: Line 2
            header = "Year,Month,Day,Hour,GHI,DNI,DHI,Tdry,Tdew,RH,Pres,Wspd,Wdir,Snow Depth"
            ss7.WriteLine(header)

            ' Months and days loop from zero but are written one-based. dofy is the month's offset
            ' from tnr plus the day, and it indexes every data array below.
            For monat As Short = 0 To 11
                For tag As Integer = 0 To DaysPM(monat) - 1
                    dofy = tag + tnr(monat + 1, sy(monat + 1))
                    For hh2 As Integer = 0 To 23
                        jj = Format(yearx, "0") & trennzeichen & _
                            Format(monat + 1, "0") & trennzeichen & _
                    Format(tag + 1, "0") & trennzeichen & _
                            Format(hh2, "0") & trennzeichen

                        ' When shf is true the three irradiance columns come from Gkh, BMh and
                        ' Dkh; otherwise they come from Gh, BM and dh. All are rounded to whole
                        ' numbers.
                        If shf Then
                            ss8 = Format(Gkh(dofy, hh2), "0")
                            ss9 = Format(BMh(dofy, hh2), "0")
                            ss10 = Format(Dkh(dofy, hh2), "0")


                        Else

                            ss8 = Format(Gh(dofy, hh2), "0")
                            ss9 = Format(BM(dofy, hh2), "0")
                            ss10 = Format(dh(dofy, hh2), "0")


                        End If
                        ss8 = ss8 & trennzeichen
                        ss9 = ss9 & trennzeichen
                        ss10 = ss10 & trennzeichen

                        ss = ss8 & ss9 & ss10


                        ' Temperature, dew point and wind speed pass through KoTrm with one digit.
                        ' Humidity, pressure and direction are rounded to whole numbers.
                        ss11 = KoTrm(ta(dofy, hh2), 1) & trennzeichen


                        ss12 = KoTrm(td(dofy, hh2), 1) & trennzeichen
                        ss13 = Format(rh(dofy, hh2), "0") & trennzeichen


                        sr = ss11 & ss12 & ss13

                        ss14 = Format(prs(dofy, hh2), "0") & trennzeichen
                        ss15 = KoTrm(ff(dofy, hh2), 1) & trennzeichen
                        ss16 = Format(dd(dofy, hh2), "0") & trennzeichen

                        st = ss14 & ss15 & ss16

                        ' The last column has no trailing separator. snta is divided by 1000
                        ' first, so 250 becomes 0.25 before KoTrm with three digits.
                        ss17 = KoTrm(snta(dofy, hh2) / 1000, 3)

                        header = jj & ss + sr + st + ss17


                        ss7.WriteLine(header)


                    Next hh2
                Next tag
            Next monat

            ss7.Flush()
            ss7.Close()
        Catch ex As Exception
            ' Rethrows the original exception unchanged. Finally still runs first, and closing the
            ' writer also closes fs2.
            Throw
        Finally
            ss7.Close()
        End Try

    End Sub

#End Region


End Module
