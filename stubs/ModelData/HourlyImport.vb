' Stand-in for the core model library's reader of hourly import files (the file part 005 passes
' as CalculationSettings.HourlyImportFilename, e.g. the .tsv it stores from the time-series
' service). The real file format is not visible in the callers; this reader takes the plain form
' that part 005 stores:
'   year=2009;month=1;qa_gh_h=...        optional first line of key=value pairs (month = first month)
'   gh<TAB>ta<TAB>...                     column names: gh, dh, ta, td, rh, ff, dd, rr, p (others ignored)
'   512.3<TAB>12.1<TAB>...                one line per hour from the first hour of that month on
' Columns may be separated by tabs, semicolons or commas; numbers use a decimal point; -999, -998
' or an empty field mark a missing value, which the model then fills.
Imports System.Globalization

Friend Class HourlyImport

    Private Shared ReadOnly Names() As String = {"gh", "dh", "ta", "td", "rh", "ff", "dd", "rr", "p"}
    Private ReadOnly values As New Dictionary(Of String, Double(,))

    ''' <summary>Reads the file for a year of nDays days; Nothing when it is missing or holds no hourly values.</summary>
    Friend Shared Function Read(path As String, nDays As Integer) As HourlyImport
        Dim lines() As String
        Try
            lines = System.IO.File.ReadAllLines(path)
        Catch ex As Exception
            Return Nothing
        End Try
        Dim result As New HourlyImport
        Dim startMonth = 1, columns As String() = Nothing, row = 0
        Dim separators() As Char = {ControlChars.Tab, ";"c, ","c}
        For Each line In lines
            If line.Trim().Length = 0 Then Continue For
            If columns Is Nothing Then
                If line.Contains("=") Then
                    For Each pair In line.Split(";"c)
                        Dim kv = pair.Split("="c)
                        Dim m As Integer
                        If kv.Length = 2 AndAlso kv(0).Trim().ToLowerInvariant() = "month" AndAlso Integer.TryParse(kv(1).Trim(), m) AndAlso m >= 1 AndAlso m <= 12 Then startMonth = m
                    Next
                    Continue For
                End If
                Dim fields = line.Split(separators).Select(Function(f) f.Trim().ToLowerInvariant()).ToArray()
                If fields.Any(Function(f) Names.Contains(f)) Then
                    columns = fields
                    For Each f In fields.Where(Function(x) Names.Contains(x))
                        result.values(f) = New Double(nDays - 1, 23) {}
                    Next
                    For Each a In result.values.Values
                        For i = 0 To a.GetUpperBound(0)
                            For h = 0 To 23
                                a(i, h) = Double.NaN
                            Next
                        Next
                    Next
                End If
                Continue For
            End If
            Dim hour = (SyntheticYear.MonthStart(startMonth - 1) * 24 + row) Mod (nDays * 24)
            If row >= nDays * 24 Then Exit For
            Dim parts = line.Split(separators)
            For c = 0 To Math.Min(parts.Length, columns.Length) - 1
                Dim v As Double
                If result.values.ContainsKey(columns(c)) AndAlso Double.TryParse(parts(c).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v) AndAlso v > -997 Then
                    result.values(columns(c))(hour \ 24, hour Mod 24) = v
                End If
            Next
            row += 1
        Next
        If columns Is Nothing Or row = 0 Or result.values.Count = 0 Then Return Nothing
        Return result
    End Function

    Friend Function Has(name As String) As Boolean
        Return values.ContainsKey(name)
    End Function

    ''' <summary>The imported value of hour h of day d, or NaN where the file has none.</summary>
    Friend Function Value(name As String, d As Integer, h As Integer) As Double
        Dim a As Double(,) = Nothing
        If Not values.TryGetValue(name, a) Then Return Double.NaN
        Return a(d, h)
    End Function

End Class
