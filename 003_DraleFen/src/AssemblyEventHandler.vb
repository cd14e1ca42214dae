' Drives the properties add-in from the events of one SolidWorks assembly. Init binds the assembly
' to the WithEvents field and to the shared base-class fields, and the Handles methods then fire
' on their own. Each handler first checks the global myEnablePropertiesAddin and EnableProperties
' switches. It then points the shared Part variable at the right document before calling module
' helpers such as GetPartNumber, DeleteProperty or SetVariable, so those helpers act on whatever
' Part last held. Component state and display callbacks all go through ComponentStateChange, which
' attaches a handler to resolved component models that are not yet tracked. Option Compare Text
' makes string comparisons and Replace case-insensitive here.
Option Compare Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices.Marshal
Imports System.IO
Imports DraleFen.mdlProperties
Imports DraleFen.mdlSolidWorks
Imports DraleFen.mdlGlobals

Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class AssemblyEventHandler
    Inherits clsDocumentEventHandler
    ''' <summary>
    ''' The Handles clauses in this class subscribe to this field, so assigning it in Init is what
    ''' starts the assembly's events reaching this object.
    ''' </summary>
    Private WithEvents iAssembly As AssemblyDoc

    ''' <summary>
    ''' Must run before any event arrives, since the handlers rely on userAddin, iDocument and
    ''' iSwApp. Assigning model to an AssemblyDoc field is an implicit COM cast, so model must be an
    ''' assembly.
    ''' </summary>
    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsDraleFenAddin, ByVal model As ModelDoc2) As Boolean
        userAddin = addin
        iAssembly = model
        iDocument = iAssembly
        iSwApp = sw
    End Function

    ''' <summary>
    ''' Releases this handler's event subscriptions when SolidWorks destroys the assembly document.
    ''' </summary>
    Public Function AssemblyDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function

    ''' <summary>
    ''' newCompState defaults to swComponentResolved, so callers that have no state are treated as
    ''' resolved. Only the resolved and fully resolved states attach a handler; every other state is
    ''' ignored. The Contains check keeps a model that is already in OpenDocumentsTable from getting
    ''' a second handler.
    ''' </summary>
    Protected Function ComponentStateChange(ByVal componentModel As Object, Optional newCompState As Short = swComponentSuppressionState_e.swComponentResolved) As Integer
        Dim model As ModelDoc2 = componentModel
        Dim state As swComponentSuppressionState_e = newCompState
        Select Case state
            Case swComponentSuppressionState_e.swComponentFullyResolved, swComponentSuppressionState_e.swComponentResolved
                If Not model Is Nothing Then
                    If userAddin.OpenDocumentsTable.Contains(model) = False Then
                        userAddin.AttachModelDocEventHandler(model)
                    End If
                End If
        End Select
    End Function


    ''' <summary>
    ''' Only the new state matters; oldCompState is not used.
    ''' </summary>
    Public Function AssemblyDoc_ComponentStateChangeNotify(ByVal componentModel As Object, ByVal oldCompState As Short, ByVal newCompState As Short) As Integer
        Return ComponentStateChange(componentModel, newCompState)
    End Function

    ''' <summary>
    ''' Same as the older notification; CompName and oldCompState are not used.
    ''' </summary>
    Public Function AssemblyDoc_ComponentStateChangeNotify2(ByVal componentModel As Object, ByVal CompName As String, ByVal oldCompState As Short, ByVal newCompState As Short) As Integer
        Return ComponentStateChange(componentModel, newCompState)
    End Function

    Public Function AssemblyDoc_ComponentVisiblePropertiesChangeNotify(ByVal swObject As Object) As Integer

        ' TryCast yields Nothing for objects that are not components, and those return 0 without
        ' further work.
        Dim myComp As Component2 = TryCast(swObject, Component2)
        If myComp Is Nothing Then Return 0

        ' If GetModelDoc yields Nothing, ComponentStateChange's Nothing check skips the attach.
        ' The state parameter is omitted, so it counts as resolved.
        Dim model As ModelDoc2 = myComp.GetModelDoc
        Return ComponentStateChange(model)
    End Function


    ''' <summary>
    ''' Same handling as the visible-properties notification.
    ''' </summary>
    Public Function AssemblyDoc_ComponentDisplayStateChangeNotify(ByVal swObject As Object) As Integer
        Dim myComp As Component2 = TryCast(swObject, Component2)
        If myComp Is Nothing Then Return 0

        Dim model As ModelDoc2 = myComp.GetModelDoc
        Return ComponentStateChange(model)
    End Function

    ''' <summary>
    ''' Handles two kinds of added items. A new configuration opens the properties form or the
    ''' numbering routine. A new component is either renamed if virtual, or filled from the EPDM
    ''' database if not, depending on IgnoreProperties. Every path ends at NOADDIN and returns the
    ''' default 0.
    ''' </summary>
    Private Function iAssembly_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer Handles iAssembly.AddItemNotify
        If Not myEnablePropertiesAddin Then GoTo NOADDIN
        If Not myPropertyOptions.EnableProperties Then GoTo NOADDIN

        ' Sets the shared Part so the form and GetPartNumber work on this assembly.
        Part = iAssembly

        Dim objForm As frmProperties
        Dim iFeature As Feature
        Dim myComp As Component2

        ' Needs myIgnoreConfigs off and ManageConfigs on. The new configuration's name goes to the
        ' form. If HideForm is set and UseNumbering is off, nothing is shown.
        If EntityType = swNotifyEntityType_e.swNotifyConfiguration And Not myIgnoreConfigs And myPropertyOptions.ManageConfigs And myPropertyOptions.EnableProperties Then
            Dim dr As System.Windows.Forms.DialogResult
            Dim itemTemp As String = itemName
            If Not myPropertyOptions.HideForm Then
                objForm = New frmProperties
                objForm.Populate(itemName, True, False, False)
                dr = objForm.ShowDialog()
            Else
                If myPropertyOptions.UseNumbering Then
                    dr = GetPartNumber(False, False, False)
                End If
            End If
        ElseIf EntityType = swNotifyEntityType_e.swNotifyComponent And Not myPropertyOptions.AvoidVirtualParts And myPropertyOptions.EnableProperties And Not myPropertyOptions.IgnoreProperties Then
            ' itemName is the new component's feature name; GetSpecificFeature2 turns that feature
            ' into its Component2.
            iFeature = iAssembly.FeatureByName(itemName)
            If Not iFeature Is Nothing Then
                myComp = iFeature.GetSpecificFeature2
                ' Any exception from IsVirtual or the rename is dropped, so the notification still
                ' returns normally.
                Try
                    If myComp.IsVirtual Then
                        ChangeFileName(myComp, iFeature)
                    End If
                Catch ex As Exception

                End Try
            End If
        ElseIf EntityType = swNotifyEntityType_e.swNotifyComponent And myPropertyOptions.EnableProperties And myPropertyOptions.IgnoreProperties Then
            ' This branch runs when IgnoreProperties is on: non-virtual components take their
            ' properties from EPDM instead of the form.
            iFeature = iAssembly.FeatureByName(itemName)
            If Not iFeature Is Nothing Then
                myComp = iFeature.GetSpecificFeature2
                Try
                    If Not myComp.IsVirtual Then
                        SetEPDMProperties(myComp)
                    End If
                Catch ex As Exception

                End Try
            End If
        End If
NOADDIN:
    End Function

    ''' <summary>
    ''' Re-checks both switches, so it stays inert if called while the add-in is disabled. Part is
    ''' moved to the virtual component's own model, so the form edits that model and not the
    ''' assembly.
    ''' </summary>
    Private Sub ChangeFileName(ByVal myComp As Component2, ByVal myFeat As Feature)
        If Not myEnablePropertiesAddin Then Exit Sub
        If Not myPropertyOptions.EnableProperties Then Exit Sub

        If myComp.IsVirtual Then
            Part = myComp.GetModelDoc
            Dim objForm As frmProperties, dr As DialogResult
            Dim strConfig As String = ""
            ' An empty configuration name makes the form work on file-level properties.
            If Not myPropertyOptions.HideForm Then
                objForm = New frmProperties
                objForm.Populate(strConfig, True, True, False)
                dr = objForm.ShowDialog()
            ElseIf myPropertyOptions.UseNumbering Then
                dr = GetPartNumber(True, False, False)
            End If
            ' If HideForm is on and UseNumbering is off, dr stays at its default
            ' DialogResult.None, so the feature keeps its name.
            If dr = Windows.Forms.DialogResult.OK Then
                ' Renames the component feature to the global myVirtualNumber.
                myFeat.Name = myVirtualNumber
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only for non-virtual components and writes into the component model's file-level
    ''' properties (CustomPropertyManager with an empty configuration).
    ''' </summary>
    Private Sub SetEPDMProperties(ByVal myComp As Component2)

        'This only gets used if the user wants to ignore SW Properties and instead takes
        'File Properties saved to EPDM and brings file properties in from EPDM saved for the last revision

        Dim cnPDM As SqlConnection
        Dim cmPDM As SqlCommand
        Dim dr As SqlDataReader
        Dim myID As Integer = 0
        Dim swCPMHandler As CustomPropertyManager
        If Not myComp.IsVirtual Then
            Part = myComp.GetModelDoc
            swCPMHandler = Part.Extension.CustomPropertyManager("")
            'connects to EPDM SQL Database and finds proper file name
            cnPDM = New SqlConnection
            ' If the connection string is bad or the server can't be reached, the method returns
            ' before touching any property.
            Try
                cnPDM.ConnectionString = myPropertyOptions.SQLConnectionString
                cnPDM.Open()
            Catch ex As Exception
                Exit Sub
            End Try

            Try
                cmPDM = New SqlCommand
                cmPDM.Connection = cnPDM
                ' Matches on file name only, without the folder. Among non-deleted rows, the
                ' highest DocumentID wins: with IDs 12 and 40 for the same name, 40 is used.
                cmPDM.CommandText = _
                "SELECT TOP 1 DocumentID FROM Documents WHERE FileName=@FileName" & _
                " AND Deleted=0 ORDER BY DocumentID Desc"
                cmPDM.Parameters.AddWithValue("@FileName", Path.GetFileName(Part.GetPathName))
                dr = cmPDM.ExecuteReader
                If dr.Read Then
                    myID = dr("DocumentID")
                End If
                dr.Close()
                ' A myID of 0 means no document was found, so the loop is skipped and the
                ' connection is closed.
                If myID = 0 Then GoTo NoCustomized
                ' EPDMVariables and EPDMProperties are parallel lists. The EPDM variable at index
                ' i is copied into the SolidWorks property named at the same index, so both lists
                ' must have the same order and at least the same length.
                For ecount As Integer = 0 To myPropertyOptions.EPDMVariables.Count - 1
                    ' Picks one non-empty ValueText for this document and the named variable. myID
                    ' is an Integer, so building it into the text cannot change the query's shape.
                    cmPDM.CommandText = _
                        "SELECT TOP 1 ValueText FROM VariableValue WHERE " & _
                        "(NOT ValueText IS NULL) AND ValueText<>''" & _
                        " AND DocumentID=" & myID & _
                        " AND VariableID IN " & _
                        "(Select VariableID FROM Variable WHERE VariableName=@VariableName)"
                    ' Removes the @FileName parameter from the first query, so each variable query
                    ' carries only @VariableName.
                    cmPDM.Parameters.Clear()
                    cmPDM.Parameters.AddWithValue("@VariableName", myPropertyOptions.EPDMVariables(ecount))
                    dr = cmPDM.ExecuteReader
                    If dr.Read Then
                        SetVariable(swCPMHandler, _
                            myPropertyOptions.EPDMProperties(ecount), _
                            dr("ValueText"))
                    End If
                    ' The reader must be closed before the next ExecuteReader on the same
                    ' connection, or that call throws.
                    dr.Close()
                Next

            Catch ex As Exception

            End Try

' Reached after the loop, after a failed lookup, or after an exception in the query block, so the
' connection is closed in each of those cases.
NoCustomized:
            cnPDM.Close()
        End If
    End Sub

    ''' <summary>
    ''' The return value tells SolidWorks how to continue the Save As. It is 1 for Ignore, for a
    ''' cancel while the save dialog is hidden, or for OK when PromptForFilename is off; otherwise
    ''' it is 0. If the add-in is disabled, it jumps to nodialog and returns the default 0.
    ''' </summary>
    Private Function iAssembly_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iAssembly.FileSaveAsNotify2
        If Not myEnablePropertiesAddin Then GoTo nodialog
        If Not myPropertyOptions.EnableProperties Then GoTo nodialog


        ' When HidePartDialog is set, the assembly is saved with no form and no property clean-up.
        If myPropertyOptions.HidePartDialog Then
            Return 0
        End If

        Part = iAssembly

        ' Listed properties are removed before the form opens. After an OK, they are removed again
        ' in the branch that does not clear configuration properties.
        For Each strName As String In myPropertyOptions.RemoveProperties
            DeleteProperty(Part, strName)
        Next

        ' With ManageConfigs off, the form gets an empty name and works on file-level properties.
        Dim ConfigName As String = Part.GetActiveConfiguration.Name
        If Not myPropertyOptions.ManageConfigs Then ConfigName = ""
        Dim objForm As frmProperties, dr As DialogResult
        If Not myPropertyOptions.HideForm Then
            objForm = New frmProperties
            objForm.Populate(ConfigName, True, False, False)
            dr = objForm.ShowDialog()
            If dr = Windows.Forms.DialogResult.OK Then
                ' Wipes configuration-specific properties, then deletes the listed names through
                ' DeleteConfigProperty with an empty configuration name.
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
                ' The third argument is True here, unlike the False passed when a configuration is
                ' added.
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
        ' Example: HideForm on, UseNumbering on, GetPartNumber returns OK and PromptForFilename is
        ' off, so the result is 1. A Cancel with AllowCancel and HideSaveDialog both off reaches
        ' this test and returns 0.
        If dr = Windows.Forms.DialogResult.OK And myPropertyOptions.PromptForFilename = False Then
            Return 1
        Else
            Return 0
        End If

nodialog:
    End Function

    ''' <summary>
    ''' Runs on every plain save of the assembly. Only whether a MATERIAL property exists decides
    ''' the Weight update; its value is not used.
    ''' </summary>
    Private Function iAssembly_FileSaveNotify(ByVal FileName As String) As Integer Handles iAssembly.FileSaveNotify
        Dim cpmHandler As CustomPropertyManager
        Dim Material As String = ""
        If Not myEnablePropertiesAddin Then GoTo NoAddin
        If Not myPropertyOptions.EnableProperties Then GoTo NoAddin

        Part = iAssembly
        cpmHandler = Part.Extension.CustomPropertyManager("")
        If myPropertyOptions.RemoveAllConfigProperties Then DeleteAllConfigProperties(Part)
        If VariableExists(cpmHandler, "MATERIAL", Material) Then
            SetVariable(cpmHandler, "Weight", """SW-Mass@" & _
            Replace(Part.GetTitle, ".sldasm", "") & ".sldasm""")
        End If
NoAddin:
    End Function
End Class
