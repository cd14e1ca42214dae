Imports System.Xml.Serialization

''' <summary>DraleFen's property jobs as the host starts them: commands, document events and file-name prompts.</summary>
Public Class PropertyJobsTests
    Implements IDisposable
    Private ReadOnly myDir As String = Path.Combine(Path.GetTempPath(), "dralefen-" & Guid.NewGuid().ToString("N")) & "/"
    Private myApp As SldWorks
    Private myHost As Host.HostRunner
    Private myOptions As New clsPropertyOptions With {.EnableProperties = True, .WrapString = "$$"}
    Private myDefs As New clsPropertyDefinitions

    Public Sub New()
        Directory.CreateDirectory(myDir)
        ClearSettings()
        SaveSetting("DraleFen", "PropertySettings", "PropertyDefinitionsFile", myDir & "Defs.xml")
        SaveSetting("DraleFen", "PropertySettings", "PropertyOptionsFile", myDir & "Options.xml")
        SaveSetting("DraleFen", "PropertySettings", "Path", myDir)
        mdlGlobals.myEnablePropertiesAddin = True
        mdlGlobals.myEnableCopyProps = True
        mdlProperties.myIgnoreConfigs = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If myHost IsNot Nothing Then myHost.Disconnect()
        mdlGlobals.myEnablePropertiesAddin = False
        mdlGlobals.myEnableCopyProps = False
        ClearSettings()
        Directory.Delete(myDir, True)
    End Sub

    Private Shared Sub ClearSettings()
        Try
            DeleteSetting("DraleFen")
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function Prop(name As String, type As Integer, Optional mandatory As Boolean = False, Optional list As String = Nothing,
                                 Optional stringFormat As Integer = 0, Optional numberFormat As Integer = 0, Optional dateFormat As String = "") As clsProperty
        Dim p As New clsProperty With {.Name = name, .PropertyType = type, .Mandatory = mandatory, .StringFormat = stringFormat, .NumberFormat = numberFormat, .DateFormat = dateFormat}
        If list IsNot Nothing Then p.List.AddRange(list.Split("|"c))
        Return p
    End Function

    Private Shared Sub Write(Of T)(file As String, value As T)
        Using w As New StreamWriter(file)
            Call New XmlSerializer(GetType(T)).Serialize(w, value)
        End Using
    End Sub

    ''' <summary>Writes the definitions and options, starts a host session and loads the add-in.</summary>
    Private Sub Start(ParamArray defs() As clsProperty)
        myDefs.Properties.AddRange(defs)
        Write(myDir & "Defs.xml", myDefs)
        Write(myDir & "Options.xml", myOptions)
        myApp = New SldWorks With {.ShowMessages = False}
        myApp.SetCurrentWorkingDirectory(myDir)
        myHost = New Host.HostRunner(myApp, New clsDraleFenAddin)
        Assert.True(myHost.Connect())
    End Sub

    ''' <summary>A document file made in a session of its own, with these document-level properties.</summary>
    Private Function MakeDoc(name As String, ParamArray props() As String) As String
        Dim app As New SldWorks With {.ShowMessages = False}
        Dim ext = Path.GetExtension(name).ToLower()
        Dim doc = app.NewDocument(If(ext = ".sldasm", "Assembly.asmdot", If(ext = ".slddrw", "Drawing.drwdot", "Part.prtdot")), 0, 0, 0)
        For i = 0 To props.Length - 1 Step 2
            doc.Extension.CustomPropertyManager("").Add2(props(i), 30, props(i + 1))
        Next
        doc.SaveAs(myDir & name)
        Return myDir & name
    End Function

    Private Function Props(doc As ModelDoc2, Optional config As String = "") As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For Each p In doc.Extension.CustomPropertyManager(config).Items
            d(p.Name) = p.Value
        Next
        Return d
    End Function

    Private Sub Run(action As String, ParamArray steps() As Action(Of Form))
        UiSteps.Play(Sub() myHost.Run(action), steps)
    End Sub

    ''' <summary>Row i's text box, combo box or date picker in frmProperties.</summary>
    Private Shared Function Row(Of T As Control)(f As Form, i As Integer) As T
        Return CType(f, frmProperties).Panel1.Controls.OfType(Of T)().First(Function(c) CStr(c.Tag) = CStr(i))
    End Function

    Private Shared Sub Ok(f As Form)
        f.Controls.Find("btnOK", True).Cast(Of Button)().Single().PerformClick()
    End Sub

    Private Shared Sub Cancel(f As Form)
        f.Controls.Find("btnCancel", True).Cast(Of Button)().Single().PerformClick()
    End Sub

    ''' <summary>Answers a message box with the button of this text.</summary>
    Private Shared Sub Answer(f As Form, text As String)
        Assert.False(f.GetType().Namespace = "DraleFen", f.GetType().Name)
        f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    <Fact>
    Public Sub CustomPropertiesCommandWritesEveryKindOfRowAndTheMaterial()
        Dim file = MakeDoc("a.sldprt", "Note", "line one" & vbCrLf & "line two")
        Start(Prop("Description", 0, True, stringFormat:=1), Prop("Code", 0, stringFormat:=2), Prop("Note", 0, stringFormat:=3),
              Prop("Finish", 2, list:="Paint|Plate"), Prop("Material", 1, list:="Steel" & vbTab & "lib.Steel A|Alu" & vbTab & "lib.Alu B"),
              Prop("Grade", 1, True, list:="Material" & vbTab & "Steel" & vbTab & "S235|Material" & vbTab & "Steel" & vbTab & "S355|Material" & vbTab & "Alu" & vbTab & "6061"),
              Prop("Mass", 3, numberFormat:=2), Prop("Qty", 4, numberFormat:=3), Prop("Drawn", 5, True, dateFormat:="yyyy-MM-dd"),
              Prop("Author", 6, list:=Environment.UserName & vbTab & "Test User"))
        myHost.Run("open " & file)
        Run("command Custom Properties",
            Sub(f)
                Assert.Equal("line one$$line two", Row(Of TextBox)(f, 2).Text)
                Row(Of TextBox)(f, 0).Text = "STEEL PLATE"
                Row(Of TextBox)(f, 1).Text = "ab-1"
                Row(Of TextBox)(f, 2).Text = "Line ONE$$Line TWO"
                Row(Of ComboBox)(f, 3).SelectedIndex = 1
                Row(Of ComboBox)(f, 4).SelectedIndex = 0
                Assert.Equal({"S235", "S355"}, Row(Of ComboBox)(f, 5).Items.Cast(Of String)())
                Assert.Equal("S235", Row(Of ComboBox)(f, 5).Text)
                Row(Of TextBox)(f, 6).Text = "3.14159"
                Row(Of TextBox)(f, 7).Text = "7"
                Assert.Equal(Now.ToString("yyyy-MM-dd"), Row(Of TextBox)(f, 8).Text)
                Assert.Equal("Test User", Row(Of TextBox)(f, 9).Text)
                Ok(f)
            End Sub)
        Dim p = Props(myApp.ActiveDoc)
        Assert.Equal("Steel Plate", p("Description"))
        Assert.Equal("AB-1", p("Code"))
        Assert.Equal("line one" & vbCrLf & "line two", p("Note"))
        Assert.Equal("Plate", p("Finish"))
        Assert.Equal("S235", p("Grade"))
        Assert.Equal("3.14", p("Mass"))
        Assert.Equal("007", p("Qty"))
        Assert.Equal(Now.ToString("yyyy-MM-dd"), p("Drawn"))
        Assert.Equal("Test User", p("Author"))
        Assert.False(p.ContainsKey("Number"))
        Assert.Equal("Steel A", myApp.ActiveDoc.Material)
        Assert.Equal("lib", myApp.ActiveDoc.MaterialDatabase)
    End Sub

    <Fact>
    Public Sub RefusedOkLeavesTheRowsLive()
        Dim file = MakeDoc("r.sldprt")
        Start(Prop("Description", 0, True), Prop("Material", 1, list:="Oak|Brass"),
              Prop("Thickness", 1, True, list:="Material" & vbTab & "Oak" & vbTab & "22|Material" & vbTab & "Brass" & vbTab & "3"))
        myHost.Run("open " & file)
        Run("command Custom Properties",
            Sub(f)
                Row(Of ComboBox)(f, 1).SelectedIndex = 0
                Ok(f)
            End Sub,
            Sub(f) Answer(f, "OK"),
            Sub(f)
                Row(Of TextBox)(f, 0).Text = "shelf"
                Row(Of ComboBox)(f, 1).SelectedIndex = 1
                Ok(f)
            End Sub)
        Assert.Equal("3", Props(myApp.ActiveDoc)("Thickness"))
    End Sub
    Private Shared Function Full(file As String) As String
        Return Path.GetFullPath(file.Replace("\", "/"))
    End Function

    Private Function Numbers() As String()
        Return File.ReadAllLines(myDir & "Numbers.txt")
    End Function

    <Fact>
    Public Sub PartSaveAsReservesNumberWritesPropertiesAndNamesTheFile()
        File.WriteAllLines(myDir & "Numbers.txt", {"0041", "0043", "0042"})
        myOptions.UseNumbering = True : myOptions.NumberTxt = myDir & "Numbers.txt" : myOptions.PartPrefix = "P"
        myOptions.RemoveProperties.Add("Old")
        Start(Prop("Description", 0, True, stringFormat:=2))
        myHost.Run("new part")
        myApp.ActiveDoc.Extension.CustomPropertyManager("").Add2("Old", 30, "x")
        Run("saveas " & myDir & "typed.sldprt",
            Sub(f)
                Assert.Equal("P0044", CType(f, frmProperties).tNumber.Text)
                Assert.Equal("0044", Numbers().Last())
                Ok(f)
            End Sub,
            Sub(f)
                Answer(f, "OK")
            End Sub,
            Sub(f)
                Row(Of TextBox)(f, 0).Text = "bracket"
                Ok(f)
            End Sub)
        Dim doc = myApp.ActiveDoc
        Assert.Equal(Full(myDir & "P0044.SLDPRT"), Full(doc.GetPathName()))
        Assert.True(File.Exists(myDir & "P0044.SLDPRT"))
        Assert.Equal(New Dictionary(Of String, String) From {{"Description", "BRACKET"}, {"Number", "P0044"}}, Props(doc))

        ' Cancel hands the number back; the host then prompts for a name (frmPropertiesSplit), cancelled too.
        myHost.Run("new part")
        Run("saveas " & myDir & "typed.sldprt",
            Sub(f)
                Assert.Equal("P0045", CType(f, frmProperties).tNumber.Text)
                Cancel(f)
            End Sub,
            Sub(f)
                Assert.IsType(Of frmPropertiesSplit)(f)
                Cancel(f)
            End Sub)
        Assert.Equal({"0041", "0043", "0042", "0044"}, Numbers())
        Assert.Equal(Full(myDir & "typed.sldprt"), Full(myApp.ActiveDoc.GetPathName()))

        ' An existing file: No keeps the form open, Yes overwrites.
        File.WriteAllText(myDir & "P0045.SLDPRT", "")
        myHost.Run("new part")
        Run("saveas " & myDir & "typed2.sldprt",
            Sub(f)
                Row(Of TextBox)(f, 0).Text = "plate"
                Ok(f)
            End Sub,
            Sub(f) Answer(f, "No"),
            Sub(f)
                Assert.IsType(Of frmProperties)(f)
                Ok(f)
            End Sub,
            Sub(f) Answer(f, "Yes"))
        Assert.Equal(Full(myDir & "P0045.SLDPRT"), Full(myApp.ActiveDoc.GetPathName()))
        Assert.Contains("TYPE", File.ReadAllText(myDir & "P0045.SLDPRT"))
    End Sub
    Private Shared Function All(Of T As Control)(c As Control) As IEnumerable(Of T)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) If(TypeOf k Is T, {CType(k, T)}, {}).Concat(All(Of T)(k)))
    End Function

    ''' <summary>Clicks the button with this text (message boxes and dialogs too).</summary>
    Private Shared Sub Press(f As Form, text As String)
        All(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = text).PerformClick()
    End Sub

    ''' <summary>Types a file name into the open/save dialog and confirms it.</summary>
    Private Shared Sub PickFile(f As Form, file As String)
        f.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
    End Sub

    Private Shared Function Read(Of T)(file As String) As T
        Using r As New StreamReader(file)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(r), T)
        End Using
    End Function

    <Fact>
    Public Sub PropertyOptionsCommandImportsOpensSavesAndStoresTheOptions()
        File.WriteAllLines(myDir & "Legacy.txt", {"' legacy options", "HideForm,1 ' comment", "PARTNUMBERPREFIX,PX", "NUMBERPROGRAM,.\SoltaRex.exe",
                                                  "RemoveProperty,Old", "RemoveProperty,Older", "WRAPSTRING,##", "DROPDOWNLENGTH,12", "MANAGECONFIGS,0"})
        Write(myDir & "Other.xml", New clsPropertyOptions With {.PartPrefix = "OT", .NumberTxt = myDir & "n.txt"})
        Start(Prop("Description", 0))
        Dim appPath = mdlGlobals.myAppPath
        Run("command Property Options",
            Sub(f) CType(f, frmPropertyOptions).btnImport.PerformClick(),
            Sub(f) PickFile(f, myDir & "Legacy.txt"),
            Sub(f)
                Dim o = CType(f, frmPropertyOptions)
                Assert.True(o.chkHideForm.Checked)
                Assert.False(o.chkManageConfigs.Checked)
                Assert.True(o.chkNumbering.Checked And o.RadioButton1.Checked)
                Assert.Equal(appPath & "SoltaRex.exe", o.tNumberExe.Text)
                Assert.Equal("Old" & vbCrLf & "Older", o.tRemoveProps.Text)
                Assert.Equal("##", o.tWrapString.Text)
                Assert.Equal(12D, o.NumericUpDown1.Value)
                o.tOptionsFile.Text = myDir & "New.xml"
                Press(f, "OK")
            End Sub)
        Assert.Equal(appPath, mdlGlobals.myAppPath)
        Dim saved = Read(Of clsPropertyOptions)(myDir & "New.xml")
        For Each o In {saved, mdlProperties.myPropertyOptions}
            Assert.True(o.HideForm And o.UseNumbering And o.EnableProperties)
            Assert.Equal(appPath & "SoltaRex.exe", o.NumberExe)
            Assert.Equal({"Old", "Older"}, o.RemoveProperties)
        Next
        Assert.Equal(myDir & "New.xml", GetSetting("DraleFen", "PropertySettings", "PropertyOptionsFile"))
        Assert.Equal(myDir & "Defs.xml", GetSetting("DraleFen", "PropertySettings", "PropertyDefinitionsFile"))

        ' Open shows another file's options; Save writes the stored ones; Cancel keeps them.
        Run("command Property Options",
            Sub(f)
                Assert.Equal(myDir & "New.xml", CType(f, frmPropertyOptions).tOptionsFile.Text)
                CType(f, frmPropertyOptions).btnOpen.PerformClick()
            End Sub,
            Sub(f) PickFile(f, myDir & "Other.xml"),
            Sub(f)
                Assert.Equal("OT", CType(f, frmPropertyOptions).tPartPrefix.Text)
                Assert.True(CType(f, frmPropertyOptions).RadioButton2.Checked)
                Assert.False(CType(f, frmPropertyOptions).chkNumbering.Checked)
                CType(f, frmPropertyOptions).btnSave.PerformClick()
            End Sub,
            Sub(f) PickFile(f, myDir & "Saved.xml"),
            Sub(f) Press(f, "Cancel"))
        Assert.Equal(appPath & "SoltaRex.exe", Read(Of clsPropertyOptions)(myDir & "Saved.xml").NumberExe)
        Assert.Equal("", mdlProperties.myPropertyOptions.PartPrefix)
    End Sub

    Private Shared Function RowOf(f As Form, i As Integer) As List(Of Control)
        Return All(Of Control)(f).Where(Function(c) CStr(c.Tag) = CStr(i)).ToList()
    End Function

    <Fact>
    Public Sub PropertyDefinitionsCommandWritesTheDefinitionsUsedAtOnce()
        Directory.CreateDirectory(myDir & "mat")
        File.WriteAllText(myDir & "mat/lib.sldmat", "<m:materials xmlns:m=""http://www.solidworks.com/sldmaterials""><classification name=""Steel""><material name=""Steel A""/></classification></m:materials>")
        Dim part = MakeDoc("a.sldprt")
        Start(Prop("Description", 0))
        myApp.SetUserPreferenceStringValue(28, myDir & "mat")
        Run("command Property Definitions",
            Sub(f)
                Dim d = CType(f, frmPropertyDefinitions)
                For i = 1 To 4
                    d.btnAdd.PerformClick()
                    Dim r = RowOf(f, i)
                    r(0).Text = {"", "Finish", "Grade", "Author", "Material"}(i)
                    CType(r(1), ComboBox).SelectedIndex = {0, 2, 1, 6, 1}(i)
                    CType(r(3), ComboBox).SelectedIndex = 0
                Next
                d.btnFormat0.PerformClick()
            End Sub,
            Sub(f)
                CType(f, frmPropertyFormat).RadioButton3.Checked = True
                Press(f, "OK")
            End Sub,
            Sub(f) CType(RowOf(f, 1)(4), Button).PerformClick(),
            Sub(f)
                CType(f, frmPropertyList).tList.Text = "Paint" & vbCrLf & "Plate" & vbCrLf & "Bare"
                Press(f, "OK")
            End Sub,
            Sub(f) CType(RowOf(f, 2)(4), Button).PerformClick(),
            Sub(f)
                Dim l = CType(f, frmPropertyList)
                l.chkPreviousDropList.Checked = True
                l.cDropList.SelectedIndex = 0
                l.tList.Text = "Red"
                l.cValue.SelectedIndex = 1
                l.tList.Text = "Zinc" & vbCrLf & "Chrome"
                Press(f, "OK")
            End Sub,
            Sub(f)
                Answer(f, "OK")
            End Sub,
            Sub(f)
                CType(f, frmPropertyList).cValue.SelectedIndex = 2
                CType(f, frmPropertyList).tList.Text = "Raw"
                Press(f, "OK")
            End Sub,
            Sub(f) CType(RowOf(f, 3)(4), Button).PerformClick(),
            Sub(f)
                CType(f, frmPropertyUser).tUserList.Text = Environment.UserName & vbNewLine & "other"
                CType(f, frmPropertyUser).tPropsList.Text = "Test User" & vbNewLine & "Other User"
                Press(f, "OK")
            End Sub,
            Sub(f) CType(RowOf(f, 4)(4), Button).PerformClick(),
            Sub(f)
                CType(f, frmPropertyList).chkMaterial.Checked = True
                CType(f, frmPropertyList).tList.Text = "Steel"
                CType(f, frmPropertyList).btnAdd.PerformClick()
            End Sub,
            Sub(f)
                Dim m = CType(f, frmPropertyMaterial)
                Assert.Equal("lib", m.cLibrary.Text)
                m.cMaterial.SelectedIndex = 0
                Press(f, "OK")
            End Sub,
            Sub(f) Press(f, "OK"),
            Sub(f) Press(f, "OK"))
        Dim defs = Read(Of clsPropertyDefinitions)(myDir & "Defs.xml")
        Assert.Equal({"Description", "Finish", "Grade", "Author", "Material"}, defs.Properties.Select(Function(p) p.Name))
        Assert.Equal({0, 2, 1, 6, 1}, defs.Properties.Select(Function(p) p.PropertyType))
        Assert.Equal(2, defs.Properties(0).StringFormat)
        Assert.Equal({"Paint", "Plate", "Bare"}, defs.Properties(1).List)
        Assert.Equal({"Paint" & vbTab & "Red", "Plate" & vbTab & "Zinc", "Plate" & vbTab & "Chrome", "Bare" & vbTab & "Raw"}.Select(Function(x) "Finish" & vbTab & x), defs.Properties(2).List)
        Assert.Equal({Environment.UserName & vbTab & "Test User", "other" & vbTab & "Other User"}, defs.Properties(3).List)
        Assert.Equal({"Steel" & vbTab & "lib.Steel A"}, defs.Properties(4).List)

        myHost.Run("open " & part)
        Run("command Custom Properties",
            Sub(f)
                Row(Of TextBox)(f, 0).Text = "clip"
                Row(Of ComboBox)(f, 1).SelectedIndex = 1
                Assert.Equal({"Zinc", "Chrome"}, Row(Of ComboBox)(f, 2).Items.Cast(Of String)())
                Row(Of ComboBox)(f, 2).SelectedIndex = 1
                Row(Of ComboBox)(f, 4).SelectedIndex = 0
                Ok(f)
            End Sub)
        Assert.Equal(New Dictionary(Of String, String) From {{"Description", "CLIP"}, {"Finish", "Plate"}, {"Grade", "Chrome"}, {"Author", "Test User"}, {"Material", "Steel"}}, Props(myApp.ActiveDoc))
        Assert.Equal("Steel A", myApp.ActiveDoc.Material)
    End Sub
    Private Sub UseNumbers(prefix As String)
        File.WriteAllLines(myDir & "Numbers.txt", {"0041", "0043", "0042"})
        myOptions.UseNumbering = True : myOptions.NumberTxt = myDir & "Numbers.txt" : myOptions.PartPrefix = prefix
    End Sub

    <Fact>
    Public Sub SaveWritesBoxSizesWeightAndMaterial()
        Dim part = MakeDoc("s.sldprt", "MATERIAL", "Steel", "Length", "")
        Dim assy = MakeDoc("s.sldasm", "MATERIAL", "")
        Start(Prop("Description", 0))
        myApp.SetUserPreferenceStringValue(28, myDir & "mat;other")
        myHost.Run("open " & part)
        Dim b As New Body2
        b.CreatePlanarTrimSurfaceDLL(New Double() {0, 0, 0, 0.2, 0, 0, 0.2, 0.05, 0, 0, 0.05, 0}, Nothing)
        b.CreatePlanarTrimSurfaceDLL(New Double() {0, 0, 0.1, 0.2, 0, 0.1, 0.2, 0.05, 0.1, 0, 0.05, 0.1}, Nothing)
        myApp.ActiveDoc.AddBody(b)
        myHost.Run("save")
        Dim p = Props(myApp.ActiveDoc)
        Assert.Equal({"200.00", "100.00", "50.00"}, {p("Length"), p("Width"), p("Height")})
        Assert.Equal("""SW-Mass@s.sldprt""", p("Weight"))
        Assert.Equal("Steel", myApp.ActiveDoc.Material)
        Assert.Equal(myDir & "mat\solidworks materials.sldmat", myApp.ActiveDoc.MaterialDatabase)
        myHost.Run("open " & assy, "save")
        Assert.Equal("""SW-Mass@s.sldasm""", Props(myApp.ActiveDoc)("Weight"))
    End Sub

    <Fact>
    Public Sub NewConfigurationOpensTheFormForIt()
        myOptions.ManageConfigs = True
        Start(Prop("Description", 0))
        For Each kind In {"part", "assembly"}
            myHost.Run("new " & kind)
            Run("addconfig Cfg2",
                Sub(f)
                    Row(Of TextBox)(f, 0).Text = kind
                    CType(f, frmProperties).tNumber.Text = "N1"
                    Ok(f)
                End Sub)
            Assert.Equal(New Dictionary(Of String, String) From {{"Description", kind}, {"Number", "N1"}}, Props(myApp.ActiveDoc, "Cfg2"))
        Next
    End Sub

    <Fact>
    Public Sub VirtualComponentIsRenamedByItsNumber()
        UseNumbers("V")
        Start(Prop("Description", 0))
        myHost.Run("new assembly")
        Run("addvirtual",
            Sub(f)
                Assert.False(CType(f, frmProperties).tLocation.Visible)
                Assert.Equal("V0044", CType(f, frmProperties).tNumber.Text)
                Ok(f)
            End Sub)
        Dim comp = myApp.ActiveDoc.Root.Children.Single()
        Assert.Equal("V0044", comp.Name)
        Assert.Equal("V0044", comp.GetModelDoc().GetTitle())
        Assert.Equal("V0044", Props(comp.GetModelDoc())("Number"))
    End Sub

    <Fact>
    Public Sub ComponentAddedWithIgnorePropertiesAsksTheVault()
        Dim comp = MakeDoc("c.sldprt")
        Dim vault As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        vault.Start()
        myOptions.IgnoreProperties = True
        myOptions.SQLConnectionString = "Server=127.0.0.1," & CType(vault.LocalEndpoint, Net.IPEndPoint).Port & ";Connect Timeout=1"
        Start(Prop("Description", 0))
        myHost.Run("new assembly", "addcomponent " & comp)
        Assert.True(vault.Pending()) ' the EPDM lookup reached for its SQL Server, and returned when none answered
        vault.Stop()
    End Sub

    <Fact>
    Public Sub DrawingSaveAsAndSaveCopyTheModelPropertiesAndName()
        Dim model = MakeDoc("m.sldprt", "Description", "Shaft", "Number", "M1")
        myOptions.HideDrawingDialog = True
        Start(Prop("Description", 0))
        myHost.Run("new drawing")
        Dim drw = myApp.ActiveDoc
        drw.GetCurrentSheet().AddView(model)
        myHost.Run("saveas " & myDir & "typed.slddrw")
        Assert.Equal(Full(myDir & "m.slddrw"), Full(drw.GetPathName()))
        Assert.Equal(New Dictionary(Of String, String) From {{"Description", "Shaft"}, {"Number", "M1"}}, Props(drw))
        myApp.Documents.Single(Function(d) d.GetTitle() = "m.sldprt").Extension.CustomPropertyManager("").Set("Description", "Axle")
        myHost.Run("save")
        Assert.Equal("Axle", Props(drw)("Description"))
    End Sub

    <Fact>
    Public Sub FileNamePromptsNameComponentsByTheirNumberAndOtherFilesBySplitForm()
        Dim comp = MakeDoc("c.sldprt", "Number", "C7")
        UseNumbers("P")
        Start(Prop("Description", 0))
        myHost.Run("new assembly", "addcomponent " & comp)
        Dim name As String = Nothing
        UiSteps.Play(Sub() name = myApp.PromptForFilename(comp, 1, 1),
                     Sub(f)
                         Assert.Equal("C7", CType(f, frmProperties).tNumber.Text)
                         Row(Of TextBox)(f, 0).Text = "cap"
                         Ok(f)
                     End Sub)
        Assert.Equal(Full(myDir & "C7.SLDPRT"), Full(name))
        Assert.Equal("cap", Props(myApp.Documents.Single(Function(d) d.GetTitle() = "c.sldprt"))("Description"))

        Directory.CreateDirectory(myDir & "sub")
        Dim names As String() = Nothing
        UiSteps.Play(Sub() names = myApp.PromptForFileNames({comp, myDir & "other.sldprt"}, {1, 1}, 1),
                     Sub(f)
                         CType(f, frmProperties).tLocation.Text = myDir & "sub"
                         CType(f, frmProperties).btnBrowse.PerformClick()
                     End Sub,
                     Sub(f) Press(f, "OK"),
                     Sub(f) Ok(f),
                     Sub(f)
                         Assert.Equal("P0044", CType(f, frmPropertiesSplit).tNumber.Text)
                         Ok(f)
                     End Sub)
        Assert.Equal({Full(myDir & "sub/C7.SLDPRT"), Full(myDir & "sub/P0044.SLDPRT")}, names.Select(AddressOf Full))
    End Sub

    <Fact>
    Public Sub CopyDocumentPropertiesCopiesPropertiesAndPreferencesIntoAFoldersFiles()
        Directory.CreateDirectory(myDir & "t")
        Dim src = MakeDoc("src.sldprt", "Description", "Source", "Number", "S1")
        Dim targets = {MakeDoc("t/t1.sldprt", "Description", "Old"), MakeDoc("t/t2.sldprt")}
        Start(Prop("Description", 0))
        myHost.Run("open " & src)
        myApp.ActiveDoc.Extension.SetUserPreferenceToggle(1, 0, True)
        myApp.ActiveDoc.Extension.SetUserPreferenceString(8, 0, "tpl")
        myHost.Run("save")
        Run("command Copy Document Properties",
            Sub(f)
                CType(f, frmCopyDocProps).tSource.Text = src
                CType(f, frmCopyDocProps).tTargetFolder.Text = myDir & "t"
                Press(f, "OK")
            End Sub)
        Assert.Equal(1, myApp.Documents.Count)
        For Each t In targets
            Dim e, w As Integer
            Dim doc = myApp.OpenDoc6(t, 1, 0, "", e, w)
            Assert.Equal(New Dictionary(Of String, String) From {{"Description", "Source"}, {"Number", "S1"}}, Props(doc))
            Assert.True(doc.Extension.GetUserPreferenceToggle(1, 0))
            Assert.Equal("tpl", doc.Extension.GetUserPreferenceString(8, 0))
        Next
    End Sub

    <Fact>
    Public Sub DefinitionsFromNoneAndFromALegacyPropertiesFile()
        File.WriteAllLines(myDir & "Properties.txt", {"' legacy", "Number", "TEXT", "Y", "x", "", "Description", "TEXT", "Y", "x", "Weight", "REAL", "N", "x",
            "Qty", "INTEGER", "N", "Make,Model", "LIST", "Y,N", "Ford,Focus", "Ford,Fiesta", "Audi,A4", "$$END", "Author", "LOOKUP", "N", "jdoe,John Doe", "$$END",
            "Drawn", "DATE", "N", "dd/mm/yyyy", "Supplier", "DATABASE", "N", "Provider=x", "Suppliers", "Id", "Name"})
        Start()
        Run("command Property Definitions",
            Sub(f)
                Dim d = CType(f, frmPropertyDefinitions)
                d.tProperty0.Text = "Title" : d.cType0.SelectedIndex = 0 : d.cDocType0.SelectedIndex = 2
                d.btnFormat0.PerformClick()
            End Sub,
            Sub(f)
                CType(f, frmPropertyFormat).RadioButton2.Checked = True
                Press(f, "OK")
            End Sub,
            Sub(f) Press(f, "OK"))
        Dim p = Read(Of clsPropertyDefinitions)(myDir & "Defs.xml").Properties.Single()
        Assert.Equal({"Title", "0", "2", "1"}, {p.Name, CStr(p.PropertyType), CStr(p.DocumentType), CStr(p.StringFormat)})

        Run("command Property Definitions",
            Sub(f) CType(f, frmPropertyDefinitions).btnImport.PerformClick(),
            Sub(f) PickFile(f, myDir & "Properties.txt"),
            Sub(f) Press(f, "OK"))
        Dim defs = mdlProperties.myPropertyDefs.Properties
        Assert.Equal({"Description", "Weight", "Qty", "Make", "Model", "Author", "Drawn", "Supplier"}, defs.Select(Function(x) x.Name))
        Assert.Equal({0, 3, 4, 1, 1, 6, 5, 7}, defs.Select(Function(x) x.PropertyType))
        Assert.Equal({True, False, False, True, False, False, False, False}, defs.Select(Function(x) x.Mandatory))
        Assert.Equal({"Ford", "Audi"}, defs(3).List)
        Assert.Equal({"Make" & vbTab & "Ford" & vbTab & "Focus", "Make" & vbTab & "Ford" & vbTab & "Fiesta", "Make" & vbTab & "Audi" & vbTab & "A4"}, defs(4).List)
        Assert.Equal({"jdoe" & vbTab & "John Doe"}, defs(5).List)
        Assert.Equal("dd/MM/yyyy", defs(6).DateFormat)
        Assert.Equal({"Provider=x", "SELECT [Name] FROM [Suppliers]"}, {defs(7).DBConnectionString, defs(7).DBQuery})
        Assert.Equal(8, Read(Of clsPropertyDefinitions)(myDir & "Defs.xml").Properties.Count)
    End Sub

    <Fact>
    Public Sub ListAndLookupDialogsKeepEachEntryWithItsValue()
        Start(Prop("Finish", 2, list:="Paint|Plate"), Prop("Coat", 1), Prop("Grade", 1), Prop("Author", 6, list:="jdoe" & vbTab & "|ann" & vbTab & "Ann"))
        Run("command Property Definitions",
            Sub(f) CType(RowOf(f, 3)(4), Button).PerformClick(),
            Sub(f)
                Assert.Equal({"", "Ann"}, CType(f, frmPropertyUser).tPropsList.Lines)
                Press(f, "OK")
            End Sub,
            Sub(f) CType(RowOf(f, 2)(4), Button).PerformClick(),
            Sub(f)
                Dim l = CType(f, frmPropertyList)
                l.chkPreviousDropList.Checked = True
                l.cDropList.SelectedIndex = 0
                l.tList.Text = "Red"
                l.cDropList.SelectedIndex = 1 ' Coat has no values yet
                Assert.Equal("", l.tList.Text)
                l.cDropList.SelectedIndex = 0
                Assert.Equal("Red", l.tList.Text)
                Press(f, "Cancel")
            End Sub,
            Sub(f) Press(f, "Cancel"))
    End Sub

    <Fact>
    Public Sub ImportedMaterialListSetsTheMaterialOfAPart()
        File.WriteAllLines(myDir & "Properties.txt", {"Material", "LIST", "N", "Steel,S275", "$$END"})
        Dim part = MakeDoc("m.sldprt")
        Start()
        Run("command Property Definitions",
            Sub(f) CType(f, frmPropertyDefinitions).btnImport.PerformClick(),
            Sub(f) PickFile(f, myDir & "Properties.txt"),
            Sub(f) Press(f, "OK"))
        myHost.Run("open " & part)
        Run("command Custom Properties",
            Sub(f)
                Row(Of ComboBox)(f, 0).SelectedIndex = 0
                Ok(f)
            End Sub)
        Assert.Equal({"solidworks materials", "S275"}, {myApp.ActiveDoc.MaterialDatabase, myApp.ActiveDoc.Material})
    End Sub
    ''' <summary>Numbering by a copy of SoltaRex, whose one prefix AB has reached 0041.</summary>
    Private Sub UseNumberProgram()
        Dim num = myDir & "num/"
        Directory.CreateDirectory(num & "reg")
        For Each f In Directory.GetFiles(Path.GetFullPath(GetType(clsDraleFenAddin).Assembly.Location & "/../../../../../../002_SoltaRex/src/bin/Debug/net48"))
            File.Copy(f, num & Path.GetFileName(f))
        Next
        File.WriteAllLines(num & "Options.txt", {"TextFileFolder," & num & "reg"})
        File.WriteAllLines(num & "reg/Prefixes.txt", {"AB"})
        File.WriteAllLines(num & "reg/AB Numbers.txt", {"0041"})
        myOptions.UseNumbering = True : myOptions.NumberExe = num & "SoltaRex.exe"
    End Sub

    Private Shared Sub PressOkInNumberProgram()
        Process.Start("xdotool", "search --sync --name ""CALDAVIO Number"" key --window %1 Return")
    End Sub

    <Fact>
    Public Sub HideFormSaveAsTakesTheNumberFromTheNumberProgram()
        UseNumberProgram()
        myOptions.HideForm = True
        Start(Prop("Description", 0))
        myHost.Run("new part")
        myApp.ActiveDoc.Extension.CustomPropertyManager("").Add2("Number", 30, "AB0042")
        PressOkInNumberProgram()
        Run("saveas " & myDir & "typed.sldprt", Sub(f) Press(f, "OK"))
        Assert.Equal(Full(myDir & "AB0042.SLDPRT"), Full(myApp.ActiveDoc.GetPathName()))
        Assert.Equal(New Dictionary(Of String, String) From {{"Number", "AB0042"}, {"Prefix", "AB"}}, Props(myApp.ActiveDoc))
        Assert.Equal({"Number,AB0042", "SWMaterial,", "MaterialLib,", "SWWeight,0", "PartType,1"}, File.ReadAllLines(myDir & "num/Input.txt"))
    End Sub

    <Fact>
    Public Sub NumberProgramRunAtOnceFillsRowsAndASavedPartStaysInItsFolder()
        UseNumberProgram()
        Start(Prop("Prefix", 0))
        myHost.Run("new part")
        myApp.ActiveDoc.Extension.CustomPropertyManager("").Add2("Number", 30, "AB0042")
        PressOkInNumberProgram()
        Run("saveas " & myDir & "typed.sldprt", AddressOf Ok)
        Assert.Equal(New Dictionary(Of String, String) From {{"Number", "AB0042"}, {"Prefix", "AB"}}, Props(myApp.ActiveDoc))

        ' Without the form and the folder dialog, a saved part is named in its own folder.
        mdlProperties.myPropertyOptions.HideForm = True : mdlProperties.myPropertyOptions.HideSaveDialog = True
        myHost.Run("open " & MakeDoc("h.sldprt", "Number", "AB0050"))
        PressOkInNumberProgram()
        myHost.Run("saveas " & myDir & "typed.sldprt")
        Assert.Equal(Full(myDir & "AB0050.SLDPRT"), Full(myApp.ActiveDoc.GetPathName()))
    End Sub

    <Fact>
    Public Sub MalformedDefinitionsStillLoadTheOptions()
        UseNumbers("Q")
        Write(myDir & "Options.xml", myOptions)
        File.WriteAllText(myDir & "Defs.xml", "<clsPropertyDefinitions")
        myApp = New SldWorks With {.ShowMessages = False}
        myHost = New Host.HostRunner(myApp, New clsDraleFenAddin)
        UiSteps.Play(Sub() Assert.True(myHost.Connect()), Sub(f) Answer(f, "OK"))
        Assert.Equal("Description", mdlProperties.myPropertyDefs.Properties.Single().Name)
        Assert.Equal(myDir & "Numbers.txt", mdlProperties.myPropertyOptions.NumberTxt)
    End Sub

    <Fact>
    Public Sub RowsThatCannotAllBeBuiltAreLeftOutAndOkKeepsTheStoredValues()
        Dim file = MakeDoc("e.sldprt", "Description", "Lid", "Finish", "Paint")
        Start(Prop("Description", 0), Prop("Finish", 2), Prop("Code", 0))
        myHost.Run("open " & file)
        Run("command Custom Properties", Sub(f) Answer(f, "OK"), AddressOf Ok)
        Assert.Equal(New Dictionary(Of String, String) From {{"Description", "Lid"}, {"Finish", "Paint"}}, Props(myApp.ActiveDoc))
    End Sub

    <Fact>
    Public Sub CancelHandsBackANumberFromAFileWithoutTxt()
        File.WriteAllLines(myDir & "Numbers", {"0041"})
        myOptions.UseNumbering = True : myOptions.NumberTxt = myDir & "Numbers" : myOptions.PartPrefix = "P"
        Start(Prop("Description", 0))
        myHost.Run("new part")
        ' Closes the form and then the file-name prompt (and, were the number file lost, an error message).
        Dim close As Action(Of Form) = Sub(f) f.Close()
        Run("saveas " & myDir & "typed.sldprt", close, close, close)
        Assert.Equal({"0041"}, File.ReadAllLines(myDir & "Numbers"))
    End Sub

    <Fact>
    Public Sub FileNamePromptsAddTheFoldersSeparatorAndRefuseABlankNumber()
        Dim comp = MakeDoc("c.sldprt", "Number", "C7")
        UseNumbers("P")
        Start(Prop("Description", 0))
        myHost.Run("new assembly", "addcomponent " & comp)
        Directory.CreateDirectory(myDir & "sub")
        SaveSetting("DraleFen", "PropertySettings", "Path", myDir & "sub")
        Dim name As String = Nothing
        UiSteps.Play(Sub() name = myApp.PromptForFilename(comp, 1, 1), AddressOf Ok)
        Assert.Equal(Full(myDir & "sub/C7.SLDPRT"), Full(name))

        SaveSetting("DraleFen", "PropertySettings", "Path", myDir & "sub")
        UiSteps.Play(Sub() name = myApp.PromptForFilename(myDir & "other.sldprt", 1, 1),
                     Sub(f)
                         CType(f, frmPropertiesSplit).tNumber.Text = ""
                         Ok(f)
                     End Sub,
                     Sub(f) Answer(f, "OK"),
                     Sub(f)
                         CType(f, frmPropertiesSplit).tNumber.Text = "P0044"
                         Ok(f)
                     End Sub)
        Assert.Equal(Full(myDir & "sub/P0044.SLDPRT"), Full(name))
    End Sub
End Class
