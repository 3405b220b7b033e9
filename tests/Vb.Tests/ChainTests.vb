' The calculation keeps its state in the shared globaldefinitions, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test works on the shared globaldefinitions; most wrap their work in a Site, which sets the
''' site and run fields, while the reset test sets the few fields it needs itself.
''' </summary>
Public Class ChainTests

    <Theory>
    <InlineData(1S, 4S, "[kWh/m2]", 0S, "[°C]", 30.0F)>
    <InlineData(3S, 0S, "[W/m2]", 2S, "[F]", 0.0F)>
    <InlineData(10S, 1S, "[MJ/m2]", 0S, "[°C]", 30.0F)>
    <InlineData(29S, 4S, "[kWh/m2]", 0S, "[°C]", 0.0F)>
    Public Sub LoadResultSubSetsTheUnitsAndOrientationOfTheFormat(format As Short, straMonIndex As Short, straMonEinh As String, tempIndex As Short, tempEinh As String, inclination As Single)
        ' Site sets a plane tilted 30 degrees at azimuth 0, so rdiso is expected to be (1 + cos
        ' 30°) / 2 ≈ 0.93301 in every row, even in those that expect the inclination 0.
        Using New Site(format)
            Chain_algorithms.load_result_sub()

            ' Each unit index goes with the unit string in the same row; for example, format 3
            ' expects radiation index 0 in "[W/m2]" and temperature index 2 in "[F]".
            Assert.Equal(straMonIndex, globaldefinitions.StraMonIndex)
            Assert.Equal(straMonEinh, globaldefinitions.StraMonEinh)
            Assert.Equal(tempIndex, globaldefinitions.TempIndex)
            Assert.Equal(tempEinh, globaldefinitions.TempEinh)
            ' Formats 3 and 29 expect the inclination 0, while formats 1 and 10 keep the 30
            ' degrees that Site set.
            Assert.Equal(inclination, globaldefinitions.FlNeigDeg)
            ' the plane is set up from the orientation before the format zeroes it
            Assert.Equal((1 + Math.Cos(30 * Math.PI / 180)) / 2, globaldefinitions.rdiso, 5)
            Assert.Equal(0S, globaldefinitions.errorcode)
        End Using
    End Sub

    <Fact>
    Public Sub ResetParamsMarksTheYearsHoursMissingAndClearsMinutesOnlyForFormat98()
        ' DayNrofMonth runs after yearx is set, so the month lengths are those of 2005, which has
        ' 365 days (day indexes 0 to 364).
        globaldefinitions.yearx = 2005
        mndatum.DayNrofMonth()
        ' Format 1 here; the second reset below, with format 98, shows that only that format
        ' clears ghmi.
        globaldefinitions.Formattyp = 1
        ' Day 40, hour 5 is inside the year, so reset must mark ta missing (-999) and zero wet.
        globaldefinitions.ta(40, 5) = 12 : globaldefinitions.wet(40, 5) = 1
        globaldefinitions.ghmi(40, 300) = 500 : globaldefinitions.taday(40) = 3
        globaldefinitions.ta(365, 0) = 7
        ' SGF starts as True so the assertion below shows that the reset clears it.
        globaldefinitions.SGF = True

        Chain_algorithms.reset_params()

        Assert.Equal(-999.0F, globaldefinitions.ta(40, 5))
        Assert.Equal(0.0F, globaldefinitions.wet(40, 5))
        Assert.Equal(-999.0F, globaldefinitions.taday(40))
        Assert.Equal(500S, globaldefinitions.ghmi(40, 300))
        ' 2005 has 365 days, so day index 365 is left alone
        Assert.Equal(7.0F, globaldefinitions.ta(365, 0))
        ' ydry index 3 is expected to take the year from yearx.
        Assert.Equal(2005S, globaldefinitions.ydry(3))
        Assert.False(globaldefinitions.SGF)

        ' ghmi(40, 300) still holds 500 from the first reset, so only this format-98 call can zero
        ' it.
        globaldefinitions.Formattyp = 98
        Chain_algorithms.reset_params()
        Assert.Equal(0S, globaldefinitions.ghmi(40, 300))
    End Sub

    ''' <summary>
    ''' Interpolation quality of a site 0 or 55.6 km (0.5 degree) north of Bern/Zollikofen (WMO 6631,
    ''' 46.991 N 7.464 E), the nearest station of the calculation.
    ''' </summary>
    <Theory>
    <InlineData(5S, 46.991F, 0, 2.0F, 0.2828F, 4.0F)>
    <InlineData(5S, 47.491F, 0, 3.8932F, 0.8246F, 7.7864F)>
    <InlineData(3S, 47.491F, 0, 2.0F, 0.2828F, 4.0F)>
    <InlineData(5S, 47.491F, 5, 5.0F, 1.5F, 10.0F)>
    Public Sub InterpolationQualityFollowsTheDistanceClassesAndTheImportedQuality(styp As Short, latitude As Single, importQualityGh As Integer, ghQuality As Single, taQuality As Single, beamQuality As Single)
        ' Site(1) supplies the rest of the state; the fields below place the site either on the
        ' station or 0.5 degree north of it.
        Using New Site(1)
            globaldefinitions.STyp = styp
            globaldefinitions.latitude = latitude
            globaldefinitions.longitude = 7.464
            globaldefinitions.latrad = latitude * Math.PI / 180
            globaldefinitions.lonrad = 7.464 * Math.PI / 180
            ' Both nearest stations are 6631, so the distance comes only from the latitude offset.
            globaldefinitions.NearestStationGh(0) = "6631"
            globaldefinitions.NearestStationTa(0) = "6631"
            globaldefinitions.gh_qualityM = 0
            globaldefinitions.MonthlyImportDataQualityGh = importQualityGh
            globaldefinitions.MonthlyImportDataQualityTa = 1.5

            Chain_algorithms.Interpolation_quality()

            ' In every row, the beam quality is twice the radiation quality (3.8932 gives 7.7864);
            ' STyp 3 at 55.6 km gives the same values as distance 0, and in the last row the
            ' imported 5 and 1.5 come back as the results.
            Assert.Equal(ghQuality, globaldefinitions.gh_quality_Ip, 3)
            Assert.Equal(taQuality, globaldefinitions.tt_quality_Ip, 3)
            Assert.Equal(beamQuality, globaldefinitions.bn_quality, 3)
        End Using
    End Sub

    <Fact>
    Public Sub ReferenceYearKeepsTheWindSpeedAndTakesTheDewPointFromItsOwnRow()
        Using New Site(95)
            Chain_algorithms.load_result_sub()

            Dim wind, dewPoint As Double
            ' January has 31 × 24 = 744 hours, so the sums divided by 744 must equal the monthly
            ' means ffi(0) and tdi(0).
            For d = 0 To 30
                For h = 0 To 23
                    Assert.True(globaldefinitions.ff(d, h) >= 0)
                    wind += globaldefinitions.ff(d, h)
                    dewPoint += globaldefinitions.td(d, h)
                Next
            Next
            Assert.Equal(wind / 744, globaldefinitions.ffi(0), 3)
            Assert.Equal(dewPoint / 744, globaldefinitions.tdi(0), 3)
        End Using
    End Sub

    <Fact>
    Public Sub ThreeYearReferenceRunGivesTheAnnualMeansOfItsLastYear()
        Using New Site(95)
            ' Radiation model 8 is the variant this test runs as its three-year reference.
            globaldefinitions.gen_variante = 8
            Chain_algorithms.load_result_sub()

            Dim gh, ta As Double
            ' The annual value at index 12 is expected to be the plain mean of the 12 monthly
            ' values, not weighted by the days in each month.
            For m = 0 To 11
                gh += globaldefinitions.ghi(m)
                ta += globaldefinitions.tti(m)
            Next
            Assert.Equal(gh / 12, globaldefinitions.ghi(12), 2)
            Assert.Equal(ta / 12, globaldefinitions.tti(12), 3)
        End Using
    End Sub

End Class
