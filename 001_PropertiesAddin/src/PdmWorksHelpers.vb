' Reads tab-separated .pdmw text files under pdmPath to look up revision data for a document in a
' project, and to map a project description to a project name. GetRevisions and GetRevNotes load
' the module arrays. The GetRevision and GetChecked lookups only scan myRevNotes, so GetRevNotes
' must run for the same document first, or they see stale or empty data. Both arrays leave index 0
' unused and hold one entry per read line from index 1. Option Compare Text makes each string =
' test and InStr call here case-insensitive.
Option Compare Text

Module PdmWorksHelpers
    ''' <summary>
    ''' Root of the data tree. Paths are built by appending text to it directly, so it needs a
    ''' trailing backslash.
    ''' </summary>
    Public pdmPath As String
    Public updateBorder As Boolean
    Public numRevs As Integer
    Public myRevisions() As String
    Public myRevNotes() As String
    Public Sub GetRevisions(ByRef myDoc As String, ByRef myProject As String)
        Dim periodLoc As Integer
        Dim pathStr As String
        Dim line As String
        Dim dotType As String
        Dim i As Integer
        Dim revStr() As String
        Dim src As System.IO.StreamReader = Nothing

        ' Shrinks the array to the single unused slot 0, dropping the previous document's entries.
        ' An early exit therefore leaves UBound at 0 and callers see no revisions.
        ReDim Preserve myRevisions(0)
        If InStr(myDoc, ".") = 0 Then Exit Sub
        periodLoc = InStrRev(myDoc, ".")
        dotType = UCase(Mid(myDoc, periodLoc + 1))
        ' For document "bracket.prt" in project "P1" this gives pdmPath &
        ' "projects\P1\bracket_PRT\". That is the name before the last period, then an underscore,
        ' then the upper-cased extension.
        pathStr = pdmPath & "projects\" & myProject & "\" & Left(myDoc, periodLoc - 1) & "_" & dotType & "\"
        pathStr = pathStr & "revisions.pdmw"
        Try
            If Not System.IO.File.Exists(pathStr) Then Exit Sub
            src = New System.IO.StreamReader(pathStr)
            i = 0
            Do While src.EndOfStream = False
                i = i + 1
                ReDim Preserve myRevisions(i)
                line = src.ReadLine
                ' A '#' line is replaced by the line after it, so one comment line is skipped. A
                ' '#' line that is last in the file is stored as an entry.
                If Left(line, 1) = "#" And src.EndOfStream = False Then line = src.ReadLine
                revStr = Split(line, vbTab)
                ' Only the first tab field, the revision label, is kept for each line.
                If UBound(revStr) >= 0 Then myRevisions(i) = revStr(0)
            Loop
            src.Close()
        Catch ex As Exception
            ' On a read error the user sees the message and path. Entries read before the error
            ' stay in the array.
            MsgBox(Err.Description & " : " & pathStr)
            If Not src Is Nothing Then src.Close()
        End Try
    End Sub
    Public Sub GetRevNotes(ByRef myDoc As String, ByRef myProject As String)
        Dim periodLoc As Integer
        Dim pathStr As String
        Dim line As String
        Dim dotType As String
        Dim i As Integer
        Dim src As System.IO.StreamReader = Nothing

        ' Same folder layout as GetRevisions, but each whole history line is kept. The lookups
        ' below split it themselves: field 0 holds the date and time, field 1 the person, field 2
        ' the action and field 3 the note.
        ReDim Preserve myRevNotes(0)
        If InStr(myDoc, ".") = 0 Then Exit Sub
        periodLoc = InStrRev(myDoc, ".")
        dotType = UCase(Mid(myDoc, periodLoc + 1))
        pathStr = pdmPath & "projects\" & myProject & "\" & Left(myDoc, periodLoc - 1) & "_" & dotType & "\"
        pathStr = pathStr & "history.pdmw"
        Try
            If Not System.IO.File.Exists(pathStr) Then Exit Sub
            src = New System.IO.StreamReader(pathStr)
            i = 0
            Do While src.EndOfStream = False
                i = i + 1
                ReDim Preserve myRevNotes(i)
                line = src.ReadLine
                If Left(line, 1) = "#" And src.EndOfStream = False Then line = src.ReadLine
                myRevNotes(i) = line
            Loop
            src.Close()
        Catch ex As Exception
            MsgBox(Err.Description & " : " & pathStr)
            If Not src Is Nothing Then src.Close()
        End Try
    End Sub
    Public Function GetRevisionNote(ByRef myDoc As String, ByRef myProject As String, ByRef myRev As String) As String
        Dim revStr() As String
        Dim i As Integer

        GetRevisionNote = ""
        For i = 1 To UBound(myRevNotes)
            revStr = Split(myRevNotes(i), vbTab)
            If UBound(revStr) >= 3 Then
                ' Matches a line whose action starts with "CHECK IN" and ends with the revision,
                ' e.g. action "Check In Rev B" for myRev "B". A match with an empty note does not
                ' stop the search.
                If UCase(Left(revStr(2), 8)) = "CHECK IN" And Right(revStr(2), Len(myRev)) = myRev Then GetRevisionNote = revStr(3)
            End If
            If GetRevisionNote <> "" Then Exit For
        Next i
    End Function
    Public Function GetRevisionDate(ByRef myDoc As String, ByRef myProject As String, ByRef myRev As String) As String
        Dim revStr() As String
        Dim i As Integer
        Dim aStr As String

        GetRevisionDate = ""
        For i = 1 To UBound(myRevNotes)
            revStr = Split(myRevNotes(i), vbTab)
            If UBound(revStr) >= 2 Then
                If UCase(Left(revStr(2), 8)) = "CHECK IN" And UCase(Right(revStr(2), Len(myRev))) = UCase(myRev) Then
                    ' The date part is the text before the first space in field 0, reordered by
                    ' DateFormat.
                    aStr = Left(revStr(0), InStr(revStr(0), " ") - 1)
                    GetRevisionDate = DateFormat(aStr)
                End If
            End If
            If GetRevisionDate <> "" Then Exit For
        Next i
    End Function
    Public Function GetRevisionPerson(ByRef myDoc As String, ByRef myProject As String, ByRef myRev As String) As String
        Dim revStr() As String
        Dim i As Integer
        Dim gotRev As String

        ' gotRev is set by a check-in or bumped-rev line for myRev and cleared by one for another
        ' revision. The person on the first later status-change line whose note ends in "APPROVED"
        ' is returned. With "Check In B", then "Check In C", then an approval, the result for B is
        ' "".
        gotRev = ""
        'check-in or bumped rev
        For i = 1 To UBound(myRevNotes)
            revStr = Split(myRevNotes(i), vbTab)
            If UBound(revStr) >= 3 Then
                If UCase(Left(revStr(2), 8)) = "CHECK IN" Or UCase(Left(revStr(2), 10)) = "BUMPED REV" Then
                    If UCase(Right(revStr(2), Len(myRev))) = UCase(myRev) Then
                        gotRev = myRev
                    Else
                        gotRev = ""
                    End If
                End If
                If gotRev <> "" And UCase(Left(revStr(2), 13)) = "STATUS CHANGE" And UCase(Right(revStr(3), 8)) = "APPROVED" Then
                    Return revStr(1)
                End If
            End If
        Next i
        Return ""
    End Function
    Public Function GetRevisionProperty(ByRef myDoc As String, ByRef myProject As String, ByRef myRev As String, ByRef myProperty As String) As String
        Dim revStr() As String
        Dim periodLoc As Integer
        Dim pathStr As String
        Dim line As String
        Dim dotType As String
        Dim src As System.IO.StreamReader = Nothing

        GetRevisionProperty = ""
        If InStr(myDoc, ".") = 0 Then Exit Function
        periodLoc = InStrRev(myDoc, ".")
        dotType = UCase(Mid(myDoc, periodLoc + 1))
        pathStr = pdmPath & "projects\" & myProject & "\" & Left(myDoc, periodLoc - 1) & "_" & dotType & "\"
        ' Properties live in a subfolder named after the revision, inside the document's folder.
        pathStr = pathStr & myRev & "\"
        pathStr = pathStr & "properties.pdmw"
        Try
            If Not System.IO.File.Exists(pathStr) Then Exit Function

            src = New System.IO.StreamReader(pathStr)
            Do While src.EndOfStream = False
                line = src.ReadLine
                If Left(line, 1) = "#" And src.EndOfStream = False Then line = src.ReadLine
                revStr = Split(line, vbTab)
                If UBound(revStr) >= 1 Then
                    ' Lines are name, tab, value. The whole file is read, so the last line with a
                    ' matching name wins.
                    If revStr(0) = myProperty Then GetRevisionProperty = revStr(1)
                End If
            Loop
            src.Close()
        Catch ex As Exception
            MsgBox(Err.Description & " : " & pathStr)
            If Not src Is Nothing Then src.Close()
        End Try
    End Function
    Public Function GetCheckedPerson(ByRef myDoc As String, ByRef myProject As String, ByRef aStatus As String) As String
        Dim revStr() As String
        Dim i As Integer

        'STATUS CHANGE aStatus
        For i = 1 To UBound(myRevNotes)
            revStr = Split(myRevNotes(i), vbTab)
            If UBound(revStr) >= 3 Then
                ' InStr returns a position, and True And a nonzero position is nonzero, so it
                ' counts as a match. An empty aStatus matches every status-change line. The first
                ' match's person field is returned.
                If InStr(revStr(2), "Status Change") > 0 And InStr(revStr(3), aStatus) Then Return revStr(1)
            End If
        Next i
        Return ""
    End Function
    Public Function GetCheckedDate(ByRef myDoc As String, ByRef myProject As String, ByRef aStatus As String) As String
        Dim revStr() As String
        Dim i As Integer
        Dim aStr As String

        For i = 1 To UBound(myRevNotes)
            revStr = Split(myRevNotes(i), vbTab)
            If UBound(revStr) >= 3 Then
                If InStr(revStr(2), "Status Change") > 0 And InStr(revStr(3), aStatus) Then
                    ' Same date extraction as GetRevisionDate, taken from the first matching
                    ' status change.
                    aStr = Left(revStr(0), InStr(revStr(0), " ") - 1)
                    Return DateFormat(aStr)
                End If
            End If
        Next i
        Return ""
    End Function
    Public Function DateFormat(ByRef inDate As String) As String
        ' Swaps the first two two-character parts and keeps the last two characters: "12/25/23"
        ' becomes "25/12/23". It uses fixed positions, so it expects two-digit parts separated by
        ' one character.
        DateFormat = Mid(inDate, 4, 2) & "/" & Left(inDate, 2) & "/" & Right(inDate, 2)
    End Function
    Public Function GetProjectName(ByRef myDesc As String) As String
        Dim pathStr As String
        Dim line As String
        Dim projectStr() As String
        Dim src As System.IO.StreamReader = Nothing

        pathStr = pdmPath & "pdmrc\projects.pdmw"
        ' The description is returned unchanged when the file is missing or no line matches.
        ' Otherwise the result is field 1 of the last line whose field 2 equals the description.
        GetProjectName = myDesc
        Try
            If Not System.IO.File.Exists(pathStr) Then Exit Function

            src = New System.IO.StreamReader(pathStr)
            Do While src.EndOfStream = False
                line = src.ReadLine
                If Left(line, 1) = "#" And src.EndOfStream = False Then line = src.ReadLine
                projectStr = Split(line, vbTab)
                If UBound(projectStr) >= 2 Then
                    If projectStr(2) = myDesc Then GetProjectName = projectStr(1)
                End If
            Loop
            src.Close()
        Catch ex As Exception
            MsgBox(Err.Description & " : " & pathStr)
            If Not src Is Nothing Then src.Close()
        End Try
    End Function
End Module
