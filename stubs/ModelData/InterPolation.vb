' Stand-in for the core model library's spatial helpers (module InterPolation).
Public Module InterPolation

    Public Function calc_timezone(datadir As String, latitude As Single, longitude As Single) As Single
        Return CSng(System.Math.Round(longitude / 15.0))
    End Function

    Public Function snowlast_ch(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return 0
    End Function

    Public Function snowlast_at(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return 0
    End Function

    Public Function snowlast_fr(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return 0
    End Function

    Public Function snowlast_de(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return 0
    End Function

    Public Function windlast_ch(datadir As String, latitude As Single, longitude As Single, altitude As Single) As Single
        Return 0
    End Function

    Public Function windlast_de(datadir As String, latitude As Single, longitude As Single, altitude As Single, lokal As Short) As Single
        Return 0
    End Function

End Module
