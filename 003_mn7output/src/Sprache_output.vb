' Turns label keys into display text through TranslationManager.Instance.TranslateFromVbLabel.
' Menue_Bezeichnung does the lookup in place on a ByRef string. translate and CtrlBeschriftung
' wrap that lookup so they return the result without changing the caller's variable, and
' translateX also flattens the degree sign and some accented letters. Monatsname_X uses the same
' lookup to fill the shared monname array that the output routines use as row and header labels.
Imports ModelData
Imports SelratorGUI.Translation

Module Sprache_output

#Region "Translation"

    ''' <summary>
    ''' Overwrites the caller's variable, so the key passed in is no longer available after the
    ''' call.
    ''' </summary>
    Public Sub Menue_Bezeichnung(ByRef Men_Bezeichnung As String)
        Men_Bezeichnung = TranslationManager.Instance.TranslateFromVbLabel(Men_Bezeichnung)
    End Sub

    ''' <summary>
    ''' The parameter is ByVal, so the caller's key is left unchanged and only the returned string
    ''' holds the translation.
    ''' </summary>
    Public Function translate(ByVal tempstring As String) As String

        Menue_Bezeichnung(tempstring)

        Return tempstring

    End Function

    ''' <summary>
    ''' Each loop replaces the first match and then searches again until InStr returns 0. The Binary
    ''' compare means only these exact lowercase forms are replaced, and capitals such as É remain.
    ''' For "Température", é is at position 5, so Left 4 = "Temp" plus "e" plus Right 6 = "rature"
    ''' gives "Temperature".
    ''' </summary>
    Public Function translateX(ByVal tempstring As String) As String

        Dim hbreak As Short

        Menue_Bezeichnung(tempstring)
        ' Each degree sign becomes a space, so "°C" becomes " C". Every replacement is one
        ' character for one, so the length never changes.
        hbreak = CShort(InStr(tempstring, "°", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & " " & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "°", CompareMethod.Binary))
            tempstring = newstring
        Loop

        ' Maps ä to a. The loops that follow map ö to o, ü to u, à to a, é and è to e, and ò and ó
        ' to o.
        hbreak = CShort(InStr(tempstring, "ä", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "a" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "ä", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "ö", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "o" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "ö", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "ü", CompareMethod.Binary))
        Do While hbreak > 0

            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "u" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "ü", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "à", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "a" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "à", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "é", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "e" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "é", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "è", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "e" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "è", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "ò", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "o" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "ò", CompareMethod.Binary))
            tempstring = newstring
        Loop

        hbreak = CShort(InStr(tempstring, "ó", CompareMethod.Binary))
        Do While hbreak > 0
            Dim newstring As String
            newstring = Left(tempstring, hbreak - 1) & "o" & Right(tempstring, Len(tempstring) - hbreak)
            hbreak = CShort(InStr(newstring, "ó", CompareMethod.Binary))
            tempstring = newstring
        Loop

        Return tempstring

    End Function

    ''' <summary>
    ''' Returns the same result as translate, but typed as Object.
    ''' </summary>
    Public Function CtrlBeschriftung(ByVal CtrlTagKey As String) As Object
        Menue_Bezeichnung(CtrlTagKey)
        Return CtrlTagKey
    End Function

    ''' <summary>
    ''' monname needs at least 14 slots. Slot 13 holds the column header, slots 0 to 11 hold the
    ''' rows keyed lbl_Col1_0 to lbl_Col1_11, and slot 12 holds the final row keyed lbl_Col1F.
    ''' </summary>
    Public Sub Monatsname_X()
        Dim i As Short
        Dim mname As String = "lbl_Col1H"
        Menue_Bezeichnung(mname)
        globaldefinitions.monname(13) = mname

        For i = 0 To 11
            ' CStr(i) builds the keys lbl_Col1_0 through lbl_Col1_11 with no zero padding, so
            ' lbl_Col1_10 follows lbl_Col1_9.
            mname = "lbl_Col1_" & CStr(i)
            Menue_Bezeichnung(mname)
            globaldefinitions.monname(i) = mname
        Next
        mname = "lbl_Col1F"
        Menue_Bezeichnung(mname)
        globaldefinitions.monname(12) = mname
    End Sub

#End Region

End Module
