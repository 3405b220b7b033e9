Partial Module OutPut3

    ''' <summary>
    ''' Solar elevation (rad) of the writers' current time step. Declared in the module so that
    ''' the bare name means this variable and not the function Sonne.hs, which several files
    ''' import together with globaldefinitions.
    ''' </summary>
    Friend hs As Single

End Module
