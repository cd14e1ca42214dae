Public Class Probe
  <Fact> Public Sub P()
    Dim app As New SldWorks() : app.ShowMessages = False
    Dim r As New Host.HostRunner(app, New DraleFen.clsDraleFenAddin())
    mdlGlobals.myEnableImportExportDXF = True : mdlGlobals.myEnableSweep = True
    r.Connect()
    Console.WriteLine("APPPATH=" & mdlGlobals.myAppPath)
    Dim ui As New UiSteps(Sub(f)
        Console.WriteLine("FORM " & f.GetType().FullName & " " & f.Text)
        Dim q As New Queue(Of Control)(f.Controls.Cast(Of Control))
        While q.Count > 0
          Dim c = q.Dequeue()
          Console.WriteLine("  " & c.GetType().FullName & " '" & c.Text & "' " & c.Name)
          For Each k As Control In c.Controls : q.Enqueue(k) : Next
        End While
        f.Close()
      End Sub)
    Dim d As New SaveFileDialog
    Console.WriteLine(d.ShowDialog())
    ui.Check()
  End Sub
End Class
