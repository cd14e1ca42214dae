Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
''' <summary>
''' Handler of the pipe and twisted pair pages; the page that creates it sets its own field.
''' </summary>
Public Class clsPropManager
    Implements PropertyManagerPage2Handler

    Public myPipePage As clsPipePage
    Public myTwistedPairPage As clsTwistedPairPage

    ''' <summary>
    ''' On OK the values are read now, while the page's selections still exist.
    ''' </summary>
    Public Sub OnClose(ByVal Reason As Integer) Implements PropertyManagerPage2Handler.OnClose
        If Reason <> swPropertyManagerPageCloseReasons_e.swPropertyManagerPageClose_Okay Then Exit Sub
        If Not myPipePage Is Nothing Then myPipePage.isReady = myPipePage.CheckValues()
        If Not myTwistedPairPage Is Nothing Then myTwistedPairPage.isReady = myTwistedPairPage.CheckValues()
    End Sub

    Public Sub AfterClose() Implements PropertyManagerPage2Handler.AfterClose
        If Not myPipePage Is Nothing AndAlso myPipePage.isReady Then myPipePage.PressOK()
        If Not myTwistedPairPage Is Nothing AndAlso myTwistedPairPage.isReady Then myTwistedPairPage.PressOK()
    End Sub

    Public Sub OnSelectionboxListChanged(ByVal Id As Integer, ByVal Count As Integer) Implements PropertyManagerPage2Handler.OnSelectionboxListChanged
        If myTwistedPairPage Is Nothing Then Exit Sub
        Select Case Id
            Case myTPSelection1
                myTwistedPairPage.SelectFace1()
            Case myTPSelection2
                myTwistedPairPage.SelectFace2()
            Case myTPSelection3
                myTwistedPairPage.SelectFace3()
        End Select
    End Sub
End Class
