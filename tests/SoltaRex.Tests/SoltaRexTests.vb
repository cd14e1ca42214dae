Imports SoltaRex

''' <summary>SoltaRex as it runs: Sub Main with Options.txt beside the exe and the registers in TextFileFolder.</summary>
Public Class SoltaRexTests
    ''' <summary>
    ''' The directory of the program under test, with a trailing slash; Options.txt, Input.txt and
    ''' Output.txt sit here.
    ''' </summary>
    Private ReadOnly myDir As String = Path.GetDirectoryName(GetType(frmSoltaRex).Assembly.Location) & "/"
    ''' <summary>
    ''' Each test gets its own new folder, because xUnit builds a fresh instance per test.
    ''' </summary>
    Private ReadOnly myFolder As String = Path.Combine(Path.GetTempPath(), "soltarex-" & Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Every test starts with Options.txt pointing at the temporary folder, the two prefixes AB and
    ''' CD, their registers, and no Input.txt left over.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(myFolder)
        File.WriteAllText(myDir & "Options.txt", "TextFileFolder," & myFolder & vbCrLf)
        File.WriteAllText(myFolder & "/Prefixes.txt", "AB" & vbCrLf & "CD" & vbCrLf)
        File.WriteAllText(myFolder & "/AB Numbers.txt", "0040" & vbCrLf & "00041" & vbCrLf)
        File.WriteAllText(myFolder & "/CD Numbers.txt", "0001" & vbCrLf)
        File.Delete(myDir & "Input.txt")
    End Sub

    Private Function Register(prefix As String) As String()
        Return File.ReadAllLines(myFolder & "/" & prefix & " Numbers.txt")
    End Function

    Private Shared Sub Pick(f As Form, index As Integer)
        CType(f, frmSoltaRex).cPrefix.SelectedIndex = index
    End Sub

    Private Sub RunMain(ParamArray steps() As Action(Of Form))
        ' Main with no arguments opens the dialog, and the steps act on it while it runs.
        UiSteps.Play(Sub() mdlGlobals.Main({}), steps)
    End Sub

    <Fact>
    Public Sub PickingPrefixReservesNextNumberAndOkWritesOutput()
        ' Picking AB reserves 00042: one more than the last line, padded to its five digits.
        RunMain(Sub(f) Pick(f, 0),
                Sub(f)
                    Assert.Equal("AB00042", CType(f, frmSoltaRex).tNumber.Text)
                    Assert.Equal("00042", Register("AB").Last())
                    ' Switching to CD hands AB's number back and reserves CD0002, padded to the
                    ' four digits of "0001".
                    Pick(f, 1)
                End Sub,
                Sub(f)
                    Assert.DoesNotContain("00042", Register("AB"))
                    Assert.Equal("CD0002", CType(f, frmSoltaRex).tNumber.Text)
                    CType(f, frmSoltaRex).Button1.PerformClick()
                End Sub)
        ' OK writes the number and its prefix beside the program, and CD keeps its reserved line.
        Assert.Equal({"Number,CD0002", "Prefix,CD"}, File.ReadAllLines(myDir & "Output.txt"))
        Assert.Equal({"0001", "0002"}, Register("CD"))
    End Sub

    <Fact>
    Public Sub ShippedOptionsWorkFromAnotherFolder()
        ' The shipped Options.txt names Data relative to the exe, and the program starts elsewhere.
        File.Copy(myDir & "../../../../../002_SoltaRex/src/Options.txt", myDir & "Options.txt", True)
        ' Moving the working directory proves the relative Data folder is resolved from the exe,
        ' not from the current folder.
        Dim here = Environment.CurrentDirectory
        Environment.CurrentDirectory = myFolder
        RunMain(Sub(f) Pick(f, 0),
                Sub(f)
                    Assert.Equal("AB0001", CType(f, frmSoltaRex).tNumber.Text)
                    Assert.Equal({"0001"}, File.ReadAllLines(myDir & "Data/AB Numbers.txt"))
                    f.Close()
                End Sub)
        Environment.CurrentDirectory = here
        ' Closing without OK hands 0001 back, leaving the shipped register empty and no second
        ' file created.
        Assert.Empty(File.ReadAllLines(myDir & "Data/AB Numbers.txt"))
        Assert.False(File.Exists(myDir & "Data/AB Numbers2.txt"))
    End Sub

    <Fact>
    Public Sub NumberArgumentIsReleasedWithoutWindow()
        Dim shown As Boolean
        ' A number argument is removed from its register without opening a window; the step only
        ' records a window if one shows.
        UiSteps.Play(Sub() mdlGlobals.Main({"AB00041"}),
                     Sub(f)
                         shown = True
                         f.Close()
                     End Sub)
        Assert.False(shown)
        Assert.Equal({"0040"}, Register("AB"))
    End Sub

    <Fact>
    Public Sub ClosingWithoutOkHandsNumberBack()
        RunMain(Sub(f) Pick(f, 0),
                Sub(f) Assert.Equal("00042", Register("AB").Last()),
                Sub(f) f.Close())
        Assert.Equal({"0040", "00041"}, Register("AB"))
        ' Closing hands the reserved number back and writes no output.
        Assert.False(File.Exists(myDir & "Output.txt"))
    End Sub

    <Fact>
    Public Sub InputPreselectsPrefixWithoutReserving()
        ' The prefix is taken from the number's start and selected. The number is shown but not
        ' reserved, so the register stays unchanged.
        File.WriteAllText(myDir & "Input.txt", "Number,AB0042" & vbCrLf)
        RunMain(Sub(f)
                    Assert.Equal("AB", CType(f, frmSoltaRex).cPrefix.Text)
                    Assert.Equal("AB0042", CType(f, frmSoltaRex).tNumber.Text)
                    CType(f, frmSoltaRex).Button1.PerformClick()
                End Sub)
        Assert.Equal({"0040", "00041"}, Register("AB"))
        Assert.Equal("Number,AB0042", File.ReadAllLines(myDir & "Output.txt")(0))
    End Sub

    <Fact>
    Public Sub ErrorPaths()
        ' OK with no number: the message is shown and the dialog stays open.
        Dim sawMessage As Boolean
        ' OK with no number opens a message. The second step sees it on top and closes it, and the
        ' third finds the dialog still open.
        RunMain(Sub(f) CType(f, frmSoltaRex).Button1.PerformClick(),
                Sub(f)
                    sawMessage = TypeOf f IsNot frmSoltaRex
                    f.Close()
                End Sub,
                Sub(f)
                    Assert.IsType(Of frmSoltaRex)(f)
                    f.Close()
                End Sub)
        Assert.True(sawMessage)
        Assert.False(File.Exists(myDir & "Output.txt"))

        ' A register that cannot be opened: after its message OK finds no number to write.
        File.Delete(myFolder & "/CD Numbers.txt")
        ' After picking AB, picking CD hands 00042 back, then fails to open CD and shows a
        ' message. OK then shows another message. The remaining steps close that message and the
        ' dialog.
        RunMain(Sub(f) Pick(f, 0), Sub(f) Pick(f, 1), Sub(f) f.Close(),
                Sub(f) CType(f, frmSoltaRex).Button1.PerformClick(), Sub(f) f.Close(), Sub(f) f.Close())
        Assert.False(File.Exists(myDir & "Output.txt"))
        Assert.Equal({"0040", "00041"}, Register("AB"))

        ' Options.txt without TextFileFolder, then no Options.txt: the program cannot start.
        For Each options In {"Other,value", Nothing}
            If options Is Nothing Then File.Delete(myDir & "Options.txt") Else File.WriteAllText(myDir & "Options.txt", options)
            ' The folder is cleared first, so an earlier test's value cannot make ReadOptions
            ' succeed; the step closes the message it shows.
            mdlGlobals.myTextFileFolder = ""
            UiSteps.Play(Sub() Assert.False(mdlGlobals.ReadOptions()), Sub(f) f.Close())
        Next
    End Sub
End Class
