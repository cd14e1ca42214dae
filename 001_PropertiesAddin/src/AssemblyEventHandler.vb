' Responds to an assembly's events so that new configurations, virtual components and saved files
' get their custom properties filled in. Init binds the assembly to the WithEvents field, so
' AddItemNotify, FileSaveAsNotify2 and FileSaveNotify arrive through their Handles clauses. The
' public AssemblyDoc_* component functions all pass into ComponentStateChange, which attaches
' event handlers to component models through the add-in. Each property handler first points the
' inherited Part at a document and sets isNew, isVirtual, isVirtualSave, isNewConfig and myConfig.
' Only after that does it open frmProperties or call GetPartNumber. Option Compare Text makes this
' file's string comparisons case-insensitive.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports System.Data.SqlClient

Public Class AssemblyEventHandler
    Inherits DocumentEventHandler


    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive this assembly's AddItemNotify,
    ''' FileSaveAsNotify2 and FileSaveNotify events once Init assigns it.
    ''' </summary>
    Private WithEvents iAssembly As AssemblyDoc
    ''' <summary>
    ''' Typed add-in reference that ComponentStateChange uses to reach OpenDocumentsTable and
    ''' AttachModelDocEventHandler.
    ''' </summary>
    Private swAddin As clsPropertiesAddin

#Region " ReInit "


    ''' <summary>
    ''' Stores the model both as the typed assembly, which wires the events, and as iDocument. It
    ''' returns False by default because no value is assigned.
    ''' </summary>
    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsPropertiesAddin, ByVal model As ModelDoc2) As Boolean
        'We can now initialize our event handler
        userAddin = addin
        Me.iAssembly = model
        iDocument = Me.iAssembly
        iSwApp = sw

        swAddin = addin

    End Function

#End Region
#Region " AssemblyDoc Events "


    Public Function AssemblyDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function


    Public Function AssemblyDoc_NewSelectionNotify() As Integer
        'According to Solidworks' Framework guidelines, this is where you work on the current selection
    End Function


    ''' <summary>
    ''' Attaches a model event handler for a component whose new state is resolved or fully
    ''' resolved; any other state does nothing and returns 0. The Optional default is Resolved, so
    ''' callers with no state, such as the visible and display notifications, always take the attach
    ''' path. Example: swComponentResolved with a model not yet in OpenDocumentsTable calls
    ''' AttachModelDocEventHandler once.
    ''' </summary>
    Protected Function ComponentStateChange(ByVal componentModel As Object, Optional ByVal newCompState As Short = swComponentSuppressionState_e.swComponentResolved) As Integer
        Dim model As ModelDoc2 = componentModel
        Dim swState As swComponentSuppressionState_e = newCompState
        Select Case swState
            Case swComponentSuppressionState_e.swComponentResolved, swComponentSuppressionState_e.swComponentFullyResolved
                ' Skips a Nothing model and any model OpenDocumentsTable already contains.
                If model IsNot Nothing AndAlso Not swAddin.OpenDocumentsTable.Contains(model) Then
                    swAddin.AttachModelDocEventHandler(model)
                End If
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Only the new state is used; the old state, and in the second form the component name, are
    ''' ignored.
    ''' </summary>
    Public Function AssemblyDoc_ComponentStateChangeNotify(ByVal componentModel As Object, ByVal oldCompState As Short, ByVal newCompState As Short) As Integer
        Return ComponentStateChange(componentModel, newCompState)
    End Function
    Public Function AssemblyDoc_ComponentStateChangeNotify2(ByVal componentModel As Object, ByVal CompName As String, ByVal oldCompState As Short, ByVal newCompState As Short) As Integer
        Return ComponentStateChange(componentModel, newCompState)
    End Function
    Public Function AssemblyDoc_ComponentVisiblePropertiesChangeNotify(ByVal swObject As Object) As Integer
        ' Implicit conversion: an argument that is not a Component2 throws here. A Nothing model
        ' from GetModelDoc is caught by the guard in ComponentStateChange.
        Dim myComp As Component2 = swObject
        Dim myModel As ModelDoc2 = myComp.GetModelDoc
        Return ComponentStateChange(myModel)

    End Function
    Public Function AssemblyDoc_ComponentDisplayStateChangeNotify(ByVal swObject As Object) As Integer
        Dim myComp As Component2 = swObject
        Dim myModel As ModelDoc2 = myComp.GetModelDoc

        Return ComponentStateChange(myModel)

    End Function

    ''' <summary>
    ''' A new configuration opens the property prompt, and a new virtual component is renamed
    ''' through ChangeFileName. With myIgnoreProperties set, a non-virtual component instead gets
    ''' values from the SQL database through SetEPDMProperties.
    ''' </summary>
    Private Function iAssembly_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer Handles iAssembly.AddItemNotify

        Part = iAssembly

        ' Runs only for a configuration with myIgnoreConfigs off, myManageConfigs on and
        ' myIgnoreProperties off; myConfig is set to the new configuration's name before the
        ' prompt.
        If EntityType = swNotifyEntityType_e.swNotifyConfiguration And Not myIgnoreConfigs And myManageConfigs And Not myIgnoreProperties Then

            isVirtual = False
            isVirtualSave = False
            isNewConfig = True
            isNew = True
            myConfig = itemName


            Dim myDialog As DialogResult

            If Not myHideForm Then
                Dim propertyForm As New frmProperties
                myDialog = propertyForm.ShowDialog()
                propertyForm.Dispose()
            Else
                ' With the form hidden, GetPartNumber supplies the DialogResult in its place.
                myDialog = GetPartNumber()
            End If

        ElseIf EntityType = swNotifyEntityType_e.swNotifyComponent And swAppVer >= 16 And Not myAvoidVirtualParts And Not myIgnoreProperties Then

            Dim vComp As Component2
            Dim vFeat As Feature = iAssembly.FeatureByName(itemName)

            If Not vFeat Is Nothing Then

                ' The feature found by name is expected to be the component itself. If
                ' GetSpecificFeature2 yields something other than a Component2, or IsVirtual
                ' fails, the exception is caught and the item is left alone.
                vComp = vFeat.GetSpecificFeature2

                Try
                    If vComp.IsVirtual Then
                        ChangeFileName(vComp, vFeat)

                    End If

                Catch ex As Exception

                End Try
            End If

        ElseIf myIgnoreProperties Then

            Dim vComp As Component2
            Dim vFeat As Feature = iAssembly.FeatureByName(itemName)

            If Not vFeat Is Nothing Then

                vComp = vFeat.GetSpecificFeature2

                Try
                    If Not vComp.IsVirtual Then
                        SetEPDMProperties(vComp)

                    End If

                Catch ex As Exception

                End Try

            End If

        End If


    End Function

    ''' <summary>
    ''' Prompts for the properties of a virtual component's own model with isVirtual True and an
    ''' empty myConfig. On OK it renames the component's feature to myVirtualNumber.
    ''' </summary>
    Private Sub ChangeFileName(ByVal myComp As Component2, ByVal myFeat As Feature)

        If myComp.IsVirtual Then

            Part = myComp.GetModelDoc

            isVirtual = True
            isVirtualSave = False
            isNewConfig = False
            isNew = True

            myConfig = ""

            Dim propertyForm As frmProperties
            Dim myDialog As DialogResult

            If Not myHideForm Then
                propertyForm = New frmProperties

                myDialog = propertyForm.ShowDialog()
            Else
                myDialog = GetPartNumber()


            End If

            If myDialog = Windows.Forms.DialogResult.OK Then

                myFeat.Name = myVirtualNumber

            End If

        End If

    End Sub


    ''' <summary>
    ''' Finds the newest undeleted Documents row whose file name matches the component's model. It
    ''' then reads one non-empty value per name in myEPDMVariables and writes it to the matching
    ''' property. A connection failure returns at once; a query failure skips the rest but still
    ''' reaches Close.
    ''' </summary>
    Private Sub SetEPDMProperties(ByVal myComp As Component2)

        If Not myComp.IsVirtual Then

            Part = myComp.GetModelDoc

            Dim myConnection As New SqlClient.SqlConnection
            Dim myEPDMCommand As SqlClient.SqlCommand
            Dim myEPDMReader As SqlClient.SqlDataReader
            Dim myDocumentID As Integer

            Try

                myConnection.ConnectionString = mySQLConnectionString
                myConnection.Open()

            Catch ex As Exception
                Exit Sub
            End Try


            Try
                myEPDMCommand = New SqlClient.SqlCommand
                myDocumentID = 0

                myEPDMCommand.Connection = myConnection

                myEPDMCommand.CommandText = "SELECT TOP 1 DocumentID FROM Documents WHERE FileName=@FileName AND Deleted=0 ORDER BY DocumentID Desc"
                ' Matches on file name only, e.g. a model saved as ...\Frame.sldasm is looked up
                ' as Frame.sldasm. A Nothing name becomes an empty string so the parameter always
                ' has a value. TOP 1 with DocumentID Desc picks the highest ID among matches.
                myEPDMCommand.Parameters.AddWithValue("@FileName", If(IO.Path.GetFileName(Part.GetPathName), ""))

                myEPDMReader = myEPDMCommand.ExecuteReader

                If myEPDMReader.Read Then myDocumentID = myEPDMReader("DocumentID")

                myEPDMReader.Close()

                ' No match leaves the ID at 0, and Exit Try goes straight to closing the
                ' connection.
                If myDocumentID = 0 Then Exit Try

                ' myEPDMVariables(i) feeds myEPDMProperties(i), so both lists must have the same
                ' length and order.
                For i As Integer = 0 To myEPDMVariables.Count - 1

                    ' The command object is reused, so the previous parameters are cleared before
                    ' the two new ones are added.
                    myEPDMCommand.Parameters.Clear()
                    myEPDMCommand.CommandText = "SELECT TOP 1 ValueText FROM VariableValue WHERE (NOT ValueText IS NULL) AND ValueText<>'' AND DocumentID=@DocumentID AND VariableID IN (Select VariableID FROM Variable WHERE VariableName=@VariableName)"
                    myEPDMCommand.Parameters.AddWithValue("@DocumentID", myDocumentID)
                    myEPDMCommand.Parameters.AddWithValue("@VariableName", If(myEPDMVariables(i), ""))

                    myEPDMReader = myEPDMCommand.ExecuteReader

                    If myEPDMReader.Read Then
                        SetVariable(myEPDMProperties(i), myEPDMReader("ValueText"), True)
                    End If

                    myEPDMReader.Close()

                Next

            Catch ex As Exception

            End Try

            myConnection.Close()

        End If


    End Sub

    ''' <summary>
    ''' Before a Save As, removes the listed properties, sets the new-document flags, prompts, and
    ''' chooses the Integer returned to SolidWorks; paths that reach the end return 0.
    ''' </summary>
    Private Function iAssembly_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iAssembly.FileSaveAsNotify2

        Part = iAssembly

        For Each myProp As String In myRemoveProperties
            DeleteProperty(Part, myProp)
        Next

        isVirtual = False
        isVirtualSave = False
        isNewConfig = False
        isNew = True

        ' myConfig keeps the active configuration's name only when myManageConfigs is on;
        ' otherwise it is emptied.
        myConfig = Part.GetActiveConfiguration.Name

        If myManageConfigs = False Then myConfig = ""

        If Not myIgnoreProperties Then

            Dim propertyForm As frmProperties
            Dim myDialog As DialogResult

            If Not myHideForm Then
                propertyForm = New frmProperties

                myDialog = propertyForm.ShowDialog()

            Else
                ' Only the hidden-form path checks these codes. Ignore returns 1; Cancel returns 0
                ' with myAllowCancel, else 1 with myHideSaveDialog, else falls through. Example:
                ' Cancel with myAllowCancel off and myHideSaveDialog on returns 1.
                myDialog = GetPartNumber()

                If myDialog = Windows.Forms.DialogResult.Ignore Then
                    Return 1
                End If

                If myDialog = Windows.Forms.DialogResult.Cancel And myAllowCancel Then
                    Return 0
                End If


                If myDialog = Windows.Forms.DialogResult.Cancel And myHideSaveDialog Then
                    Return 1
                End If


            End If


            If myDialog = Windows.Forms.DialogResult.OK Then
                ' On OK with myRemoveAllConfigProperties on, all configuration properties are
                ' deleted first. The listed ones then go through DeleteConfigProperty with an
                ' empty configuration name; otherwise they go through DeleteProperty again.
                If myRemoveAllConfigProperties Then
                    DeleteAllConfigProperties(Part)

                    For Each myProp As String In myRemoveProperties
                        DeleteConfigProperty(Part, myProp, "")
                    Next

                Else
                    For Each myProp As String In myRemoveProperties
                        DeleteProperty(Part, myProp)
                    Next


                End If

            End If

            ' Returns 1 only for OK with myPromptForFilename off; any other result still here ends
            ' the function with 0.
            If myDialog = Windows.Forms.DialogResult.OK And Not myPromptForFilename Then Return 1

        End If

    End Function


    ''' <summary>
    ''' On a plain save, optionally clears all configuration properties. Then, if a MATERIAL
    ''' variable exists, it sets Weight to a SW-Mass expression naming this assembly.
    ''' </summary>
    Private Function iAssembly_FileSaveNotify(ByVal FileName As String) As Integer Handles iAssembly.FileSaveNotify

        Part = iAssembly

        If myRemoveAllConfigProperties Then DeleteAllConfigProperties(Part)

        If VariableExists("MATERIAL") Then

            SetVariable("Weight", """SW-Mass@" & Replace(Part.GetTitle, ".sldasm", "", , , vbTextCompare) & ".sldasm""", False)
        End If

    End Function


#End Region

End Class
