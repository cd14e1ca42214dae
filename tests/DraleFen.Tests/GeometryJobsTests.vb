''' <summary>Each geometry job from its registered command (run by the example host), page closed with OK, on a model built here.</summary>
Public Class GeometryJobsTests
  Implements IDisposable
  Private myApp As New SldWorks With {.ShowMessages = False}
  Private myRunner As Host.HostRunner
  ''' <summary>
  ''' Each xUnit test gets its own instance, so a fresh GUID-named folder keeps the files and dialog
  ''' paths of one test apart from every other test.
  ''' </summary>
  Private myTmp As String = Path.Combine(Path.GetTempPath(), "geomjobs" & Guid.NewGuid().ToString("N"))

  ''' <summary>
  ''' The folder must exist before the file dialogs are pointed at it, and the four enable flags are
  ''' set before Connect so they are already on when the add-in connects.
  ''' </summary>
  Public Sub New()
    Directory.CreateDirectory(myTmp)
    DialogFolder(myTmp)
    myEnableSweep = True : myEnableTP = True : myEnablePipe = True : myEnableImportExportDXF = True
    myRunner = New Host.HostRunner(myApp, New clsDraleFenAddin) With {.Out = TextWriter.Null}
    Assert.True(myRunner.Connect())
  End Sub

  ''' <summary>
  ''' Undoes the constructor, and also clears nextTPOffset, which the twisted-pair test leaves set
  ''' after its run.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    myRunner.Disconnect()
    myEnableSweep = False : myEnableTP = False : myEnablePipe = False : myEnableImportExportDXF = False : nextTPOffset = False
    ' The dialogs are pointed back at the system temp folder before myTmp is deleted, so a later
    ' dialog does not open in a folder that is gone.
    DialogFolder(Path.GetTempPath())
    Directory.Delete(myTmp, True)
  End Sub

  ''' <summary>Mono's file dialogs open in the folder used last (a message box if it is gone): start them in dir.</summary>
  Private Shared Sub DialogFolder(dir As String)
    ' Assembly.GetType returns Nothing when the type is absent, so off Mono the ?. skips the call
    ' and this does nothing.
    GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")?.GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", dir})
  End Sub

  ''' <summary>The file dialog on top: types the name and presses Save/Open.</summary>
  Private Shared Function FileStep(name As String) As Action(Of Form)
    Return Sub(f)
             ' A breadth-first walk that gathers every control of the dialog, nested ones
             ' included, because the name box and the button sit inside containers.
             Dim all As New List(Of Control), q As New Queue(Of Control)({f})
             While q.Count > 0
               Dim c = q.Dequeue() : all.Add(c)
               For Each k As Control In c.Controls : q.Enqueue(k) : Next
             End While
             ' The editable ComboBox (DropDown style) is taken as the file-name box; First throws,
             ' failing the test, if the dialog has none.
             all.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = name
             ' The button is matched on either caption, so the same step answers both save and
             ' open dialogs.
             all.OfType(Of Button).First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
           End Sub
  End Function

  Private Sub Run(dialogFile As String, ParamArray actions() As String)
    ' The commands run inside UiSteps.Play, with FileStep answering the file dialog they bring up,
    ' so any command asking for a file gets dialogFile.
    UiSteps.Play(Sub() myRunner.Run(actions), FileStep(dialogFile))
  End Sub

  Private Shared Function Cube(s As Double) As Body2
    ' Bits 0, 1 and 2 of a corner index give x, y and z. For example, i = 5 (binary 101) gives (s,
    ' 0, s).
    Dim b As New Body2, p = Function(i As Integer) New Double() {(i And 1) * s, (i >> 1 And 1) * s, (i >> 2 And 1) * s}
    ' Each array holds the four corner indices of one face. For example, {0, 2, 3, 1} is the z = 0
    ' square; SelectMany flattens it to 12 coordinates for Face2.Planar.
    For Each q As Integer() In {({0, 2, 3, 1}), ({4, 5, 7, 6}), ({0, 1, 5, 4}), ({2, 6, 7, 3}), ({0, 4, 6, 2}), ({1, 3, 7, 5})}
      b.Faces.Add(Face2.Planar(q.SelectMany(p).ToArray()))
    Next
    Return b
  End Function

  <Fact> Public Sub MacroCommandAsksHostToRunItsFile()
    Dim dir = Path.Combine(Path.GetDirectoryName(GetType(clsDraleFenAddin).Assembly.Location), "Macros")
    Directory.CreateDirectory(dir)
    Try
      File.WriteAllText(Path.Combine(dir, "Tidy.swp"), "")
      ' The macro file is written first, and the add-in is then reconnected so that connecting
      ' sees Tidy.swp and offers it as the Tidy command.
      myRunner.Disconnect() : myRunner.Connect()
      myRunner.Run("command Tidy")
      Assert.Contains(myApp.Log, Function(l) l.StartsWith("RunMacro2: ") AndAlso l.EndsWith("Tidy.swp .Main"))
    Finally
      Directory.Delete(dir, True)
    End Try
  End Sub

  <Fact> Public Sub ExportThenImport3DDXFGivesTheFacesBack()
    myRunner.Run("new part")
    myApp.ActiveDoc.AddBody(Cube(0.01))
    Dim dxf = Path.Combine(myTmp, "cube.dxf")
    Run(dxf, "command Export 3D DXF")
    Dim text = File.ReadAllText(dxf)
    ' Removing every "3DFACE" shortens the text by 6 per occurrence. A count of 12 for the six
    ' square faces means two triangles per face.
    Assert.Equal(12, (text.Length - text.Replace("3DFACE", "").Length) \ 6)
    Assert.EndsWith("EOF", text.TrimEnd())
    myRunner.Run("new part")
    Run(dxf, "command Import 3D DXF")
    ' each face back at its place: the same triangles, corner by corner
    Dim places = Function(fs As IEnumerable(Of Face2)) fs.SelectMany(Function(f) CType(f.GetTessTriangles(False), Double())).Select(Function(v) Math.Round(v, 9))
    Assert.Equal(places(Cube(0.01).Faces), places(myApp.ActiveDoc.Bodies.SelectMany(Function(b) b.Faces)))
  End Sub

  <Fact> Public Sub Import3DDXFReadsLayersPointsLinesPolylinesAndFaces()
    Dim dxf = Path.Combine(myTmp, "parts.dxf")
    ' Group codes and values are joined by "|" and then split into CRLF lines. Some codes carry
    ' leading spaces to check that padded codes are read too.
    File.WriteAllText(dxf, String.Join(vbCrLf, ("0|SECTION|2|TABLES|0|TABLE|2|LAYER|70|1|0|LAYER|2|Wires|70|0|62|1|6|CONTINUOUS|0|ENDTAB|0|ENDSEC|" &
      "0|SECTION|2|ENTITIES|0|POINT|8|0|10|1|20|2|30|3|0|LINE|8|Wires|10|0|20|0|30|0|11|10|21|0|31|0|" &
      "0|LWPOLYLINE|8|0|90|4|70|1|10|0|20|0|10|20|20|0|10|20|20|10|10|0|20|10|" &
      "0|3DFACE|8|0|10|0|20|0|30|0|11|10|21|0|31|0|12|10|22|10|32|0|13|0|23|10|33|0| 70|0|" & ' codes unpadded, four corners
      "0|3DFACE|8|0| 10|0| 20|0| 30|0| 11|10| 21|0| 31|0| 12|10| 22|10| 32|10| 13|0| 23|10| 33|0|" & ' off one plane, no flags
      "0|3DFACE|8|0| 10|0| 20|0| 30|5| 11|10| 21|0| 31|5| 12|0| 22|10| 32|5| 13|0| 23|0| 33|5|  70|1|0|ENDSEC|0|EOF").Split("|"c))) ' a triangle, closed again
    ' With no part open, the import makes a new part, so the default part template is pointed at
    ' an empty file in the temp folder.
    File.WriteAllText(Path.Combine(myTmp, "Part.prtdot"), "") ' no part active: a new one from the template
    myApp.SetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart, Path.Combine(myTmp, "Part.prtdot"))
    Run(dxf, "command Import 3D DXF")
    Dim doc = myApp.ActiveDoc
    ' one body, as one feature: the square whole, the face off one plane as two triangles
    Assert.Equal({0.0002, 0.0001, 0.00005, 0.000086603, 0.00005}, doc.Bodies.Single().Faces.Select(Function(f) Math.Round(f.GetArea(), 9)))
    Assert.Single(doc.Features, Function(f) f.Type = "BaseBody")
    Dim last = doc.Features.OfType(Of Sketch).Last()
    ' The point (1, 2, 3) comes in as (0.001, 0.003, -0.002): model x = x, model y = z, model z =
    ' -y, all divided by 1000.
    Assert.Equal({0.001, 0.003, -0.002}, {last.Points(0).X, last.Points(0).Y, last.Points(0).Z})
    Assert.Equal(0.01, last.Segments.Single().GetLength(), 9)
    Assert.Equal(5, doc.Features.OfType(Of Sketch).Count())
    ' DXFLines3d is a non-public static field, so it is reached by reflection to check the colour
    ' kept for the line on layer Wires.
    Dim lines = CType(GetType(clsSketch3d).Assembly.GetType("DraleFen.mdlImportDXF").GetField("DXFLines3d", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), List(Of clsDXFLine))
    Assert.Equal(Drawing.Color.White.ToArgb(), lines.Single().Color.ToArgb())
  End Sub

  <Theory, InlineData("pipe.SLDPRT"), InlineData("pipe.SLDASM")>
  Public Sub ExportIntersectionPointsWritesTheCornersInMillimetres(name As String)
    ' The document file says TYPE 2 for the assembly name and 1 for the part.
    File.WriteAllText(Path.Combine(myTmp, name), "TYPE" & vbTab & If(name.EndsWith("ASM"), 2, 1))
    myRunner.Run("open " & Path.Combine(myTmp, name))
    Dim doc = myApp.ActiveDoc, m = doc.SketchManager
    doc.Insert3DSketch2(True)
    ' The sketch is a line down x = 0.12, an arc centred at (0.1, 0.02) joining it to a line along
    ' y = 0, and a centreline on z. Extending the two lines puts their corner at (0.12, 0, 0).
    m.CreateLine(0.12, 0.02, 0, 0.12, 0.1, 0)
    m.CreateArc(0.1, 0.02, 0, 0.1, 0, 0, 0.12, 0.02, 0, 1)
    m.CreateLine(0.1, 0, 0, 0, 0, 0)
    m.CreateCenterLine(0, 0, 0, 0, 0, 1)
    myRunner.Run("command Export Intersection Points")
    ' The file is named after the document with .txt and holds tab-separated millimetres. The arc
    ' gives way to the lines' corner, and the centreline writes nothing.
    Assert.Equal({"120" & vbTab & "100" & vbTab & "0", "120" & vbTab & "0" & vbTab & "0", "0" & vbTab & "0" & vbTab & "0"}, File.ReadAllLines(Path.Combine(myTmp, "pipe.txt")))
    Assert.StartsWith("TYPE", File.ReadAllText(Path.Combine(myTmp, name))) ' the document's own file is left alone
  End Sub

  <Fact> Public Sub ExportIntersectionPointsOfTwoLinesMeetingAtACorner()
    File.WriteAllText(Path.Combine(myTmp, "bend.SLDPRT"), "TYPE" & vbTab & "1")
    myRunner.Run("open " & Path.Combine(myTmp, "bend.SLDPRT"))
    myApp.ActiveDoc.Insert3DSketch2(True)
    myApp.ActiveDoc.SketchManager.CreateLine(0, 0, 0, 0.1, 0, 0)
    myApp.ActiveDoc.SketchManager.CreateLine(0.1, 0, 0, 0.1, 0.05, 0)
    ' Any form that appears is simply closed, so the test goes on whether or not a message is
    ' shown.
    UiSteps.Play(Sub() myRunner.Run("command Export Intersection Points"), Sub(f) f.Close()) ' closes a refusal's message, if any
    Assert.Equal({"0 0 0", "100 0 0", "100 50 0"}, File.ReadAllLines(Path.Combine(myTmp, "bend.txt")).Select(Function(l) l.Replace(vbTab, " ")))
  End Sub

  <Fact> Public Sub ALineFromASelectedFaceIsNothing()
    Tube()
    myRunner.Run("select face 1")
    Assert.Null(GetLineFromSelection(1, False))
  End Sub

  ''' <summary>A tube: a cylinder along z to (0, 0, 0.1), then a quarter torus bending towards x.</summary>
  Private Function Tube() As ModelDoc2
    myRunner.Run("new part")
    Dim b As New Body2
    ' The cylinder has radius 0.005 about the z axis and runs from z = 0 to 0.1.
    b.Faces.Add(Face2.OnSurface(Surface.Cylinder({0, 0, 0}, {0, 0, 1}, 0.005), 0, 2 * Math.PI, 0, 0.1))
    ' The torus parameter range π/2..π is a quarter turn of radius 0.02 about (0.02, 0, 0.1), so
    ' its centreline ends at (0.02, 0, 0.12) after 0.01π.
    b.Faces.Add(Face2.OnSurface(Surface.Torus({0.02, 0, 0.1}, {0, 1, 0}, 0.02, 0.005), Math.PI / 2, Math.PI, 0, 2 * Math.PI))
    myApp.ActiveDoc.AddBody(b)
    Return myApp.ActiveDoc
  End Function

  <Theory, InlineData(False), InlineData(True)>
  Public Sub CentrelineRunsAlongCylinderAndTorus(useArcs As Boolean)
    Dim doc = Tube()
    myRunner.Run("command Create Centreline", "select face 1", "select face 2")
    CType(myApp.Page.Controls.First(Function(c) TypeOf c Is PropertyManagerPageCheckbox), PropertyManagerPageCheckbox).Checked = useArcs
    myRunner.Run("page ok")
    Dim segs = doc.Features.OfType(Of Sketch).Last().Segments
    ' Whatever the checkbox says, the exact surfaces give segment type 0 (line) and then 1 (arc).
    Assert.Equal({0, 1}, segs.Select(Function(g) g.GetType()))
    Assert.Equal({0.1, Math.Round(0.01 * Math.PI, 9)}, segs.Select(Function(g) Math.Round(g.GetLength(), 9)))
    Dim a = CType(segs(1), SketchArc).GetEndPoint2()
    Assert.Equal({0.02, 0, 0.12}, {a.X, a.Y, a.Z}.Select(Function(x) Math.Round(x, 9)))
  End Sub

  <Theory, InlineData(False), InlineData(True)>
  Public Sub CentrelineFollowsASweptTube(useArcs As Boolean)
    myRunner.Run("new part")
    ' The path is the origin, then 33 points on a quarter circle of radius 0.02 centred at (0.02,
    ' 0, 0.05) at steps of π/64. Its length is 0.05 + 0.01π.
    Dim path = {New Double() {0, 0, 0}}.Concat(Enumerable.Range(0, 33).Select(Function(i) New Double() {0.02 - 0.02 * Math.Cos(i * Math.PI / 64), 0, 0.05 + 0.02 * Math.Sin(i * Math.PI / 64)})).ToArray()
    Dim b As New Body2
    b.Faces.Add(Face2.OnSurface(Surface.Sweep(path, 0.004), 0, 2 * Math.PI, 0, 0.05 + 0.01 * Math.PI))
    myApp.ActiveDoc.AddBody(b)
    myRunner.Run("command Create Centreline", "select face 1")
    CType(myApp.Page.Controls.First(Function(c) TypeOf c Is PropertyManagerPageCheckbox), PropertyManagerPageCheckbox).Checked = useArcs
    myRunner.Run("page ok")
    Dim segs = myApp.ActiveDoc.Features.OfType(Of Sketch).Last().Segments
    ' With arcs the centreline is a line and two arcs. Without them it is one type 3 segment, and
    ' the summed length agrees to 3 places.
    Assert.Equal(If(useArcs, {0, 1, 1}, {3}), segs.Select(Function(g) g.GetType()))
    Assert.Equal(0.05 + 0.01 * Math.PI, segs.Sum(Function(g) g.GetLength()), 3)
  End Sub

  <Fact> Public Sub TwistedPairMakesANewPartWithTheWireAndItsLength()
    ' Each FACE record is a sweep of radius 0.004 along x = 0.2, y = 0.1 from z0 to z1. "R" with
    ' the invariant culture writes values that read back exactly.
    Dim tube = Function(z0 As Double, z1 As Double) "FACE" & vbTab & "S sweep " & String.Join(" ", {0, 2 * Math.PI, 0, z1 - z0, 0.004, 0.2, 0.1, z0, 0.2, 0.1, z1}.Select(Function(x) x.ToString("R", Globalization.CultureInfo.InvariantCulture)))
    Dim cable = Path.Combine(myTmp, "cable.SLDPRT"), asm = Path.Combine(myTmp, "loom.SLDASM"), wire = Path.Combine(myTmp, "wire.SLDPRT")
    File.WriteAllLines(cable, {"TYPE" & vbTab & "1", "BODY", tube(0, 0.02), tube(0.02, 0.12), tube(0.12, 0.14)})
    File.WriteAllLines(asm, {"TYPE" & vbTab & "2", "COMP" & vbTab & "cable-1" & vbTab & cable})
    myRunner.Run("open " & asm, "command Create Twisted Pair", "select face 2")
    Dim boxes = myApp.Page.Controls.OfType(Of PropertyManagerPageSelectionbox).ToList()
    ' Face 2, the main piece, went into the first active box. Focus is then moved to set the start
    ' piece in box 0 and the end piece in box 2.
    boxes(0).SetSelectionFocus() : myRunner.Run("select face 1")
    boxes(2).SetSelectionFocus() : myRunner.Run("select face 3")
    myApp.Page.Controls.OfType(Of PropertyManagerPageCheckbox).Last().Checked = True ' hide the cable
    UiSteps.Play(Sub() myRunner.Run("page ok"), FileStep(wire))
    ' The document's path is stored with backslashes, so the expected path is converted before
    ' comparing.
    Dim part = myApp.Documents.First(Function(d) d.GetPathName() = wire.Replace("/", "\"))
    Assert.Contains(myApp.ActiveDoc.Root.Children, Function(c) c.GetModelDoc() Is part)
    Assert.True(myApp.ActiveDoc.Root.Children(0).Hidden And myApp.ActiveDoc.Root.Children(0).ExcludeFromBOM)
    Assert.Equal(3, part.Features.Where(Function(f) f.Type = "Sweep").Count())
    ' the wire's profile circle lies half the pair diameter from the start of the cable's main piece
    Dim profile = part.Features.OfType(Of Sketch).First(Function(k) Not k.Is3D() AndAlso k.Segments.Any(Function(g) g.GetType() = 1))
    ' CircleParams starts with the centre in sketch space, and the inverse of
    ' ModelToSketchTransform maps it back to model space.
    Dim ctr = New MathPoint(profile.Segments(0).GetCurve().CircleParams.Take(3).ToArray()).MultiplyTransform(profile.ModelToSketchTransform.Inverse()).ArrayData
    Assert.Equal(0.004, Math.Sqrt((ctr(0) - 0.2) ^ 2 + (ctr(1) - 0.1) ^ 2 + (ctr(2) - 0.02) ^ 2), 9)
    ' the helix (main 0.1 m, two turns round a 8 mm cable) and the start and end pieces (0.02 m each), in mm
    Assert.Equal(1000 * (Math.Sqrt(0.01 + (Math.PI * 0.008 * 2) ^ 2) + 0.04), CDbl(part.Extension("").Items.Single(Function(p) p.Name = "Length").Value), 6)
    ' the next pair starts offset, with the cable shown
    myRunner.Run("command Create Twisted Pair")
    ' The run before leaves the offset on, so the first checkbox starts checked and the hide box
    ' starts clear.
    Assert.Equal({True, False}, myApp.Page.Controls.OfType(Of PropertyManagerPageCheckbox).Select(Function(c) c.Checked))
  End Sub

  <Fact> Public Sub Export3DDXFOfAPartWithoutBodiesWritesAnEmptyDrawing()
    Dim dxf = Path.Combine(myTmp, "empty.dxf")
    myRunner.Run("new part")
    UiSteps.Play(Sub() myRunner.Run("command Export 3D DXF"), FileStep(dxf), Sub(f) f.Close()) ' then closes the "No Bodies Found." message
    ' A part with no bodies gets only the header file followed by the tail file.
    Assert.Equal(File.ReadAllText(Path.Combine(myAppPath, "DXFHeader.txt")) & File.ReadAllText(Path.Combine(myAppPath, "DXFTail.txt")), File.ReadAllText(dxf))
  End Sub
End Class
