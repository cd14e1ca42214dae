Imports SolidWorks.Interop.sldworks
''' <summary>
''' Base of the part, assembly and drawing handlers that the add-in keeps per open document.
''' </summary>
Public MustInherit Class clsDocumentEventHandler
    Protected userAddin As clsDraleFenAddin
    Protected iDocument As ModelDoc2
    Protected iSwApp As SldWorks

    Public MustOverride Function Init(ByVal sw As SldWorks, ByVal addin As clsDraleFenAddin, ByVal model As ModelDoc2) As Boolean
    Public MustOverride Sub AttachEventHandlers()
    ''' <summary>
    ''' Unhooks the document's events and removes this handler from the add-in's table.
    ''' </summary>
    Public MustOverride Sub DetachEventHandlers()

    ''' <summary>
    ''' No model-view events are handled, so there are no views to connect.
    ''' </summary>
    Public Sub ConnectModelViews()
    End Sub
End Class
