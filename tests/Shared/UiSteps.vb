''' <summary>
''' Plays the person at the screen: while a modal window runs its message loop, a timer takes
''' one step a tick against the window on top, so tests close dialogs the way a user would.
''' </summary>
Public Class UiSteps
    Private WithEvents myTimer As New Timer With {.Interval = 200}
    Private mySteps As New Queue(Of Action(Of Form))
    Public Failure As Exception

    Public Sub New(ParamArray steps() As Action(Of Form))
        For Each s In steps
            mySteps.Enqueue(s)
        Next
        myTimer.Start()
    End Sub

    Public Shared Function Top() As Form
        Return If(Application.OpenForms.Count = 0, Nothing, Application.OpenForms(Application.OpenForms.Count - 1))
    End Function

    Private Sub Tick(sender As Object, e As EventArgs) Handles myTimer.Tick
        If mySteps.Count = 0 Then myTimer.Stop() : Return
        Dim f = Top()
        If f Is Nothing Then Return
        ' Run outside the tick, so a step that opens a modal window doesn't stop the next ones.
        Dim stepNow = mySteps.Dequeue()
        f.BeginInvoke(New Action(Sub()
                                     Try
                                         stepNow(f)
                                     Catch ex As Exception
                                         Failure = ex
                                         mySteps.Clear()
                                         For i = Application.OpenForms.Count - 1 To 0 Step -1
                                             Application.OpenForms(i).Close()
                                         Next
                                     End Try
                                 End Sub))
    End Sub

    ''' <summary>Runs the modal code while the steps play, then throws what a step found wrong.</summary>
    Public Shared Sub Play(modal As Action, ParamArray steps() As Action(Of Form))
        Dim ui As New UiSteps(steps)
        modal()
        ui.Check()
    End Sub

    ''' <summary>Throws what a step found wrong, once the modal code has returned.</summary>
    Public Sub Check()
        myTimer.Stop()
        If Failure IsNot Nothing Then Throw New Exception("UI step failed", Failure)
    End Sub
End Class
