' Fetches hourly values from get_meteo_tiltmove using the settings held in globaldefinitions, then
' unpacks its two series into the day-of-year by hour arrays gn1 and gn2. While unpacking, it
' builds monthly means in Gn1Month and Gn2Month, and slot 12 of each holds the mean of the twelve
' monthly means. The loop counters dofm, dofy and hi are fields of globaldefinitions, so they keep
' their last values after the sub returns.
Imports ModelData
Imports mn70_mid.mn_main_calc
Imports ModelData.mnd_module2

Partial Public Module Chain_algorithms

    Public Sub calculate_h_tiltmove()
        Dim ssw_2s As New ModelData.mnd_class1.f8784_2s
        Dim horiname As String

        If globaldefinitions.horiname.Length > 0 Then
            horiname = globaldefinitions.horiname
        Else
            horiname = "-999"
        End If

        Dim i As Int16
        Dim j As Int16

        Dim scenX As Int16 = globaldefinitions.scenX
        ' The scenario index is forced to 0 unless at least one of the two period adaption
        ' settings is 2 or more.
        If globaldefinitions.Period_Adaption < 2 And globaldefinitions.Period_AdaptionR < 2 Then
            scenX = 0
        End If
        ssw_2s = get_meteo_tiltmove(CStr(globaldefinitions.SIndex), globaldefinitions.SName, globaldefinitions.latitude,
                                    globaldefinitions.longitude, globaldefinitions.altitude, globaldefinitions.IZZone,
                                    globaldefinitions.lokal, globaldefinitions.imp2, globaldefinitions.datadir,
                                    globaldefinitions.outputdir, globaldefinitions.timesys,
                                    globaldefinitions.SHHIF, CShort(globaldefinitions.FlNeigDeg), CShort(globaldefinitions.FlAziDeg),
                                    globaldefinitions.Fix_Albedo, globaldefinitions.STyp, globaldefinitions.Formattyp,
                                    globaldefinitions.TL_varied, globaldefinitions.tli,
                                    horiname, scenX, globaldefinitions.Period_Adaption, globaldefinitions.Period_AdaptionR,
                                    globaldefinitions.Tilt_model, globaldefinitions.diffuse_model,
                                    globaldefinitions.gen_variante, globaldefinitions.tempvariante,
                                    globaldefinitions.Ta_WiMo, globaldefinitions.Ta_SoMo,
                                    globaldefinitions.Gh_WiMo, globaldefinitions.Gh_SoMo,
                                    globaldefinitions.Ta_extr, globaldefinitions.gh_extr,
                                    globaldefinitions.Ta_year, globaldefinitions.Gh_year, globaldefinitions.RandomSeed,
                                    globaldefinitions.importfilename, globaldefinitions.yearx,
                                    CSng(globaldefinitions.IZRM), "YOUR-ACCESS-KEY")

        ' The error code is read from the first element of the second series, which is the same
        ' element later copied into gn2 for the first hour unpacked.
        globaldefinitions.errorcode = CShort(ssw_2s.fd(1, 0))

        ' i is one running index into fd across the whole year, so fd must be ordered month by
        ' month, day by day, hour by hour; January's 31 days use i 0 to 743, and February starts
        ' at 744.
        i = 0
        ' Slot 12 is reset here because the loop below adds every month's mean into it.
        globaldefinitions.Gn1Month(12) = 0
        globaldefinitions.Gn2Month(12) = 0

        For j = 0 To 11
            globaldefinitions.Gn1Month(j) = 0
            globaldefinitions.Gn2Month(j) = 0

            globaldefinitions.dpm = CShort(DaysPM(j))
            For globaldefinitions.dofm = 0 To globaldefinitions.dpm - 1
                ' The day of year is the day of month plus an offset read from tnr for this month
                ' and the month's sy entry.
                globaldefinitions.dofy = globaldefinitions.dofm + globaldefinitions.tnr(j + 1, globaldefinitions.sy(j + 1))
                For globaldefinitions.hi = 0 To 23
                    globaldefinitions.gn1(globaldefinitions.dofy, globaldefinitions.hi) =
                        ssw_2s.fd(0, i)
                    globaldefinitions.gn2(globaldefinitions.dofy, globaldefinitions.hi) =
                        ssw_2s.fd(1, i)
                    i = i + 1

                    globaldefinitions.Gn1Month(j) = globaldefinitions.Gn1Month(j) +
                                           globaldefinitions.gn1(globaldefinitions.dofy, globaldefinitions.hi)
                    globaldefinitions.Gn2Month(j) = globaldefinitions.Gn2Month(j) +
                                           globaldefinitions.gn2(globaldefinitions.dofy, globaldefinitions.hi)
                Next globaldefinitions.hi
            Next globaldefinitions.dofm

            ' Dividing by the month's hour count turns the sum into an hourly mean; for example, a
            ' 31-day month gives a divisor of 744.
            globaldefinitions.Gn1Month(j) = globaldefinitions.Gn1Month(j) / (globaldefinitions.dpm * 24)
            globaldefinitions.Gn1Month(12) = globaldefinitions.Gn1Month(12) + globaldefinitions.Gn1Month(j)
            globaldefinitions.Gn2Month(j) = globaldefinitions.Gn2Month(j) / (globaldefinitions.dpm * 24)
            globaldefinitions.Gn2Month(12) = globaldefinitions.Gn2Month(12) + globaldefinitions.Gn2Month(j)
        Next j
        ' Each month counts equally in the annual value, regardless of its length.
        globaldefinitions.Gn1Month(12) = globaldefinitions.Gn1Month(12) / 12
        globaldefinitions.Gn2Month(12) = globaldefinitions.Gn2Month(12) / 12

    End Sub

End Module
