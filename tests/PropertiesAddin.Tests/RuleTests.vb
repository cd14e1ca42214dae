''' <summary>The rules under the jobs: options, property definitions, numbers, body sizes, vault files.</summary>
Public Class RuleTests
    Inherits AddinFolder

    <Fact>
    Public Sub OptionsAreReadAndRedirected()
        Dim app = Path.GetDirectoryName(myBin)
        ' The extra lines come after the shipped ones. Text after an apostrophe is dropped, so
        ' "Old' a comment" yields just "Old". "Lower" sets the case to 1. The prefixes, the border
        ' flag and the vault path checked below come from the shipped lines, not from these
        ' extras.
        WriteShippedOptions("TEXTCASE,Lower", "RemoveProperty,Old' a comment", "DROPDOWNLENGTH,5", "TEXTFILESFOLDER," & myRoot)
        ReadOptionsFile(False)
        ' The number program's path is built from the add-in's own bin folder, keeping the mixed
        ' separators exactly as written.
        Assert.Equal(app & "\SoltaRex/SoltaRex.exe", myNumberExe)
        Assert.Equal({"P", "A", "D"}, {myPartPrefix, myAssyPrefix, myDrawingPrefix})
        Assert.Equal(1, myCase)
        Assert.Equal({"Old"}, myRemoveProperties)
        Assert.Equal(5, myDropDownLength)
        Assert.True(myManageConfigs)
        Assert.True(PdmWorksHelpers.updateBorder)
        Assert.Equal("Vault\", PdmWorksHelpers.pdmPath)
        ' The redirected folder has no Options.txt yet: the first file's options stay.
        Assert.Equal(myRoot & "\", myTextPath)

        ' With one there, it replaces them.
        Put("Options.txt", "PARTNUMBERPREFIX,Q", "HideForm,1", "Vault,V2")
        ' Reading again resets every option before applying the file in the redirected folder.
        ' Options this file leaves out therefore fall back: the assembly prefix becomes empty, the
        ' exe unset, the case -1 and the remove list empty.
        ReadOptionsFile(False)
        Assert.Equal({"Q", ""}, {myPartPrefix, myAssyPrefix})
        Assert.True(myHideForm)
        ' Appending "" makes the check pass whether the path was reset to Nothing or to an empty
        ' string.
        Assert.Equal("", myNumberExe & "")
        Assert.Equal(-1, myCase)
        Assert.Empty(myRemoveProperties)
        Assert.False(PdmWorksHelpers.updateBorder)
        ' A trailing backslash is added to the vault name, so "V2" is held as "V2\".
        Assert.Equal("V2\", PdmWorksHelpers.pdmPath)

        ' Without a redirect the text files are the add-in's.
        WriteShippedOptions()
        ' With no extra lines there is no redirect, and the text path returns to the add-in folder
        ' plus a backslash.
        ReadOptionsFile(False)
        Assert.Equal(app & "\", myTextPath)
        Assert.False(myHideForm)
    End Sub

    ''' <summary>frmProperties for a new part of a fresh session, on the test's Properties.txt and Numbers.txt.</summary>
    Private Function ShowForm(ParamArray steps() As Action(Of Form)) As DialogResult
        ' Redirecting the text files to the test folder makes the form read this test's
        ' Properties.txt and Numbers.txt.
        WriteShippedOptions("TEXTFILESFOLDER," & myDir)
        ReadOptionsFile(False)
        ' With messages off, the application never blocks the run on a message box.
        swApp = New SldWorks With {.ShowMessages = False}
        swApp.SetCurrentWorkingDirectory(myDir)
        Part = swApp.NewDocument("Part.prtdot", 0, 0, 0)
        ' These flags are shared globals, so each one is reset here; otherwise a previous test
        ' could change how the form opens.
        isNew = True : isVirtual = False : isVirtualSave = False : isNewConfig = False : myConfig = ""
        ' ShowDialog blocks until the steps close the form; its result is assigned to the function
        ' name and returned.
        UiSteps.Play(Sub() ShowForm = New frmProperties().ShowDialog(), steps)
    End Function

    <Fact>
    Public Sub PropertiesFileGivesARowPerTypeAndLookupsGiveInitials()
        ShowForm(Sub(f)
                     Assert.Equal({True, True, False, False, False, True, True, True, True}, Enumerable.Range(0, 9).Select(Function(i) Row(Of TextBox)(f, i).Visible))
                     Assert.Equal(60, Row(Of TextBox)(f, 0).MaxLength)
                     Assert.Equal({"Bolt", "Nut"}, Row(Of ComboBox)(f, 3).Items.Cast(Of String)())
                     Assert.Equal("Bolt", Row(Of ComboBox)(f, 3).Text)
                     Row(Of ComboBox)(f, 3).Text = ""
                     ' Emptying the list in row 3 marks it red, while row 4 stays white.
                     Assert.Equal({Color.Red, Color.White}, {Row(Of ComboBox)(f, 3).BackColor, Row(Of ComboBox)(f, 4).BackColor})
                     Row(Of ComboBox)(f, 3).SelectedIndex = 1
                     ' Picking "Nut" (index 1) narrows row 4 to the sizes listed for it, here only
                     ' "M6".
                     Assert.Equal({"M6"}, Row(Of ComboBox)(f, 4).Items.Cast(Of String)())
                     Row(Of ComboBox)(f, 4).SelectedIndex = 0
                     ' Row 7 is built from rows 3 and 4 joined by a hyphen. The user cannot edit
                     ' it.
                     Assert.Equal("Nut-M6", Row(Of TextBox)(f, 7).Text)
                     Assert.False(Row(Of TextBox)(f, 7).Enabled)
                     Assert.Equal("ME", Row(Of TextBox)(f, 5).Text)
                     Assert.True(Row(Of TextBox)(f, 6).ReadOnly)
                     ' The date row is filled with today's date as day/month/year and is
                     ' read-only.
                     Assert.Equal(Now.ToString("dd/MM/yyyy"), Row(Of TextBox)(f, 6).Text)
                     CType(f, frmProperties).btnCancel.PerformClick()
                 End Sub)
        Assert.Equal("AP", GetInitials("approver"))
        Assert.Equal("JS", GetInitials("JSMITH"))
        ' A name with no lookup entry gives an empty string rather than an error.
        Assert.Equal("", GetInitials("nobody"))
        ' Rows before the lookup are skipped line for line as the form reads them.
        Put("Properties.txt", "Code", "COMBINE", "N", "A,B", "Quantity", "INTEGER", "N", "Parts", "DATABASE", "N", "c", "t", "f", "f",
            "Drawn_By", "LOOKUP", "N", "jsmith,JS", "$$END")
        ' Each row is a name, a type and a flag, followed by type-specific lines: one for COMBINE,
        ' none for INTEGER, four for DATABASE. GetInitials must skip exactly these lines to reach
        ' the LOOKUP pairs.
        Assert.Equal("JS", GetInitials("jsmith"))
    End Sub

    <Fact>
    Public Sub ListsDropDownAndStillUpdateAfterARefusedOk()
        ShowForm(Sub(f)
                     ' Selecting while the list is dropped down must still refill row 4.
                     Row(Of ComboBox)(f, 3).DroppedDown = True
                     Row(Of ComboBox)(f, 3).SelectedIndex = 1
                     Row(Of ComboBox)(f, 3).DroppedDown = False
                     Assert.Equal({"M6"}, Row(Of ComboBox)(f, 4).Items.Cast(Of String)())
                     CType(f, frmProperties).tNumber.Text = ""
                     ' With an empty number, OK is refused and a message opens. The next step
                     ' closes that message, and the third step finds the form again.
                     CType(f, frmProperties).btnOK.PerformClick()
                 End Sub,
                 Sub(f) f.Close(),
                 Sub(f)
                     CType(f, frmProperties).tNumber.Text = "P1"
                     Row(Of ComboBox)(f, 3).SelectedIndex = 0
                     Row(Of ComboBox)(f, 4).SelectedIndex = 1
                     CType(f, frmProperties).btnOK.PerformClick()
                 End Sub)
        ' After OK the chosen values are stored on the part, including the combined code.
        Assert.Equal({"Bolt", "M8", "Bolt-M8"}, {GetVariable("Type"), GetVariable("Size"), GetVariable("Code")})
    End Sub

    <Fact>
    Public Sub NumbersAreReservedPaddedToTheLastLineAndHandedBack()
        ' The last line has five digits, so the next number is 00042 (41 + 1, padded to five) with
        ' the part prefix P.
        Put("Numbers.txt", "0040", "00041")
        Assert.Equal(DialogResult.Cancel, ShowForm(Sub(f)
                                                       Assert.Equal("P00042", CType(f, frmProperties).tNumber.Text)
                                                       ' The number is written to the register as soon as
                                                       ' the form opens.
                                                       Assert.Equal({"0040", "00041", "00042"}, Numbers())
                                                       CType(f, frmProperties).btnCancel.PerformClick()
                                                   End Sub))
        ' Cancel removes the reserved line again.
        Assert.Equal({"0040", "00041"}, Numbers())
        Assert.Equal(DialogResult.OK, ShowForm(Sub(f) CType(f, frmProperties).btnOK.PerformClick()))
        Assert.Equal({"0040", "00041", "00042"}, Numbers())
        Assert.Equal("P00042", GetVariable("Number"))
    End Sub

    <Fact>
    Public Sub BodyBoxGivesLengthWidthHeightLargestFirst()
        Dim app As New SldWorks With {.ShowMessages = False}
        myConfig = "" : wrapString = "$$"
        ' The same 10×20×30 mm box is tried with its sides in each order. The values always come
        ' out largest first, in millimetres to two decimals (0.03 m gives "30.00").
        For Each b In {Box(0.03, 0.01, 0.02), Box(0.01, 0.02, 0.03), Box(0.02, 0.03, 0.01)}
            Part = app.NewDocument("Part.prtdot", 0, 0, 0)
            Part.AddBody(b)
            CalcMassProps()
            Assert.Equal({"30.00", "20.00", "10.00"}, {GetVariable("Length"), GetVariable("Width"), GetVariable("Height")})
        Next
        ' Another format takes its decimals from the Length held.
        SetVariable("Length", "1.234")
        ' The held "1.234" has three decimals, so 30 mm is written as "30.000" rather than with
        ' the one decimal passed here.
        CalcMassProps("0.0")
        Assert.Equal("30.000", GetVariable("Length"))
        Part = app.NewDocument("Part.prtdot", 0, 0, 0)
        CalcMassProps()
        ' A part without bodies creates no Length property.
        Assert.False(VariableExists("Length"))
    End Sub

    <Fact>
    Public Sub VaultFilesGiveRevisionsNotesPeopleDatesAndProject()
        WriteVault()
        ' The vault path needs its trailing backslash, because file names are appended to it
        ' directly.
        PdmWorksHelpers.pdmPath = myDir & "vault\"
        Assert.Equal("PRJ1", GetProjectName("My Project"))
        ' A name that is not a known project comes back unchanged.
        Assert.Equal("Other", GetProjectName("Other"))
        GetRevisions("m.sldprt", "PRJ1")
        ' Slot 0 is left empty and the revisions start at index 1.
        Assert.Equal({Nothing, "A", "B"}, myRevisions)
        GetRevNotes("m.sldprt", "PRJ1")
        Assert.Equal(7, myRevNotes.Length)
        Assert.Equal("Second issue", GetRevisionNote("m.sldprt", "PRJ1", "B"))
        Assert.Equal("02/14/24", GetRevisionDate("m.sldprt", "PRJ1", "B"))
        Assert.Equal("approver", GetRevisionPerson("m.sldprt", "PRJ1", "A"))
        Assert.Equal("checker", GetCheckedPerson("m.sldprt", "PRJ1", "Checked"))
        Assert.Equal("01/12/24", GetCheckedDate("m.sldprt", "PRJ1", "Checked"))
        Assert.Equal("Approved", GetRevisionProperty("m.sldprt", "PRJ1", "B", "Status"))
        ' A revision without that property gives an empty string.
        Assert.Equal("", GetRevisionProperty("m.sldprt", "PRJ1", "A", "Status"))
        GetRevisions("none.sldprt", "PRJ1")
        ' With no file, only the empty slot 0 remains.
        Assert.Single(myRevisions)
    End Sub
End Class
