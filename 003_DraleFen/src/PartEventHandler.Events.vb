Partial Public Class PartEventHandler
    ''' <summary>
    ''' iPart must already hold the document when its two events are wired.
    ''' </summary>
    Public Overrides Sub AttachEventHandlers()
        AddHandler iPart.DestroyNotify, AddressOf PartDoc_DestroyNotify
        AddHandler iPart.NewSelectionNotify, AddressOf PartDoc_NewSelectionNotify
    End Sub

    Public Overrides Sub DetachEventHandlers()
        RemoveHandler iPart.DestroyNotify, AddressOf PartDoc_DestroyNotify
        RemoveHandler iPart.NewSelectionNotify, AddressOf PartDoc_NewSelectionNotify
        ' The table entry is keyed on iDocument; iPart is cleared only after the removals.
        userAddin.DetachModelEventHandler(iDocument)
        iPart = Nothing
    End Sub
End Class
