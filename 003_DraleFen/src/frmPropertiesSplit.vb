' Collects the number and folder for a new part, assembly or drawing, then turns them into a full
' save path that callers read back through FileName. Populate must run before the form is shown.
' It takes the number either from an external generator program, which exchanges text files with
' btnNumber_Click, or from a number file, where GetNextNumber appends and reserves the next value.
' On OK, FormClosing builds the path and stores the folder. On any other close, DeleteNumber
' removes the reserved value again, using the myAutoNumber and myAutoNumberFile pair that
' GetNextNumber left behind.
Option Compare Text

Public Class frmPropertiesSplit
    Dim isInit As Boolean
    ''' <summary>
    ''' The number GetNextNumber appended to myAutoNumberFile. An empty value tells DeleteNumber
    ''' there is nothing to roll back, so numbers from the external generator are never removed.
    ''' </summary>
    Dim myAutoNumber As String = ""
    Dim myAutoNumberFile As String = ""
    Dim docType As Integer
    Dim myFilename As String
    Dim isVirtual As Boolean = False
    Dim isNew As Boolean = False

    ''' <summary>
    ''' Setting the value also puts it in the number box. After an OK close the getter returns the
    ''' folder, number and extension joined, not the value that was set.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return myFilename
        End Get
        Set(ByVal value As String)
            myFilename = value
            tNumber.Text = myFilename

        End Set
    End Property

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim resp As DialogResult
        mdlProperties.myLocation = tLocation.Text

        FolderBrowserDialog1.SelectedPath = mdlProperties.myLocation

        resp = FolderBrowserDialog1.ShowDialog()
        If resp = Windows.Forms.DialogResult.OK Then
            mdlProperties.myLocation = FolderBrowserDialog1.SelectedPath
            ' The folder gets a trailing "\" because FormClosing joins it directly to the number.
            If Strings.Right(mdlProperties.myLocation, 1) <> "\" Then
                mdlProperties.myLocation = mdlProperties.myLocation & "\"
            End If

            tLocation.Text = mdlProperties.myLocation
        End If
    End Sub

    Sub Populate(ByVal adocType As Integer, ByVal inIsNew As Boolean, ByVal inIsVirtual As Boolean)
        Dim myLocationInit As String
        Dim prefix As String = ""
        Dim myNumberFile As String = ""
        isVirtual = inIsVirtual
        isNew = inIsNew
        docType = adocType
        ' Cleared here so that a cancel after a second Populate call cannot delete a number
        ' reserved by an earlier call.
        myAutoNumber = ""
        myAutoNumberFile = ""
        isInit = True

        If isVirtual Then
            tLocation.Visible = False
            btnBrowse.Visible = False
            lblLocation.Visible = False
        End If

        ' With a generator configured, no number file is chosen, so myNumberFile and prefix stay
        ' "". Assemblies and drawings use their own number file only if it is named and exists,
        ' and fall back to NumberTxt otherwise. Any type that is not a part or an assembly takes
        ' the drawing branch.
        If myPropertyOptions.NumberExe <> "" Then
            btnNumber.Visible = True
        Else
            If docType = swDocumentTypes_e.swDocPART Then
                myNumberFile = myPropertyOptions.NumberTxt
                prefix = myPropertyOptions.PartPrefix
            ElseIf docType = swDocumentTypes_e.swDocASSEMBLY Then
                myNumberFile = myPropertyOptions.NumberTxt
                If myPropertyOptions.AssyNumberTxt <> "" AndAlso _
                    System.IO.File.Exists(myPropertyOptions.AssyNumberTxt) Then
                    myNumberFile = myPropertyOptions.AssyNumberTxt
                End If
                prefix = myPropertyOptions.AssyPrefix
            Else
                myNumberFile = myPropertyOptions.NumberTxt
                If myPropertyOptions.DrawNumberTxt <> "" AndAlso _
                    System.IO.File.Exists(myPropertyOptions.DrawNumberTxt) Then
                    myNumberFile = myPropertyOptions.DrawNumberTxt
                End If
                prefix = myPropertyOptions.DrawingPrefix
            End If
            If Not System.IO.File.Exists(myNumberFile) Then btnNumber.Visible = False
        End If

        myLocationInit = swApp.GetCurrentWorkingDirectory()
        ' The last folder saved on an OK close wins; the application's working directory is only
        ' the default.
        tLocation.Text = GetSetting("DraleFen", "PropertySettings", "Path", myLocationInit)


        btnBrowse.Enabled = True
        If myPropertyOptions.UseNumbering Then
            If System.IO.File.Exists(myNumberFile) And _
                    myPropertyOptions.NumberExe = "" Then
                ' For example, prefix "P-" and a next number of "0043" give "P-0043". Reading the
                ' number also writes it to the file, so it is reserved before the user confirms.
                tNumber.Text = prefix & GetNextNumber(myNumberFile)
            ElseIf myPropertyOptions.NumberExe <> "" Then
                Call btnNumber_Click(Me, New System.EventArgs())
            End If
        Else
            btnNumber.Visible = False
        End If

    End Sub

    Private Sub frmPropertiesSplit_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ext As String = ""
        Dim vbReply As DialogResult

        ' Cancel, the window's close box and any other result except OK all release the reserved
        ' number.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then
            DeleteNumber()
        Else
            ' A blank number is refused only for new documents. For other documents the path
            ' becomes the folder plus the extension alone.
            If tNumber.Text = "" And isNew Then
                MsgBox("Number cannot be blank.")
                tNumber.Focus()
                e.Cancel = True
            Else
                myFilename = tNumber.Text

                If docType = swDocumentTypes_e.swDocPART Then ext = ".SLDPRT"
                If docType = swDocumentTypes_e.swDocASSEMBLY Then ext = ".SLDASM"
                If docType = swDocumentTypes_e.swDocDRAWING Then ext = ".SLDDRW"

                ' The folder is given its "\" when it lacks one: "C:\Work\" & "0043" & ".SLDPRT".
                If Strings.Right(tLocation.Text, 1) <> "\" Then tLocation.Text = tLocation.Text & "\"
                myFilename = tLocation.Text & myFilename & ext

                ' The working directory and the saved path change before the overwrite question,
                ' so they stay changed even if the user answers No.
                swApp.SetCurrentWorkingDirectory(tLocation.Text)

                SaveSetting("DraleFen", "PropertySettings", "Path", tLocation.Text)

                ' The overwrite warning appears only when no later filename prompt is configured.
                ' Answering No cancels the close and leaves the form open for edits.
                If Not myPropertyOptions.PromptForFilename Then
                    If System.IO.File.Exists(myFilename) Then
                        vbReply = MessageBox.Show("Warning! File " & myFilename & " already exists. Do you want to overwrite it?", _
                                                  "Overwrite File?", _
                                                  MessageBoxButtons.YesNo, _
                                                  MessageBoxIcon.Warning, _
                                                  MessageBoxDefaultButton.Button2)
                        If vbReply = Windows.Forms.DialogResult.No Then
                            e.Cancel = True
                        End If
                    End If
                End If

            End If
        End If
    End Sub

    Private Function GetNextNumber(ByVal myFile As String) As String

        Dim myStreamReader As IO.StreamReader
        Dim myStream As IO.StreamWriter
        Dim myNumber As String = ""
        Dim maxNumber As Integer = 0
        Dim newNumber As String

        myStreamReader = New IO.StreamReader(myFile, True)
        ' Val turns each line into a number: "0042" gives 42, and a line with no leading digits
        ' gives 0.
        Do Until myStreamReader.Peek = -1
            myNumber = myStreamReader.ReadLine
            If Val(myNumber) > maxNumber Then maxNumber = Val(myNumber)
        Loop
        myStreamReader.Close()


        maxNumber = maxNumber + 1

        ' The zero padding uses the length of the last line read, not the width of the largest
        ' value. If the last line is "0099", the next value is 100, formatted as "0100". A value
        ' wider than the padding keeps all its digits: 9999 becomes "10000".
        newNumber = Format(maxNumber, "".PadLeft(Len(myNumber), "0"))
        ' Append mode adds the new number as the file's last line, which DeleteNumber later
        ' removes.
        myStream = New IO.StreamWriter(myFile, True)
        myStream.WriteLine(newNumber)
        myAutoNumber = newNumber
        myAutoNumberFile = myFile
        myStream.Close()

        Return newNumber

    End Function

    Private Sub DeleteNumber()
        Dim myStreamReader As IO.StreamReader
        Dim myStreamWriter As IO.StreamWriter
        Dim myNumber As String
        Dim myTempFile As String

        If myAutoNumber <> "" And System.IO.File.Exists(myAutoNumberFile) Then
            Try
                ' For example, "C:\Num\parts.txt" becomes "C:\Num\parts-temp.txt".
                myTempFile = Replace(myAutoNumberFile, ".txt", "-temp.txt")
                ' A number file without ".txt" would be its own temp file and be deleted below.
                If myTempFile = myAutoNumberFile Then myTempFile = myAutoNumberFile & "-temp.txt"
                If System.IO.File.Exists(myTempFile) Then
                    Try
                        System.IO.File.Delete(myTempFile)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        Exit Sub
                    End Try
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
                Exit Sub
            End Try

            Try

                myStreamReader = New IO.StreamReader(myAutoNumberFile, True)
                myStreamWriter = New IO.StreamWriter(myTempFile, False)

                Do Until myStreamReader.Peek = -1
                    myNumber = myStreamReader.ReadLine

                    ' Under Option Compare Text this comparison ignores case. Every line equal to
                    ' the reserved number is dropped, duplicates included.
                    If myNumber <> myAutoNumber Then
                        myStreamWriter.WriteLine(myNumber)
                    End If


                Loop
                myStreamReader.Close()
                myStreamWriter.Close()

                Try
                    ' The file is rebuilt by copying the lines to a temporary file, deleting the
                    ' original and renaming the copy into its place.
                    System.IO.File.Delete(myAutoNumberFile)
                    System.IO.File.Move(myTempFile, myAutoNumberFile)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try


            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End If
    End Sub

    Private Sub frmPropertiesSplit_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        tNumber.Focus()
        ' Top is clamped before it serves as the default, and saved positions are clamped to zero,
        ' so the window never opens above or left of the screen origin.
        If Me.Top < 0 Then Me.Top = 0
        Me.Left = Math.Max(0, CInt(GetSetting("DraleFen", "PropertySettings", "WindowLeft", CStr(Me.Left))))
        Me.Top = Math.Max(0, CInt(GetSetting("DraleFen", "PropertySettings", "WindowTop", CStr(Me.Top))))
        Me.Refresh()
    End Sub


    Private Sub btnNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNumber.Click
        Dim myNum As String = ""
        Dim myStreamReader As IO.StreamReader
        Dim myStreamWriter As IO.StreamWriter
        Dim myRow As String
        Dim myArray() As String
        Dim myFile As String

        If System.IO.File.Exists(myPropertyOptions.NumberExe) = False Then
            MsgBox("Cannot find part number generator program: " & myPropertyOptions.NumberExe)
            Exit Sub
        End If


        ' The generator is driven through Input.txt and Output.txt in its own folder. The old
        ' Input.txt is deleted so a stale number is never passed on. The new one is written only
        ' when the box already holds a number.
        myFile = System.IO.Path.GetDirectoryName(myPropertyOptions.NumberExe) & "\Input.txt"
        If System.IO.File.Exists(myFile) Then
            Try
                System.IO.File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Couldn't remove previous drawing information from " & myFile & vbCrLf & ex.ToString)
                Exit Sub
            End Try
        End If

        If tNumber.Text <> "" Then

            myStreamWriter = New System.IO.StreamWriter(myFile)
            myStreamWriter.WriteLine("Number," & tNumber.Text)
            myStreamWriter.Close()
        End If


        myFile = System.IO.Path.GetDirectoryName(myPropertyOptions.NumberExe) & "\Output.txt"
        ' Output.txt is removed first, so that if the generator writes nothing, no earlier result
        ' is read by mistake.
        If System.IO.File.Exists(myFile) Then
            Try
                System.IO.File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Couldn't remove previous drawing information from " & myFile & vbCrLf & ex.ToString)
                Exit Sub
            End Try
        End If

        Try
            ' The path is quoted so it works with spaces, and the call waits until the generator
            ' exits before its output is read.
            Shell("""" & myPropertyOptions.NumberExe & """", AppWinStyle.NormalFocus, True)
        Catch ex As Exception
            MsgBox("Error in generating part number: " & ex.Message)
            Exit Sub
        End Try

        If System.IO.File.Exists(myFile) Then

            myStreamReader = New System.IO.StreamReader(myFile)
            Do Until myStreamReader.EndOfStream
                myRow = myStreamReader.ReadLine
                myArray = Split(myRow, ",")

                ' Only "key,value" lines with exactly one comma count, and the keys ignore case.
                ' For example, "Number,A-1001" fills the number box. A value that itself contains
                ' a comma is skipped, and a later line with the same key overrides an earlier one.
                If UBound(myArray) = 1 Then
                    If myArray(0) = "Number" Then
                        tNumber.Text = myArray(1)
                    End If
                    If myArray(0) = "Location" Then
                        tLocation.Text = myArray(1)
                    End If

                End If


            Loop

            myStreamReader.Close()

        End If
    End Sub

    ''' <summary>
    ''' Nothing happens on load; setup is done by Populate and the Shown handler.
    ''' </summary>
    Private Sub frmPropertiesSplit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
