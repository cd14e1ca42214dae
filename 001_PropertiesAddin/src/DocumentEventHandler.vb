Imports SolidWorks.Interop.sldworks

''' <summary>
''' Base of the part, assembly and drawing handlers: holds the document and wires its notify events
''' to the handler's XxxDoc_ functions.
''' </summary>
Public MustInherit Class DocumentEventHandler

    ''' <summary>
    ''' Add-in that owns the table entry for this document; DetachEventHandlers asks it to drop the
    ''' entry.
    ''' </summary>
    Protected userAddin As clsPropertiesAddin
    ''' <summary>
    ''' Must be a document of the type that matches the handler's subtype, because
    ''' AttachEventHandlers and DetachEventHandlers convert it to PartDoc, AssemblyDoc or
    ''' DrawingDoc.
    ''' </summary>
    Protected iDocument As ModelDoc2
    ''' <summary>
    ''' Kept so DetachEventHandlers can pass it back to Init.
    ''' </summary>
    Protected iSwApp As SldWorks

    ''' <summary>
    ''' Must store the model in iDocument before AttachEventHandlers runs; DetachEventHandlers calls
    ''' it again with Nothing as the model.
    ''' </summary>
    Public MustOverride Function Init(ByVal sw As SldWorks, ByVal addin As clsPropertiesAddin, ByVal model As ModelDoc2) As Boolean

    ''' <summary>
    ''' The branch is chosen by the runtime subtype of Me. Assembly handlers get six events, part
    ''' and drawing handlers two. The add-in calls this once per document, after Init; a second call
    ''' would register every delegate again.
    ''' </summary>
    Public Sub AttachEventHandlers()
        If TypeOf Me Is PartEventHandler Then
            Dim h As PartEventHandler = Me, d As PartDoc = iDocument
            AddHandler d.DestroyNotify, AddressOf h.PartDoc_DestroyNotify
            AddHandler d.NewSelectionNotify, AddressOf h.PartDoc_NewSelectionNotify
        ElseIf TypeOf Me Is AssemblyEventHandler Then
            Dim h As AssemblyEventHandler = Me, d As AssemblyDoc = iDocument
            AddHandler d.DestroyNotify, AddressOf h.AssemblyDoc_DestroyNotify
            AddHandler d.NewSelectionNotify, AddressOf h.AssemblyDoc_NewSelectionNotify
            AddHandler d.ComponentStateChangeNotify, AddressOf h.AssemblyDoc_ComponentStateChangeNotify
            AddHandler d.ComponentStateChangeNotify2, AddressOf h.AssemblyDoc_ComponentStateChangeNotify2
            AddHandler d.ComponentVisualPropertiesChangeNotify, AddressOf h.AssemblyDoc_ComponentVisiblePropertiesChangeNotify
            AddHandler d.ComponentDisplayStateChangeNotify, AddressOf h.AssemblyDoc_ComponentDisplayStateChangeNotify
        Else
            Dim h As DrawingEventHandler = Me, d As DrawingDoc = iDocument
            AddHandler d.DestroyNotify, AddressOf h.DrawingDoc_DestroyNotify
            AddHandler d.NewSelectionNotify, AddressOf h.DrawingDoc_NewSelectionNotify
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AttachEventHandlers branch for branch. RemoveHandler with AddressOf of the same
    ''' method on the same instance matches the delegate that was added.
    ''' </summary>
    Public Sub DetachEventHandlers()
        If TypeOf Me Is PartEventHandler Then
            Dim h As PartEventHandler = Me, d As PartDoc = iDocument
            RemoveHandler d.DestroyNotify, AddressOf h.PartDoc_DestroyNotify
            RemoveHandler d.NewSelectionNotify, AddressOf h.PartDoc_NewSelectionNotify
        ElseIf TypeOf Me Is AssemblyEventHandler Then
            Dim h As AssemblyEventHandler = Me, d As AssemblyDoc = iDocument
            RemoveHandler d.DestroyNotify, AddressOf h.AssemblyDoc_DestroyNotify
            RemoveHandler d.NewSelectionNotify, AddressOf h.AssemblyDoc_NewSelectionNotify
            RemoveHandler d.ComponentStateChangeNotify, AddressOf h.AssemblyDoc_ComponentStateChangeNotify
            RemoveHandler d.ComponentStateChangeNotify2, AddressOf h.AssemblyDoc_ComponentStateChangeNotify2
            RemoveHandler d.ComponentVisualPropertiesChangeNotify, AddressOf h.AssemblyDoc_ComponentVisiblePropertiesChangeNotify
            RemoveHandler d.ComponentDisplayStateChangeNotify, AddressOf h.AssemblyDoc_ComponentDisplayStateChangeNotify
        Else
            Dim h As DrawingEventHandler = Me, d As DrawingDoc = iDocument
            RemoveHandler d.DestroyNotify, AddressOf h.DrawingDoc_DestroyNotify
            RemoveHandler d.NewSelectionNotify, AddressOf h.DrawingDoc_NewSelectionNotify
        End If
        ' After this the add-in no longer knows the document, so if it is still open, the next
        ' document notification attaches a fresh handler to it.
        userAddin.DetachModelEventHandler(iDocument)
        ' With no document Init empties the WithEvents field, which unhooks the Handles events.
        Init(iSwApp, userAddin, Nothing)
    End Sub

    ''' <summary>
    ''' No model-view events are handled; called again for documents already known.
    ''' </summary>
    Public Sub ConnectModelViews()
    End Sub

End Class
