' Declares OutPut's module-level fields: Single totals, String buffers, Short day counters and
' fixed-size arrays, all private except two Public Singles.
Partial Module OutPut
    Dim JahrDkHel As Single
    Dim JahrBeam As Single
    Dim JahrIRh As Single
    Dim JahrIRv As Single
    Dim Jahreh As Single
    Dim ms As String
    Dim hor As String
    Dim hor1 As String
    Dim hor2 As String
    Dim hor3 As String
    Dim HY As Short
    Dim SaveTemp As Boolean

    ''' <summary>
    ''' 0.261799593 is π/12 rounded, so 24 steps of DW make a full turn.
    ''' </summary>
    Const DW As Double = 0.261799593 '15°

    Dim tax05 As Single
    ''' <summary>
    ''' All four names are Single, because the trailing As covers every name in the list.
    ''' </summary>
    Dim tam05s, tam05c, tamin_phpp_sunny, tamin_phpp_cloudy As Single
    Dim tamax_phpp As Single
    Dim hours_phppstarts, hours_phppstartc, hours_phppstarthot As Single
    ''' <summary>
    ''' VB bounds are upper indices, so this array holds 7 elements, 0 to 6.
    ''' </summary>
    Dim rowX_low(6) As Single
    Dim rowX_hi(6) As Single
    Dim rowX_lowA(19) As Single
    Dim rowX_hiA(19) As Single

    Public taminsiaT As Single
    Public taminsiaS As Single

    Dim MonIRh(11) As Single
    Dim irvmon(11) As Single
    Dim JahrGkHel(4) As Single
    Dim HeadLine(2) As String
    Dim UnitLine(2) As String
    Dim LegLine(12) As String
    Dim MonZeile(12) As String

    Dim days_phpps(14) As Short
    Dim days_phppc(14) As Short
    Dim days_phpphot(14) As Short
    Dim dofyMin As Short
    Dim dofyTMin As Short
    Dim dofyMax As Short

End Module
