Imports System.Math
Imports ModelData

Partial Module OutPut3



    ''' <summary>
    ''' Writes the monthly climate table to monsavename as tab-separated text, replacing any
    ''' existing file. Every value is read from globaldefinitions. Layer 1 of phpp_array feeds the
    ''' first block, and layer 0 feeds the worst-case block. formattyp selects the layout. Format 24
    ''' writes months 0 to 11 plus columns 12 to 14. Formats 36 and 97 add column 15 and load-case
    ''' headings. Any other value writes no data rows, only blank, legend and note lines.
    ''' hdhcrit_low, hdhcrit_up, Timeperiod_coldest and the two nighttime-cooling limits appear only
    ''' in label text; they change no value that is written.
    ''' </summary>
    Public Sub phppMonSave3l(ByVal monsavename As String, ByVal hdhcrit_low As Single, ByVal hdhcrit_up As Single, _
                             ByVal Timeperiod_coldest As Single, ByVal nighttimecooling_tempmax As Single, _
                             ByVal nighttimecooling_humidmax As Single, ByVal formattyp As Int16, _
                             ByVal phpp_type As Int16, ByVal phpp_means_hot As Int16)
        'saves monthly values of PHPP input field

        Dim j As Int16
        ' tb1 is the field separator for every row. legendLine is reused as the text of each legend line.
        Dim tb1 As String = vbTab
        ' None of the Select blocks below clears legendLine before assigning it. Each PrintLine(j,
        ' legendLine) therefore writes whatever the last matching Case stored, even if that Case
        ' belonged to an earlier Select. The empty starting value matters only until the first
        ' assignment.
        Dim legendLine As String = ""
        Dim MSArr(12) As Single

        'monthly extra data
        Dim wimonm3k As Int16 = CShort(globaldefinitions.phpp_array(8, 12, 1))
        ' CShort rounds half to even, so 12.5 becomes 12, and it throws OverflowException beyond
        ' the Int16 range. These reads and searches run before the Try, so such a failure leaves
        ' no file opened or truncated.
        Dim wimonm3s As Int16 = CShort(globaldefinitions.phpp_array(8, 13, 1))
        ' Column 14 feeds the third search, whose result is printed after "s:". All three reads
        ' use layer 1, so changing the layer here affects only the offset/index fields of the
        ' first format 24 block.
        Dim wimonm3w As Int16 = CShort(globaldefinitions.phpp_array(8, 14, 1))
        ' Because the search starts at 1, it never compares index 0 of tnr; index 0 is read only
        ' later, by the offset formula, when the step back lands on 0. Example: if wimonm3k is
        ' below the entry for index 1, the loop body never runs, and after the step back the index
        ' is 0.
        Dim wimonm1k As Int16 = 1
        ' The loop stops at the first index whose tnr entry, read at column sy of that index,
        ' exceeds wimonm3k, or at 13. So after the step back, wimonm1k is the index just before
        ' that one. If wimonm3k lies below the entry for index 1, the result is 0. The < 13 bound
        ' keeps the result at 12 or less.
        Do While globaldefinitions.tnr(wimonm1k, globaldefinitions.sy(wimonm1k)) <= wimonm3k And wimonm1k < 13
            ' sy is looked up again for each new index, so every comparison may read tnr at a
            ' different column. The loop stops at the first entry that exceeds the value, so an
            ' entry at a higher index is never reached, even if it is smaller again.
            wimonm1k = wimonm1k + 1
        Loop
        ' The step back makes wimonm1k name the entry the value falls into, not the first entry
        ' past it. The offset/index fields in the sky temperature row depend on this.
        wimonm1k = wimonm1k - 1
        ' This is the same search as for wimonm1k, applied to wimonm3s (column 13). The three
        ' searches share no variables, so their order does not matter, and each one starts again
        ' from index 1 instead of continuing from the previous result.
        Dim wimonm1s As Int16 = 1
        ' Example: with entries 1, 32 and 60 for indexes 1 to 3, a larger entry at index 4, and
        ' wimonm3s = 60, the test 60 <= 60 still passes at index 3. The loop moves on to 4 and
        ' stops there, and the step back gives 3 with an offset of 60 - 60 + 1 = 1. A value equal
        ' to an entry falls into that entry, not the one before it.
        Do While globaldefinitions.tnr(wimonm1s, globaldefinitions.sy(wimonm1s)) <= wimonm3s And wimonm1s < 13
            ' Each pass advances by exactly one index, so the result is found in at most twelve
            ' passes.
            wimonm1s = wimonm1s + 1
        Loop
        ' After the step back wimonm1s lies between 0 and 12. It reaches 12 either when the value
        ' is at least the entry for index 12, or when the < 13 bound ends the loop at 13.
        wimonm1s = wimonm1s - 1
        ' This search uses column 14, whose result is printed after "s:" in the first format 24
        ' sky temperature row.
        Dim wimonm1w As Int16 = 1
        ' The comparison is <=, the same as in the other two searches, so all three fields treat
        ' boundary values the same way.
        Do While globaldefinitions.tnr(wimonm1w, globaldefinitions.sy(wimonm1w)) <= wimonm3w And wimonm1w < 13
            wimonm1w = wimonm1w + 1
        Loop
        ' wimonm1w, like wimonm1k and wimonm1s, is printed only in the format 24 first block.
        ' Formats 36 and 97 compute all three and write none of them.
        wimonm1w = wimonm1w - 1


        ' These are the same three columns, read from layer 0. They feed the worst-case sky
        ' temperature row, just as the layer-1 values feed the first block.
        Dim sommonm3k As Int16 = CShort(globaldefinitions.phpp_array(8, 12, 0))
        ' The sommon values feed only the format 24 worst-case sky temperature row. They are still
        ' read and searched on every call, including when STyp or format 97 causes the worst-case
        ' block to be skipped.
        Dim sommonm3s As Int16 = CShort(globaldefinitions.phpp_array(8, 13, 0))
        ' Column 13 of layer 0 is the counterpart of wimonm3s. If layers 0 and 1 hold the same
        ' value here, both blocks print the same w2 field.
        Dim sommonm3w As Int16 = CShort(globaldefinitions.phpp_array(8, 14, 0))
        ' Each sommon search mirrors the wimon search on the same column. Both use the same tnr
        ' and sy tables, so only the value being searched for differs between the two blocks.
        Dim sommonm1k As Int16 = 1
        ' The loop condition has the same form as the layer-1 loops, so a value below the entry
        ' for index 1 again gives 0 after the step back.
        Do While globaldefinitions.tnr(sommonm1k, globaldefinitions.sy(sommonm1k)) <= sommonm3k And sommonm1k < 13
            sommonm1k = sommonm1k + 1
        Loop
        ' If sommonm3k lies at or above the entry for index 12, this gives 12, and the offset is
        ' counted from that last entry. For example, 400 against an entry of 335 writes 66/12 (400
        ' - 335 + 1).
        sommonm1k = sommonm1k - 1
        ' The layer-0 search for column 13 starts again at index 1 and does not reuse sommonm1k.
        Dim sommonm1s As Int16 = 1
        ' Only the searched value changes from the loop above; tnr and sy are read the same way.
        Do While globaldefinitions.tnr(sommonm1s, globaldefinitions.sy(sommonm1s)) <= sommonm3s And sommonm1s < 13
            sommonm1s = sommonm1s + 1
        Loop
        ' Whenever the result index is 1 or more, the entry at that index is no greater than the
        ' value, so the printed offset is at least 1.
        sommonm1s = sommonm1s - 1
        ' This search uses column 14 of layer 0, whose result is printed after "s:" in the
        ' worst-case sky temperature row.
        Dim sommonm1w As Int16 = 1
        ' As in every other search here, each comparison reads tnr at the column that sy gives for
        ' the current index.
        Do While globaldefinitions.tnr(sommonm1w, globaldefinitions.sy(sommonm1w)) <= sommonm3w And sommonm1w < 13
            sommonm1w = sommonm1w + 1
        Loop
        ' This is the last of the six searches. From here on no code changes any of the wimon or
        ' sommon variables, so the values printed later are exactly the ones found here.
        sommonm1w = sommonm1w - 1
        'monthly extra data


        Try


            ' FreeFile returns a file number that is not currently open, so j does not collide
            ' with other files the program holds open. The same j is used by every write below and
            ' by the FileClose in the Catch.
            j = FreeFile()
            ' OpenMode.Output creates the file or truncates an existing one. The number from
            ' FreeFile must be passed to every PrintLine and to FileClose.
            FileOpen(j, monsavename, OpenMode.Output)

                ' In format 24 each data row is a label, twelve monthly fields and three extra
                ' fields. The header carries name, coordinates, altitude, temperature swing and
                ' unit labels. KoTrm is called with 3 for the coordinates and 1 for the
                ' temperature swing, and altitude is rounded to whole metres.
                If formattyp = 24 Then
                    ' This header has 16 tab-separated fields, the same count as each format 24
                    ' data row below (a label, twelve months and columns 12 to 14). Adding or
                    ' removing a header field shifts the unit labels against the data columns.
                    PrintLine(j, globaldefinitions.SName & tb1 & translate("lbl_GeoBreDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 1, 1), 3) & tb1 & _
                              translate("lbl_GeoLaDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 3, 1), 3) & tb1 & translate("lbl_altNN") & tb1 & Format(globaldefinitions.phpp_array(0, 5, 1), "0") & tb1 & translate("lbl_tempschwankung") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 9, 1), 1) & tb1 & translate("lbl_Strahlungsdaten") & tb1 & _
                              "kWh/(m2*Monat)" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2")


                    'monthly data
                    PrintLine(j, translate("lbl_Aussent") & tb1 & KoTrm(globaldefinitions.phpp_array(1, 0, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 1, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 2, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 3, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 4, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 5, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 6, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 7, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 8, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 9, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 10, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 11, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 12, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 13, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 14, 1), 1))

                    ' Months 0 to 11 pass through UnitkWh together with that month's DaysPM entry.
                    ' Columns 12 to 14 are written as stored, with no per-month conversion. Format
                    ' "0" rounds every field to a whole number.
                    PrintLine(j, translate("lbl_nord") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 14, 1), "0"))

                    ' Rows 3, 4, 5 and 6 of phpp_array repeat the north row layout for east,
                    ' south, west and global. A change to the columns of one radiation row has to
                    ' be made in all five rows, and in each of the four data blocks.
                    PrintLine(j, translate("lbl_ost") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 14, 1), "0"))

                    ' South row, row 4 of layer 1. In every UnitkWh call the second argument
                    ' equals the month column being read, and DaysPM is taken at that same index;
                    ' keep all three equal when editing any of these lines.
                    PrintLine(j, translate("lbl_Sued") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 14, 1), "0"))

                    ' West row, row 5. Each value is converted first and then formatted, so the
                    ' rounding to a whole number applies to the converted value, not the stored
                    ' one.
                    PrintLine(j, translate("lbl_west") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 14, 1), "0"))

                    ' Global row, row 6, closes the five radiation rows. The rows after it use
                    ' KoTrm, and their monthly values do not pass through UnitkWh.
                    PrintLine(j, translate("lbl_global") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 14, 1), "0"))


                    ' In format 24 the three extra fields of this row are day counts, not
                    ' dew-point columns 12 to 14. The first two show nr_cold_days, the third
                    ' nr_hot_days, each with a d suffix.
                    PrintLine(j, translate("lbl_taupunkt") & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 0, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 1, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 2, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 3, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 4, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 5, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 6, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 7, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 8, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 9, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 10, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(7, 11, 1), 1) & tb1 & _
          Format(globaldefinitions.nr_cold_days, "0") & "d" & tb1 & _
          Format(globaldefinitions.nr_cold_days, "0") & "d" & tb1 & _
          Format(globaldefinitions.nr_hot_days, "0") & "d")

                    ' Each trailing field is written as offset/index. The offset is the value
                    ' minus the tnr entry it fell into, plus 1; the index is the one found by the
                    ' search. Example: with entries 1, 32 and 60 for indexes 1 to 3 and wimonm3k =
                    ' 45, the search stops at 3 and steps back to 2, so the field reads "w1: 14/2"
                    ' (45 - 32 + 1 = 14).
                    PrintLine(j, translate("lbl_himmelstemp") & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 0, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 1, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 2, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 3, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 4, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 5, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 6, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 7, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 8, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 9, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 10, 1), 1) & tb1 & _
          KoTrm(globaldefinitions.phpp_array(8, 11, 1), 1) & tb1 & _
          "w1: " & Format(wimonm3k - globaldefinitions.tnr(wimonm1k, globaldefinitions.sy(wimonm1k)) + 1, "0") & "/" & Format(wimonm1k, "0") & tb1 & _
          "w2: " & Format(wimonm3s - globaldefinitions.tnr(wimonm1s, globaldefinitions.sy(wimonm1s)) + 1, "0") & "/" & Format(wimonm1s, "0") & tb1 & _
          "s: " & Format(wimonm3w - globaldefinitions.tnr(wimonm1w, globaldefinitions.sy(wimonm1w)) + 1, "0") & "/" & Format(wimonm1w, "0"))

                    'other data
                    PrintLine(j, translate("chk_Windg") & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(0), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(1), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(2), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(3), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(4), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(5), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(6), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(7), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(8), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(9), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(10), 1) & tb1 & _
                                KoTrm(globaldefinitions.WindSpeed(11), 1))

                    ' hdhcrit_low and hdhcrit_up are joined in their default string form, so the
                    ' label uses the current culture's decimal separator. The hour counts go
                    ' through KoTrm with 0, and the temperatures with 1. Only this block adds the
                    ' EN 12831:2006 field, taken from phpp_array(10, 14, 1).
                    PrintLine(j, translate("lbl_heizgradstunden") & " (" & hdhcrit_low & "/" & hdhcrit_up & ")" & tb1 & _
                                KoTrm(globaldefinitions.phpp_array(9, 0, 1), 0) & tb1 & _
                                translate("lbl_KuehllastStunden") & " (" & globaldefinitions.cdhcrit & ")" & tb1 & _
                                KoTrm(globaldefinitions.phpp_array(9, 2, 1), 0) & tb1 & _
                                Format(Timeperiod_coldest, "0") & "-h Temperaturmin." & tb1 & _
                                KoTrm(globaldefinitions.phpp_array(9, 3, 1), 1) & " °C" & tb1 & _
                                "Temp. Norm EN 12831:2006" & tb1 & _
                                KoTrm(globaldefinitions.phpp_array(10, 14, 1), 1) & " °C")

                    ' Both shares use the same temperature limit. They differ only in the humidity
                    ' comparison shown in the label: < for row 9 and > for row 10. The limits are
                    ' shown rounded by Format "0", so 18.6 appears as 19.
                    PrintLine(j, translate("lbl_anteilNachtstunden") & " < " & Format(nighttimecooling_tempmax, "0") & " °C " & _
                              translate("lbl_undAbsFeuchte") & " < " & Format(nighttimecooling_humidmax, "0") & " g/kg " & _
                              translate("lbl_imSommer") & " " & tb1 & KoTrm(globaldefinitions.phpp_array(9, 4, 1), 1) & "%" & tb1 & _
                              translate("lbl_anteilNachtstunden") & " < " & Format(nighttimecooling_tempmax, "0") & " °C " & _
                              translate("lbl_undAbsFeuchte") & " > " & Format(nighttimecooling_humidmax, "0") & " g/kg " & _
                              translate("lbl_imSommer") & " " & tb1 & KoTrm(globaldefinitions.phpp_array(10, 4, 1), 1) & "%")

                End If 'If formattyp = 24 Then

                ' Formats 36 and 97 share one layout. It starts with a blank line and a 17-field
                ' header with HL/CL headings. The temperature and radiation rows carry a column 15
                ' that format 24 does not have.
                If formattyp = 36 Or formattyp = 97 Then

                    ' Only formats 36 and 97 begin with a blank line; format 24 starts directly
                    ' with its header row.
                    PrintLine(j, "")

                    ' This header has exactly 17 fields, so HL - 1, HL - 2, CL - 1 and CL - 2 sit
                    ' over columns 12, 13, 14 and 15 of the data rows, which have label plus
                    ' twelve months ahead of them. Adding or removing a header field moves these
                    ' headings off their values. The version is this application's assembly
                    ' version.
                    PrintLine(j, globaldefinitions.SName & tb1 & translate("lbl_GeoBreDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 1, 1), 3) & tb1 & _
                              translate("lbl_GeoLaDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 3, 1), 3) & tb1 & translate("lbl_altNN") & tb1 & Format(globaldefinitions.phpp_array(0, 5, 1), "0") & tb1 & _
                              "Location" & tb1 & globaldefinitions.SName & tb1 & translate("lbl_tempschwankung") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 9, 1), 1) & tb1 & _
                              "Source" & tb1 & "Meteonorm version " & My.Application.Info.Version.ToString & tb1 & "HL - 1" & tb1 & "HL - 2" & tb1 & "CL - 1" & tb1 & "CL - 2")

                    'monthly data
                    PrintLine(j, translate("lbl_Aussent") & tb1 & KoTrm(globaldefinitions.phpp_array(1, 0, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 1, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 2, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 3, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 4, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 5, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 6, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 7, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 8, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 9, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 10, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 11, 1), 1) & tb1 & _
                              KoTrm(globaldefinitions.phpp_array(1, 12, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 13, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 14, 1), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 15, 1), 1))

                    ' Column 15 is the fourth load-case value. Like columns 12 to 14, it is
                    ' written without UnitkWh.
                    PrintLine(j, translate("lbl_nord") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 14, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(2, 15, 1), "0"))

                    ' East row, row 3, in the 17-field layout: a label, twelve converted months,
                    ' then columns 12 to 15 as stored. This matches the field count of the header
                    ' above.
                    PrintLine(j, translate("lbl_ost") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 14, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(3, 15, 1), "0"))

                    ' South row, row 4, layer 1. Columns 12, 13, 14 and 15 sit under HL - 1, HL -
                    ' 2, CL - 1 and CL - 2 in that order.
                    PrintLine(j, translate("lbl_Sued") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 14, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(4, 15, 1), "0"))

                    ' West row, row 5. A column added to one of these rows has to be added to all
                    ' five here, and to the matching rows in the format 36 worst-case layout.
                    PrintLine(j, translate("lbl_west") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 14, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(5, 15, 1), "0"))

                    ' Global row, row 6, is the last row in this layout that uses UnitkWh.
                    PrintLine(j, translate("lbl_global") + tb1 + _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 0, 1), 0, DaysPM(0)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 1, 1), 1, DaysPM(1)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 2, 1), 2, DaysPM(2)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 3, 1), 3, DaysPM(3)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 4, 1), 4, DaysPM(4)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 5, 1), 5, DaysPM(5)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 6, 1), 6, DaysPM(6)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 7, 1), 7, DaysPM(7)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 8, 1), 8, DaysPM(8)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 9, 1), 9, DaysPM(9)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 10, 1), 10, DaysPM(10)), "0") & tb1 & _
                         Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 11, 1), 11, DaysPM(11)), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 12, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 13, 1), "0") & tb1 & _
                         Format(globaldefinitions.phpp_array(6, 14, 1), "0") & tb1 & _
                                               Format(globaldefinitions.phpp_array(6, 15, 1), "0"))

                    ' The two empty fields fall under HL - 1 and HL - 2, which puts columns 14 and
                    ' 15 under CL - 1 and CL - 2. Dropping one tab would shift them under the
                    ' heating headings.
                    PrintLine(j, translate("lbl_taupunkt") & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 0, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 1, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 2, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 3, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 4, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 5, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 6, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 7, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 8, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 9, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 10, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 11, 1), 1) & tb1 & _
                                               tb1 & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 14, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(7, 15, 1), 1))

                    ' In formats 36 and 97 this row ends after the twelve months. The offset/index
                    ' fields that format 24 writes here are not part of this layout.
                    PrintLine(j, translate("lbl_himmelstemp") & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 0, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 1, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 2, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 3, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 4, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 5, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 6, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 7, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 8, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 9, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 10, 1), 1) & tb1 & _
                          KoTrm(globaldefinitions.phpp_array(8, 11, 1), 1))


                End If 'If formattyp = 36 Or formattyp = 97 Then

                ' This line is written for every formattyp. With a value other than 24, 36 or 97,
                ' the file therefore begins with it, followed by the legend and note lines.
                PrintLine(j, "")

                ' A phpp_type outside 1 to 3 leaves legendLine at its empty starting value, so a blank
                ' line is written in place of the heating legend.
                Select Case phpp_type
                    ' The three cases build the same two-part prefix and differ only in the last
                    ' translated label. A new phpp_type value needs its own Case both here and in
                    ' the repeated Select after the worst-case data.
                    Case 1
                        ' Case 1 ends with the lbl_phpp_sia text.
                        legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_sia")
                    Case 2
                        ' Case 2 ends with the lbl_phpp_extr text.
                        legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_extr")
                    Case 3
                        ' Case 3 ends with the lbl_phpp_mean text.
                        legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_mean")
                End Select

                ' This line is written whether or not a Case matched, so the number of lines in
                ' this section does not depend on phpp_type.
                PrintLine(j, legendLine)


                ' Format 36 writes no cooling-days legend line; every other format writes one.
                If formattyp <> 36 Then

                    ' -1 and 0 are the values CShort gives for True and False. Any other
                    ' phpp_means_hot matches neither case.
                    Select Case phpp_means_hot
                        ' -1 selects the lbl_meanval ending and 0 selects chk_Extrem; both share
                        ' the cooling-days prefix with the heating legend's lbl_means_extremes
                        ' label.
                        Case -1
                            legendLine = translate("lbl_cooling_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_meanval")
                        Case 0
                            ' After this assignment legendLine keeps the cooling text until the
                            ' next Select assigns it again.
                            legendLine = translate("lbl_cooling_days") & ": " & translate("lbl_means_extremes") & ": " & translate("chk_Extrem")
                    End Select

                    ' If phpp_means_hot is neither -1 nor 0, legendLine still holds the heating
                    ' legend built above, so that text is written a second time. If phpp_type also
                    ' matched no Case, the line is empty.
                    PrintLine(j, legendLine)

                End If

                ' Writes to the same open file number, so it must run before FileClose. Here it
                ' follows the legend lines of each block.
                AddInfo_phpp_monsave3(j)

                ' The worst-case block is skipped when STyp is 1 or 6 and always for format 97. So
                ' inside it, the formattyp = 97 tests never match and only format 36 reaches the
                ' second layout.
                If Not (globaldefinitions.STyp = 1 Or globaldefinitions.STyp = 6) And formattyp <> 97 Then

                    ' This blank line separates the notes written by AddInfo_phpp_monsave3 from
                    ' the worst-case title.
                    PrintLine(j, "")
                    ' The worst-case title is also written for a formattyp other than 24, 36 or
                    ' 97. Such a format then gets the title, the blank lines, the legends and a
                    ' second set of notes, but no data rows.
                    PrintLine(j, translate("lbl_worstcase"))

                    ' The format 24 worst-case block writes the same rows as the first format 24
                    ' block. Only the phpp_array reads switch to layer 0; the day counts, wind
                    ' speeds and label parameters stay the same.
                    If formattyp = 24 Then
                        ' The worst-case header reads name-side fields from layer 0 (coordinates,
                        ' altitude, temperature swing), so these can differ from the first block.
                        PrintLine(j, globaldefinitions.SName & tb1 & translate("lbl_GeoBreDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 1, 0), 3) & tb1 & _
                                  translate("lbl_GeoLaDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 3, 0), 3) & tb1 & translate("lbl_altNN") & tb1 & Format(globaldefinitions.phpp_array(0, 5, 0), "0") & tb1 & translate("lbl_tempschwankung") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 9, 0), 1) & tb1 & translate("lbl_Strahlungsdaten") & tb1 & _
                                  "kWh/(m2*Monat)" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2" & tb1 & "C, W/m2")


                        'monthly data
                        PrintLine(j, translate("lbl_Aussent") & tb1 & KoTrm(globaldefinitions.phpp_array(1, 0, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 1, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 2, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 3, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 4, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 5, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 6, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 7, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 8, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 9, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 10, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 11, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 12, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 13, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 14, 0), 1))

                        ' North row from layer 0. DaysPM has no layer index, so both blocks
                        ' convert their months with the same day counts.
                        PrintLine(j, translate("lbl_nord") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 14, 0), "0"))

                        ' East row, row 3, layer 0. Apart from the layer index, this line matches
                        ' its first-block counterpart field for field.
                        PrintLine(j, translate("lbl_ost") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 14, 0), "0"))

                        ' South row, row 4, layer 0. As in the first block, columns 12 to 14 are
                        ' formatted straight from the stored values, with no UnitkWh call.
                        PrintLine(j, translate("lbl_Sued") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 14, 0), "0"))

                        ' West row, row 5, layer 0, still in the 16-field format 24 layout with no
                        ' column 15.
                        PrintLine(j, translate("lbl_west") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 14, 0), "0"))

                        ' Global row, row 6, layer 0, is the last radiation row before the dew
                        ' point row.
                        PrintLine(j, translate("lbl_global") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 14, 0), "0"))


                        ' The day counts come from nr_cold_days and nr_hot_days, which have no
                        ' layer index, so this block shows the same numbers as the first one.
                        PrintLine(j, translate("lbl_taupunkt") & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 0, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 1, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 2, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 3, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 4, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 5, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 6, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 7, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 8, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 9, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 10, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(7, 11, 0), 1) & tb1 & _
              Format(globaldefinitions.nr_cold_days, "0") & "d" & tb1 & _
              Format(globaldefinitions.nr_cold_days, "0") & "d" & tb1 & _
              Format(globaldefinitions.nr_hot_days, "0") & "d")

                        ' Uses the sommon values from layer 0 with the same offset/index
                        ' arithmetic as the first block. The wind row that follows reads
                        ' WindSpeed, which has no layer index, so it matches the first block
                        ' exactly.
                        PrintLine(j, translate("lbl_himmelstemp") & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 0, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 1, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 2, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 3, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 4, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 5, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 6, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 7, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 8, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 9, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 10, 0), 1) & tb1 & _
              KoTrm(globaldefinitions.phpp_array(8, 11, 0), 1) & tb1 & _
              "w1: " & Format(sommonm3k - globaldefinitions.tnr(sommonm1k, globaldefinitions.sy(sommonm1k)) + 1, "0") & "/" & Format(sommonm1k, "0") & tb1 & _
              "w2: " & Format(sommonm3s - globaldefinitions.tnr(sommonm1s, globaldefinitions.sy(sommonm1s)) + 1, "0") & "/" & Format(sommonm1s, "0") & tb1 & _
              "s: " & Format(sommonm3w - globaldefinitions.tnr(sommonm1w, globaldefinitions.sy(sommonm1w)) + 1, "0") & "/" & Format(sommonm1w, "0"))

                        'other data
                        PrintLine(j, translate("chk_Windg") & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(0), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(1), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(2), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(3), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(4), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(5), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(6), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(7), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(8), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(9), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(10), 1) & tb1 & _
                                    KoTrm(globaldefinitions.WindSpeed(11), 1))

                        ' Unlike the first block, this row ends with the coldest-period minimum
                        ' and has no EN 12831:2006 field.
                        PrintLine(j, translate("lbl_heizgradstunden") & " (" & hdhcrit_low & "/" & hdhcrit_up & ")" & tb1 & _
                                    KoTrm(globaldefinitions.phpp_array(9, 0, 0), 0) & tb1 & _
                                    translate("lbl_KuehllastStunden") & " (" & globaldefinitions.cdhcrit & ")" & tb1 & _
                                    KoTrm(globaldefinitions.phpp_array(9, 2, 0), 0) & tb1 & _
                                    Format(Timeperiod_coldest, "0") & "-h Temperaturmin." & tb1 & _
                                    KoTrm(globaldefinitions.phpp_array(9, 3, 0), 1) & " °C")

                        ' The two percentages come from rows 9 and 10, column 4, layer 0. The
                        ' limit parameters appear only in the label, so both blocks print
                        ' identical label text around possibly different percentages.
                        PrintLine(j, translate("lbl_anteilNachtstunden") & " < " & Format(nighttimecooling_tempmax, "0") & " °C " & _
                                  translate("lbl_undAbsFeuchte") & " < " & Format(nighttimecooling_humidmax, "0") & " g/kg " & _
                                  translate("lbl_imSommer") & " " & tb1 & KoTrm(globaldefinitions.phpp_array(9, 4, 0), 1) & "%" & tb1 & _
                                  translate("lbl_anteilNachtstunden") & " < " & Format(nighttimecooling_tempmax, "0") & " °C " & _
                                  translate("lbl_undAbsFeuchte") & " > " & Format(nighttimecooling_humidmax, "0") & " g/kg " & _
                                  translate("lbl_imSommer") & " " & tb1 & KoTrm(globaldefinitions.phpp_array(10, 4, 0), 1) & "%")

                    End If 'If formattyp = 24 Then

                    ' Format 97 is excluded by the enclosing condition, so only format 36 gets
                    ' here.
                    If formattyp = 36 Or formattyp = 97 Then

                        ' The format 36 worst-case layout also opens with a blank line after the
                        ' title, as the first 36/97 layout does.
                        PrintLine(j, "")

                        ' " extreme conditions" is appended inside the source field, so the header
                        ' still has 17 fields and stays aligned with HL - 1 to CL - 2.
                        PrintLine(j, globaldefinitions.SName & tb1 & translate("lbl_GeoBreDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 1, 0), 3) & tb1 & _
                                  translate("lbl_GeoLaDeg") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 3, 0), 3) & tb1 & translate("lbl_altNN") & tb1 & Format(globaldefinitions.phpp_array(0, 5, 0), "0") & tb1 & _
                                  "Location" & tb1 & globaldefinitions.SName & tb1 & translate("lbl_tempschwankung") & tb1 & KoTrm(globaldefinitions.phpp_array(0, 9, 0), 1) & tb1 & _
                                  "Source" & tb1 & "Meteonorm version " & My.Application.Info.Version.ToString & " extreme conditions" & tb1 & "HL - 1" & tb1 & "HL - 2" & tb1 & "CL - 1" & tb1 & "CL - 2")

                        'monthly data
                        PrintLine(j, translate("lbl_Aussent") & tb1 & KoTrm(globaldefinitions.phpp_array(1, 0, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 1, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 2, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 3, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 4, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 5, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 6, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 7, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 8, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 9, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 10, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 11, 0), 1) & tb1 & _
                                  KoTrm(globaldefinitions.phpp_array(1, 12, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 13, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 14, 0), 1) & tb1 & KoTrm(globaldefinitions.phpp_array(1, 15, 0), 1))

                        ' North row from layer 0 in the 17-field layout, with column 15 written as
                        ' stored.
                        PrintLine(j, translate("lbl_nord") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(2, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 14, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(2, 15, 0), "0"))

                        ' East row, row 3, layer 0. Columns 12 to 15 line up under the HL and CL
                        ' headings of the header above.
                        PrintLine(j, translate("lbl_ost") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(3, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 14, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(3, 15, 0), "0"))

                        ' South row, row 4, layer 0. Only the layer index differs from the same
                        ' row in the first format 36 section.
                        PrintLine(j, translate("lbl_Sued") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(4, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 14, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(4, 15, 0), "0"))

                        ' West row, row 5, layer 0, still in the 17-field layout.
                        PrintLine(j, translate("lbl_west") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(5, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 14, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(5, 15, 0), "0"))

                        ' Global row, row 6, layer 0, closes the radiation rows of the format 36
                        ' worst-case section.
                        PrintLine(j, translate("lbl_global") + tb1 + _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 0, 0), 0, DaysPM(0)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 1, 0), 1, DaysPM(1)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 2, 0), 2, DaysPM(2)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 3, 0), 3, DaysPM(3)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 4, 0), 4, DaysPM(4)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 5, 0), 5, DaysPM(5)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 6, 0), 6, DaysPM(6)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 7, 0), 7, DaysPM(7)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 8, 0), 8, DaysPM(8)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 9, 0), 9, DaysPM(9)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 10, 0), 10, DaysPM(10)), "0") & tb1 & _
                             Format(MathHelpers.UnitkWh(globaldefinitions.phpp_array(6, 11, 0), 11, DaysPM(11)), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 12, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 13, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 14, 0), "0") & tb1 & _
                             Format(globaldefinitions.phpp_array(6, 15, 0), "0"))

                        ' As in the first block, the doubled tab keeps columns 14 and 15 under the
                        ' CL headings.
                        PrintLine(j, translate("lbl_taupunkt") & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 0, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 1, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 2, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 3, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 4, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 5, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 6, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 7, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 8, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 9, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 10, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 11, 0), 1) & tb1 & _
                                                  tb1 & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 14, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(7, 15, 0), 1))

                        ' As in the first format 36 section, this row ends after the twelve
                        ' months, so none of the sommon search results is written in format 36.
                        PrintLine(j, translate("lbl_himmelstemp") & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 0, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 1, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 2, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 3, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 4, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 5, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 6, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 7, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 8, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 9, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 10, 0), 1) & tb1 & _
                             KoTrm(globaldefinitions.phpp_array(8, 11, 0), 1))


                    End If 'If formattyp = 36 Or formattyp = 97 Then
                    ' This blank line separates the worst-case data from its legend, as after the
                    ' first block.
                    PrintLine(j, "")

                    ' The legend lines are repeated after the worst-case data, selected by the
                    ' same values as above.
                    Select Case phpp_type
                        ' In this second pass, a phpp_type that matches no Case leaves legendLine
                        ' with the last text assigned above. That is the cooling legend if one was
                        ' built, or the empty starting value otherwise, so the heating line here
                        ' need not be blank.
                        Case 1
                            ' Case 1 ends with the lbl_phpp_sia text, as in the first block.
                            legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_sia")
                        Case 2
                            ' Case 2 ends with the lbl_phpp_extr text, as in the first block.
                            legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_extr")
                        Case 3
                            ' Case 3 ends with the lbl_phpp_mean text, as in the first block.
                            legendLine = translate("lbl_heating_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_phpp_mean")
                    End Select

                    ' This line is written whether or not a Case matched, mirroring the first
                    ' block.
                    PrintLine(j, legendLine)

                    ' Format 36 again omits the cooling legend. Inside this block formattyp is 24,
                    ' 36 or an unrecognised value, because 97 never gets here.
                    If formattyp <> 36 Then

                        ' If phpp_means_hot matches neither case, the next PrintLine repeats
                        ' whatever legendLine holds, which here is the heating legend just
                        ' written.
                        Select Case phpp_means_hot
                            Case -1
                                ' This is the same mean-value ending as in the first block.
                                legendLine = translate("lbl_cooling_days") & ": " & translate("lbl_means_extremes") & ": " & translate("lbl_meanval")
                            Case 0
                                ' This is the same extreme ending as in the first block.
                                legendLine = translate("lbl_cooling_days") & ": " & translate("lbl_means_extremes") & ": " & translate("chk_Extrem")
                        End Select

                        ' This is the last legend line before the second set of notes.
                        PrintLine(j, legendLine)

                    End If 'If formattyp <> 36 Then


                    ' This second call puts the same notes after the worst-case legend.
                    AddInfo_phpp_monsave3(j)


                End If

                ' Format 97 ends with one extra header line and one value line. The values are
                ' read from column 0, layer 0, of rows 0 to 4. Format 97 never writes the
                ' worst-case block, so these layer-0 cells are printed only here.
                If formattyp = 97 Then
                    ' Format 97 skips the worst-case block, so these two lines come right after
                    ' the first notes. The labels are fixed text and do not pass through
                    ' translate.
                    PrintLine(j, "Nemetschek output:" & tb1 & "SkyTempForCL" & tb1 & "GtForAM" & tb1 & "HTForAM" & tb1 & "GTempForCL" & tb1 & "GTempForHL")
                    ' Rows 0, 3 and 4 are written with one decimal; rows 1 and 2 as whole numbers.
                    PrintLine(j, Format(globaldefinitions.phpp_array(0, 0, 0), "0.0") & tb1 & Format(globaldefinitions.phpp_array(1, 0, 0), "0") & tb1 & _
                              Format(globaldefinitions.phpp_array(2, 0, 0), "0") & tb1 & Format(globaldefinitions.phpp_array(3, 0, 0), "0.0") & tb1 & _
                              Format(globaldefinitions.phpp_array(4, 0, 0), "0.0"))
                End If

                ' This final blank line is written for every format before the optional credit
                ' line.
                PrintLine(j, "")

                ' Formats 24 and 36 end with a fixed attribution line after a blank line; format
                ' 97 does not.
                If formattyp = 24 Then
                    ' A spacer line so that the credit line stands apart from the data.
                    PrintLine(j, "")
                    ' This credit line belongs to format 24 only and is written verbatim, without
                    ' translate.
                    PrintLine(j, "Format developed together with Jane Roe/John Doe (www.planning-partner.example)")
                End If


                ' Format 36 has its own credit text. Format 97 and unrecognised formats end after
                ' the blank line above.
                If formattyp = 36 Then
                    PrintLine(j, "")
                    ' Like the other fixed strings in this method, this line is written verbatim
                    ' rather than through translate.
                    PrintLine(j, "Heating loads developed together with Jane Roe/John Doe (www.planning-partner.example); cooling loads developed together with Passivhaus Institut (www.passiv.de)")
                End If

            ' Closing here writes out the buffered lines. If an earlier PrintLine throws, the
            ' catch closes the file instead.
            FileClose(j)

        Catch ex As Exception

            ' The message is copied before FileClose, so the rethrown exception carries the
            ' original text. Callers receive a plain Exception with that message and no inner
            ' exception, not the original exception type.
            Dim temp_nr = ex.Message
            ' This closes the same file number that FileOpen used, which frees it for later
            ' FreeFile calls. Lines written before the failure stay in the file, so the caller
            ' finds a partial table in place of the previous contents.
            FileClose(j)

            ' The new Exception is created and thrown here, so its stack trace starts in this
            ' method and the original trace is not attached.
            Throw New Exception(temp_nr)


        End Try


    End Sub

End Module
