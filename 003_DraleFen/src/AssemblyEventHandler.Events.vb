Partial Public Class AssemblyEventHandler
    ''' <summary>
    ''' Wires five assembly events; NewSelectionNotify is not among them. iAssembly must already
    ''' hold the document.
    ''' </summary>
    Public Overrides Sub AttachEventHandlers()
        AddHandler iAssembly.DestroyNotify, AddressOf AssemblyDoc_DestroyNotify
        AddHandler iAssembly.ComponentStateChangeNotify, AddressOf AssemblyDoc_ComponentStateChangeNotify
        AddHandler iAssembly.ComponentStateChangeNotify2, AddressOf AssemblyDoc_ComponentStateChangeNotify2
        AddHandler iAssembly.ComponentVisualPropertiesChangeNotify, AddressOf AssemblyDoc_ComponentVisiblePropertiesChangeNotify
        AddHandler iAssembly.ComponentDisplayStateChangeNotify, AddressOf AssemblyDoc_ComponentDisplayStateChangeNotify
    End Sub

    ''' <summary>
    ''' Removes the same five delegates, then drops this handler's table entry, which is keyed on
    ''' iDocument.
    ''' </summary>
    Public Overrides Sub DetachEventHandlers()
        RemoveHandler iAssembly.DestroyNotify, AddressOf AssemblyDoc_DestroyNotify
        RemoveHandler iAssembly.ComponentStateChangeNotify, AddressOf AssemblyDoc_ComponentStateChangeNotify
        RemoveHandler iAssembly.ComponentStateChangeNotify2, AddressOf AssemblyDoc_ComponentStateChangeNotify2
        RemoveHandler iAssembly.ComponentVisualPropertiesChangeNotify, AddressOf AssemblyDoc_ComponentVisiblePropertiesChangeNotify
        RemoveHandler iAssembly.ComponentDisplayStateChangeNotify, AddressOf AssemblyDoc_ComponentDisplayStateChangeNotify
        userAddin.DetachModelEventHandler(iDocument)
        ' Cleared only after the removals, which still need the assembly reference; iDocument is
        ' left set.
        iAssembly = Nothing
    End Sub
End Class
