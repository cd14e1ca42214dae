''' <summary>DraleFen as the host loads it: ConnectToSW, documents, command group, task pane, DisconnectFromSW.</summary>
Public Class LoadingTests
    Private Shared Sub SetFlags(value As Boolean)
        mdlGlobals.myEnableSweep = value : mdlGlobals.myEnableTP = value : mdlGlobals.myEnablePipe = value
        mdlGlobals.myEnablePropertiesAddin = value : mdlGlobals.myEnableCopyProps = value : mdlGlobals.myEnableImportExportDXF = value
    End Sub

    <Fact>
    Public Sub LoadAttachesHandlersShowsTaskPaneAndUnloads()
        Dim app As New SldWorks With {.ShowMessages = False}
        Dim part = app.NewDocument("Part.prtdot", 0, 0, 0)
        Dim assy = app.NewDocument("Assembly.asmdot", 0, 0, 0)
        Dim addin As New clsDraleFenAddin
        Dim host As New Host.HostRunner(app, addin)
        Assert.True(host.Connect())
        Assert.IsType(Of PartEventHandler)(addin.OpenDocumentsTable(part))
        Assert.IsType(Of AssemblyEventHandler)(addin.OpenDocumentsTable(assy))
        host.Run("new drawing")
        Assert.IsType(Of DrawingEventHandler)(addin.OpenDocumentsTable(app.ActiveDoc))
        Assert.IsType(Of ctrlCALDAVIOPage)(app.TaskPanes.Single().Control)
        Assert.Empty(app.Commands.Groups)

        Assert.True(host.Disconnect())
        Assert.Equal(0, addin.OpenDocumentsTable.Count)
        Assert.Empty(app.TaskPanes)
        app.NewDocument("Part.prtdot", 0, 0, 0)
        Assert.Equal(0, addin.OpenDocumentsTable.Count)
    End Sub

    <Fact>
    Public Sub LicensedCommandsAndMacrosMakeTheCommandGroup()
        Dim macros = Path.Combine(Path.GetDirectoryName(GetType(clsDraleFenAddin).Assembly.Location), "Macros")
        Directory.CreateDirectory(macros)
        File.WriteAllText(Path.Combine(macros, "Tidy.swp"), "")
        Try
            SetFlags(True)
            Dim app As New SldWorks With {.ShowMessages = False}
            Dim host As New Host.HostRunner(app, New clsDraleFenAddin)
            Assert.True(host.Connect())
            Dim items = app.Commands.Items.ToList()
            Assert.Equal({"Create Centreline", "Create Twisted Pair", "Export Intersection Points", "Custom Properties", "Property Options",
                          "Property Definitions", "Copy Document Properties", "Export 3D DXF", "Import 3D DXF", "Tidy"}, items.Select(Function(i) i.Name))
            Assert.Equal({"CentrelineCallback", "TwistedPairCallback", "ExportCallback", "PropertyCallback", "PropertyOptionsCallback",
                          "PropertyDefinitionsCallback", "CopyPropsCallback", "Export3DDXFCallback", "Import3DDXFCallback", "Macro1Callback"}, items.Select(Function(i) i.CallbackFunction))
            Assert.Equal("CentrelineEnable", items(0).EnableMethod)
            Assert.Equal("Import3DDXFEnable", items(8).EnableMethod)
            host.Run("new part", "command Tidy")
            Assert.Contains(app.Log, Function(l) l.StartsWith("RunMacro2: ") AndAlso l.EndsWith("Macros/Tidy.swp .Main"))
            Assert.True(host.Disconnect())
            Assert.Empty(app.Commands.Groups)

            ' Without a licence nothing is registered.
            SetFlags(False)
            Directory.Delete(macros, True)
            app = New SldWorks With {.ShowMessages = False}
            host = New Host.HostRunner(app, New clsDraleFenAddin)
            Assert.True(host.Connect())
            Assert.Empty(app.Commands.Groups)
            host.Disconnect()
        Finally
            SetFlags(False)
            If Directory.Exists(macros) Then Directory.Delete(macros, True)
        End Try
    End Sub

    <Fact>
    Public Sub UnreadableToolbarBitmapStillLoadsTheCommandGroup()
        Dim bmp = Path.Combine(Path.GetDirectoryName(GetType(clsDraleFenAddin).Assembly.Location), "ToolbarSmall.bmp")
        Dim good = File.ReadAllBytes(bmp)
        File.WriteAllText(bmp, "")
        Try
            mdlGlobals.myEnablePropertiesAddin = True
            Dim app As New SldWorks With {.ShowMessages = False}
            Dim host As New Host.HostRunner(app, New clsDraleFenAddin)
            Assert.True(host.Connect())
            Assert.NotEmpty(app.Commands.Groups)
            Assert.True(host.Disconnect())
        Finally
            SetFlags(False)
            File.WriteAllBytes(bmp, good)
        End Try
    End Sub
End Class
