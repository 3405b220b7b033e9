' Stand-in for the core model library's operating-temperature model (module mnd_module1).
Public Module mnd_module1

    Public Function get_ttx_pvd(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, im_GKS As Boolean, RandomSeed As Short, accessKey As String) As mnd_class1.pa3
        Dim result As New mnd_class1.pa3
        result.Initialize()
        Return result
    End Function

End Module
