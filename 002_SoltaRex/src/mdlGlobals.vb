' Runs the program. It reads the register folder from Options.txt next to the executable, then
' either releases a number given on the command line or shows the prefix dialog. Input.txt can
' supply a number whose prefix is preselected without reserving anything. On OK, the chosen number
' and prefix are written to Output.txt as key,value lines. Output.txt is deleted at the start, so
' its presence afterwards means the dialog was confirmed.
Option Compare Text
Imports System.IO

Module mdlGlobals

    Public myAppPath As String
    Public myTextFileFolder As String

    ''' <summary>
    ''' True only while Main fills the form from Input.txt; the form's prefix handler returns early
    ''' while it is set.
    ''' </summary>
    Public isInInit As Boolean

    Sub Main(ByVal cmdArgs() As String)
        ' End stops the whole program when the options cannot be read, before any file is touched.
        If ReadOptions() = False Then End

        Try
            'Delete outputfile
            If File.Exists(myAppPath & "Output.txt") Then File.Delete(myAppPath & "Output.txt")

            Dim MyForm As New frmSoltaRex
            ' An add-in hands back a number it did not use as the only argument: it is released
            ' from its prefix's register and no window is shown.
            If cmdArgs.Length > 0 Then
                MyForm.ReleaseNumber(cmdArgs(0))
                Exit Sub
            End If
            ' The prefix list has to be filled before Input.txt is read, since the preselection
            ' looks the prefix up in that list.
            MyForm.Populate()

            'Put in default values
            If File.Exists(myAppPath & "Input.txt") Then
                isInInit = True
                Try
                    Dim myTextFile As New StreamReader(myAppPath & "Input.txt")
                    Do While Not myTextFile.EndOfStream
                        Dim myLine As String
                        myLine = myTextFile.ReadLine
                        Dim mySplit() As String
                        mySplit = Split(myLine, ",")
                        ' Lines are key,value pairs, and a line with no comma or an empty value is
                        ' skipped; with Option Compare Text the key matches Number in any letter
                        ' case.
                        If UBound(mySplit) < 1 Then Continue Do
                        If mySplit(1) = "" Then Continue Do
                        If mySplit(0) = "Number" Then
                            Dim curNum As String
                            Dim curPrefix As String
                            curNum = mySplit(1)

                            MyForm.tNumber.Text = curNum

                            curPrefix = NumberPrefix(curNum)

                            ' Only a prefix already in the list is selected; otherwise the number
                            ' is shown with no prefix selected.
                            If curPrefix <> "" Then
                                If MyForm.cPrefix.Items.IndexOf(curPrefix) > -1 Then
                                    MyForm.cPrefix.SelectedIndex = MyForm.cPrefix.Items.IndexOf(curPrefix)
                                End If
                            End If

                        End If

                    Loop
                    myTextFile.Close()
                Catch ex As Exception
                End Try
                ' Errors in Input.txt are ignored, and the flag is cleared either way, so later
                ' prefix changes reserve numbers again.
                isInInit = False
            End If

            Dim MyReturn As DialogResult
            MyReturn = MyForm.ShowDialog

            ' Output.txt is written only on OK; on cancel it stays absent.
            If MyReturn <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Dim MyWriter As StreamWriter
            MyWriter = New System.IO.StreamWriter(myAppPath & "Output.txt", False)
            MyWriter.WriteLine("Number," & MyForm.tNumber.Text)
            MyWriter.WriteLine("Prefix," & MyForm.cPrefix.Text)
            MyWriter.Close()

            MyForm.Dispose()

        Catch ex As Exception
            'Error
            MsgBox(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Returns the characters before the first digit: AB0013 stops at index 3 and gives AB. A
    ''' string that starts with a digit, or an empty one, gives an empty prefix. A string with no
    ''' digit is returned whole, because the loop ends one past its length.
    ''' </summary>
    Function NumberPrefix(ByVal curNum As String) As String
        Dim myIndex As Integer
        NumberPrefix = ""
        For myIndex = 1 To Len(curNum)
            If IsNumeric(Mid(curNum, myIndex, 1)) Then Exit For
        Next
        If myIndex > 1 Then
            NumberPrefix = Left(curNum, myIndex - 1)
        End If
    End Function

    Function ReadOptions() As Boolean
        'Check if options.txt file exists, if not warn the user

        Try
            ' myAppPath becomes the executable's folder ending in a backslash, so file names can
            ' be appended to it directly.
            myAppPath = System.Reflection.Assembly.GetExecutingAssembly().Location
            myAppPath = IO.Path.GetDirectoryName(myAppPath)
            myAppPath = myAppPath & "\"

            Dim myStream As StreamReader

            myStream = New StreamReader(myAppPath & "Options.txt")
            Do While Not myStream.EndOfStream
                Dim myLine As String
                myLine = myStream.ReadLine
                Dim mySplit() As String
                mySplit = Split(myLine, ",")
                ' Only lines with exactly one comma count; if TextFileFolder appears more than
                ' once, the last one wins.
                If UBound(mySplit) <> 1 Then Continue Do
                If mySplit(0) = "TextFileFolder" Then myTextFileFolder = mySplit(1)
            Loop
            myStream.Close()

        Catch ex As Exception
            MsgBox("Error reading Options.txt file")
            ReadOptions = False
            Exit Function
        End Try

        ' A missing or empty TextFileFolder setting fails in the same way as an unreadable file.
        If myTextFileFolder = "" Then
            MsgBox("Error reading Options.txt file")
            ReadOptions = False
        Else
            ' A relative folder is taken from the exe's folder, whatever folder it is started from.
            If Not IO.Path.IsPathRooted(myTextFileFolder) Then myTextFileFolder = myAppPath & myTextFileFolder
            ReadOptions = True
        End If
    End Function
End Module
