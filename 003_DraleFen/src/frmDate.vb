''' <summary>
''' On load, sets DateTimePicker1 to the last day of the current month: first of the month, plus one
''' month, minus one day.
''' </summary>
Public Class frmDate

    Private Sub frmDate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim mydate As Date = New Date(Now.Year, Now.Month, 1)
        mydate = mydate.AddMonths(1)
        mydate = mydate.AddDays(-1)
        DateTimePicker1.Value = mydate
    End Sub

End Class
