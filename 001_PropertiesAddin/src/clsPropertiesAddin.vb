Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished

''' <summary>
''' The add-in the host loads. It reads the options, then gives every open and later document a
''' Part/Assembly/DrawingEventHandler, and names virtual components when they are saved.
''' </summary>
Public Class clsPropertiesAddin
    Implements SwAddin

    ' WithEvents hooks the application events on assignment and unhooks them when set to Nothing.
    Private WithEvents iSwApp As SldWorks
    Private openDocs As Hashtable

    Public ReadOnly Property OpenDocumentsTable() As Hashtable
        Get
            Return openDocs
        End Get
    End Property

    Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SwAddin.ConnectToSW
        iSwApp = CType(ThisSW, SldWorks)
        swApp = iSwApp
        ReadOptionsFile(False)
        GetSwappVer()
        openDocs = New Hashtable()
        AttachEventsToAllDocuments()
        Return True
    End Function

    Public Function DisconnectFromSW() As Boolean Implements SwAddin.DisconnectFromSW
        ' Each handler's Detach removes its document from openDocs, so a copy is walked.
        For Each handler As DocumentEventHandler In New ArrayList(openDocs.Values)
            handler.DetachEventHandlers()
        Next
        openDocs.Clear()
        iSwApp = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Repeatable: documents that already have a handler only get ConnectModelViews.
    ''' </summary>
    Private Function SldWorks_DocumentNotify() As Integer Handles iSwApp.ActiveDocChangeNotify, iSwApp.DocumentLoadNotify2, iSwApp.FileNewNotify2, iSwApp.ActiveModelDocChangeNotify, iSwApp.FileOpenPostNotify
        AttachEventsToAllDocuments()
    End Function

    Private Sub AttachEventsToAllDocuments()
        Dim modDoc As ModelDoc2 = iSwApp.GetFirstDocument()
        While Not modDoc Is Nothing
            If Not openDocs.Contains(modDoc) Then
                AttachModelDocEventHandler(modDoc)
            Else
                CType(openDocs(modDoc), DocumentEventHandler).ConnectModelViews()
            End If
            modDoc = modDoc.GetNext()
        End While
    End Sub

    Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean
        Dim modDocHandler As DocumentEventHandler

        If modDoc Is Nothing OrElse openDocs.Contains(modDoc) Then Return False

        Select Case modDoc.GetType
            Case swDocumentTypes_e.swDocPART
                modDocHandler = New PartEventHandler
            Case swDocumentTypes_e.swDocASSEMBLY
                modDocHandler = New AssemblyEventHandler
            Case swDocumentTypes_e.swDocDRAWING
                modDocHandler = New DrawingEventHandler
            Case Else
                Return False
        End Select

        modDocHandler.Init(iSwApp, Me, modDoc)
        modDocHandler.AttachEventHandlers()
        openDocs.Add(modDoc, modDocHandler)
        Return True
    End Function

    Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)
        openDocs.Remove(modDoc)
    End Sub

    ''' <summary>
    ''' A component of the active assembly being saved to its own file (a virtual component) gets
    ''' its name from the properties form or the number program; -1 tells the host the name is set.
    ''' Other prompts return 0 untouched.
    ''' </summary>
    Private Function SldWorks_PromptForFilenameNotify(ByVal openOrSave As Integer, ByVal suggestedFileName As String, ByVal docType As Integer, ByVal cause As Integer) As Integer Handles iSwApp.PromptForFilenameNotify
        Dim myCauses() As Integer = {swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveNewVersion, swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveBodiesToPart, swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveAs, swSaveAsNotifyCause_e.swSaveAsNotifyCause_SetName, swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveCopyNotifyUpdateWindows}
        Dim myDialog As DialogResult

        If openOrSave <> 0 Or Array.IndexOf(myCauses, cause) < 0 Then Return 0

        Part = GetModelDoc(suggestedFileName)
        If Part Is Nothing Then Return 0

        isVirtual = False
        isVirtualSave = True
        isNewConfig = False
        isNew = False
        myConfig = ""
        myVirtualFileName = ""

        If Not myHideForm Then
            myDialog = New frmProperties().ShowDialog()
        Else
            myDialog = GetPartNumber()
        End If

        If myDialog <> DialogResult.OK Or myVirtualFileName = "" Then Return 0

        iSwApp.SetPromptFilename2(myVirtualFileName, "")
        Return -1
    End Function

    ''' <summary>
    ''' Only direct children of the active assembly's root component are searched.
    ''' </summary>
    Private Function GetModelDoc(ByVal pathName As String) As ModelDoc2
        Dim activeDoc As ModelDoc2 = iSwApp.ActiveDoc
        Dim compDocument As ModelDoc2

        If activeDoc Is Nothing OrElse activeDoc.GetType <> swDocumentTypes_e.swDocASSEMBLY Then Return Nothing

        Dim compArr As Object = activeDoc.GetActiveConfiguration.GetRootComponent.GetChildren
        If compArr Is Nothing Then Return Nothing

        For Each myComp As Component2 In compArr
            compDocument = myComp.GetModelDoc
            If Not compDocument Is Nothing AndAlso compDocument.GetPathName = pathName Then Return compDocument
        Next

        Return Nothing
    End Function

End Class
