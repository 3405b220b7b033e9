' Stand-in for the core model library's weather generators (module mnd_module2).
Public Module mnd_module2

    Public Function get_meteo_h(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As Short
        Return 0
    End Function

    Public Function get_meteo_gk4_h(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As Short
        Return 0
    End Function

    Public Function get_meteo_min(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f527043_11s
        Dim result As New mnd_class1.f527043_11s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_spectral(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8784_21s
        Dim result As New mnd_class1.f8784_21s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_tiltmove(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8784_2s
        Dim result As New mnd_class1.f8784_2s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_pvscout(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f1232_168s
        Dim result As New mnd_class1.f1232_168s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_short(SIndex As String, SName As String, latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, imp2 As mnd_class1.impdata, datadir As String, outputdir As String, timesys As Object, SHHIF As Boolean, FlNeigDeg As Single, FlAziDeg As Single, Fix_Albedo As Single, STyp As Short, Formattyp As Short, TL_varied As Boolean, tli() As Single, horiname As Object, scenX As Short, Period_Adaption As Short, Period_AdaptionR As Short, Tilt_model As Short, diffuse_model As Short, gen_variante As Short, tempvariante As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short, importfilename As String, yearx As Short, IZRM As Single, accessKey As String) As mnd_class1.f8764_4s
        Dim result As New mnd_class1.f8764_4s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_etu(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short, RandomSeed As Short) As mnd_class1.f8762_17s
        Dim result As New mnd_class1.f8762_17s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_etu3(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short) As mnd_class1.f26282_17s
        Dim result As New mnd_class1.f26282_17s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_etu3_m(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, outputdir As String, horiname As String, Period_Adaption As Short, Period_AdaptionR As Short, Ta_WiMo As Short, Ta_SoMo As Short, Gh_WiMo As Short, Gh_SoMo As Short, Ta_extr As Short, gh_extr As Short, Ta_year As Short, Gh_year As Short) As mnd_class1.f39_16s
        Dim result As New mnd_class1.f39_16s
        result.Initialize()
        Return result
    End Function

    Public Function get_meteo_pvd(latitude As Single, longitude As Single, altitude As Single, IZZone As Single, lokal As Short, datadir As String, is_usa As Boolean, RandomSeed As Short, accessKey As String) As mnd_class1.f8762_6s
        Dim result As New mnd_class1.f8762_6s
        result.Initialize()
        Return result
    End Function

    Public Function get_solar_position(latitude As Double, longitude As Double, altitude As Double, timezone As Double, timereference As Double, year As Integer, acknowledgeTimeReference As Boolean) As mnd_class1.get_sp_data
        Dim result As New mnd_class1.get_sp_data
        result.Initialize()
        Return result
    End Function

    Public Function get_solar_position_15min(latitude As Double, longitude As Double, altitude As Double, timezone As Double, timereference As Double, year As Integer, acknowledgeTimeReference As Boolean) As mnd_class1.get_sp_data15
        Dim result As New mnd_class1.get_sp_data15
        result.Initialize()
        Return result
    End Function

End Module
