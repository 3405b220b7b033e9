' Builds the units row for an hourly output table and writes that table to a file, one line per
' hour for a full year. ComposeUnitLine turns the chosen radiation, temperature, wind and pressure
' unit indexes into bracketed labels. It then walks the user's output positions 1 to useranz and
' picks the parameter slots 7 to 44 whose fd entry equals each position, so the unit labels follow
' the user's column order. Useroutput opens the file, optionally writes header lines, then loops
' month, day and hour, passing the module-level sun height hs and the local true solar time to
' ComposeLine for each line. The module-level SaveTemp chooses the delimiter in ComposeUnitLine,
' and Useroutput sets it to False before writing.
Option Strict Off
Option Explicit On

Imports ModelData

Partial Module OutPut3

    ''' <summary>
    ''' Returns the number of unit labels, index + 1, boxed as Object, and leaves the joined labels
    ''' in UnitLine(1). For example, with useranz = 2, fd(24) = 1, fd(22) = 2 and WindIndex = 3,
    ''' UnitLine(1) becomes " ;[km/h];[%]" and the result is 2.
    ''' </summary>
    Public Function ComposeUnitLine(ByVal StraMonIndex As Short, ByVal TempIndex As Short, ByVal WindIndex As Short, ByVal DruckIndex As Short, ByVal useranz As Short, ByVal paramx As ModelData.mnd_class1.ParameterSet) As Object

        Dim strstrahl As String
        Dim strTemp As String
        Dim strWind As String
        Dim strdruck As String
        Dim I, j As Short
        Dim index As Short
        Dim Trennzeichen As String
        ' Holds labels in slots 0 to 39, so at most 40 matches fit.
        Dim line2(39) As String

        ' A tab is used when SaveTemp is True, otherwise a semicolon.
        If SaveTemp = True Then
            Trennzeichen = Chr(9)
        Else
            Trennzeichen = ";"
        End If

        ' Starts at -1 so the first match lands in slot 0, and index always points at the last
        ' filled slot.
        index = -1
        ' A blank first cell plus delimiter, copied as the starting prefix of rows 1 and 2.
        UnitLine(0) = " " & Trennzeichen

        UnitLine(1) = UnitLine(0)
        UnitLine(2) = UnitLine(0)

        ' Any index outside 0 to 6 falls back to kWh/m2, the same label as case 4.
        Select Case StraMonIndex
            Case 0
                strstrahl = "[W/m2]"
            Case 1
                strstrahl = "[MJ/m2]"
            Case 2
                strstrahl = "[kJ/m2]"
            Case 3
                strstrahl = "[btu/ft2]"
            Case 4
                strstrahl = "[kWh/m2]"
            Case 5
                strstrahl = "[Wh/m2]"
            Case 6
                strstrahl = "[kWh/m2d]"
            Case Else
                strstrahl = "[kWh/m2]"
        End Select

        ' Unknown temperature, wind and pressure indexes below fall back to C, m/s and hPa.
        Select Case TempIndex
            Case 0 ' C
                strTemp = "[C]"
            Case 1 ' 1/10 C
                strTemp = "[1/10 C]"
            Case 2 ' F
                strTemp = "[F]"
            Case Else ' C
                strTemp = "[C]"
        End Select

        Select Case WindIndex
            Case 0 ' m/s
                strWind = "[m/s]"
            Case 1 ' 1/10 m/s
                strWind = "[1/10 m/s]"
            Case 2 ' kt
                strWind = "[kt]"
            Case 3 ' km/h
                strWind = "[km/h]"
            Case Else ' m/s
                strWind = "[m/s]"
        End Select

        Select Case DruckIndex
            Case 0
                strdruck = "[hPa]"
            Case 1
                strdruck = "[inch hg]"
            Case Else
                strdruck = "[hPa]"
        End Select

        ' Positions drive the outer loop, so columns come out in position order, not slot order.
        ' Two slots with the same position both get a label, in slot order. A position that no
        ' slot holds adds nothing.
        For I = 1 To useranz
            For j = 7 To 44
                If paramx.fd(j) = I Then
                    Select Case j
                        Case 7 ' zh
                            index = index + 1
                            line2(index) = "[deg]"
                        ' Every slot in this group shares the radiation label chosen from
                        ' StraMonIndex.
                        Case 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18 'kwh
                            index = index + 1
                            line2(index) = strstrahl
                        Case 19, 20, 21 'Tag,TagMin,Tag>25
                            index = index + 1
                            line2(index) = strTemp
                        Case 22 'Relhum
                            index = index + 1
                            line2(index) = "[%]"
                        Case 23 'bew
                            index = index + 1
                            line2(index) = "[octas]"
                        Case 24 'windg
                            index = index + 1
                            line2(index) = strWind
                        Case 25 'Windr
                            index = index + 1
                            line2(index) = "[deg]"
                        Case 26 'Luftdruck
                            index = index + 1
                            line2(index) = strdruck
                        Case 27 'Windr
                            index = index + 1
                            line2(index) = "[deg]"
                        Case 28, 29 'illum[lux]
                            index = index + 1
                            line2(index) = "[lux]"
                        Case 30 'Tauptmpt
                            index = index + 1
                            line2(index) = strTemp
                        Case 31 'falf
                            index = index + 1
                            line2(index) = "[g/kg]"
                        Case 32, 33 'direkt/diffus
                            index = index + 1
                            line2(index) = strstrahl
                        Case 34 'lichtsummease
                            index = index + 1
                            line2(index) = "[Wh/m2]"
                        Case 35
                            index = index + 1
                            line2(index) = "[mm]"
                        Case 36
                            index = index + 1
                            line2(index) = "[mm]"
                        Case 37 'globstr
                            index = index + 1
                            line2(index) = "[W/m2]"
                        Case 38
                            index = index + 1
                            line2(index) = strstrahl
                        Case 39
                            index = index + 1
                            line2(index) = "[h]"
                        Case 40
                            index = index + 1
                            line2(index) = "[mm]"
                        Case 41
                            index = index + 1
                            line2(index) = "[Wh/m2]"
                        Case 42
                            index = index + 1
                            line2(index) = "[kWh/kWp]"
                        Case 43
                            index = index + 1
                            line2(index) = "[mm]"
                        Case 44 'twadruckx
                            index = index + 1
                            line2(index) = strTemp
                    End Select
                End If
            Next
        Next

        ' Joins all labels but the last with the delimiter, so the row has no trailing delimiter.
        For j = 0 To index - 1
            UnitLine(1) &= Trim(line2(j)) & Trennzeichen
        Next j
        UnitLine(1) &= Trim(line2(index))
        Return index + 1
    End Function

    ''' <summary>
    ''' Writes 12 months × DaysPM days × 24 hours of lines to HourSaveName, and closes the file on
    ''' both success and failure.
    ''' </summary>
    Public Sub Useroutput(ByVal HourSaveName As String, _
                        ByVal chkKopfzeilen As Boolean, _
                        ByVal paramx As ModelData.mnd_class1.ParameterSet, _
                        ByVal shf As Boolean, _
                        ByVal shhf As Boolean, _
                        ByVal shhif As Boolean, _
                        ByVal ghmaxf As Boolean, _
                        ByVal formattyp As Short, _
                        ByVal sname As String, _
                        ByVal flneigdeg As Single, _
                        ByVal useranz As Short, _
                        ByVal flazideg As Single, _
                        ByVal strahlindex As Short, _
                        ByVal druckindex As Short, _
                        ByVal tempindex As Short, _
                        ByVal windindex As Short)

    '================================================================================
    'useroutput
    '================================================================================

    Dim jj As Short
    Dim hr As Short
    Dim i As Integer
    Dim sumlines As Short
    Dim line As String
    Dim outzyk As Short
    Dim trueSolarTime As Single

    Try
      '---- wird für die Ausgabe benötigt -----
      jj = FreeFile()
      FileOpen(jj, HourSaveName, OpenMode.Output)
      ' Forces semicolon-delimited output for anything that reads SaveTemp during this run.
      SaveTemp = False
      sumlines = 0
      ' Header lines are written only when requested, and before any data line.
      If chkKopfzeilen = True Then
        SetBeginEndSign_Hour(shf, shhf, shhif, ghmaxf, strahlindex)
        Header(jj, formattyp, sname, shf, flneigdeg, useranz, flazideg, paramx, strahlindex)
      End If
      ' Months are 0-based here, but tnr and sy take month + 1, so month 0 reads entry 1.
      For outzyk = 0 To 11
        For i = 0 To DaysPM(outzyk) - 1
          ' Day of year is the month's offset from tnr plus the 0-based day i.
          dofy = i + tnr(outzyk + 1, (sy(outzyk + 1)))
          For hr = 0 To 23
            sumlines = sumlines + 1
            ' Sun position is computed only when one of these parameters is selected. Otherwise
            ' trueSolarTime stays 0 and hs keeps its last value.
            If paramx.fd(7) > 0 Or paramx.fd(6) > 0 Or paramx.fd(27) > 0 Or paramx.fd(18) > 0 Then
              ' Stored in the module-level hs, which ComposeLine reads along with trueSolarTime.
              hs = Sonne.hs(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hr, True)
              trueSolarTime = Sonne.ts(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy, hr, True)
            End If
            ' hs and trueSolarTime must be updated before this call for the current day and hour.
            line = ComposeLine(outzyk, useranz, paramx, flneigdeg, strahlindex, druckindex, tempindex, windindex, shf, trueSolarTime, hr, i, dofy)
            ' Writes exactly one line for each hour, so each day adds 24 lines.
            PrintLine(jj, line)
          Next
        Next i
      Next outzyk
      FileClose(jj)
    Catch ex As Exception
      ' Only the message is kept. The rethrown exception loses the original type and stack trace.
      Dim errmldg As String = ex.Message
      FileClose(jj)
      Throw New Exception(errmldg)
    End Try

  End Sub

End Module
