Imports System.IO
Imports System.Math
Imports ModelData


Partial Module OutPut3

#Region "Output to File"

    ''' <summary>
    ''' Writes the weather data to savename as a text file: a fixed header, then one row per hour
    ''' for a spin-up month and months 1 to 12. Each row carries the weather values, a diffuse
    ''' column and the direct beam split into three parts using the sun angles from Sonne. Any
    ''' failure closes what was opened and is thrown again as a new Exception.
    ''' </summary>
    Public Sub DYNBILOutput(ByVal savename As String, ByVal shf As Boolean, ByVal tzone As Single)

        ' Both handles are declared outside the Try so the Catch block can close whichever of them
        ' was opened before the failure.
        Dim outfile As FileStream = Nothing
        Dim streamout As StreamWriter = Nothing
        Try

            Dim FileStr As String

            ' FileMode.Create replaces any existing file at savename.
            outfile = New FileStream(savename, FileMode.Create, FileAccess.Write, FileShare.Write)
            ' Rows go through the writer; outfile is only touched directly in the Catch block.
            streamout = New StreamWriter(outfile)

            ' Short is wide enough for the month loop, which runs from −1 to 11.
            Dim i As Short

            Dim h As Integer

            ' These three hold the direct components of the current hour and are set on every
            ' pass, either by the split or to 0.
            Dim dirz As Single
            Dim diro As Single
            Dim dirn As Single


            ' lsuz feeds only the GEOLANG line; the rows use Longitude unchanged in the Sonne
            ' calls.
            Dim lsuz As Single
            ' Longitude turned into hours and shifted by one; for example, 15° gives 15/360 × 24 −
            ' 1 = 0.
            lsuz = Longitude / 360.0F * 24.0F - 1.0F

            ' The header lines appear in a fixed order: location, climate type, direction count
            ' and direction rows, then the column heading.
            FileStr = "GEOLANG =  " & (KoTrm(lsuz, 3))
            streamout.WriteLine(FileStr)
            FileStr = "GEOBREIT =  " & (KoTrm(Latitude, 3))
            streamout.WriteLine(FileStr)
            FileStr = "TYPKLIMA=D"
            streamout.WriteLine(FileStr)
            ' This count must match the four direction pairs written below.
            FileStr = "ZAHLSOLKOMP=4"
            streamout.WriteLine(FileStr)
            ' Four direction rows follow, each holding two angles.
            FileStr = "SOLARRICHTUNG="
            streamout.WriteLine(FileStr)
            FileStr = " 0.0   0.0"
            streamout.WriteLine(FileStr)
            FileStr = "90.0  90.0"
            streamout.WriteLine(FileStr)
            FileStr = "90.0   0.0"
            streamout.WriteLine(FileStr)
            FileStr = " 0.0   0.0"
            streamout.WriteLine(FileStr)
            ' A blank line sits on each side of the column heading line.
            FileStr = ""
            streamout.WriteLine(FileStr)
            ' There are 15 names here, matching the 15 fields that each row appends: year, month,
            ' day, hour, minute, six weather values, the diffuse column and three direct
            ' components.
            FileStr = "YY MM DD HH Mi atemp   relF  bodtem windV  windDi Qatmo  Diffus DirX   DirY   DirZ"
            streamout.WriteLine(FileStr)
            FileStr = ""
            streamout.WriteLine(FileStr)

            ' shf picks the BMh and Dkh arrays over Bm and dh for the radiation columns. The gate
            ' still tests Bm in both branches.
            If shf Then
                ' Index −1 is the spin-up month. It is written with month column 0 ahead of months
                ' 1 to 12.
                For i = -1 To 11
                    If i = -1 Then
                        ' The spin-up month reuses the days of table month 12, so its rows hold
                        ' the same data as the final month.
                        For day As Integer = 0 To (DaysPM(11) - 1)
                            ' sy(12) picks which start offset tnr gives for table month 12.
                            dofy = CShort(day + tnr(12, sy(12)))
                            For h = 0 To 23
                                ' hs, ws and dofy are not declared in this method, so each pass
                                ' overwrites values held outside it.
                                hs = Sonne.get_hs(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True)
                                ' ws is zero at solar noon, where get_ts returns 12, and grows by
                                ' HourAngleStep per hour away from it. With ws = 0, Sin(ws) = 0,
                                ' so dirn is 0 and all horizontal beam goes to diro.
                                ws = (Sonne.get_ts(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True) - 12.0F) * HourAngleStep
                                ' Below the horizon, or with no beam, all three direct components
                                ' are written as 0. And evaluates both sides.
                                If hs > 0 And Bm(dofy, h) > 0 Then
                                    ' This splits the beam into horizontal and vertical parts
                                    ' whose squares sum to BMh². For example, 500 at hs = 30° and
                                    ' ws = 0 gives diro 433, dirn 0 and dirz 250.
                                    dirn = BMh(dofy, h) * Cos(hs) * Sin(ws)
                                    diro = BMh(dofy, h) * Cos(hs) * Cos(ws)
                                    dirz = BMh(dofy, h) * Sin(hs)
                                Else
                                    dirn = 0
                                    diro = 0
                                    dirz = 0
                                End If
                                ' Day and hour are written 1-based, so hours run 1 to 24. The
                                ' minute field is always 0.
                                FileStr = yearx & LnTrm((i + 1), 3) & LnTrm((day + 1), 3) & LnTrm((h + 1), 3) & "  0"
                                ' Relative humidity is written as a fraction, so 80 becomes 0.80.
                                FileStr = FileStr & LnTrm(KoTrm(ta(dofy, h), 2), 7) & LnTrm(Format(CSng(rh(dofy, h) / 100), "0.00"), 7) & LnTrm(Format(CSng(tsurf(dofy, h)), "0.00"), 7)
                                ' Dkh fills the Diffus column in this branch. The radiation
                                ' columns use width 10 and one decimal, while the weather columns
                                ' use width 7 and two decimals.
                                FileStr = FileStr & LnTrm(KoTrm(ff(dofy, h), 2), 7) & LnTrm(Format(CSng(dd(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(ird(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(Dkh(dofy, h)), "0.0"), 10)
                                ' The column order diro, dirn, dirz fills DirX, DirY and DirZ.
                                FileStr = FileStr & LnTrm(Format(CSng(diro), "0.0"), 10) & LnTrm(Format(CSng(dirn), "0.0"), 10) & LnTrm(Format(CSng(dirz), "0.0"), 10)
                                ' Each hour gives one line, so a 31-day month writes 31 × 24 = 744
                                ' rows.
                                streamout.WriteLine(FileStr)
                            Next
                        Next
                    Else
                        ' DaysPM is indexed from 0 by month, while tnr and sy take the month
                        ' number from 1. For example, i = 0 reads DaysPM(0) together with tnr(1,
                        ' sy(1)).
                        For day As Integer = 0 To (DaysPM(i) - 1)
                            ' The day of year is the day index plus the start offset that tnr
                            ' gives for this month.
                            dofy = CShort(day + tnr(i + 1, sy(i + 1)))
                            ' Hours 0 to 23 index the data arrays; only the written hour field is
                            ' shifted to 1 to 24.
                            For h = 0 To 23
                                hs = Sonne.get_hs(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True)
                                ws = (Sonne.get_ts(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True) - 12.0F) * HourAngleStep
                                If hs > 0 And Bm(dofy, h) > 0 Then
                                    dirn = BMh(dofy, h) * Cos(hs) * Sin(ws)
                                    diro = BMh(dofy, h) * Cos(hs) * Cos(ws)
                                    dirz = BMh(dofy, h) * Sin(hs)
                                Else
                                    dirn = 0
                                    diro = 0
                                    dirz = 0
                                End If
                                FileStr = yearx & LnTrm((i + 1), 3) & LnTrm((day + 1), 3) & LnTrm((h + 1), 3) & "  0"
                                ' The month is written as i + 1, so months 1 to 12 follow the
                                ' spin-up block labelled 0.
                                FileStr = FileStr & LnTrm(Format(CSng(ta(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(rh(dofy, h) / 100), "0.00"), 7) & LnTrm(Format(CSng(tsurf(dofy, h)), "0.00"), 7)
                                FileStr = FileStr & LnTrm(Format(CSng(ff(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(dd(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(ird(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(Dkh(dofy, h)), "0.0"), 10)
                                FileStr = FileStr & LnTrm(Format(CSng(diro), "0.0"), 10) & LnTrm(Format(CSng(dirn), "0.0"), 10) & LnTrm(Format(CSng(dirz), "0.0"), 10)
                                streamout.WriteLine(FileStr)
                            Next
                        Next

                    End If

                Next
            Else
                ' This branch has the same layout as the one above. Bm gives the beam magnitude
                ' and dh gives the diffuse column.
                For i = -1 To 11
                    If i = -1 Then
                        For day As Integer = 0 To (DaysPM(11) - 1)
                            dofy = CShort(day + tnr(12, sy(12)))
                            For h = 0 To 23
                                hs = Sonne.get_hs(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True)
                                ws = (Sonne.get_ts(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True) - 12.0F) * HourAngleStep
                                If hs > 0 And Bm(dofy, h) > 0 Then
                                    ' Here the same array both gates the split and gives its
                                    ' magnitude, so any row with nonzero components has Bm > 0.
                                    dirn = Bm(dofy, h) * Cos(hs) * Sin(ws)
                                    diro = Bm(dofy, h) * Cos(hs) * Cos(ws)
                                    dirz = Bm(dofy, h) * Sin(hs)
                                Else
                                    dirn = 0
                                    diro = 0
                                    dirz = 0
                                End If
                                FileStr = yearx & LnTrm((i + 1), 3) & LnTrm((day + 1), 3) & LnTrm((h + 1), 3) & "  0"
                                FileStr = FileStr & LnTrm(Format(CSng(ta(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(rh(dofy, h) / 100), "0.00"), 7) & LnTrm(Format(CSng(tsurf(dofy, h)), "0.00"), 7)
                                ' dh fills the Diffus column, in the same width and format as Dkh
                                ' in the other branch.
                                FileStr = FileStr & LnTrm(Format(CSng(ff(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(dd(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(ird(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(dh(dofy, h)), "0.0"), 10)
                                FileStr = FileStr & LnTrm(Format(CSng(diro), "0.0"), 10) & LnTrm(Format(CSng(dirn), "0.0"), 10) & LnTrm(Format(CSng(dirz), "0.0"), 10)
                                streamout.WriteLine(FileStr)
                            Next
                        Next
                    Else
                        For day As Integer = 0 To (DaysPM(i) - 1)
                            ' The day of year comes from the same tnr offset as in the other
                            ' branch, so both branches read the same cells for a given month and
                            ' day.
                            dofy = CShort(day + tnr(i + 1, sy(i + 1)))
                            For h = 0 To 23
                                hs = Sonne.get_hs(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True)
                                ws = (Sonne.get_ts(Latitude, Longitude, Altitude, tzone, IZRM, yearx, dofy, h, True) - 12.0F) * HourAngleStep
                                If hs > 0 And Bm(dofy, h) > 0 Then
                                    dirn = Bm(dofy, h) * Cos(hs) * Sin(ws)
                                    diro = Bm(dofy, h) * Cos(hs) * Cos(ws)
                                    dirz = Bm(dofy, h) * Sin(hs)
                                Else
                                    dirn = 0
                                    diro = 0
                                    dirz = 0
                                End If
                                FileStr = yearx & LnTrm((i + 1), 3) & LnTrm((day + 1), 3) & LnTrm((h + 1), 3) & "  0"
                                FileStr = FileStr & LnTrm(Format(CSng(ta(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(rh(dofy, h) / 100), "0.00"), 7) & LnTrm(Format(CSng(tsurf(dofy, h)), "0.00"), 7)
                                FileStr = FileStr & LnTrm(Format(CSng(ff(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(dd(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(ird(dofy, h)), "0.00"), 7) & LnTrm(Format(CSng(dh(dofy, h)), "0.0"), 10)
                                FileStr = FileStr & LnTrm(Format(CSng(diro), "0.0"), 10) & LnTrm(Format(CSng(dirn), "0.0"), 10) & LnTrm(Format(CSng(dirz), "0.0"), 10)
                                streamout.WriteLine(FileStr)
                            Next
                        Next
                    End If
                Next
            End If

            ' Closing the StreamWriter also closes the FileStream underneath it, so outfile needs
            ' no separate Close on success.
            streamout.Flush()
            streamout.Close()
        Catch e As Exception
            ' Errors raised while closing are swallowed here so that the original message is what
            ' reaches the caller.
            Try
                ' Closing the writer also closes outfile. The FileStream is closed on its own only
                ' when the failure came before the writer was created.
                If streamout IsNot Nothing Then
                    streamout.Close()
                ElseIf outfile IsNot Nothing Then
                    outfile.Close()
                End If
            Catch
            End Try
            ' Callers get a plain Exception that carries only the message text, not the original
            ' type.
            Throw New Exception(e.Message)

        End Try
    End Sub
#End Region


End Module
