' Translates interface texts through the shared TranslationManager and a SQLite text table.
' Menue_Bezeichnung rewrites its ByRef argument in place and is the common step for the other
' routines. translate returns the result for a value passed ByVal, translateX additionally
' replaces the degree sign and certain accented letters, and Monatsname_X uses it to fill monname.
' CtrlBeschriftung instead reads a control's text for the current Language straight from the
' database.
Imports System.Data.SQLite
Imports mn7_dataconnection
Imports ModelData.globaldefinitions
Imports SelratorGUI.Translation

Module Sprache_dll
    '-------übersetzt alle Programm- und Kalkulationsbildschirme ins gewählte Language----------------
    '-------die englischen Begriffe ersetzen die entsprechenden deutschen VB-Label -----------------
    Public Sub Menue_Bezeichnung(ByRef Men_Bezeichnung As String)
        ' The input text serves as the lookup key and is overwritten with the translation, so a
        ' caller that still needs the key must copy it first.
        Men_Bezeichnung = TranslationManager.Instance.TranslateFromVbLabel(Men_Bezeichnung)
    End Sub
    ''' <summary>
    ''' Because tempstring is ByVal, the caller's string is left unchanged and only the returned
    ''' value carries the translation.
    ''' </summary>
    Public Function translate(ByVal tempstring As String) As String
        Menue_Bezeichnung(tempstring)
        translate = tempstring
    End Function
    ''' <summary>
    ''' Translates first, then replaces each ° with a space and the lowercase letters ä, à, ö, ò, ó,
    ''' ü, é and è with their base letters, while uppercase forms stay as they are; for example, a
    ''' translated "Zürich °C" comes back as "Zurich  C".
    ''' </summary>
    Public Function translateX(ByVal tempstring As String) As String
        Dim pos As Short
        Menue_Bezeichnung(tempstring)
        ' InStr is 1-based and returns 0 when the character is absent; Left takes the pos-1
        ' characters before the match and Right everything after it, so each pass removes the
        ' first remaining occurrence until none are left.
        pos = InStr(tempstring, "°")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + " " + temp2
            pos = InStr(temp3, "°")
            tempstring = temp3
        End While
        ' Every character gets the same splice loop, and their order does not matter because no
        ' replacement letter is one of the searched characters.
        pos = InStr(tempstring, "ä")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "a" + temp2
            pos = InStr(temp3, "ä")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "ö")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "o" + temp2
            pos = InStr(temp3, "ö")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "ü")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "u" + temp2
            pos = InStr(temp3, "ü")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "à")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "a" + temp2
            pos = InStr(temp3, "à")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "é")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "e" + temp2
            pos = InStr(temp3, "é")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "è")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "e" + temp2
            pos = InStr(temp3, "è")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "ò")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "o" + temp2
            pos = InStr(temp3, "ò")
            tempstring = temp3
        End While
        pos = InStr(tempstring, "ó")
        While pos > 0
            Dim temp1 = Left(tempstring, pos - 1)
            Dim temp2 As String = Right(tempstring, Len(tempstring) - pos)
            Dim temp3 = temp1 + "o" + temp2
            pos = InStr(temp3, "ó")
            tempstring = temp3
        End While
        translateX = tempstring
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns Object; the value is the stored text, or "" if
    ''' any step throws.
    ''' </summary>
    Public Function CtrlBeschriftung(ByVal CtrlTagKey As String)
        'durchsucht die Datenbank nach dem Text, gefiltert nach Sprache und Control-Name
        Dim conMS As Object = SQLiteMNConnectionFactory.Meteonorm7Connection(datadir)
        CtrlBeschriftung = ""
        Try
            ' Language is joined into the SQL text, while the control key goes in as a parameter;
            ' the two tables are linked through BESCHRELEMENT_FS = BESCHRELEMENT_ID.
            Dim Bestimmungsstring As String = "SELECT S.SYSTEMBESCHR FROM SYSTEMBESCHR S, BESCHRELEMENT B WHERE S.SPRACHTYP_FS = " & Language
            Bestimmungsstring = Bestimmungsstring & " AND S.BESCHRELEMENT_FS = B.BESCHRELEMENT_ID AND B.BESCHRELEMENTNAME = @ctrltagkey"
            conMS.Open()
            Using dbcommand_Systembeschr As New SQLiteCommand(Bestimmungsstring, conMS)
                dbcommand_Systembeschr.Parameters.AddWithValue("@ctrltagkey", CtrlTagKey)
                Using dbreader_Systembeschr As SQLiteDataReader = dbcommand_Systembeschr.ExecuteReader
                    ' Only the first matching row is read, and further rows for the same key and
                    ' language are ignored.
                    dbreader_Systembeschr.Read()
                    CtrlBeschriftung = (dbreader_Systembeschr.Item("Systembeschr"))
                End Using
            End Using
            conMS.Close()
            Exit Function

        Catch ex As Exception
            conMS.Close()
        End Try

    End Function
    ''' <summary>
    ''' Fills monname(0) to monname(11) from the keys lbl_Col1_0 to lbl_Col1_11, monname(12) from
    ''' lbl_Col1F and monname(13) from lbl_Col1H, each passed through Menue_Bezeichnung, so monname
    ''' must have at least 14 slots and ends up holding translated texts.
    ''' </summary>
    Public Sub Monatsname_X()
        'Alle Gridausgaben Beschriftung in der jeweiligen Sprache
        Dim txt As String
        txt = "lbl_Col1H"
        Menue_Bezeichnung(txt)
        monname(13) = txt
        Dim i As Short
        i = 0
        Do
            ' The key is rebuilt on each pass because Menue_Bezeichnung overwrites txt with the
            ' translation.
            txt = "lbl_Col1_" + CStr(i)
            Menue_Bezeichnung(txt)
            monname(i) = txt
            i = i + 1
        Loop While i <= 11
        txt = "lbl_Col1F"
        Menue_Bezeichnung(txt)
        monname(12) = txt
    End Sub
End Module
