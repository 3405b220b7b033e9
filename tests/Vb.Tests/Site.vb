''' <summary>
''' Puts a site and the run settings into the shared state, as part 004 does before it starts a
''' calculation: Bern, a 30 degree south-facing plane, the program's data directory and a temporary
''' output directory.
''' </summary>
Friend NotInheritable Class Site
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets a new GUID-named directory, so runs never share output files.
    ''' </summary>
    Friend ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "chain-" & Guid.NewGuid().ToString())
    ''' <summary>
    ''' Shared by every Site: the data folder beside the test assembly, with a trailing backslash
    ''' like the user, output and temp directories below.
    ''' </summary>
    Friend Shared ReadOnly DataDir As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data") & "\"

    ''' <summary>
    ''' Only format varies between Sites; every other field gets the same value each time, which
    ''' overwrites whatever an earlier test left.
    ''' </summary>
    Friend Sub New(format As Short)
        IO.Directory.CreateDirectory(Dir)
        globaldefinitions.STyp = 5
        globaldefinitions.SName = "Bern"
        globaldefinitions.latitude = 46.95
        globaldefinitions.longitude = 7.44
        globaldefinitions.altitude = 540
        globaldefinitions.IZZone = 1
        globaldefinitions.IZRM = -30
        globaldefinitions.lokal = 0
        globaldefinitions.FlNeigDeg = 30
        globaldefinitions.FlAziDeg = 0
        globaldefinitions.Fix_Albedo = -999
        globaldefinitions.yearx = 2005
        ' VB array bounds are upper bounds, so this is an 11 by 12 array (indexes 0 to 10 and 0 to
        ' 11), with every cell set to -999 below.
        globaldefinitions.imp2.fd = New Single(10, 11) {}
        For i = 0 To 10
            For m = 0 To 11
                globaldefinitions.imp2.fd(i, m) = -999
            Next
        Next
        globaldefinitions.importfilename = ""
        globaldefinitions.Period_Adaption = 1
        globaldefinitions.Period_AdaptionR = 1
        globaldefinitions.MonthlyImportDataQualityGh = 0
        globaldefinitions.MeasurementPeriodGlobalRadiation = ""
        globaldefinitions.MeasurementPeriodTemperature = ""
        globaldefinitions.horiname = "-999"
        ' 13 elements, indexes 0 to 12, all zero.
        globaldefinitions.tli = New Single(12) {}
        globaldefinitions.datadir = DataDir
        ' The user, output and temp directories all point into Dir, so everything the run writes
        ' is removed by Dispose.
        globaldefinitions.userdir = Dir & "\"
        globaldefinitions.outputdir = Dir & "\"
        globaldefinitions.tempdir = Dir & "\"
        globaldefinitions.gen_variante = 1
        globaldefinitions.Tilt_model = 0
        globaldefinitions.RandomSeed = 1
        globaldefinitions.scenX = 0
        globaldefinitions.Ta_extr = 0 : globaldefinitions.Ta_year = 1 : globaldefinitions.Ta_WiMo = 1 : globaldefinitions.Ta_SoMo = 1
        globaldefinitions.gh_extr = 0 : globaldefinitions.Gh_year = 1 : globaldefinitions.Gh_WiMo = 1 : globaldefinitions.Gh_SoMo = 1
        globaldefinitions.Formattyp = format
        globaldefinitions.nr_cold_days = 4
        globaldefinitions.nr_hot_days = 2
        globaldefinitions.hdhcrit_low = 12 : globaldefinitions.hdhcrit_up = 20 : globaldefinitions.cdhcrit = 24
        globaldefinitions.Timeperiod_coldest = 12
        globaldefinitions.nighttimecooling_tempmax = 21 : globaldefinitions.nighttimecooling_humidmax = 14
        globaldefinitions.phpp_runs = 5
        globaldefinitions.Language = 2
        globaldefinitions.SHF = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deletes Dir recursively; the shared fields keep their values until the next Site's
        ' constructor overwrites them.
        IO.Directory.Delete(Dir, True)
    End Sub

End Class
