' Responds to a drawing's save events. Both save handlers copy properties and update all sheets
' when their flags allow. Save As continues only when myHideDrawingDialog is set, then either
' names an unsaved drawing after its model or runs the property prompt. Init binds the drawing to
' the WithEvents field so the Handles clauses receive its events.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorksTools


Public Class DrawingEventHandler
    Inherits DocumentEventHandler


    Private WithEvents iDrawing As DrawingDoc


#Region " ReInit "


    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsPropertiesAddin, ByVal model As ModelDoc2) As Boolean
        'We can now initialize our event handler
        userAddin = addin
        Me.iDrawing = model
        iDocument = Me.iDrawing
        iSwApp = sw

    End Function

#End Region
#Region " Drawing Events "


    Public Function DrawingDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function


    Public Function DrawingDoc_NewSelectionNotify() As Integer
        'According to Solidworks' Framework guidelines, this is where you work on the current selection
    End Function

    Private Function iDrawing_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iDrawing.FileSaveAsNotify2

        Part = iDrawing

        If Not myAvoidCopyProperties Then CopyProperties()

        If updateBorder Then UpdateAllSheets()

        ' With myHideDrawingDialog off, everything after the copy and sheet update is skipped and
        ' 0 is returned.
        If Not myHideDrawingDialog Then Return 0

        For Each myProp As String In myRemoveProperties
            DeleteProperty(Part, myProp)
        Next

        Dim myModel As String

        ' The first view SolidWorks returns is the sheet itself, so GetNextView is needed to reach
        ' the first drawing view and its model.
        Dim myView As View = iDrawing.GetFirstView

        If Part.GetPathName = "" And Not myView Is Nothing Then

            myView = myView.GetNextView

            If Not myView Is Nothing Then

                myModel = myView.GetReferencedModelName


                ' Example: model ...\Frame.SLDPRT loses ".SLDPRT" and the drawing is named
                ' ...\Frame.slddrw. Return 1 then skips the property prompt. Only an unsaved
                ' drawing with at least one drawing view takes this path.
                Part.SetSaveAsFileName(Replace(myModel, IO.Path.GetExtension(myModel), "", , , vbTextCompare) & ".slddrw")


                Return 1
            End If

        End If


        isVirtual = False
        isVirtualSave = False
        isNewConfig = False
        isNew = True

        myConfig = ""

        If Not myIgnoreProperties Then

            Dim propertyForm As frmProperties
            Dim myDialog As DialogResult

            If Not myHideForm Then
                propertyForm = New frmProperties

                myDialog = propertyForm.ShowDialog()
            Else
                myDialog = GetPartNumber()

                ' Hidden-form codes: Ignore returns 1; Cancel returns 0 with myAllowCancel, else 1
                ' with myHideSaveDialog. OK with myPromptForFilename off returns 1, and everything
                ' else falls through to 0.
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

            If myDialog = Windows.Forms.DialogResult.OK And Not myPromptForFilename Then Return 1

        End If

    End Function


    Private Function iDrawing_FileSaveNotify(ByVal FileName As String) As Integer Handles iDrawing.FileSaveNotify

        Part = iDrawing

        If Not myAvoidCopyProperties Then CopyProperties()

        If updateBorder Then UpdateAllSheets()

    End Function

#End Region

End Class
