' Handles a SolidWorks drawing's save events for the properties add-in, setting the shared Part to
' the drawing before calling module helpers. On Save As it copies properties unless
' AvoidCopyProperties is set. It goes on to the dialog logic only when HideDrawingDialog is set.
' An unsaved drawing is given a save name taken from the model in its first view; otherwise the
' form or the numbering routine decides the return value. A plain save only re-copies properties.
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
Partial Public Class DrawingEventHandler
    Inherits clsDocumentEventHandler
    ''' <summary>
    ''' The Handles clauses below subscribe through this field once Init assigns it.
    ''' </summary>
    Private WithEvents iDrawing As DrawingDoc

    ''' <summary>
    ''' Must run before events arrive; model must be a drawing for the implicit cast into
    ''' DrawingDoc.
    ''' </summary>
    Public Overrides Function Init(ByVal sw As SldWorks, ByVal addin As clsDraleFenAddin, ByVal model As ModelDoc2) As Boolean
        userAddin = addin
        iDrawing = model
        iDocument = iDrawing
        iSwApp = sw
    End Function

    Public Function DrawingDoc_DestroyNotify() As Integer
        DetachEventHandlers()
    End Function

    Public Function DrawingDoc_NewSelectionNotify() As Integer

    End Function


    Private Function iDrawing_FileSaveAsNotify2(ByVal FileName As String) As Integer Handles iDrawing.FileSaveAsNotify2
        If Not myEnablePropertiesAddin Then GoTo nodialog
        If Not myPropertyOptions.EnableProperties Then GoTo nodialog

        Part = iDrawing
        ' Runs before the HideDrawingDialog test, so properties are copied even when the method
        ' then returns 0.
        If Not myPropertyOptions.AvoidCopyProperties Then CopyProperties()
        If Not myPropertyOptions.HideDrawingDialog Then
            Return 0
        End If
        For Each strName As String In myPropertyOptions.RemoveProperties
            DeleteProperty(Part, strName)
        Next

        'Delete SolidWorks Custom Properties from drawing since these should live in the part/assembly.

        Dim thisView As [View] = iDrawing.GetFirstView
        ' Only for a drawing that has never been saved. Example: a referenced model
        ' "Bracket.SLDPRT" yields the save name "Bracket.slddrw". Returning 1 here skips the form.
        If Part.GetPathName = "" And thisView IsNot Nothing Then
            thisView = thisView.GetNextView
            If thisView IsNot Nothing Then
                Dim basePath As String = thisView.GetReferencedModelName
                Part.SetSaveAsFileName(Replace(basePath, Path.GetExtension(basePath), "") & ".slddrw")
                Return 1
            End If
        End If

        ' Drawings always hand the form an empty configuration name, so only file-level properties
        ' are edited.
        Dim ConfigName As String = ""


        Dim dr As DialogResult
        If myPropertyOptions.EnableProperties Then
            If Not myPropertyOptions.HideForm Then
                Dim objForm As New frmProperties
                objForm.Populate(ConfigName, True, False, False)
                dr = objForm.ShowDialog()
                objForm.Dispose()
            ElseIf myPropertyOptions.UseNumbering Then
                dr = GetPartNumber(False, False, False)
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

            ' OK with PromptForFilename off returns 1; every other outcome falls through to 0.
            If dr = Windows.Forms.DialogResult.OK And myPropertyOptions.PromptForFilename = False Then
                Return 1
            End If
        End If
        Return 0
nodialog:
    End Function

    ''' <summary>
    ''' Part is set before the switch checks, so it points at this drawing even when the add-in is
    ''' disabled.
    ''' </summary>
    Private Function iDrawing_FileSaveNotify(ByVal FileName As String) As Integer Handles iDrawing.FileSaveNotify
        Part = iDrawing

        If Not myEnablePropertiesAddin Then GoTo NoAddin
        If Not myPropertyOptions.EnableProperties Then GoTo NoAddin

        If Not myPropertyOptions.AvoidCopyProperties Then CopyProperties()

NoAddin:
    End Function
End Class
