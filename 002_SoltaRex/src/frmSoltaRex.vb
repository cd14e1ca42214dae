' Lets the user pick a prefix and reserves the next free number for it in that prefix's register,
' a text file with one number per line in the configured folder. Choosing a prefix appends the new
' number to the register at once and remembers it in lastPrefix and lastNumber. Choosing another
' prefix, or closing without OK, removes that line again by rewriting the register through a
' temporary copy. ReleaseNumber runs the same removal for a number passed in from outside.
' Populate must be called before the form is shown, to fill the prefix list.
Option Compare Text
Imports System.IO

Public Class frmSoltaRex
    Dim myProjects() As Integer
    Dim nProjects As Integer

    ''' <summary>
    ''' The prefix and digits of the number this form has reserved but not yet handed out;
    ''' lastNumber is emptied once it is released, so a blank value means nothing is pending.
    ''' </summary>
    Dim lastPrefix As String
    Dim lastNumber As String


    Private Sub frmSoltaRex_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On OK the reserved number is kept and nothing is released; a blank prefix or number
        ' cancels the close, so the dialog stays open.
        If DialogResult = DialogResult.OK Then
            If cPrefix.Text = "" Or tNumber.Text = "" Then
                MsgBox("Please choose a Prefix")
                e.Cancel = True
            End If

            Exit Sub
        End If

        ' Any other way of closing gives back the number reserved under the current prefix.
        If lastPrefix <> "" And lastNumber <> "" Then
            DeleteLastNumber()
        End If


    End Sub

    Public Sub Populate()

        Try
            Dim myTextFilePath As String
            myTextFilePath = myTextFileFolder & "\Prefixes.txt"
            Dim myTextFile As System.IO.StreamReader
            myTextFile = New System.IO.StreamReader(myTextFilePath)
            Do While Not myTextFile.EndOfStream
                Dim myLine As String
                myLine = myTextFile.ReadLine
                ' Blank lines are skipped; every other line becomes one prefix, trimmed of spaces.
                If myLine <> "" Then cPrefix.Items.Add(Trim(myLine))
            Loop
            myTextFile.Close()
        Catch ex As Exception
            MsgBox("Error reading Prefixes.txt file")
        End Try
    End Sub

    Private Sub GetNextNumber(ByVal myPrefix As String)
        Dim myHigh As Integer
        myHigh = 0

        Dim curNum As Integer
        Dim myPath As String
        Dim myTextFile As StreamReader
        Dim myWriter As StreamWriter

        Dim myLine As String
        Dim nDigits As Integer
        nDigits = 4

        Try
            myPath = myTextFileFolder & "\" & myPrefix & " Numbers.txt"
            ' A missing register makes this constructor throw, which lands in the catch below in
            ' the same way as a file held by another user.
            myTextFile = New System.IO.StreamReader(myPath)

            Do While Not myTextFile.EndOfStream
                myLine = myTextFile.ReadLine
                If myLine <> "" Then
                    If IsNumeric(myLine) Then
                        If Len(myLine) > nDigits Then nDigits = Len(myLine)
                        curNum = Val(myLine)
                        If curNum > myHigh Then myHigh = curNum
                    End If
                End If
            Loop

            myTextFile.Close()

            myHigh = myHigh + 1
            ' Appending keeps the earlier entries, and the number counts as reserved as soon as
            ' this line is written.
            myWriter = New StreamWriter(myPath, True)
            myWriter.WriteLine(myHigh.ToString.PadLeft(nDigits, "0"))
            myWriter.Close()
        Catch ex As Exception
            MsgBox("Failed to access number register. Possibly another user is currently generating a number. Please try again.")
            ' Nothing is reserved for this prefix, so no number is shown for OK to write.
            tNumber.Text = ""
            Exit Sub
        End Try

        ' lastNumber keeps the padded digits exactly as they were written, so DeleteLastNumber can
        ' match the register line as text.
        lastNumber = myHigh.ToString.PadLeft(nDigits, "0")

        tNumber.Text = myPrefix & lastNumber
    End Sub

    Private Sub frmSoltaRex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Copies the register of lastPrefix to a Numbers2 file without any line equal to lastNumber,
    ''' then replaces the register with that copy. Each handled failure shows a message and leaves
    ''' the original register in place, and lastNumber is emptied both on those failures and on
    ''' success.
    ''' </summary>
    Private Sub DeleteLastNumber()
        Dim myTextFilePath As String
        myTextFilePath = myTextFileFolder & "\" & lastPrefix & " Numbers.txt"
        Dim myTextFilePath2 As String
        myTextFilePath2 = myTextFileFolder & "\" & lastPrefix & " Numbers2.txt"
        Dim myTextFile As StreamReader
        Dim myRewrite As StreamWriter
        myTextFile = New StreamReader(myTextFilePath)

        ' A leftover copy from an earlier run is removed first, so the rewrite starts from an
        ' empty file.
        If File.Exists(myTextFilePath2) Then
            Try
                File.Delete(myTextFilePath2)
            Catch ex As Exception
                myTextFile.Close()
                MsgBox("Failed to release number " & lastPrefix & lastNumber & " from the number register.")
                lastNumber = ""
                Exit Sub
            End Try
        End If

        Try
            'rewrite the file without the $lastNumber
            Dim myLine As String
            myRewrite = New StreamWriter(myTextFilePath2, False)
            Do While Not myTextFile.EndOfStream
                myLine = myTextFile.ReadLine
                ' Every line equal to lastNumber is dropped, duplicates included; the match is on
                ' the text, so 13 would not remove 0013.
                If myLine <> lastNumber Then myRewrite.WriteLine(myLine)
            Loop
            myTextFile.Close()
            myRewrite.Close()
        Catch ex As Exception
            myTextFile.Close()
            If myRewrite IsNot Nothing Then myRewrite.Close()
            MsgBox("Failed to release number " & lastPrefix & lastNumber & " from the number register.")
            lastNumber = ""
            Exit Sub
        End Try

        Try
            ' The original is deleted before the move because File.Move does not overwrite an
            ' existing target.
            File.Delete(myTextFilePath)
            File.Move(myTextFilePath2, myTextFilePath)
        Catch ex As Exception
            MsgBox("Failed to release number " & lastPrefix & lastNumber & " from the number register.")
        End Try

        lastNumber = ""

    End Sub

    ''' <summary>
    ''' Hands back a number reserved earlier, e.g. AB0013: the register of its prefix holds its digits.
    ''' </summary>
    Friend Sub ReleaseNumber(ByVal myNumber As String)
        lastPrefix = NumberPrefix(myNumber)
        ' For AB0013, NumberPrefix gives AB and Mid from position 3 gives 0013, which are the
        ' digits as stored in AB's register.
        lastNumber = Mid(myNumber, Len(lastPrefix) + 1)
        DeleteLastNumber()
    End Sub

    Private Sub cPrefix_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cPrefix.SelectedIndexChanged
        ' While Main preselects a prefix from Input.txt, no number is reserved, so the number read
        ' from that file stays in tNumber.
        If isInInit Then Exit Sub

        ' Switching prefix first releases the number reserved under the previous one.
        If lastPrefix <> "" And lastNumber <> "" Then
            DeleteLastNumber()
        End If

        ' lastPrefix is set before the possible exit, so later releases use the register of the
        ' newly chosen prefix.
        lastPrefix = cPrefix.Text
        If cPrefix.Text = "" Then Exit Sub
        GetNextNumber(cPrefix.Text)
    End Sub
End Class
