Module mdlConstants
    ''' <summary>
    ''' Compare argument for Split, so splitting ignores case.
    ''' </summary>
    Public Const vbText As CompareMethod = CompareMethod.Text
End Module
