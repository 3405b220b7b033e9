' TEMPORARY: replaced by the real writers (output job).
Partial Module OutPut3
    Public Sub UserMonSave(ParamArray args() As Object)
    End Sub
    Public Sub output_bravarex_monsave(ParamArray args() As Object)
    End Sub
    Public Sub PvsystOutMon(ParamArray args() As Object)
    End Sub
End Module
