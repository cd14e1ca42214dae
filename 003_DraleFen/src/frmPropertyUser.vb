Option Compare Text
Public Class frmPropertyUser

    Private myProp As clsPropertyDefinitions
    Private myLists As New List(Of List(Of String))
    Private myValues As New List(Of String)
    Private myProperties As New List(Of String)
    Private mySelectedList As String = ""
    Private mySelectedValue As String = ""
    Private myReturnList As New List(Of String)

    Public ReadOnly Property ReturnList As List(Of String)
        Get
            Return myReturnList
        End Get
    End Property

    Public Sub PopulatePreviousLists(ByVal inList As List(Of String))
        'this method populates the data from the inList if this user config window was called twice
        Dim Inx As Integer
        ' Each entry is "login<Tab>value", the format built when the form closes, and takes one
        ' line in each box, empty or not. An entry without a tab adds a login but no value.
        For Inx = 0 To inList.Count - 1
            'split the input list back into the two columns based on the tab character in between them
            Dim ss() As String = Split(inList(Inx), vbTab)
            If Not ss Is Nothing Then
                If Inx > 0 Then tUserList.Text &= vbNewLine  'add a newline before any new entry
                tUserList.Text &= ss(0)   'first column is the Windows Login
                If UBound(ss) >= 1 Then
                    If Inx > 0 Then tPropsList.Text &= vbNewLine    'add a newline before any new entries
                    tPropsList.Text &= ss(1)    'second column is the property value
                End If
            End If
        Next
    End Sub

    Private Sub frmPropertyUser_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On Cancel, ReturnList keeps its previous contents.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub

        'make sure that there are the same number of entries in the user list as the properties list
        Dim Inx As Integer
        Dim userlist() As String = Split(tUserList.Text, vbNewLine)
        Dim propslist() As String = Split(tPropsList.Text, vbNewLine)
        If tUserList.Text = "" And tPropsList.Text = "" Then
            MsgBox("One of the lists is empty.")
            e.Cancel = True
            Exit Sub
        End If

        ' A trailing newline counts as an entry: "u1" + newline + "u2" is 2 entries, and "A" +
        ' newline + "B" + newline is 3, so the pair is rejected.
        If UBound(userlist) <> UBound(propslist) Then
            MsgBox("There are different numbers of entries in the two lists.")
            e.Cancel = True
            Exit Sub
        End If

        'clear the return list, then assign the final values from the form
        myReturnList.Clear()
        For Inx = 0 To UBound(userlist)
            myReturnList.Add(userlist(Inx) & vbTab & propslist(Inx))
        Next

    End Sub

End Class
