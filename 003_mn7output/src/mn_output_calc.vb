Imports System.Math
Imports ModelData.globaldefinitions

' Calculations shared by the output writers and the calculation chain (part 001 calls them
' through its project import of this module).
Public Module mn_output_calc

    ''' <summary>value as text with the given number of decimals, with a point as separator.</summary>
    Public Function KoTrm(ByVal value As Single, ByVal decimals As Short) As String
        Return value.ToString("F" & decimals, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Sub winddir_proportion_main()


        Dim nn As Short
        Dim ff10 As Short
        Dim RAN, RAS, RAW, RAE As Single
        Dim Csin, Ccos As Single
        ffei(12) = 0
        ffni(12) = 0
        For im As Short = 0 To 11
            dpm = DaysPM(im)        'get number of actual month

            ' count windroses
            ' avoid calms
            RAN = 0
            RAS = 0
            RAW = 0
            RAE = 0
            ffei(im) = 0
            ffni(im) = 0
            For dofm = 0 To dpm - 1

                dofy = dofm + tnr(im + 1, sy(im + 1))

                'PROPORTION OF wind direction - quick and dirty !!
                For hi = 0 To 23
                    ' East and north parts of the wind vector. Calm hours add zero but still count
                    ' in the division by dpm * 24.
                    FFE(dofy, hi) = ff(dofy, hi) * Sin(dd(dofy, hi) * 0.01745329)
                    FFN(dofy, hi) = ff(dofy, hi) * Cos(dd(dofy, hi) * 0.01745329)
                    If ff(dofy, hi) > 0 Then

                        ' Weaker wind spreads more of the hour evenly over all sides. ff10 is 10
                        ' up to 5, 5 above 5 up to 8, and 0 above 8.
                        ff10 = 10
                        If ff(dofy, hi) > 5 Then ff10 = 5
                        If ff(dofy, hi) > 8 Then ff10 = 0
                        nn = 100 - 4 * ff10
                        ' windcalm included to prevent distortion
                        Csin = Sin(dd(dofy, hi) * 0.01745329)
                        Ccos = Cos(dd(dofy, hi) * 0.01745329)

                        FFaNh(dofy, hi) = ff10 : FFaSh(dofy, hi) = ff10
                        ' Each hour's weights sum to 100: all four sides get ff10, and nn is
                        ' shared by cos² and sin², so 4 * ff10 + nn = 100. Example: ff = 6 and dd
                        ' = 90 give ff10 = 5 and nn = 80, so east gets 85 and the other three get
                        ' 5 each.
                        If Ccos >= 0 Then FFaNh(dofy, hi) += nn * Ccos ^ 2 Else FFaSh(dofy, hi) += nn * Ccos ^ 2

                        FFaEh(dofy, hi) = ff10 : FFaWh(dofy, hi) = ff10
                        If Csin >= 0 Then FFaEh(dofy, hi) += nn * Csin ^ 2 Else FFaWh(dofy, hi) += nn * Csin ^ 2

                    Else
                        ' Zero or negative speed splits the hour evenly, 4 * 25 = 100.
                        FFaWh(dofy, hi) = 25
                        FFaNh(dofy, hi) = 25
                        FFaEh(dofy, hi) = 25
                        FFaSh(dofy, hi) = 25
                    End If

                    RAW += FFaWh(dofy, hi)
                    RAN += FFaNh(dofy, hi)
                    RAE += FFaEh(dofy, hi)
                    RAS += FFaSh(dofy, hi)
                    ffei(im) += FFE(dofy, hi)
                    ffni(im) += FFN(dofy, hi)
                Next
            Next dofm
            ' Shares are means per hour, so the four monthly values sum to 100.
            FFAW(im) = RAW / (dpm * 24)
            FFAN(im) = RAN / (dpm * 24)
            FFAE(im) = RAE / (dpm * 24)
            FFAS(im) = RAS / (dpm * 24)

            ' Index 12 is the plain mean of the monthly values, with every month weighted equally
            ' regardless of length.
            FFAS(12) += FFAS(im)
            FFAW(12) += FFAW(im)
            FFAN(12) += FFAN(im)
            FFAE(12) += FFAE(im)
            ffei(im) /= (dpm * 24)
            ffni(im) /= (dpm * 24)
            ' jetzt muss nur mehr die Windgeschwindigkeit pro Stunde erfasst werden und summiert
            ffei(12) += ffei(im)
            ffni(12) += ffni(im)
        Next im
        FFAS(12) /= 12
        FFAW(12) /= 12
        FFAN(12) /= 12
        FFAE(12) /= 12
        ffei(12) /= 12
        ffni(12) /= 12

    End Sub
    Public Function DaysPM(ByVal m) As Integer
        'monthly number of days
        If m < 11 Then Return tnr(m + 2, sy(m + 2)) - tnr(m + 1, sy(m + 1)) Else Return 31
    End Function

End Module
