Imports SolidWorks.Interop.sldworks

Module mdlTaskPane
    Private myCALDAVIOTaskPane As TaskpaneView
    Private myCALDAVIOForm As ctrlCALDAVIOPage
    Private myFCTaskPane As TaskpaneView
    Private myFCForm As ctrlCALDAVIOPage
    ''' <summary>
    ''' Each call creates a new view and replaces the stored references, so RemoveCALDAVIOPage
    ''' deletes only the latest one.
    ''' </summary>
    Public Sub AddCALDAVIOPage()

        myCALDAVIOTaskPane = swApp.CreateTaskpaneView2(myAppPath & "CALDAVIOLogo.bmp", "MyPrivaLor v" & myAssemblyVersion)
        ' AddControl gives Nothing if the control cannot be created, and the URL is then not set.
        myCALDAVIOForm = myCALDAVIOTaskPane.AddControl("DraleFen.ctrlCALDAVIOPage", "") 'has no Prog ID because not using a COM dll
        If Not myCALDAVIOForm Is Nothing Then
            myCALDAVIOForm.WebBrowser1.Url = New System.Uri("https://www.vendor.example/my-account-addin")   'will be uri of the page
        End If
    End Sub
    ''' <summary>
    ''' Uses the same control class as the main page; only the icon, title and URL differ.
    ''' </summary>
    Public Sub AddCALDAVIOFastChatPage()

        myFCTaskPane = swApp.CreateTaskpaneView2(myAppPath & "CALDAVIOFastChat.bmp", "CALDAVIO Fast Chat")
        myFCForm = myFCTaskPane.AddControl("DraleFen.ctrlCALDAVIOPage", "") 'has no Prog ID because not using a COM dll
        If Not myFCForm Is Nothing Then
            myFCForm.WebBrowser1.Url = New System.Uri("https://www.vendor.example/chat")   'will be uri of the page
        End If
    End Sub
    ''' <summary>
    ''' Hides the form, deletes the view, then disposes the form. The fields are cleared, so a
    ''' second call does nothing.
    ''' </summary>
    Public Sub RemoveCALDAVIOPage()
        If Not myCALDAVIOForm Is Nothing Then myCALDAVIOForm.Hide()
        If Not myCALDAVIOTaskPane Is Nothing Then myCALDAVIOTaskPane.DeleteView()
        myCALDAVIOTaskPane = Nothing
        If Not myCALDAVIOForm Is Nothing Then myCALDAVIOForm.Dispose()
        myCALDAVIOForm = Nothing
    End Sub
    Public Sub RemoveCALDAVIOFastChatPage()
        If Not myFCForm Is Nothing Then myFCForm.Hide()
        If Not myFCTaskPane Is Nothing Then myFCTaskPane.DeleteView()
        myFCTaskPane = Nothing
        If Not myFCForm Is Nothing Then myFCForm.Dispose()
        myFCForm = Nothing
    End Sub
End Module
