' Picks the output units and value scales for the output format chosen in Formattyp, then runs the
' result calculation for that format. Before the format choice it sets man_tab_index, calls
' check_orientation and writes default units. Each Select Case branch then writes the shared index
' and unit variables, which are declared outside this code. Many branches also zero the surface
' azimuth and tilt. Format 5 reads the whole setup from userformatfile instead. Last, the routine
' may call reset_params and passes an empty sql string to a PHPP pre-calculation or to Calculate2;
' errors are rethrown with the message only.
Imports ModelData.globaldefinitions

Partial Public Module Chain_algorithms

    'Ergebnisausgabe konfigurierter Arrays public Option(DarstellungsTyp 4)
    Public Sub load_result_sub()
        Dim sql As String
        Dim tmp As Single
        Dim ii As Short

        ' Set before check_orientation and before the format branches, so both see this value
        ' rather than the one left by an earlier call.
        man_tab_index = 4
        Call check_orientation()
        ' These defaults hold for every branch that does not overwrite them. Formats 1, 14, 17,
        ' 18, 27, 90, 95 and the SOLWEB group keep "[kWh/m2]", and every format except 3 and 5
        ' keeps "[°C]".
        StraMonEinh = "[kWh/m2]"
        TempEinh = "[°C]"
        ' nur als Differenzwerte, gleiche Einheit (°C oder K)
        tmp = FlAziDeg
        tmp = FlNeigDeg
        ' A Formattyp with no Case here falls through with no index changes, as does the SOLWEB
        ' group. The indices then keep whatever an earlier run or other code last stored.
        Select Case Formattyp
            ' Index 4 without a unit assignment, so this format reports in the default "[kWh/m2]".
            Case 1 'Stundenwerte
                StraMonIndex = 4
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0
            Case 2 'Printbericht
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0
            Case 3 'Gramet
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 3
                ' The only fixed format that changes the temperature unit. For example, Formattyp
                ' 3 ends with TempEinh "[F]", TempIndex 2, WindIndex 2 and DruckIndex 1, with
                ' azimuth and tilt at 0.
                TempEinh = "[F]"
                TempIndex = 2 '0 °C, 1 K, 2 F
                WindIndex = 2 'kn
                DruckIndex = 1 'mbar

                ' Overwrites the angles that check_orientation left, so output for this format is
                ' for a horizontal surface. Branches without these two lines keep the checked
                ' orientation.
                FlAziDeg = 0.0
                FlNeigDeg = 0.0
            Case 4 'Archenhold
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 5 'user
                ' Only format 5 reads a file, and this happens before the Try block. A missing
                ' file, too few rows (ReadFields returns Nothing at end of file) or a non-numeric
                ' field therefore raises its original exception straight to the caller.
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(userformatfile)

                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.SetDelimiters(",")

                    ' Fields are kept untrimmed, so separator and unit strings keep any spaces
                    ' written in the file.
                    MyReader.TrimWhiteSpace = False

                    ' Parameter lesen
                    Dim currentRow As String()

                    ' The first 45 rows each give one integer in their first field, stored in
                    ' ParamX(0) through ParamX(44). Extra fields on these rows are ignored.
                    For ii = 0 To 44
                        currentRow = MyReader.ReadFields()
                        ParamX(ii) = CInt(currentRow(0))
                    Next

                    ' Konfigurationen lesen !
                    currentRow = MyReader.ReadFields()
                    ' The 46th row must hold at least 13 fields, in this order: separator index
                    ' and text, then index and unit pairs for pressure, radiation, monthly
                    ' radiation, temperature and wind, and finally the header-line flag.
                    TrennIndex = CShort(currentRow(0))
                    Trennz = currentRow(1)
                    DruckIndex = CShort(currentRow(2))
                    DruckEinh = currentRow(3)
                    StrahlIndex = CShort(currentRow(4))
                    StrahlEinh = currentRow(5)
                    StraMonIndex = CShort(currentRow(6))
                    StraMonEinh = currentRow(7)
                    TempIndex = CShort(currentRow(8))
                    TempEinh = currentRow(9)
                    WindIndex = CShort(currentRow(10))
                    WindEinh = currentRow(11)
                    chkKopfzeilen = CShort(currentRow(12))

                End Using

                'anzahl der parameter im user file !
                useranz = 0
                For ii = 0 To 44
                    If ParamX(ii) > 0 Then
                        useranz = useranz + 1
                    End If
                Next

            ' Same settings as the print report, plus a horizontal surface.
            Case 6 'Ökotech
                'Folie 82
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0
            Case 7 'EXCEL

                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 8 'UMEP

                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 9 'libREST

                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 10 'PMath Daten, Dateiendung .bin

                ' Monthly radiation goes in megajoules here, and orientation is kept because
                ' azimuth and tilt are not zeroed.
                StraMonIndex = 1
                StraMonEinh = "[MJ/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0

                DruckIndex = 0


            ' Shares format 10's settings, including the kept orientation.
            Case 11 'BASEMENT
                StraMonIndex = 1
                StraMonEinh = "[MJ/m2]"
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0

                DruckIndex = 0


            Case 12 'PhotV
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 13 'ESR
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            ' Like format 1: index 4, default kWh unit, orientation unchanged.
            Case 14 'HMS HELIOS 2 Daten, Dateiendung .out
                StraMonIndex = 4
                StrahlIndex = 0
                TempIndex = 0 '1 °C, 0 K
                WindIndex = 0

                DruckIndex = 0


            Case 15 'Microclimate
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 16 'Meteonorm
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            ' No unit assignment, so the default "[kWh/m2]" applies, and the orientation from
            ' check_orientation stays.
            Case 17 'Meteonorm8
                StraMonIndex = 4

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0


            Case 18 'Design Builder
                StraMonIndex = 4

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 19 'WREMOD
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 21 'ZEHNDER 1 und 2 (Digital)
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 22 'PVSOL
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 23 'ANN
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0


            ' Three format numbers share one set of units here. The dispatch after the Select
            ' sends them on to the PHPP pre-calculations.
            Case 24, 36, 97 'PHPP
                StraMonEinh = "[kWh/m2]"
                StraMonIndex = 4
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

            Case 25 'NorthMap
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

            Case 26 'SHADING (3DS)
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            ' Index 4 without its own unit string, so it relies on the default set before the
            ' Select.
            Case 27 'MeteoSyn
                StraMonIndex = 4

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0
            Case 28 'INSEL
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

            Case 29 'MS-Access, PVsyst
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 30 'CoolHu
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 31 'TMY2
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0


            Case 32 'Meteonorm CD Rom V5
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 33 'PHOTO.KOM 2.02
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0
            Case 34 'META
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0
            Case 35 'GUD
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 37 'PHPP7
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 38 'WUFI PLUS
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            ' Like 27: index 4, default unit, horizontal surface.
            Case 90 'PVGIS
                StraMonIndex = 4

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 95 'DART
                StraMonIndex = 4

                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 96 'Solar-GIS
                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            Case 98 'MOS
                StraMonIndex = 4
                StraMonEinh = "[kWh/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

            Case 99 'RIF

                StraMonIndex = 0
                StraMonEinh = "[W/m2]"
                StrahlIndex = 0
                TempIndex = 0
                WindIndex = 0
                DruckIndex = 0

                FlAziDeg = 0.0
                FlNeigDeg = 0.0

            ' No assignments at all, so this group also depends on the defaults and on earlier
            ' state for every index.
            Case 20, 91, 92, 93, 94 ' SOLWEB

        End Select

        Try

            ' STyp 6 skips the reset, so the parameters from before this call stay in place for
            ' the calculation below.
            If STyp <> 6 Then Call reset_params()

            ' Starts empty before being handed to whichever calculation runs next.
            sql = ""

            ' Format 97 goes to phppPreCalc_2, formats 24 and 36 go to phppPreCalc, and every
            ' other format, SOLWEB and unlisted ones included, goes to Calculate2.
            If Formattyp = 24 Or Formattyp = 36 Or Formattyp = 97 Then ' -> PHPP
                If Formattyp = 97 Then
                    Call OutPut.phppPreCalc_2(sql) ' Modell 15.11.2019
                Else
                    Call OutPut.phppPreCalc(sql)
                End If
            Else
                Call Calculate2(sql)

            End If

        Catch ex As Exception
            ' Only the message text is kept. The original exception type, stack trace and inner
            ' exception are lost, so callers see a plain Exception.
            Throw New Exception(ex.Message)
        End Try

    End Sub

End Module
