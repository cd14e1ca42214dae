Option Compare Text
Imports System.Data.OleDb
Public Class frmPropertyDatabaseLink

    ''' <summary>
    ''' Clears the flag and the list first, so a failed retest blocks OK even if an earlier test
    ''' passed.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        'Test the connection string and query
        isTestCompletedOK = False

        'clear the results box
        lstResults.Items.Clear()

        If tConnectionString.Text = "" Then
            MsgBox("Please enter a valid connection string.")
            Exit Sub
        End If
        If tQuery.Text = "" Then
            MsgBox("Please enter a valid query string.")
            Exit Sub
        End If

        Dim cn As New OleDbConnection
        Dim com As OleDbCommand
        Dim drLink As OleDbDataReader

        Try
            cn.ConnectionString = tConnectionString.Text
            cn.Open()   'OPEN CONNECTION TO DATABASE
        Catch ex As Exception
            MsgBox("Error connecting to database:" & vbNewLine & ex.Message)
        End Try

        'catch if there's a problem opening the database
        If cn.State <> ConnectionState.Open Then
            ' Execution continues after this message; the query then fails, the list stays empty,
            ' and the test ends at "No results." with the flag still False.
            MsgBox("Error connecting to database")
        End If

        Try
            com = New OleDbCommand()
            com.Connection = cn
            com.CommandText = tQuery.Text   'SET COMMAND ACCORDING TO QUERY STRING
            drLink = com.ExecuteReader()

            ' Only the first column of each row is shown.
            While drLink.Read()
                'add to results box
                lstResults.Items.Add(drLink.Item(0))
            End While
            drLink.Close() 'all done with the data reader

        Catch ex As Exception
            MsgBox("Error running the query:" & vbNewLine & ex.Message)
        End Try
        cn.Close()
        'end test connection string and query

        'if no results are returned, reject the change
        If lstResults.Items.Count = 0 Then
            MsgBox("No results.")
            Exit Sub
        End If

        'flag that test was completed
        isTestCompletedOK = True

    End Sub

    Private Sub frmPropertyDatabaseLink_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Check that the connection string and query are valid before allowing the form to close
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' Only OK is checked; Cancel closes without a test. Setting e.Cancel keeps the dialog
        ' open.
        If isTestCompletedOK = False Then
            MsgBox("Please complete a successful test first.")
            e.Cancel = True
            Exit Sub
        End If

        Exit Sub

    End Sub

    Private isTestCompletedOK As Boolean = False

End Class
