' Responds to a part's events much as the assembly handler does. A new configuration opens the
' property prompt, and Save As prompts and picks the Integer returned to SolidWorks. A plain save
' refreshes length, material and weight values. Each handler first points the inherited Part at
' this part; FileSaveNotify also sets myPart, which is used to apply the material.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools

Public Class PartEventHandler
    Inherits DocumentEventHandler


    Private WithEvents iPart As PartDoc


    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsPropertiesAddin, ByVal model As ModelDoc2) As Boolean
        userAddin = addin
        Me.iPart = model
        iDocument = Me.iPart
        iSwApp = sw
    End Function


    Public Function PartDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function


    Public Function PartDoc_NewSelectionNotify() As Integer
    End Function

    Private Function iPart_AddItemNotify(ByVal EntityType As Integer, ByVal itemName As String) As Integer Handles iPart.AddItemNotify

        Part = iPart

        ' Runs only for a configuration with myIgnoreConfigs off, myManageConfigs on and
        ' myIgnoreProperties off, with myConfig set to the new configuration's name.
        If EntityType = swNotifyEntityType_e.swNotifyConfiguration And Not myIgnoreConfigs And myManageConfigs And Not myIgnoreProperties Then
            isVirtual = False
            isVirtualSave = False
            isNewConfig = True
            isNew = True
            myConfig = itemName

            Dim propertyForm As frmProperties
            Dim myDialog As DialogResult

            If Not myHideForm Then
                propertyForm = New frmProperties

                myDialog = propertyForm.ShowDialog()
                propertyForm.Dispose()
            Else
                myDialog = GetPartNumber()
            End If


        End If

    End Function

    Private Function iPart_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iPart.FileSaveAsNotify2

        Dim myDialog As DialogResult

        ' If assigning iPart to Part throws, the application's active document is used instead.
        Try

            Part = iPart

        Catch ex As Exception

            Part = swApp.ActiveDoc
        End Try

        isVirtual = False
        isVirtualSave = False
        isNewConfig = False
        isNew = True

        ' Clears the read-only state before the prompt and the property deletions.
        Part.SetReadOnlyState(False)

        ' myConfig is the active configuration's name only when myManageConfigs is on.
        myConfig = Part.GetActiveConfiguration.Name

        If myManageConfigs = False Then myConfig = ""


        If Not myIgnoreProperties Then

            Dim propertyForm As frmProperties

            If Not myHideForm Then
                propertyForm = New frmProperties

                myDialog = propertyForm.ShowDialog()
                propertyForm.Dispose()

            Else
                ' Hidden-form codes: Ignore returns 1; Cancel returns 0 with myAllowCancel, else 1
                ' with myHideSaveDialog, else falls through.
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
                ' With myRemoveAllConfigProperties on, all configuration properties go first and
                ' the listed ones are deleted through DeleteConfigProperty with an empty
                ' configuration name. Otherwise they are deleted through DeleteProperty.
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

            ' Returns 1 only for OK with myPromptForFilename off; other results still here end the
            ' function with 0.
            If myDialog = Windows.Forms.DialogResult.OK And Not myPromptForFilename Then Return 1

        End If

    End Function

    Private Function iPart_FileSaveNotify(ByVal FileName As String) As Integer Handles iPart.FileSaveNotify

        Part = iPart
        ' myPart keeps the PartDoc-typed reference that SetMaterialPropertyName2 below is called
        ' on.
        myPart = iPart

        Dim myActiveConfig As Configuration
        myActiveConfig = Part.GetActiveConfiguration

        myConfig = myActiveConfig.Name

        If myManageConfigs = False Then myConfig = ""

        Try

            Part = iPart

        Catch ex As Exception

            Part = swApp.ActiveDoc


        End Try

        If myRemoveAllConfigProperties Then DeleteAllConfigProperties(Part)

        Dim myLength As String
        Dim myMaterial As String

        If VariableExists("Length") Then

            ' The numeric format "###0.00", with two decimal places, is handed to CalcMassProps.
            myLength = "###0.00"

            CalcMassProps(myLength)

        End If

        If VariableExists("MATERIAL") Then

            myMaterial = GetVariable("MATERIAL")

            ' The material is applied only when MATERIAL holds a non-empty name, using the library
            ' named by myMaterialLib.
            If myMaterial <> "" Then myPart.SetMaterialPropertyName2("", myMaterialLib, myMaterial)

            SetVariable("Weight", """SW-Mass@" & Replace(Part.GetTitle, ".sldprt", "", , , vbTextCompare) & ".sldprt""", False)
        End If

    End Function

End Class
