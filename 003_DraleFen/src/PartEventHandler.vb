' Handles a SolidWorks part's events for the properties add-in through the shared Part variable
' and module helpers. A new configuration opens the properties form or the numbering routine. Save
' As makes the part writable and runs the form or GetPartNumber; its return value follows the same
' rules as the assembly handler. A plain save clears configuration properties if asked,
' recalculates mass properties when a Length property is in play, assigns the material named in
' MATERIAL, and sets Weight to a mass link.
Option Compare Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices.Marshal
Imports DraleFen.mdlProperties
Imports DraleFen.mdlSolidWorks
Imports DraleFen.mdlGlobals

Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class PartEventHandler
    Inherits clsDocumentEventHandler
    ''' <summary>
    ''' Assigning this field in Init is what subscribes the Handles methods below.
    ''' </summary>
    Private WithEvents iPart As PartDoc

    ''' <summary>
    ''' model must be a part for the implicit cast into PartDoc; must run before events arrive.
    ''' </summary>
    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsDraleFenAddin, ByVal model As ModelDoc2) As Boolean
        userAddin = addin
        iPart = model
        iDocument = iPart
        iSwApp = sw
    End Function

    Public Function PartDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function

    Public Function PartDoc_NewSelectionNotify() As Integer

    End Function

    ''' <summary>
    ''' All switch checks sit in one condition, but Part is set to this part even when that
    ''' condition fails.
    ''' </summary>
    Private Function iPart_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer Handles iPart.AddItemNotify
        Part = iPart
        If EntityType = swNotifyEntityType_e.swNotifyConfiguration And Not myIgnoreConfigs And myPropertyOptions.ManageConfigs And myPropertyOptions.EnableProperties And myEnablePropertiesAddin Then
            Dim objForm As frmProperties
            Dim dr As DialogResult
            If Not myPropertyOptions.HideForm Then
                objForm = New frmProperties
                objForm.Populate(itemName, True, False, False)
                dr = objForm.ShowDialog()
                objForm.Dispose()
            Else
                If myPropertyOptions.UseNumbering Then
                    dr = GetPartNumber(False, False, False)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Unlike the assembly handler, no properties are deleted before the form opens;
    ''' RemoveProperties is applied only after an OK.
    ''' </summary>
    Private Function iPart_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iPart.FileSaveAsNotify2
        If Not myEnablePropertiesAddin Then GoTo nodialog
        If Not myPropertyOptions.EnableProperties Then GoTo nodialog


        If myPropertyOptions.HidePartDialog Then
            Return 0
        End If

        ' If assigning iPart fails, it falls back to the application's active document through the
        ' global swApp.
        Try
            Part = iPart
        Catch ex As Exception
            Part = swApp.ActiveDoc
        End Try

        ' Clears read-only so the property deletions after the form can be written.
        If Part.IsOpenedReadOnly Then
            Part.SetReadOnlyState(False)
        End If

        Dim ConfigName As String = Part.GetActiveConfiguration.Name
        If Not myPropertyOptions.ManageConfigs Then ConfigName = ""
        Dim objForm As frmProperties, dr As DialogResult
        If Not myPropertyOptions.HideForm Then
            objForm = New frmProperties
            objForm.Populate(ConfigName, True, False, False)
            dr = objForm.ShowDialog()
            objForm.Dispose()
            If dr = Windows.Forms.DialogResult.OK Then
                If myPropertyOptions.RemoveAllConfigProperties Then
                    DeleteAllConfigProperties(Part)
                    For Each strName As String In myPropertyOptions.RemoveProperties
                        DeleteConfigProperty(Part, strName, "")
                    Next
                Else
                    For Each strName As String In myPropertyOptions.RemoveProperties
                        DeleteProperty(Part, strName)
                    Next
                End If
            End If
        Else
            If myPropertyOptions.UseNumbering Then
                dr = GetPartNumber(False, False, True)
                If dr = Windows.Forms.DialogResult.Ignore Then
                    'Ignore Nonconformance.
                    Return 1
                End If
                If dr = Windows.Forms.DialogResult.Cancel And myPropertyOptions.AllowCancel = True Then
                    'Part Number Form was canceled.
                    'Stop processing 
                    Return 0
                End If
                If dr = Windows.Forms.DialogResult.Cancel And myPropertyOptions.HideSaveDialog Then
                    'Save Dialog is hidden no other way to stop update.
                    Return 1
                End If
            Else
                Return 0
            End If

        End If
        ' Example: the form returns OK with PromptForFilename on, so the result is 0; with it off,
        ' the result is 1.
        If dr = Windows.Forms.DialogResult.OK And myPropertyOptions.PromptForFilename = False Then
            Return 1
        Else
            Return 0
        End If

nodialog:
    End Function

    ''' <summary>
    ''' The flow is: read the material database folder, pick the property manager, clear
    ''' configuration properties if asked, recalculate mass properties, then assign the material and
    ''' the Weight link.
    ''' </summary>
    Private Function iPart_FileSaveNotify(ByVal FileName As String) As Integer Handles iPart.FileSaveNotify
        Dim strMaterial As String = ""
        Dim ConfigName As String
        Dim cpmHandler As CustomPropertyManager
        Dim myConfig As Configuration

        Dim strNewPath As String = ""
        Dim swFolder As String
        Dim pathArray() As String
        Dim strPropertyNames As New List(Of String)


        If Not myEnablePropertiesAddin Then GoTo nodialog
        If Not myPropertyOptions.EnableProperties Then GoTo nodialog


        ' The preference can list several folders separated by semicolons; only the first is used,
        ' so "A;B" gives "A".
        swFolder = swApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsMaterialPropertyDatabases)
        pathArray = Split(swFolder, ";")
        If Not pathArray Is Nothing Then
            swFolder = pathArray(0)
        End If


        Part = iPart
        ' myPart gives access to PartDoc members such as SetMaterialPropertyName2, which Part does
        ' not expose.
        myPart = iPart

        myConfig = Part.GetActiveConfiguration
        ConfigName = myConfig.Name
        ' With ManageConfigs off, the empty name selects file-level properties instead of the
        ' active configuration's.
        If Not myPropertyOptions.ManageConfigs Then ConfigName = ""
        If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
            cpmHandler = Part.Extension.CustomPropertyManager("")
        Else
            cpmHandler = Part.Extension.CustomPropertyManager(ConfigName)
        End If
        Try
            Part = iPart
        Catch ex As Exception
            Part = swApp.ActiveDoc
        End Try

        If myPropertyOptions.RemoveAllConfigProperties Then
            DeleteAllConfigProperties(Part)
        End If

        ' Names are upper-cased so that the "LENGTH" test matches whatever case the definitions
        ' use; List.Contains compares exactly and ignores Option Compare Text.
        strPropertyNames.AddRange(Array.ConvertAll(Of clsProperty, String)(myPropertyDefs.Properties.ToArray, Function(x) x.Name.ToUpper))
        ' Or evaluates both operands, so VariableExists is always called. Mass properties are
        ' recalculated if either the document has Length or the definitions include it.
        If VariableExists(cpmHandler, "Length", strNewPath) Or strPropertyNames.Contains("LENGTH") Then
            CalcMassProps(cpmHandler)
        End If

        If VariableExists(cpmHandler, "MATERIAL", strMaterial) Then
            ' An empty MATERIAL skips the material assignment, but Weight is still set below.
            If Not strMaterial = "" Then
                ' The database file is looked up as solidworks materials.sldmat inside the first
                ' material folder.
                myPart.SetMaterialPropertyName2(
                    "",
                    swFolder & "\solidworks materials.sldmat",
                    strMaterial
                    )
            End If
            SetVariable(cpmHandler, "Weight", """SW-Mass@" & _
                Replace(Part.GetTitle, ".sldprt", "") & ".sldprt""")
        End If
nodialog:
    End Function
End Class
