' Stand-in for the core model library's calendar tables (modules mndatum and Sprache).
Public Module mndatum

    ''' <summary>
    ''' Fills the calendar of yearx: tnr(m, leap) is the day-of-year index of the first day of
    ''' month m (1..13, 13 = end of year) for a common (0) or leap (1) year and sy(m) selects the
    ''' column of the current year.
    ''' </summary>
    Public Sub DayNrofMonth()
        Dim days() As Short = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31}
        Dim leap As Short = If(Date.IsLeapYear(System.Math.Max(1, CInt(globaldefinitions.yearx))), 1S, 0S)
        For l As Short = 0 To 1
            Dim start As Short = 0
            For m As Short = 1 To 13
                globaldefinitions.tnr(m, l) = start
                If m <= 12 Then start += days(m - 1) + If(l = 1 And m = 2, 1S, 0S)
            Next
        Next
        For m As Short = 1 To 13
            globaldefinitions.sy(m) = leap
        Next
    End Sub

End Module

Public Module Sprache

    ''' <summary>Month names for the language code Language (1 German, 2 English, 3 French, 4 Italian, 5 Spanish).</summary>
    Public Sub Monatsname()
        Dim names As String
        Select Case globaldefinitions.Language
            Case 1 : names = "Jan,Feb,Mär,Apr,Mai,Jun,Jul,Aug,Sep,Okt,Nov,Dez,Jahr,Monat"
            Case 3 : names = "jan,fév,mar,avr,mai,jun,jul,aoû,sep,oct,nov,déc,année,mois"
            Case 4 : names = "gen,feb,mar,apr,mag,giu,lug,ago,set,ott,nov,dic,anno,mese"
            Case 5 : names = "ene,feb,mar,abr,may,jun,jul,ago,sep,oct,nov,dic,año,mes"
            Case Else : names = "Jan,Feb,Mar,Apr,May,Jun,Jul,Aug,Sep,Oct,Nov,Dec,Year,Month"
        End Select
        Dim parts = names.Split(","c)
        For i As Integer = 0 To 13
            globaldefinitions.monname(i) = parts(i)
        Next
    End Sub

End Module
