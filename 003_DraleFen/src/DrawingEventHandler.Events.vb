Partial Public Class DrawingEventHandler
    ''' <summary>
    ''' iDrawing must already hold the document when the two events are wired.
    ''' </summary>
    Public Overrides Sub AttachEventHandlers()
        AddHandler iDrawing.DestroyNotify, AddressOf DrawingDoc_DestroyNotify
        AddHandler iDrawing.NewSelectionNotify, AddressOf DrawingDoc_NewSelectionNotify
    End Sub

    Public Overrides Sub DetachEventHandlers()
        RemoveHandler iDrawing.DestroyNotify, AddressOf DrawingDoc_DestroyNotify
        RemoveHandler iDrawing.NewSelectionNotify, AddressOf DrawingDoc_NewSelectionNotify
        ' The table entry is keyed on iDocument, not iDrawing, which is cleared after this.
        userAddin.DetachModelEventHandler(iDocument)
        iDrawing = Nothing
    End Sub
End Class
