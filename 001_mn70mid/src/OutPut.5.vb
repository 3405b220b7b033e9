' Computes result values from module-level site data and a SQLite station table. The distance
' function looks up one station's coordinates by its number and returns its distance to the site
' held in latrad and lonrad, or -999 on any error. The sign routine turns a set of Boolean flags
' and StraMonIndex into the shared strings hor, hor1, hor2, hor3 and ms. The cooling-load routine
' splits the 365 days into two groups by solar declination against latitude. It then ranks each
' group by taday and writes the largest values among each group's twenty warmest days into
' rowX_low and rowX_hi, so taday, DayGkHel and tdday must be filled before it runs.
Imports System.Data.SQLite
Imports System.Drawing.Text
Imports mn7_dataconnection
Imports ModelData.globaldefinitions
Imports ModelData.Sonne
Imports mn70_mid.TST
Imports mn70_mid.Monat
Imports mn70_mid.OutPutGrid
Imports mn70_mid.sprache_dll
Imports mn70_mid.Today_Period

Partial Module OutPut
    'Ausgabe der Ergebnisse

    Public Function dist_wmo_site(NearestStation As String) As Single
        'Distanzberechnung WMO zu Site
        Try
            Dim latS As Single
            Dim longS As Single
            Dim sin_laenge_rad As Single
            Dim cos_laenge_rad As Single
            Dim sin_laenge_site_rad As Single
            Dim cos_laenge_site_rad As Single
            Dim sin_breite_rad As Single
            Dim cos_breite_rad As Single
            Dim sin_breite_site_rad As Single
            Dim cos_breite_site_rad As Single
            Dim Bestimmungsstring As String
            Dim conMS As Object

            ' The station number goes in as a parameter, and the reader exposes the snamedb, lat
            ' and lon columns.
            Bestimmungsstring = "SELECT * " & "FROM " & "mn70_stations " & "WHERE wmonr = @wmonr"
            conMS = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
            conMS.Open()

            'Datenbankabfrage vorbereiten
            Dim dbcommand As New SQLiteCommand(Bestimmungsstring, conMS)
            dbcommand.Parameters.AddWithValue("@wmonr", NearestStation)
            Dim dbreader As SQLiteDataReader = dbcommand.ExecuteReader
            ' If several rows match, the last one read supplies lat and lon; if none match, latS
            ' and longS stay 0, so the distance is measured to latitude 0, longitude 0.
            While dbreader.Read
                Dim wmostation As String = dbreader.Item("snamedb")
                latS = dbreader.Item("lat")
                longS = dbreader.Item("lon")
            End While

            ' The products below build unit vectors on the sphere for station and site.
            sin_laenge_rad = Math.Sin(longS * 0.01745329)
            cos_laenge_rad = Math.Cos(longS * 0.01745329)
            sin_laenge_site_rad = Math.Sin(lonrad)
            cos_laenge_site_rad = Math.Cos(lonrad)

            sin_breite_rad = Math.Sin(latS * 0.01745329)
            cos_breite_rad = Math.Cos(latS * 0.01745329)
            sin_breite_site_rad = Math.Sin(latrad)
            cos_breite_site_rad = Math.Cos(latrad)

            'Argument unter Wurzel des Seitenkosinussatzes
            Dim arg1 As Single = Math.Sqrt((cos_breite_rad * sin_laenge_rad - cos_breite_site_rad * sin_laenge_site_rad) ^ 2 + (cos_breite_rad * cos_laenge_rad - cos_breite_site_rad * cos_laenge_site_rad) ^ 2 + (sin_breite_rad - sin_breite_site_rad) ^ 2)

            ' arg1 is the straight chord between the two unit vectors, and 2·asin(chord/2) turns
            ' it into the central angle; for example, two points on the equator 1° apart give a
            ' chord of about 0.01745 and the same angle, so the result is about 0.01745 × 6378 ≈
            ' 111.3.
            Dim bog As Single = 2 * Math.Asin(arg1 / 2)
            If bog < 0 Then
                bog = -bog
            End If
            ' An angle above π/2 has π/2 subtracted, so the angle that is scaled never exceeds
            ' π/2.
            If bog > Math.PI / 2 Then
                bog = bog - Math.PI / 2
            End If

            ' Squaring the scaled angle and then taking the root yields its absolute value.
            dist_wmo_site = Math.Sqrt((bog * 6378) ^ 2)
            conMS.Close()
        Catch ex As Exception
            Dim fehlermeldung As String = ex.Message
            ' Any failure, such as in opening, querying or converting a column, makes -999 the
            ' result, and the message is kept only in a local.
            dist_wmo_site = -999
        End Try
    End Function
    ''' <summary>
    ''' Derives the shared strings used in the calculation expressions from the flags SHF, SHHF,
    ''' SHHIF and GhMaxF and from StraMonIndex.
    ''' </summary>
    Public Sub SetBeginEndSign()
        'Festlegung der Vorzeichen in den Berechnungsausdrücken
        If SHF Or (SHHF And Not SHHIF And Not GhMaxF) Then
            hor = "hor"
        Else
            If GhMaxF Then
                hor = "max"
            Else
                hor = ""
            End If
        End If

        ' hor1 follows the same rule without SHF, so SHF set on its own leaves hor1 empty while
        ' hor becomes "hor".
        If SHHF And Not SHHIF And Not GhMaxF Then
            hor1 = "hor"
        Else
            If GhMaxF Then
                hor1 = "max"
            Else
                hor1 = ""
            End If
        End If
        ' hor2 and hor3 mirror hor1 and hor: "max" becomes "min", and any other value is copied
        ' unchanged.
        If hor1 = "max" Then
            hor2 = "min"
        Else
            hor2 = hor1
        End If
        If hor = "max" Then
            hor3 = "min"
        Else
            hor3 = hor
        End If

        ' ms is "H_" only for StraMonIndex 1 or 4; every other value, including 0, gives "G_".
        If StraMonIndex = 1 Or StraMonIndex = 4 Then
            ms = "H_"
        Else
            ms = "G_"
        End If

    End Sub
    ''' <summary>
    ''' Ranks the days of the year by taday within two groups chosen by solar declination, then
    ''' records, per quantity, the largest value found among each group's twenty warmest days.
    ''' </summary>
    Public Sub calc_phpp8_cooling_loads()
        Dim decli As Single
        Dim ttaday(364) As Single
        Dim ttaday_1(364) As Single
        Dim ttaday_2(364) As Single
        Dim ttaday_3(364) As Single
        Dim ttaday_index(364) As Short
        Dim ttaday_index_1(364) As Short
        Dim i As Short
        Dim cv_full As Short
        Dim cv_0 As Short

        cv_full = 0
        cv_0 = 0

        ' dofy is shared module state; it is reset here and runs from 0 to 364, serving both as
        ' the array index and as the day passed to get_declination.
        dofy = 0
        Do
            ' get_declination returns radians, and 57.29577951 is 180/π, giving degrees that can
            ' be compared with latitude.
            decli = get_declination(latitude, longitude, altitude, IZZone, IZRM, yearx, dofy) * 57.29577951
            ' North of 10° latitude a day goes to ttaday when its declination exceeds 10°; at
            ' latitudes above -10° up to exactly 10° it goes there when the declination exceeds
            ' the latitude; south of that when the declination is below -10°. All other days go to
            ' ttaday_1. For example, at latitude 47 a day with declination 15° lands in ttaday.
            If latitude > 10 Then
                If decli > 10 Then
                    ' Each day is written to only one of the two arrays; its slot in the other
                    ' stays 0, and those zeros take part in the later sorts.
                    ttaday(dofy) = taday(dofy)
                    cv_full = cv_full + 1
                Else
                    ttaday_1(dofy) = taday(dofy)
                    cv_0 = cv_0 + 1
                End If
            Else
                If latitude > -10 Then
                    If decli > latitude Then
                        ttaday(dofy) = taday(dofy)
                        cv_full = cv_full + 1
                    Else
                        ttaday_1(dofy) = taday(dofy)
                        cv_0 = cv_0 + 1
                    End If
                Else
                    If decli < -10 Then
                        ttaday(dofy) = taday(dofy)
                        cv_full = cv_full + 1
                    Else
                        ttaday_1(dofy) = taday(dofy)
                        cv_0 = cv_0 + 1
                    End If
                End If
            End If
            dofy = dofy + 1
        Loop While dofy <= 364

        'Array initialisieren
        dofy = 0
        ' The index arrays start as 0..364 so that, after the paired sorts, they list day numbers
        ' in ascending temperature order.
        Do
            ttaday_index(dofy) = dofy
            ttaday_index_1(dofy) = dofy
            dofy = dofy + 1
        Loop While dofy <= 364

        'Array kopieren
        Array.Copy(ttaday, ttaday_2, 365)

        'Sortierung der Temperaturen von kleinstem bis grösstem Wert
        'entsprechende Anpassung des Index-Arrays erforderlich
        Array.Sort(ttaday_2, ttaday_index)

        'Array kopieren
        Array.Copy(ttaday_1, ttaday_3, 365)

        'Sortierung der Temperaturen von kleinstem bis grösstem Wert
        'entsprechende Anpassung des Index-Arrays erforderlich
        Array.Sort(ttaday_3, ttaday_index_1)

        'Mögliche Kühllastangabe vorgeben
        rowX_low(0) = ttaday_3(364)
        ' After the ascending sorts, position 364 holds each group's highest temperature; if every
        ' temperature in a group is below 0, the 0 of an unassigned day ends up on top instead.
        rowX_hi(0) = ttaday_2(364)

        'Füllung der Arraywerte für erforderlich Kühllast, was die Ausgabe im Diagramm unten rechts bestimmt
        rowX_low(1) = -100
        ' -100 is the starting value for the running maximum, so any larger value replaces it.
        rowX_hi(1) = -100
        ' Walks sorted positions 364 down to 345, the twenty highest temperatures in each group,
        ' and keeps the largest DayGkHel value with first index 4. Array.Sort does not keep a
        ' fixed order among equal keys, so among tied temperatures, such as the unassigned zeros,
        ' the days taken are not fixed.
        i = 0
        Do
            ' rowX_lowA and rowX_hiA keep only the twenty values from the last of these loops,
            ' since each loop overwrites them.
            rowX_lowA(i) = DayGkHel(4, ttaday_index_1(364 - i))
            rowX_hiA(i) = DayGkHel(4, ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(1) Then rowX_low(1) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(1) Then rowX_hi(1) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

        ' The same twenty-day maximum is taken for DayGkHel first index 1; rows 3, 4 and 5 below
        ' use first indices 2, 3 and 0 in the same way.
        rowX_low(2) = -100
        rowX_hi(2) = -100
        i = 0
        Do
            rowX_lowA(i) = DayGkHel(1, ttaday_index_1(364 - i))
            rowX_hiA(i) = DayGkHel(1, ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(2) Then rowX_low(2) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(2) Then rowX_hi(2) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

        rowX_low(3) = -100
        rowX_hi(3) = -100
        i = 0
        Do
            rowX_lowA(i) = DayGkHel(2, ttaday_index_1(364 - i))
            rowX_hiA(i) = DayGkHel(2, ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(3) Then rowX_low(3) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(3) Then rowX_hi(3) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

        rowX_low(4) = -100
        rowX_hi(4) = -100
        i = 0
        Do
            rowX_lowA(i) = DayGkHel(3, ttaday_index_1(364 - i))
            rowX_hiA(i) = DayGkHel(3, ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(4) Then rowX_low(4) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(4) Then rowX_hi(4) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

        rowX_low(5) = -100
        rowX_hi(5) = -100
        i = 0
        Do
            rowX_lowA(i) = DayGkHel(0, ttaday_index_1(364 - i))
            rowX_hiA(i) = DayGkHel(0, ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(5) Then rowX_low(5) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(5) Then rowX_hi(5) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

        rowX_low(6) = -100
        rowX_hi(6) = -100
        i = 0
        Do
            ' Row 6 applies the same maximum to tdday instead of DayGkHel.
            rowX_lowA(i) = tdday(ttaday_index_1(364 - i))
            rowX_hiA(i) = tdday(ttaday_index(364 - i))
            If rowX_lowA(i) > rowX_low(6) Then rowX_low(6) = rowX_lowA(i)
            If rowX_hiA(i) > rowX_hi(6) Then rowX_hi(6) = rowX_hiA(i)
            i = i + 1
        Loop While i <= 19

    End Sub

End Module
