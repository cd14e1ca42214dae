' Plugs a set of CAD tools into SolidWorks as a COM add-in. It registers itself in the registry,
' and on connection it initialises shared globals, builds a command group, toolbar tab and menu
' whose items call back into the methods at the end of this class by name, and hooks application
' events. Every document event funnels into AttachEventsToAllDocuments, which keeps openDocs
' mapping each open document to a part, assembly or drawing handler. Save-as prompts are
' intercepted so that file names come from property forms. DisconnectFromSW tears all this down
' and releases the COM references. Option Compare Text makes string "=" here case-insensitive,
' including path and user-name checks.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports SolidWorksTools
Imports SolidWorksTools.File
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports System.Reflection
Imports Microsoft.Win32
Imports DraleFen.mdlSolidWorks

<Guid("09A14215-44B9-495F-9E63-A3CFB6CDF66C"), ComVisible(True)> <SwAddinAttribute(Description:="CALDAVIO MyPrivaLor Addin", Title:="MyPrivaLor", LoadAtStartup:=True)> Public Class clsDraleFenAddin
  Implements SwAddin

#Region "Class Variables"

  ''' <summary>
  ''' Held WithEvents so the AddHandler calls in AttachSWEvents can bind to the host's
  ''' notifications; it is also copied into the shared swApp.
  ''' </summary>
  Dim WithEvents iSwApp As SldWorks
  Dim iCmdMgr As ICommandManager
  ''' <summary>
  ''' Cookie the host passes to ConnectToSW; it identifies this add-in to SetAddinCallbackInfo.
  ''' </summary>
  Dim addinID As Integer
  ''' <summary>
  ''' Maps each open ModelDoc2 object to the clsDocumentEventHandler watching it; created in
  ''' ConnectToSW before any event is hooked, and emptied in DetachEventHandlers.
  ''' </summary>
  Dim openDocs As Hashtable
  ''' <summary>
  ''' Set to the active document by several enable callbacks, and released in DisconnectFromSW.
  ''' </summary>
  Dim menuDoc As ModelDoc2
  ''' <summary>
  ''' Full paths of the macros offered as commands, in the order found; index k is run by
  ''' Macro(k+1)Callback.
  ''' </summary>
  Dim myMacros As New List(Of String)
  ''' <summary>
  ''' Fixed identifier of the single command group, used to create it, to remove it and to look up
  ''' the command IDs the host stored for it.
  ''' </summary>
  Public Const mainCmdGroupID = 2637407

#End Region

#Region " Properties "

  Public ReadOnly Property CmdMgr() As ICommandManager
    Get
      Return iCmdMgr
    End Get
  End Property

  Public ReadOnly Property OpenDocumentsTable() As Hashtable
    Get
      Return openDocs
    End Get
  End Property

#End Region

#Region " SolidWorks Registration "

  ''' <summary>
  ''' Runs when the assembly is registered for COM. It writes the add-in key under HKLM with its
  ''' description and title, and a per-user startup key whose default DWORD comes from
  ''' LoadAtStartup. The attribute is read from this class itself, not from t. Errors are shown and
  ''' swallowed, so registration does not report failure.
  ''' </summary>
  <ComRegisterFunction()> Public Shared Sub RegisterFunction(ByVal t As Type)

    Dim SWattr As SwAddinAttribute = Nothing
    Dim arAttributes() As Object = System.Attribute.GetCustomAttributes(GetType(clsDraleFenAddin), GetType(SwAddinAttribute))

    ' If the attribute were missing, SWattr stays Nothing and the first SetValue using it throws
    ' NullReferenceException, which the first Catch reports.
    If arAttributes.Length > 0 Then SWattr = CType(arAttributes(0), SwAddinAttribute)

    Try

      Dim hklm As RegistryKey = Registry.LocalMachine
      Dim hkcu As RegistryKey = Registry.CurrentUser

      ' The key is named after the class GUID in braces, so it follows the Guid attribute above.
      Dim strKeyName As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString + "}"
      Dim Key As RegistryKey = hklm.CreateSubKey(strKeyName)

      Key.SetValue(Nothing, 0)
      Key.SetValue("Description", SWattr.Description)
      Key.SetValue("Title", SWattr.Title)

      strKeyName = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString + "}"
      Key = hkcu.CreateSubKey(strKeyName)

      Key.SetValue(Nothing, SWattr.LoadAtStartup, RegistryValueKind.DWord)

    Catch nre As NullReferenceException

      Console.WriteLine("There was a problem registering this dll: SWattr is null.\n " & nre.Message)
      System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: SWattr is null.\n" & nre.Message)

    Catch e As Exception

      Console.WriteLine("There was a problem registering this dll: " & e.Message)
      System.Windows.Forms.MessageBox.Show("There was a problem registering this dll: " & e.Message)

    End Try

  End Sub


  ''' <summary>
  ''' Deletes the same two keys RegisterFunction creates; DeleteSubKey throws when a key is absent,
  ''' so unregistering twice ends in the general error message.
  ''' </summary>
  <ComUnregisterFunction()> Public Shared Sub UnregisterFunction(ByVal t As Type)

    Try

      Dim hklm As RegistryKey = Registry.LocalMachine
      Dim hkcu As RegistryKey = Registry.CurrentUser

      Dim strKeyName As String = "SOFTWARE\SolidWorks\Addins\{" + t.GUID.ToString + "}"
      hklm.DeleteSubKey(strKeyName)

      strKeyName = "Software\SolidWorks\AddInsStartup\{" + t.GUID.ToString + "}"
      hkcu.DeleteSubKey(strKeyName)

    Catch nre As NullReferenceException

      Console.WriteLine("There was a problem unregistering this dll: SWattr is null.\n " & nre.Message)
      System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: SWattr is null.\n" & nre.Message)

    Catch e As Exception

      Console.WriteLine("There was a problem unregistering this dll: " & e.Message)
      System.Windows.Forms.MessageBox.Show("There was a problem unregistering this dll: " & e.Message)

    End Try

  End Sub

#End Region

#Region "ISwAddin Implementation"

  ''' <summary>
  ''' Called by the host when the add-in loads. The order matters: iCmdMgr must be set before
  ''' AddCommandMgr, and openDocs before AttachEventHandlers, because each later step uses what the
  ''' earlier one set. Returning False on a globals failure stops loading before any UI or event is
  ''' created.
  ''' </summary>
  Public Function ConnectToSW(ByVal ThisSW As Object, ByVal Cookie As Integer) As Boolean Implements SwAddin.ConnectToSW


    iSwApp = CType(ThisSW, SldWorks)
    addinID = Cookie
    ' Registers this instance as the target for the callback and enable method names given to
    ' AddCommandItem2, so each name passed there must match a method of this class.
    iSwApp.SetAddinCallbackInfo(0, Me, addinID)

    ' Publishes the application object to the shared module so forms and helpers outside this
    ' class can use it.
    swApp = iSwApp

    Try
      InitGlobals()
    Catch ex As Exception
      MsgBox("Error initialising global variables: " & vbCrLf & ex.ToString())
      Return False

    End Try

    iCmdMgr = iSwApp.GetCommandManager(Cookie)
    AddCommandMgr()

    openDocs = New Hashtable()

    AttachEventHandlers()

    AddCALDAVIOPage()

    Return True

  End Function

  ''' <summary>
  ''' Tears down in the opposite direction from ConnectToSW: pages, command group and event handlers
  ''' first, then the COM references this class holds.
  ''' </summary>
  Public Function DisconnectFromSW() As Boolean Implements SwAddin.DisconnectFromSW

    RemoveCALDAVIOPage()
    RemoveCALDAVIOFastChatPage()
    RemoveCommandMgr()
    DetachEventHandlers()

    If Not (menuDoc Is Nothing) Then
      If Marshal.IsComObject(menuDoc) Then Marshal.ReleaseComObject(menuDoc)
      menuDoc = Nothing
    End If

    If Marshal.IsComObject(iSwApp) Then Marshal.ReleaseComObject(iSwApp)
    iSwApp = Nothing
    ' Collecting and waiting twice lets objects freed by the first round of finalizers be
    ' finalized too, so COM references are let go before the host unloads the add-in.
    GC.Collect()
    GC.WaitForPendingFinalizers()
    GC.Collect()
    GC.WaitForPendingFinalizers()

    Return True

  End Function

#End Region

#Region "UI Methods"

  ''' <summary>
  ''' Builds the command group, its menu and toolbar items, and a command tab for parts and
  ''' assemblies from the module-level enable flags. Commands are added in a fixed order: sweep,
  ''' twisted pair, pipe, three property items, copy properties, two DXF items, then the optional
  ''' license item, a spacer and macros. The tab loop later walks cmdIndexList in that same order,
  ''' so the two must change together.
  ''' </summary>
  Public Sub AddCommandMgr()

    Dim iCmdGroup As ICommandGroup
    Dim myAssembly As Assembly


    Dim cmdIndexList As New List(Of Integer)
    Dim myTitle = "MyPrivaLor"
    Dim myToolTip = "PrivaLor Toolkit"
    Dim firstMacro = -1

    ' Returns without creating a group unless at least one of the sweep, twisted-pair, pipe or
    ' properties options is on; the copy-properties and DXF options on their own do not get past
    ' this check.
    If Not myEnableTP And Not myEnablePipe And Not myEnableSweep And Not myEnablePropertiesAddin Then Exit Sub


    Dim myDocTypes(1) As Integer

    myDocTypes(0) = swDocumentTypes_e.swDocPART
    myDocTypes(1) = swDocumentTypes_e.swDocASSEMBLY

    myAssembly = Assembly.GetAssembly(Me.GetType)

    Dim cmdGroupErr As Integer = 0
    Dim ignorePrevious As Boolean = False
    Dim regData As Object = Nothing

    ' Reads the command user IDs the host saved for this group on an earlier run; getDataResult is
    ' False when nothing is stored.
    Dim getDataResult As Boolean = iCmdMgr.GetGroupDataFromRegistry(mainCmdGroupID, regData)

    ' Collects the user IDs this run adds, matching the userID argument of the AddCommandItem2
    ' calls below for IDs 0 to 6.
    Dim addinIDs As New List(Of Integer)

    If myEnableSweep Then
      addinIDs.Add(0)
    End If

    If myEnableTP Then
      addinIDs.Add(1)
    End If

    If myEnablePipe Then
      addinIDs.Add(2)
    End If


    If myEnablePropertiesAddin Then
      addinIDs.Add(3)
      addinIDs.Add(4)
      addinIDs.Add(5)

    End If

    If myEnableCopyProps Then
      addinIDs.Add(6)
    End If


    If getDataResult Then

      ' When the stored set differs from this run's, ignorePrevious makes CreateCommandGroup2
      ' discard the saved layout. Example: stored {0,1,2} against {0,2} after the twisted-pair
      ' option is turned off gives counts 3 and 2, so CompareIDs returns False.
      If Not CompareIDs(CType(regData, Integer()), addinIDs.ToArray()) Then
        ignorePrevious = True
      End If


    End If

    iCmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, myTitle, myToolTip, "", -1, ignorePrevious, cmdGroupErr)

    If iCmdGroup Is Nothing Or myAssembly Is Nothing Then
      Throw New NullReferenceException
    End If

    Dim bmpFile As String = String.Concat(myAppPath, "ToolbarSmall.bmp")
    ' The large strip is regenerated on every load from the small one. For ...\ToolbarSmall.bmp
    ' the target becomes ...\ToolbarSmallLarge.bmp.
    Dim largeBMPfile As String = Replace(bmpFile, System.IO.Path.GetExtension(bmpFile), "Large" + System.IO.Path.GetExtension(bmpFile))
    ResizeImage(bmpFile, largeBMPfile, 1.5)

    iCmdGroup.LargeIconList = largeBMPfile
    iCmdGroup.SmallIconList = bmpFile

    iCmdGroup.LargeMainIcon = String.Concat(myAppPath, "MainIconLarge.bmp")
    iCmdGroup.SmallMainIcon = String.Concat(myAppPath, "MainIconSmall.bmp")


    ' Each command gets both a menu entry and a toolbar button unless its flag is narrowed below.
    Dim menuToolbarOption As Integer = swCommandItemType_e.swMenuItem Or swCommandItemType_e.swToolbarItem

    Dim TPFlag As Integer = menuToolbarOption
    Dim SweepFlag As Integer = menuToolbarOption
    Dim PipeFlag As Integer = menuToolbarOption
    Dim PropertyFlag As Integer = menuToolbarOption
    ' swMenuItem alone adds the item to the menu only, without a toolbar button.
    Dim PropertySubmenuFlag As Integer = swCommandItemType_e.swMenuItem
    Dim CopyPropsFlag As Integer = menuToolbarOption
    Dim ImportExportDXFFlag As Integer = swCommandItemType_e.swMenuItem

    If Not myEnableTP Then TPFlag = 0
    If Not myEnableSweep Then SweepFlag = 0
    If Not myEnablePipe Then PipeFlag = 0
    If Not myEnablePropertiesAddin Then PropertyFlag = 0
    If Not myEnablePropertiesAddin Then PropertySubmenuFlag = 0
    If Not myEnableCopyProps Then CopyPropsFlag = 0
    If Not myEnableImportExportDXF Then ImportExportDXFFlag = 0

    ' After the hint and tooltip come the image index in the icon strips (0 to 4 here, -1 for
    ' none), the callback and enable method names, the user ID stored by the host and the
    ' menu/toolbar flags. Each returned index goes into cmdIndexList for the tab below.
    If myEnableSweep Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Create Centreline", -1, "Draws a sketch line along the centreline of a selected face", "Create Centreline", 0, "CentrelineCallback", "CentrelineEnable", 0, SweepFlag))
    If myEnableTP Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Create Twisted Pair", -1, "Creates a twisted wire along a spline", "Create Twisted Pair", 1, "TwistedPairCallback", "TwistedPairEnable", 1, TPFlag))
    If myEnablePipe Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Export Intersection Points", -1, "Export Intersection Points", "Export Intersection Points", 2, "ExportCallback", "ExportEnable", 2, PipeFlag))

    If myEnablePropertiesAddin Then
      cmdIndexList.Add(iCmdGroup.AddCommandItem2("Custom Properties", -1, "View Custom Properties", "Custom Properties", 3, "PropertyCallback", "PropertyEnable", 3, PropertyFlag))
      cmdIndexList.Add(iCmdGroup.AddCommandItem2("Property Options", -1, "Options For Properties Addin", "Property Options", -1, "PropertyOptionsCallback", "PropertyOptionsEnable", 4, PropertySubmenuFlag))
      cmdIndexList.Add(iCmdGroup.AddCommandItem2("Property Definitions", -1, "Custom Property Definitions", "Property Definitions", -1, "PropertyDefinitionsCallback", "PropertyDefinitionsEnable", 5, PropertySubmenuFlag))
    End If

    If myEnableCopyProps Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Copy Document Properties", -1, "Copies custom properties and options from one document to one or more other documents", "Copy Document Properties", 4, "CopyPropsCallback", "CopyPropsEnable", 6, CopyPropsFlag))

    If myEnableImportExportDXF Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Export 3D DXF", -1, "Exports the geometry to the DXF format", "Export 3D DXF", -1, "Export3DDXFCallback", "Export3DDXFEnable", 7, ImportExportDXFFlag))

    If myEnableImportExportDXF Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Import 3D DXF", -1, "Imports a 3D DXF file", "Import 3D DXF", -1, "Import3DDXFCallback", "Import3DDXFEnable", 8, ImportExportDXFFlag))



    ' This menu item appears only when the Windows user name matches this fixed value, compared
    ' case-insensitively; it gets user ID 9 and is left off the tab.
    If Environment.UserName = "devuser" Then cmdIndexList.Add(iCmdGroup.AddCommandItem2("Create Demo License", -1, "Create Demo License", "Create Demo License", -1, "CreateDemoLicense", "", 9, 1))


    If cmdIndexList.Count > 0 Then
      ' The spacer's index is kept after all fixed commands, so it does not shift the positions
      ' the tab loop reads.
      cmdIndexList.Add(iCmdGroup.AddSpacer2(-1, 1))
    End If

    ' Each .swp file in the Macros folder becomes a command with its file name as label. The first
    ' file found is wired to Macro1Callback with user ID 10, the second to Macro2Callback with ID
    ' 11, and so on. The loop stops at 20 because only Macro1Callback to Macro20Callback exist.
    If IO.Directory.Exists(String.Concat(myAppPath, "Macros")) Then
      For Each fn As String In IO.Directory.GetFiles(String.Concat(myAppPath, "Macros"), "*.swp")

        If cmdIndexList.Count > 0 And firstMacro = -1 Then firstMacro = cmdIndexList.Count
        myMacros.Add(fn)
        cmdIndexList.Add(iCmdGroup.AddCommandItem2(IO.Path.GetFileNameWithoutExtension(fn), -1, IO.Path.GetFileNameWithoutExtension(fn), IO.Path.GetFileNameWithoutExtension(fn), -1, "Macro" & myMacros.Count & "Callback", "", 10 + myMacros.Count - 1, 1))

        If myMacros.Count = 20 Then Exit For


      Next


    End If

    iCmdGroup.HasToolbar = True
    iCmdGroup.HasMenu = True
    ' Command IDs are read from the group only after Activate, in the tab loop below.
    iCmdGroup.Activate()

    Dim offset As Integer = 0

    For Each docType As Integer In myDocTypes

      Dim iCmdTab As ICommandTab

      iCmdTab = iCmdMgr.GetCommandTab(docType, myTitle)

      ' VB precedence reads this as (tab exists And no stored IDs) Or ignorePrevious. An existing
      ' tab is therefore dropped and rebuilt when nothing was stored or when the command set
      ' changed; otherwise the host's saved tab is kept.
      If Not iCmdTab Is Nothing And Not getDataResult Or ignorePrevious Then

        Dim res As Boolean = iCmdMgr.RemoveCommandTab(iCmdTab)

        iCmdTab = Nothing


      End If

      If iCmdTab Is Nothing Then

        Dim iCmdBox As CommandTabBox
        Dim cmdIDs As New List(Of Integer)
        Dim cmdTypes As New List(Of Integer)

        iCmdTab = iCmdMgr.AddCommandTab(docType, myTitle)

        iCmdBox = iCmdTab.AddCommandTabBox()

        ' i walks cmdIndexList from the start in the order the commands were added, so each
        ' enabled option takes the next index; the license item, spacer and macros lie beyond the
        ' last index used and never reach the tab.
        Dim i As Integer = 0

        If myEnableSweep Then
          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1
        End If

        If myEnableTP Then

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1
        End If

        If myEnablePipe Then

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1
        End If

        If myEnablePropertiesAddin Then

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1

        End If

        If myEnableCopyProps Then

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1


        End If

        If myEnableImportExportDXF Then

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1

          cmdIDs.Add(iCmdGroup.CommandID(cmdIndexList(i)))
          cmdTypes.Add(swCommandTabButtonTextDisplay_e.swCommandTabButton_TextHorizontal)
          i = i + 1


        End If


        ' Every button shows its text beside the icon; the host's result is not checked.
        Dim res2 As Boolean = iCmdBox.AddCommands(cmdIDs.ToArray, cmdTypes.ToArray)

      End If

    Next

    myAssembly = Nothing

  End Sub

  ''' <summary>
  ''' Writes a copy of the source bitmap scaled by ScaleFactor. Sizes are converted to Integer, so a
  ''' 16-pixel-high strip at 1.5 becomes 24 pixels, and a 15-pixel one gives 22.5, rounded to 22 by
  ''' banker's rounding.
  ''' </summary>
  Private Sub ResizeImage(ByVal SourceImageFilename As String, ByVal TargetImageFilename As String, ByVal ScaleFactor As Double)

    ' GDI+ takes the name as it is, so the "\" that myAppPath ends with must suit this system.
    SourceImageFilename = SourceImageFilename.Replace("\"c, IO.Path.DirectorySeparatorChar)
    TargetImageFilename = TargetImageFilename.Replace("\"c, IO.Path.DirectorySeparatorChar)
    Dim myBitMap As System.Drawing.Bitmap = Nothing
    Dim newBitMap As System.Drawing.Bitmap = Nothing
    ' A strip that cannot be read or written leaves the large icons as they were: the bitmaps are
    ' still released and the add-in goes on loading.
    Try
      myBitMap = New System.Drawing.Bitmap(SourceImageFilename)

      Dim newWidth As Integer = myBitMap.Width * ScaleFactor
      Dim newHeight As Integer = myBitMap.Height * ScaleFactor

      newBitMap = New System.Drawing.Bitmap(newWidth, newHeight)

      Dim myGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(newBitMap)
      ' Nearest-neighbour sampling copies whole pixels, keeping icon edges sharp instead of
      ' blurred.
      myGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.NearestNeighbor
      myGraphics.DrawImage(myBitMap, New System.Drawing.Rectangle(0, 0, newWidth, newHeight), New System.Drawing.Rectangle(0, 0, myBitMap.Width, myBitMap.Height), System.Drawing.GraphicsUnit.Pixel)
      myGraphics.Dispose()

      newBitMap.Save(TargetImageFilename, System.Drawing.Imaging.ImageFormat.Bmp)
    Catch ex As Exception
    Finally
      If myBitMap IsNot Nothing Then myBitMap.Dispose()
      If newBitMap IsNot Nothing Then newBitMap.Dispose()
    End Try

  End Sub
  ''' <summary>
  ''' Removal errors are ignored so that disconnecting still goes on to release the command manager
  ''' reference.
  ''' </summary>
  Public Sub RemoveCommandMgr()


    Try
      iCmdMgr.RemoveCommandGroup(mainCmdGroupID)
    Catch
    End Try

    If Marshal.IsComObject(iCmdMgr) Then Marshal.ReleaseComObject(iCmdMgr)

    iCmdMgr = Nothing

  End Sub

  ''' <summary>
  ''' Returns True only when both arrays hold the same values the same number of times, in any
  ''' order. Both are sorted copies, compared position by position. Example: stored {2,0,1} and
  ''' current {0,1,2} both sort to {0,1,2} and match; {0,0,2} against {0,1,2} fails at index 1.
  ''' </summary>
  Public Function CompareIDs(ByVal storedIDs() As Integer, ByVal addinIDs() As Integer) As Boolean

    'See if ID's (of the toolbar commands) stored in the registry are different
    'from the ID's in this file-- i.e.is a newer Add-in being used ?

    Dim mySWIDs = New List(Of Integer)(storedIDs)
    Dim myIDs = New List(Of Integer)(addinIDs)

    myIDs.Sort()
    mySWIDs.Sort()

    If Not (myIDs.Count = mySWIDs.Count) Then
      Return False
    End If

    Dim nArrSize As Integer = myIDs.Count - 1

    For idx As Integer = 0 To nArrSize
      If Not (myIDs(idx) = mySWIDs(idx)) Then Return False
    Next idx

    Return True

  End Function

#End Region

#Region "Event Methods"

  ''' <summary>
  ''' Hooks application events first, then handlers for documents already open, so documents opened
  ''' before the add-in loaded are covered too.
  ''' </summary>
  Public Sub AttachEventHandlers()

    AttachSWEvents()
    AttachEventsToAllDocuments()

  End Sub

  Public Sub DetachEventHandlers()

    DetachSWEvents()

    Dim activeDoc As ModelDoc2
    Dim handler As clsDocumentEventHandler
    Dim docCount As Integer = openDocs.Count

    If docCount > 0 Then
      ' Keys are copied into an array first, so the loop runs over a snapshot even if a handler's
      ' detach changes openDocs; the table is cleared afterwards in any case.
      Dim openDocArr() As Object = New Object(docCount - 1) {}
      openDocs.Keys.CopyTo(openDocArr, 0)

      For Each activeDoc In openDocArr
        handler = CType(openDocs(activeDoc), clsDocumentEventHandler)
        handler.DetachEventHandlers()
        handler = Nothing
        activeDoc = Nothing

      Next activeDoc

    End If

    openDocs.Clear()

  End Sub

  ''' <summary>
  ''' Each event wired here is removed again in DetachSWEvents; the two lists must stay in step.
  ''' </summary>
  Sub AttachSWEvents()
    AddHandler iSwApp.ActiveDocChangeNotify, AddressOf SldWorks_ActiveDocChangeNotify
    AddHandler iSwApp.DocumentLoadNotify2, AddressOf SldWorks_DocumentLoadNotify2
    AddHandler iSwApp.FileNewNotify2, AddressOf SldWorks_FileNewNotify2
    AddHandler iSwApp.ActiveModelDocChangeNotify, AddressOf SldWorks_ActiveModelDocChangeNotify
    AddHandler iSwApp.FileOpenPostNotify, AddressOf SldWorks_FileOpenPostNotify
    AddHandler iSwApp.PromptForFilenameNotify, AddressOf SldWorks_PromptForFileNameNotify
    AddHandler iSwApp.PromptForMultipleFileNamesNotify, AddressOf SldWorks_PromptForMultipleFileNamesNotify
  End Sub

  Sub DetachSWEvents()
    RemoveHandler iSwApp.ActiveDocChangeNotify, AddressOf SldWorks_ActiveDocChangeNotify
    RemoveHandler iSwApp.DocumentLoadNotify2, AddressOf SldWorks_DocumentLoadNotify2
    RemoveHandler iSwApp.FileNewNotify2, AddressOf SldWorks_FileNewNotify2
    RemoveHandler iSwApp.ActiveModelDocChangeNotify, AddressOf SldWorks_ActiveModelDocChangeNotify
    RemoveHandler iSwApp.FileOpenPostNotify, AddressOf SldWorks_FileOpenPostNotify
    RemoveHandler iSwApp.PromptForFilenameNotify, AddressOf SldWorks_PromptForFileNameNotify
    RemoveHandler iSwApp.PromptForMultipleFileNamesNotify, AddressOf SldWorks_PromptForMultipleFileNamesNotify
  End Sub

  ''' <summary>
  ''' Walks the host's chain of open documents. Unknown documents get a new handler, and known ones
  ''' get ConnectModelViews so that views opened since the last call are covered. It runs on every
  ''' document-related application event, and the Contains check keeps repeat calls from adding
  ''' duplicate entries.
  ''' </summary>
  Public Sub AttachEventsToAllDocuments()

    Dim modDoc As ModelDoc2

    modDoc = CType(iSwApp.GetFirstDocument(), ModelDoc2)

    While Not (modDoc Is Nothing)

      If Not openDocs.Contains(modDoc) Then

        AttachModelDocEventHandler(modDoc)

      Else

        Dim handler As clsDocumentEventHandler
        handler = CType(openDocs(modDoc), clsDocumentEventHandler)
        If (handler Is Nothing) Then
        Else
          handler.ConnectModelViews()
        End If

      End If

      modDoc = CType(modDoc.GetNext(), ModelDoc2)

    End While

  End Sub

  ''' <summary>
  ''' Chooses a handler class by document type and initialises it with the application, this add-in
  ''' and the document. It then hooks the handler's events and records it in openDocs, keyed by the
  ''' document object. Returns False when modDoc is Nothing.
  ''' </summary>
  Public Function AttachModelDocEventHandler(ByVal modDoc As ModelDoc2) As Boolean

    If (modDoc Is Nothing) Then
      Return False
    End If

    Dim modDocHandler As clsDocumentEventHandler = Nothing
    If Not openDocs.Contains(modDoc) Then

      Select Case modDoc.GetType
        Case swDocumentTypes_e.swDocPART

          modDocHandler = New PartEventHandler
        Case swDocumentTypes_e.swDocASSEMBLY

          modDocHandler = New AssemblyEventHandler
        Case swDocumentTypes_e.swDocDRAWING

          modDocHandler = New DrawingEventHandler
      End Select


      modDocHandler.Init(iSwApp, Me, modDoc)
      modDocHandler.AttachEventHandlers()
      openDocs.Add(modDoc, modDocHandler)

    End If

  End Function

  ''' <summary>
  ''' Hashtable.Remove ignores an absent key, so a second call for the same document changes
  ''' nothing.
  ''' </summary>
  Public Sub DetachModelEventHandler(ByVal modDoc As ModelDoc2)

    Dim handler As clsDocumentEventHandler
    handler = CType(openDocs(modDoc), clsDocumentEventHandler)
    openDocs.Remove(modDoc)
    modDoc = Nothing
    handler = Nothing

  End Sub

  ''' <summary>
  ''' Each of these notification handlers just re-runs AttachEventsToAllDocuments; their arguments
  ''' are not used, and each returns the Integer default 0.
  ''' </summary>
  Public Function SldWorks_ActiveDocChangeNotify() As Integer

    AttachEventsToAllDocuments()

  End Function

  Public Function SldWorks_DocumentLoadNotify2(ByVal docTitle As String, ByVal docPath As String) As Integer

    AttachEventsToAllDocuments()

  End Function


  Public Function SldWorks_FileNewNotify2(ByVal newDoc As Object, ByVal doctype As Integer, ByVal templateName As String) As Integer

    AttachEventsToAllDocuments()

  End Function


  Public Function SldWorks_ActiveModelDocChangeNotify() As Integer

    AttachEventsToAllDocuments()

  End Function

  Public Function SldWorks_FileOpenPostNotify(ByVal FileName As String) As Integer

    AttachEventsToAllDocuments()

  End Function

  ''' <summary>
  ''' Intercepts single-file save prompts for the five causes listed, when openOrSave is 0. A direct
  ''' component of the active assembly gets the properties form and its virtual file name; any other
  ''' file gets the split properties form, whose chosen name is passed back to the host. Returns -1
  ''' once a name is supplied, or 0 on cancel or when no name results.
  ''' </summary>
  Public Function SldWorks_PromptForFileNameNotify(ByVal openOrSave As Integer, ByVal suggestedFileName As String, ByVal docType As Integer, ByVal cause As Integer) As Integer

    Dim myCauses As New List(Of Integer)
    Dim strFile As String = ""

    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveNewVersion)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveBodiesToPart)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveAs)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SetName)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveCopyNotifyUpdateWindows)

    If openOrSave = 0 And myCauses.Contains(cause) Then
      ' Part is shared state that other callbacks here also assign; it is left holding the
      ' matching component or Nothing.
      Part = GetModelDoc(suggestedFileName)
      If Not Part Is Nothing Then
        Dim myForm As New frmProperties
        myForm.Populate("", False, False, True)
        Dim myResult = myForm.ShowDialog()

        If myResult = DialogResult.OK Then
          strFile = myVirtualFileName
        End If

        If myResult = DialogResult.Cancel Then
          Return 0
        End If

      Else

        ' A file that is not a component gets no form when the cause is SaveNewVersion, and 0 is
        ' returned.
        If cause = swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveNewVersion Then Exit Function

        Dim myForm As New frmPropertiesSplit
        myForm.FileName = suggestedFileName
        myForm.Populate(docType, True, False)
        Dim myResult As DialogResult = myForm.ShowDialog
        myForm.Dispose()

        If myResult <> DialogResult.OK Then Return 0

        strFile = myForm.FileName

        ' The same name is also given to the host's multiple-file prompt as a one-element array
        ' passed through an Object variable.
        Dim tmpArray(0) As String
        tmpArray(0) = strFile
        Dim tempFileNameArray As Object = tmpArray
        swApp.SetMultipleFilenamesPrompt(tempFileNameArray)

      End If

      If Not strFile = "" Then
        swApp.SetPromptFilename2(strFile, "")


        Return -1
      Else

      End If
    Else

    End If


  End Function

  ''' <summary>
  ''' Works like the single-file handler for each suggested name in turn, filling virtualFiles at
  ''' the same index, then hands the whole array back and returns 1. Cancelling any form returns 0
  ''' at once, and no names are sent. Entries for non-components under SaveNewVersion stay Nothing.
  ''' Example: three suggested names give UBound 2 and a three-element array.
  ''' </summary>
  Public Function SldWorks_PromptForMultipleFileNamesNotify(ByVal openOrSave As Integer, ByRef suggestedFileNames As Object, ByRef docTypes As Object, ByVal cause As Integer) As Integer

    Dim virtualFiles() As String, tempFileNameArray As Object
    Dim upperBounds As Integer

    Dim myCauses As New List(Of Integer)

    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveNewVersion)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveBodiesToPart)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveAs)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SetName)
    myCauses.Add(swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveCopyNotifyUpdateWindows)
    If openOrSave = 0 And myCauses.Contains(cause) Then

      'If saving the selected configuration as an individual part
      'suggestedFilesNames() Returned is an Array of suggested paths and
      'file names for Save As of the new part.

      upperBounds = UBound(suggestedFileNames)
      ReDim virtualFiles(upperBounds)

      Dim i As Integer
      For i = 0 To upperBounds

        Part = GetModelDoc(CType(suggestedFileNames(i), String))
        If Not Part Is Nothing Then

          Dim myForm As New frmProperties
          myForm.Populate("", False, False, True)
          Dim myResult = myForm.ShowDialog()

          If myResult = DialogResult.OK Then
            virtualFiles(i) = myVirtualFileName
          End If

          If myResult = DialogResult.Cancel Then
            Return 0
          End If

        ElseIf Not cause = swSaveAsNotifyCause_e.swSaveAsNotifyCause_SaveNewVersion Then

          Dim myForm As New frmPropertiesSplit
          myForm.FileName = suggestedFileNames(i)
          myForm.Populate(docTypes(i), True, False)
          Dim myResult = myForm.ShowDialog()
          myForm.Dispose()
          If Not myResult = DialogResult.OK Then Return 0
          virtualFiles(i) = myForm.FileName

        End If

      Next

      tempFileNameArray = virtualFiles
      swApp.SetMultipleFilenamesPrompt(tempFileNameArray)
      Return 1


    Else
      Exit Function


    End If


  End Function

  ''' <summary>
  ''' Finds the direct child of the active assembly's root component whose file path equals
  ''' pathName, compared case-insensitively. Returns Nothing when the active document is not an
  ''' assembly, has no children or has no matching child; subassembly contents are not searched.
  ''' </summary>
  Private Function GetModelDoc(ByVal pathName As String) As ModelDoc2

    Dim compDocument As ModelDoc2
    Dim activeDoc As ModelDoc2 = CType(swApp.ActiveDoc, ModelDoc2)

    If Not activeDoc.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
      Return Nothing
    End If

    Dim activeConfiguration As Configuration = CType(activeDoc.GetActiveConfiguration(), Configuration)

    Dim rootComponent As Component2 = CType(activeConfiguration.GetRootComponent(), Component2)

    Dim compArr As Object = rootComponent.GetChildren()

    If compArr Is Nothing Then Return Nothing

    Dim i As Integer
    For i = 0 To UBound(compArr)
      rootComponent = CType(compArr(i), Component2)
      ' A child without a loaded model document gives Nothing here and is skipped.
      compDocument = CType(rootComponent.GetModelDoc, ModelDoc2)
      If Not compDocument Is Nothing Then
        If compDocument.GetPathName() = pathName Then Return compDocument
      End If

    Next

    Return Nothing

  End Function

#End Region

#Region "UI Callbacks"


  ''' <summary>
  ''' Callback and enable names here and below are the strings given to AddCommandItem2; renaming
  ''' one of these methods cuts it off from its command.
  ''' </summary>
  Sub CentrelineCallback()

    Dim myForm As clsPipePage

    InitSldWorks()

    myForm = New clsPipePage
    myForm.Init()
    myForm.Show()

  End Sub

  ''' <summary>
  ''' Enable callbacks return 1 to enable a command and 0 to gray it out. This one allows a part
  ''' with no active sketch or with an active 3D sketch; an active 2D sketch disables it.
  ''' </summary>
  Function CentrelineEnable() As Integer

    menuDoc = swApp.ActiveDoc
    If menuDoc Is Nothing Then
      Return 0
    End If

    If Not menuDoc.GetType() = swDocumentTypes_e.swDocPART Then

      Return 0
    End If

    Dim activeSketch As Sketch = CType(menuDoc.GetActiveSketch2(), Sketch)
    If activeSketch Is Nothing Then
      Return 1
    End If

    If Not activeSketch.Is3D Then
      Return 0
    End If

    Return 1

  End Function

  Sub TwistedPairCallback()

    Dim myForm As clsTwistedPairPage

    myForm = New clsTwistedPairPage
    InitSldWorks()
    myForm.Init()
    myForm.Show()


  End Sub

  ''' <summary>
  ''' Enabled only for a saved assembly whose edit target, if any, is an assembly, and when no
  ''' sketch is active in the assembly or its edit target.
  ''' </summary>
  Function TwistedPairEnable() As Integer


    menuDoc = swApp.ActiveDoc
    If menuDoc Is Nothing Then
      Return 0
    End If

    If Not menuDoc.GetType() = swDocumentTypes_e.swDocASSEMBLY Then

      Return 0
    End If

    If menuDoc.GetPathName = "" Then
      Return 0
    End If

    'Check if active document is assembly and is being edited
    'If not should (in principle) return 0
    'HOWEVER: There is a bug in SW2010 that in certain situations (not yet identified)
    '         causes GetTypes on ModelDoc to return an assembly value when it is actually
    '         a part that is being edited
    '         For this reason, we must carry out the test (which is not needed in earlier
    '         versions of SW)

    Dim myAsm As AssemblyDoc = CType(menuDoc, AssemblyDoc)
    Dim myEditModel As ModelDoc2 = myAsm.GetEditTarget()

    If Not myEditModel Is Nothing Then
      If Not myEditModel.GetType() = swDocumentTypes_e.swDocASSEMBLY Then
        Return 0

      End If


    End If


    Dim activeSketch As Sketch = CType(menuDoc.GetActiveSketch2(), Sketch)
    If Not activeSketch Is Nothing Then Return 0

    If Not myEditModel Is Nothing Then
      activeSketch = CType(myEditModel.GetActiveSketch2(), Sketch)
      If Not activeSketch Is Nothing Then Return 0

    End If


    Return 1

  End Function

  ''' <summary>
  ''' ExportEnable has already required a saved document with an active 3D sketch; the sketch itself
  ''' is taken from Part.
  ''' </summary>
  Sub ExportCallback()

    InitSldWorks()

    Dim activeSketch As Sketch = CType(Part.GetActiveSketch2(), Sketch)

    IntersectSketch(activeSketch)

  End Sub

  Function ExportEnable() As Integer

    menuDoc = swApp.ActiveDoc
    If menuDoc Is Nothing Then
      Return 0
    End If

    If menuDoc.GetPathName = "" Then
      Return 0
    End If

    Dim activeSketch As Sketch = CType(menuDoc.GetActiveSketch2(), Sketch)
    If activeSketch Is Nothing Then
      Return 0
    End If

    If Not activeSketch.Is3D Then
      Return 0
    End If

    Return 1

  End Function

  ''' <summary>
  ''' Opens the properties form for the active saved document. For parts and assemblies the active
  ''' configuration's name is passed; drawings, or ManageConfigs being off, give an empty name. Any
  ''' exception is shown as a message instead of reaching the host.
  ''' </summary>
  Sub PropertyCallback()

    Dim myForm As frmProperties
    Dim strConfig As String = ""

    Try

      Part = CType(swApp.ActiveDoc, ModelDoc2)

      If Part Is Nothing Then
        Exit Sub
      End If

      If Part.GetPathName = "" Then
        MsgBox("This document has not been saved yet. Cannot add properties to an unsaved document.")
        Exit Sub
      End If

      If Not Part.GetType = swDocumentTypes_e.swDocDRAWING Then
        strConfig = Part.GetActiveConfiguration.Name
      End If

      If myPropertyOptions.ManageConfigs = False Then strConfig = ""

      myForm = New frmProperties
      myForm.Populate(strConfig, False, False, False)
      myForm.ShowDialog()

    Catch ex As Exception

      MsgBox(ex.ToString())
    End Try


  End Sub

  ''' <summary>
  ''' Assigns the shared Part while checking, so each time the host polls this, Part follows the
  ''' active document; unsaved documents are excluded, as in PropertyCallback.
  ''' </summary>
  Function PropertyEnable() As Integer
    'Enable if a file is open
    Part = CType(swApp.ActiveDoc, ModelDoc2)
    If Part Is Nothing Then
      Return 0
    ElseIf Part.GetPathName = "" Then
      Return 0
    Else
      Return 1
    End If
  End Function

  Sub PropertyOptionsCallback()
    Dim myForm As New frmPropertyOptions
    myForm.Populate(myPropertyOptions)
    myForm.ShowDialog()
  End Sub

  Function PropertyOptionsEnable() As Integer
    Return 1
  End Function

  Sub PropertyDefinitionsCallback()
    Dim myForm As New frmPropertyDefinitions
    myForm.Populate(myPropertyDefs)
    myForm.ShowDialog()
  End Sub

  ''' <summary>
  ''' Enabled only when a definitions file path is set and that file exists.
  ''' </summary>
  Function PropertyDefinitionsEnable() As Integer
    If myPropertyDefinitionsFile = "" Then
      Return 0
    ElseIf Not IO.File.Exists(myPropertyDefinitionsFile) Then
      Return 0
    Else
      Return 1

    End If
  End Function

  Sub CopyPropsCallback()
    Dim copyForm As New frmCopyDocProps
    copyForm.ShowDialog()

  End Sub

  Function CopyPropsEnable() As Integer
    Return 1
  End Function

  Sub Import3DDXFCallback()
    mdlImportDXF.ImportDXFFile()

  End Sub

  Function Import3DDXFEnable() As Integer

    Return 1
  End Function

  Sub Export3DDXFCallback()
    ExportDXF()

  End Sub

  ''' <summary>
  ''' Enabled for parts only, while Import3DDXFEnable above has no condition.
  ''' </summary>
  Function Export3DDXFEnable() As Integer
    Dim activeDoc As ModelDoc2 = CType(swApp.ActiveDoc, ModelDoc2)
    If activeDoc Is Nothing Then
      Return 0
    End If
    If Not activeDoc.GetType = swDocumentTypes_e.swDocPART Then
      Return 0
    End If
    Return 1

  End Function

  Sub CreateDemoLicense()
    mdlGlobals.CreateDemoLicense()
  End Sub

  ''' <summary>
  ''' Runs the procedure Main of the macro at zero-based index n in myMacros; res receives the
  ''' host's error code, which is not inspected.
  ''' </summary>
  Sub MacroCallback(ByVal n As Integer)
    Dim res As Integer
    swApp.RunMacro2(myMacros(n), "", "Main", 0, res)
  End Sub

  ''' <summary>
  ''' Macro1Callback to Macro20Callback are the names AddCommandMgr generates, and MacroK runs index
  ''' K-1; more macros would need more such methods and a higher limit in AddCommandMgr.
  ''' </summary>
  Sub Macro1Callback()
    MacroCallback(0)
  End Sub

  Sub Macro2Callback()
    MacroCallback(1)
  End Sub

  Sub Macro3Callback()
    MacroCallback(2)
  End Sub

  Sub Macro4Callback()
    MacroCallback(3)
  End Sub

  Sub Macro5Callback()
    MacroCallback(4)
  End Sub

  Sub Macro6Callback()
    MacroCallback(5)
  End Sub

  Sub Macro7Callback()
    MacroCallback(6)
  End Sub

  Sub Macro8Callback()
    MacroCallback(7)
  End Sub

  Sub Macro9Callback()
    MacroCallback(8)
  End Sub

  Sub Macro10Callback()
    MacroCallback(9)
  End Sub

  Sub Macro11Callback()
    MacroCallback(10)
  End Sub

  Sub Macro12Callback()
    MacroCallback(11)
  End Sub

  Sub Macro13Callback()
    MacroCallback(12)
  End Sub

  Sub Macro14Callback()
    MacroCallback(13)
  End Sub

  Sub Macro15Callback()
    MacroCallback(14)
  End Sub

  Sub Macro16Callback()
    MacroCallback(15)
  End Sub

  Sub Macro17Callback()
    MacroCallback(16)
  End Sub

  Sub Macro18Callback()
    MacroCallback(17)
  End Sub

  Sub Macro19Callback()
    MacroCallback(18)
  End Sub

  Sub Macro20Callback()
    MacroCallback(19)
  End Sub


#End Region

End Class
