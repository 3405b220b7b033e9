' Stand-in for the core model library's operating-temperature model (module mnd_module1).
' get_ttx_pvd generates a reference year with the model of SyntheticYear.vb and returns module
' temperatures from the hourly air temperature and global radiation by Ross's relation
' Tc = Ta + k Gh: fd(0) the 98th percentile for an open rack (k = 0.0342 K per W/m2), fd(1) the
' year's maximum for an open rack, fd(2) the 98th percentile for a close roof mount (k = 0.0563).
' im_GKS (sites in the United States) does not change the model.
Public Module mnd_module1

    Public Function get_ttx_pvd(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, im_GKS As Boolean, RandomSeed As Short, accessKey As String) As mnd_class1.pa3
        Dim result As New mnd_class1.pa3
        result.Initialize()
        If SyntheticYear.Generate(mnd_module2.ReferenceRun(latitude, longitude, altitude, IZZone, lokal, datadir, 1, 1, 1, 1, 1, 1, 0, 0, 1, 1, mnd_module2.SeedOf(RandomSeed, latitude, longitude))) <> 0 Then Return result
        Dim rack As New List(Of Single), roof As New List(Of Single)
        For d = 0 To SyntheticYear.DaysInYear - 1
            For h = 0 To 23
                rack.Add(CSng(globaldefinitions.ta(d, h) + 0.0342 * globaldefinitions.Gh(d, h)))
                roof.Add(CSng(globaldefinitions.ta(d, h) + 0.0563 * globaldefinitions.Gh(d, h)))
            Next
        Next
        rack.Sort() : roof.Sort()
        Dim p98 = CInt(0.98 * (rack.Count - 1))
        result.fd(0) = rack(p98)
        result.fd(1) = rack(rack.Count - 1)
        result.fd(2) = roof(p98)
        Return result
    End Function

End Module
