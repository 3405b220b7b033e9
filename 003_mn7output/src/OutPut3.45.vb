' Writes a full year of minute-resolution irradiance, PV and temperature data as tab-separated
' text, averaged into 10-minute or 15-minute rows. Each routine first copies three hourly series
' from the HourlyData into the shared Gh, td and ff arrays. It then walks every month, day, hour
' and minute, reads seven series from the MinuteData, computes solar elevation and beam normal
' irradiance for each minute, and adds them to running sums. At each block end the sums become
' means, the Td and FF values are interpolated from the hourly arrays, and one line is written.
' The two routines differ only in block length; both replace the target file and rethrow any error
' as a plain Exception carrying only the message.
Imports System.IO
Imports System.Math
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports ModelData
Imports ModelData.mnd_class1
Imports ModelData.globaldefinitions
Imports System.Data.SqlClient

Partial Module OutPut3

    ''' <summary>
    ''' Writes three header lines, then one row per 10-minute block for the whole year. minudat must
    ''' hold at least 7 rows indexed by minute of year, and hordat at least 3 rows indexed by hour
    ''' of year, both using the same day numbering.
    ''' </summary>
    Public Sub output_10minu(ByVal minusavename As String, ByVal sname As String, ByVal minudat As MinuteData, ByVal hordat As HourlyData)
        Dim h As Integer
        Dim d, g As Short
        Dim s As String
        Dim e0, gBn As Single
        Dim m1, stdd, stdy, sth, stmi As Short
        ' Running sums for the current block. They are declared at Sub level, so they persist
        ' across minutes and hours; that is why they are zeroed after each row. gD sums Gh, sWG
        ' Dh, sWV Gk, sT Dk, gdx beam normal, sGE_hr Gcs, sChill PV, sBt Ta, gdn elevation in
        ' degrees, and g0x e0 times the sine of elevation.
        Dim g0x, gdn, gD, sWG, sWV, sT, gdx, sGE_hr, sChill, sBt As Single
        Try
            ' td1/td2 and ff1/ff2 hold the previous-hour and next-hour values used for
            ' interpolation; the v-prefixed variables hold the current minute's inputs.
            Dim td1, td2, tm, ff2, ff1, ffx, vPV, vTa, vGh, vDh, vGk, vDk, vGcs As Single
            ' FileMode.Create replaces any existing file, and the Using blocks close the stream
            ' even when an exception escapes.
            Using MStr_stream As New IO.FileStream(minusavename, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Using FFAK As New IO.StreamWriter(MStr_stream)
            ' Trennz is not a local; it is set to a tab here and separates the header columns,
            ' while data rows use Chr(9) directly.
            Trennz = Chr(9)
            s = sname
            FFAK.WriteLine(s)
            ' The second header line records the site coordinates, altitude and time settings that
            ' are also passed to get_hs below.
            s = KoTrm(latitude, 3) & " [deg N], " & KoTrm(longitude, 3) & " [deg E], " & Format(altitude, "0") & " [m], " & Format(IZZone, "0") & " [timezone h], " & Format(IZRM, "0") & " [time ref. min]"
            FFAK.WriteLine(s)
            ' Column names follow the same order as the values concatenated into each data row.
            s = "m" + Trennz + "dm" + Trennz + "dy" + Trennz + "h" + Trennz + "mi" + Trennz + "G_Gh" + HorizontalSuffix + Trennz + "hs" + Trennz + "G_Gex" + Trennz + "G_Gh_hr" + Trennz + "G_Dh" + HorizontalSuffix + Trennz + "G_Gk" + HorizontalSuffix + Trennz + "G_Dk" + HorizontalSuffix + Trennz + "G_Bn" + HorizontalSuffix + Trennz + "Ta" + Trennz + "FF" + Trennz + "G_Gcs" + Trennz + "Td" + Trennz + "PVprod"
            FFAK.WriteLine(s)
            ' The first pass loads the whole year of hourly values before any row is written,
            ' because interpolation at hour 23 reads hour 0 of the next day, which the second pass
            ' has not yet reached.
            For d = 0 To 11
                dpm = DaysPM(d)
                For d0 As Integer = 0 To dpm - 1
                    ' d0 plus the value tnr returns for the month gives dofy, the zero-based day
                    ' of year; the flat hourly index is dofy * 24 + h, e.g. day 31 hour 5 gives
                    ' 749.
                    dofy = d0 + tnr(d + 1, sy(d + 1))
                    e0 = Sonne.I0(dofy)
                    For h = 0 To 23
                        ' Rows 0, 1 and 2 of hordat.fd go into the shared Gh, td and ff arrays,
                        ' which feed the G_Gh_hr, Td and FF columns.
                        Gh(dofy, h) = hordat.fd(0, dofy * 24 + h)
                        td(dofy, h) = hordat.fd(1, dofy * 24 + h)
                        ff(dofy, h) = hordat.fd(2, dofy * 24 + h)
                    Next
                Next
            Next

            ' The second pass walks the same calendar and produces the output rows.
            For d = 0 To 11
                dpm = DaysPM(d)
                For d0 As Integer = 0 To dpm - 1
                    dofy = d0 + tnr(d + 1, sy(d + 1))
                    e0 = Sonne.I0(dofy)
                    For h = 0 To 23
                        ' td2/ff2 take the next hour's value; at hour 23 they cross into hour 0 of
                        ' the following day.
                        If h < 23 Then
                            td2 = td(dofy, h + 1)
                            ff2 = ff(dofy, h + 1)
                        Else
                            ' On the last day of the year, the current hour stands in for the
                            ' missing next hour, so interpolation stays flat there.
                            If d < 11 Or d0 < dpm - 1 Then
                                td2 = td(dofy + 1, 0)
                                ff2 = ff(dofy + 1, 0)
                            Else
                                td2 = td(dofy, h)
                                ff2 = ff(dofy, h)
                            End If
                        End If
                        ' td1/ff1 take the previous hour's value, or hour 23 of the previous day
                        ' at hour 0; on day 0 the current hour is reused, so no index below zero
                        ' is read.
                        If h > 0 Then
                            td1 = td(dofy, h - 1)
                            ff1 = ff(dofy, h - 1)
                        Else
                            If dofy > 0 Then
                                td1 = td(dofy - 1, 23)
                                ff1 = ff(dofy - 1, 23)
                            Else
                                td1 = td(dofy, h)
                                ff1 = ff(dofy, h)
                            End If
                        End If

                        ' The minute index (dofy * 24 + h) * 60 + g addresses all seven minute
                        ' rows, e.g. day 1, hour 0, minute 5 gives 1445.
                        For g = 0 To 59
                            ' Rows 0 to 6 feed the G_Gh, G_Dh, G_Gk, G_Dk, G_Gcs, PVprod and Ta
                            ' columns in that order.
                            vGh = minudat.fd(0, (dofy * 24 + h) * 60 + g)
                            vDh = minudat.fd(1, (dofy * 24 + h) * 60 + g)
                            vGk = minudat.fd(2, (dofy * 24 + h) * 60 + g)
                            vDk = minudat.fd(3, (dofy * 24 + h) * 60 + g)
                            vGcs = minudat.fd(4, (dofy * 24 + h) * 60 + g)
                            vPV = minudat.fd(5, (dofy * 24 + h) * 60 + g)
                            vTa = minudat.fd(6, (dofy * 24 + h) * 60 + g)

                            ' Elevation is taken at fractional hour h + g / 60, e.g. 12.25 for
                            ' minute 15 of hour 12. hs is in radians: Sin uses it directly, and it
                            ' is scaled by 57.29577951 (180/π) to get degrees.
                            hs = Sonne.get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, h + g / 60, False)
                            ' Below the horizon the sine is clamped to zero, which removes that
                            ' minute's g0x contribution and disables the beam calculation. hs
                            ' itself stays negative and still enters the elevation mean.
                            If hs < 0 Then
                                sinhs = 0
                            Else
                                sinhs = Sin(hs)
                            End If
                            ' Beam normal is the horizontal direct part divided by the sine of
                            ' elevation, e.g. Gh 600, Dh 200 at 30° gives 400 / 0.5 = 800. The
                            ' guard prevents division by zero at or below the horizon.
                            If vGh > 0 And sinhs > 0 Then
                                gBn = (vGh - vDh) / sinhs
                            Else
                                gBn = 0
                            End If

                            ' Every minute, day or night, adds to the block sums.
                            g0x = g0x + e0 * sinhs
                            gdn = gdn + hs * 57.29577951
                            gD = gD + vGh
                            sWG = sWG + vDh
                            sWV = sWV + vGk
                            sT = sT + vDk
                            gdx = gdx + gBn
                            sGE_hr = sGE_hr + vGcs
                            sChill = sChill + vPV
                            sBt = sBt + vTa
                            ' Blocks close at g = 9, 19, 29, 39, 49 and 59; dividing by 10 turns
                            ' each sum into the mean of those ten minutes.
                            If (g + 1) Mod 10 = 0 Then
                                g0x = g0x / 10
                                gdn = gdn / 10
                                gD = gD / 10
                                sWG = sWG / 10
                                sWV = sWV / 10
                                sT = sT / 10
                                gdx = gdx / 10
                                sGE_hr = sGE_hr / 10
                                sChill = sChill / 10
                                sBt = sBt / 10
                                ' The last block of the hour is stamped with minute 0 of the next
                                ' hour, so each row's time marks the end of its block.
                                If g = 59 Then
                                    stmi = 0
                                    sth = h + 1
                                    ' When the next hour reaches 24, the stamp rolls to hour 0 of
                                    ' the following day, and past the month's last day to day 0 of
                                    ' the next month. After December the rollover is undone, and
                                    ' the row keeps the final day with hour 24.
                                    If sth = 24 Then
                                        stdy = dofy + 1
                                        stdd = d0 + 1
                                        sth = 0
                                        If stdd > dpm - 1 Then
                                            stdd = 0
                                            m1 = d + 1
                                            If m1 > 11 Then
                                                stmi = 0
                                                m1 = d
                                                sth = 24
                                                stdd = d0
                                                stdy = dofy
                                            End If
                                        End If
                                    End If
                                    ' Hourly td and ff are treated as values at minute 30 of their
                                    ' hour. From minute 30 on, the value moves linearly toward the
                                    ' next hour; before that, toward the previous hour. Here g is
                                    ' 59, so the fraction is 29/60; e.g. td 10 now and 12 next
                                    ' hour gives about 10.97.
                                    If g >= 30 Then
                                        tm = (g - 30) / 60 * (td2 - td(dofy, h)) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff2 - ff(dofy, h)) + ff(dofy, h)
                                    Else
                                        tm = (g - 30) / 60 * (td(dofy, h) - td1) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff(dofy, h) - ff1) + ff(dofy, h)
                                    End If
                                    ' The interpolated Td is capped at the block's mean Ta.
                                    If tm > sBt Then tm = sBt
                                    ' m1, stdd and stdy are printed one-based; sth and stmi are
                                    ' printed unchanged.
                                    s = Format(m1 + 1, "0") & Chr(9) & Format(stdd + 1, "0") & Chr(9) & Format(stdy + 1, "0") & Chr(9) _
                                    & Format(sth, "0") & Chr(9) & Format(stmi, "0") & Chr(9) _
                                    & Format(gD, "0") & Chr(9) & KoTrm(gdn, 1) & Chr(9) _
                                    & Format(g0x, "0") & Chr(9) & Format(Gh(dofy, h), "0") & Chr(9) _
                                    & Format(sWG, "0") & Chr(9) & Format(sWV, "0") & Chr(9) _
                                    & Format(sT, "0") & Chr(9) & Format(gdx, "0") & Chr(9) _
                                    & KoTrm(sBt, 1) & Chr(9) & KoTrm(ffx, 1) & Chr(9) & Format(sGE_hr, "0") & Chr(9) _
                                    & KoTrm(tm, 1) & Chr(9) & Format(sChill, "0")
                                Else
                                    ' Earlier blocks use the same interpolation; e.g. g 9 with td
                                    ' 10 now and 8 the previous hour gives (9 − 30) / 60 × 2 + 10
                                    ' = 9.3.
                                    If g >= 30 Then
                                        tm = (g - 30) / 60 * (td2 - td(dofy, h)) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff2 - ff(dofy, h)) + ff(dofy, h)
                                    Else
                                        tm = (g - 30) / 60 * (td(dofy, h) - td1) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff(dofy, h) - ff1) + ff(dofy, h)
                                    End If
                                    If tm > sBt Then tm = sBt
                                    ' Rows inside the hour print the month, day and day of year
                                    ' one-based, the current hour, and g + 1 as the minute, so the
                                    ' block ending at g 19 is stamped minute 20.
                                    s = Format(d + 1, "0") & Chr(9) & Format(d0 + 1, "0") & Chr(9) & Format(dofy + 1, "0") & Chr(9) _
                                    & Format(h, "0") & Chr(9) & Format(g + 1, "0") & Chr(9) _
                                    & Format(gD, "0") & Chr(9) & KoTrm(gdn, 1) & Chr(9) _
                                    & Format(g0x, "0") & Chr(9) & Format(Gh(dofy, h), "0") & Chr(9) _
                                    & Format(sWG, "0") & Chr(9) & Format(sWV, "0") & Chr(9) _
                                    & Format(sT, "0") & Chr(9) & Format(gdx, "0") & Chr(9) _
                                    & KoTrm(sBt, 1) & Chr(9) & KoTrm(ffx, 1) & Chr(9) & Format(sGE_hr, "0") & Chr(9) _
                                    & KoTrm(tm, 1) & Chr(9) & Format(sChill, "0")
                                End If
                                ' After the row is written the sums are zeroed, so the next block
                                ' starts empty.
                                FFAK.WriteLine(s)
                                g0x = 0
                                gdn = 0
                                gD = 0
                                sWG = 0
                                sWV = 0
                                sT = 0
                                gdx = 0
                                sGE_hr = 0
                                sChill = 0
                                sBt = 0
                            End If
                        Next
                    Next
                Next
            Next

            FFAK.Flush()
            FFAK.Close()
            End Using
            End Using
        Catch ex As Exception
            ' Any failure, including I/O and index errors, is rethrown as a plain Exception
            ' holding only the original message; the original type and inner exception are lost.
            Throw New System.Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Same procedure as output_10minu but with 15-minute blocks, giving four rows per hour instead
    ''' of six.
    ''' </summary>
    Public Sub output_15minu(ByVal minusavename As String, ByVal sname As String, ByVal minudat As MinuteData, ByVal hordat As HourlyData)
        Dim h As Integer
        Dim d, g As Short
        Dim s As String
        Dim e0, gBn As Single
        Dim m1, stdd, stdy, sth, stmi As Short
        ' These block sums follow the same mapping as in the 10-minute routine and must also be
        ' zeroed after every row.
        Dim g0x, gdn, gD, sWG, sWV, sT, gdx, sGE_hr, sChill, sBt As Single
        Try
            Dim td1, td2, tm, ff2, ff1, ffx, vPV, vTa, vGh, vDh, vGk, vDk, vGcs As Single
            Using MStr_stream As New IO.FileStream(minusavename, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Using FFAK As New IO.StreamWriter(MStr_stream)
            Trennz = Chr(9)
            s = sname
            FFAK.WriteLine(s)
            s = KoTrm(latitude, 3) & " [deg N], " & KoTrm(longitude, 3) & " [deg E], " & Format(altitude, "0") & " [m], " & Format(IZZone, "0") & " [timezone h], " & Format(IZRM, "0") & " [time ref. min]"
            FFAK.WriteLine(s)
            s = "m" + Trennz + "dm" + Trennz + "dy" + Trennz + "h" + Trennz + "mi" + Trennz + "G_Gh" + HorizontalSuffix + Trennz + "hs" + Trennz + "G_Gex" + Trennz + "G_Gh_hr" + Trennz + "G_Dh" + HorizontalSuffix + Trennz + "G_Gk" + HorizontalSuffix + Trennz + "G_Dk" + HorizontalSuffix + Trennz + "G_Bn" + HorizontalSuffix + Trennz + "Ta" + Trennz + "FF" + Trennz + "G_Gcs" + Trennz + "Td" + Trennz + "PVprod"
            FFAK.WriteLine(s)
            ' The whole year of hourly values is loaded first, because hour 23 interpolates toward
            ' hour 0 of the next day.
            For d = 0 To 11
                dpm = DaysPM(d)
                For d0 As Integer = 0 To dpm - 1
                    dofy = d0 + tnr(d + 1, sy(d + 1))
                    e0 = Sonne.I0(dofy)
                    For h = 0 To 23
                        Gh(dofy, h) = hordat.fd(0, dofy * 24 + h)
                        td(dofy, h) = hordat.fd(1, dofy * 24 + h)
                        ff(dofy, h) = hordat.fd(2, dofy * 24 + h)
                    Next
                Next
            Next

            For d = 0 To 11
                dpm = DaysPM(d)
                For d0 As Integer = 0 To dpm - 1
                    dofy = d0 + tnr(d + 1, sy(d + 1))
                    e0 = Sonne.I0(dofy)
                    For h = 0 To 23
                        If h < 23 Then
                            td2 = td(dofy, h + 1)
                            ff2 = ff(dofy, h + 1)
                        Else
                            ' At hour 23, the next day's hour 0 is used except on the last day of
                            ' December, where the current hour is reused.
                            If d < 11 Or d0 < dpm - 1 Then
                                td2 = td(dofy + 1, 0)
                                ff2 = ff(dofy + 1, 0)
                            Else
                                td2 = td(dofy, h)
                                ff2 = ff(dofy, h)
                            End If
                        End If
                        If h > 0 Then
                            td1 = td(dofy, h - 1)
                            ff1 = ff(dofy, h - 1)
                        Else
                            ' On day 0, hour 0 has no previous day, so the current hour stands in.
                            If dofy > 0 Then
                                td1 = td(dofy - 1, 23)
                                ff1 = ff(dofy - 1, 23)
                            Else
                                td1 = td(dofy, h)
                                ff1 = ff(dofy, h)
                            End If
                        End If

                        ' Each minute is read from index (dofy * 24 + h) * 60 + g, e.g. day 2,
                        ' hour 3, minute 14 gives 3074.
                        For g = 0 To 59
                            vGh = minudat.fd(0, (dofy * 24 + h) * 60 + g)
                            vDh = minudat.fd(1, (dofy * 24 + h) * 60 + g)
                            vGk = minudat.fd(2, (dofy * 24 + h) * 60 + g)
                            vDk = minudat.fd(3, (dofy * 24 + h) * 60 + g)
                            vGcs = minudat.fd(4, (dofy * 24 + h) * 60 + g)
                            vPV = minudat.fd(5, (dofy * 24 + h) * 60 + g)
                            vTa = minudat.fd(6, (dofy * 24 + h) * 60 + g)

                            hs = Sonne.get_hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, h + g / 60, False)
                            If hs < 0 Then
                                sinhs = 0
                            Else
                                sinhs = Sin(hs)
                            End If
                            ' With the sine clamped to zero below the horizon, beam normal stays 0
                            ' there and at night.
                            If vGh > 0 And sinhs > 0 Then
                                gBn = (vGh - vDh) / sinhs
                            Else
                                gBn = 0
                            End If

                            g0x = g0x + e0 * sinhs
                            gdn = gdn + hs * 57.29577951
                            gD = gD + vGh
                            sWG = sWG + vDh
                            sWV = sWV + vGk
                            sT = sT + vDk
                            gdx = gdx + gBn
                            sGE_hr = sGE_hr + vGcs
                            sChill = sChill + vPV
                            sBt = sBt + vTa
                            ' Blocks close at g = 14, 29, 44 and 59; dividing by 15 gives each
                            ' block's mean.
                            If (g + 1) Mod 15 = 0 Then
                                g0x = g0x / 15
                                gdn = gdn / 15
                                gD = gD / 15
                                sWG = sWG / 15
                                sWV = sWV / 15
                                sT = sT / 15
                                gdx = gdx / 15
                                sGE_hr = sGE_hr / 15
                                sChill = sChill / 15
                                sBt = sBt / 15

                                ' The last quarter of the hour is stamped with minute 0 of the
                                ' next hour, using the same day, month and year-end rules.
                                If g = 59 Then
                                    stmi = 0
                                    sth = h + 1
                                    If sth = 24 Then
                                        stdy = dofy + 1
                                        stdd = d0 + 1
                                        sth = 0
                                        If stdd > dpm - 1 Then
                                            stdd = 0
                                            m1 = d + 1
                                            If m1 > 11 Then
                                                stmi = 0
                                                m1 = d
                                                sth = 24
                                                stdd = d0
                                                stdy = dofy
                                            End If
                                        End If
                                    End If
                                    ' With g 59 the interpolation fraction is 29/60, about 0.483
                                    ' of the step toward the next hour.
                                    If g >= 30 Then
                                        tm = (g - 30) / 60 * (td2 - td(dofy, h)) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff2 - ff(dofy, h)) + ff(dofy, h)
                                    Else
                                        tm = (g - 30) / 60 * (td(dofy, h) - td1) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff(dofy, h) - ff1) + ff(dofy, h)
                                    End If
                                    ' Td is capped at the block's mean Ta.
                                    If tm > sBt Then tm = sBt

                                    s = Format(m1 + 1, "0") & Chr(9) & Format(stdd + 1, "0") & Chr(9) & Format(stdy + 1, "0") & Chr(9) _
                                    & Format(sth, "0") & Chr(9) & Format(stmi, "0") & Chr(9) _
                                    & Format(gD, "0") & Chr(9) & KoTrm(gdn, 1) & Chr(9) _
                                    & Format(g0x, "0") & Chr(9) & Format(Gh(dofy, h), "0") & Chr(9) _
                                    & Format(sWG, "0") & Chr(9) & Format(sWV, "0") & Chr(9) _
                                    & Format(sT, "0") & Chr(9) & Format(gdx, "0") & Chr(9) _
                                    & KoTrm(sBt, 1) & Chr(9) & KoTrm(ffx, 1) & Chr(9) & Format(sGE_hr, "0") & Chr(9) _
                                    & KoTrm(tm, 1) & Chr(9) & Format(sChill, "0")
                                Else
                                    ' For the earlier quarters the fractions are (g − 30) / 60 at
                                    ' g 14, 29 and 44, i.e. about −0.267, −0.017 and 0.233.
                                    If g >= 30 Then
                                        tm = (g - 30) / 60 * (td2 - td(dofy, h)) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff2 - ff(dofy, h)) + ff(dofy, h)
                                    Else
                                        tm = (g - 30) / 60 * (td(dofy, h) - td1) + td(dofy, h)
                                        ffx = (g - 30) / 60 * (ff(dofy, h) - ff1) + ff(dofy, h)
                                    End If
                                    If tm > sBt Then tm = sBt

                                    ' Minute stamps for these rows are 15, 30 and 45.
                                    s = Format(d + 1, "0") & Chr(9) & Format(d0 + 1, "0") & Chr(9) & Format(dofy + 1, "0") & Chr(9) _
                                    & Format(h, "0") & Chr(9) & Format(g + 1, "0") & Chr(9) _
                                    & Format(gD, "0") & Chr(9) & KoTrm(gdn, 1) & Chr(9) _
                                    & Format(g0x, "0") & Chr(9) & Format(Gh(dofy, h), "0") & Chr(9) _
                                    & Format(sWG, "0") & Chr(9) & Format(sWV, "0") & Chr(9) _
                                    & Format(sT, "0") & Chr(9) & Format(gdx, "0") & Chr(9) _
                                    & KoTrm(sBt, 1) & Chr(9) & KoTrm(ffx, 1) & Chr(9) & Format(sGE_hr, "0") & Chr(9) _
                                    & KoTrm(tm, 1) & Chr(9) & Format(sChill, "0")
                                End If
                                ' After writing, every block sum is reset so the next quarter
                                ' averages only its own 15 minutes.
                                FFAK.WriteLine(s)
                                g0x = 0
                                gdn = 0
                                gD = 0
                                sWG = 0
                                sWV = 0
                                sT = 0
                                gdx = 0
                                sGE_hr = 0
                                sChill = 0
                                sBt = 0
                            End If
                        Next
                    Next
                Next
            Next
            FFAK.Flush()
            FFAK.Close()
            End Using
            End Using
        Catch ex As Exception
            ' Errors are rethrown as a plain Exception with only the original message.
            Throw New System.Exception(ex.Message)
        End Try
    End Sub
End Module
