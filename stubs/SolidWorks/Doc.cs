// Stand-in for the CAD host's interop (documents, properties, configurations, components, drawings, selection).
// Written from the add-ins' callers, not from the vendor library. One class, ModelDoc2, serves every document
// type; PartDoc, AssemblyDoc and DrawingDoc are the views the add-ins cast it to.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;

namespace SolidWorks.Interop.sldworks;

public interface PartDoc
{
    event DAddItemNotify AddItemNotify;
    event DFileNotify FileSaveAsNotify2;
    event DFileNotify FileSaveNotify;
    event DNotify DestroyNotify;
    event DNotify NewSelectionNotify;
    string GetMaterialPropertyName2(string Configuration, out string Database);
    void SetMaterialPropertyName2(string Configuration, string Database, string Name);
    Body2 CreateNewBody();
    Feature CreateFeatureFromBody3(Body2 Body, bool MakeRefSurface, int Options);
    object GetBodies2(int BodyType, bool BVisibleOnly);
}

public interface AssemblyDoc
{
    event DAddItemNotify AddItemNotify;
    event DFileNotify FileSaveAsNotify2;
    event DFileNotify FileSaveNotify;
    event DNotify DestroyNotify;
    event DNotify NewSelectionNotify;
    event DComponentStateChangeNotify ComponentStateChangeNotify;
    event DComponentStateChangeNotify2 ComponentStateChangeNotify2;
    event DObjectNotify ComponentVisualPropertiesChangeNotify;
    event DObjectNotify ComponentDisplayStateChangeNotify;
    Feature FeatureByName(string Name);
    ModelDoc2 GetEditTarget();
    int InsertNewPart2(string FilePathIn, object Face);
    bool EditAssembly();
}

public interface DrawingDoc
{
    event DFileNotify FileSaveAsNotify2;
    event DFileNotify FileSaveNotify;
    event DNotify DestroyNotify;
    event DNotify NewSelectionNotify;
    View GetFirstView();
}

public class ModelDoc2 : PartDoc, AssemblyDoc, DrawingDoc
{
    internal readonly SldWorks App;
    readonly int type;
    string path = "", title = "", saveAsName;
    bool readOnly;
    internal ModelDoc2 editTarget;
    internal Sketch activeSketch;
    public List<Configuration> Configurations = new List<Configuration>();
    Configuration active;
    readonly Dictionary<string, CustomPropertyManager> props = new Dictionary<string, CustomPropertyManager>(StringComparer.OrdinalIgnoreCase);
    public string Material = "", MaterialDatabase = "";
    /// <summary>kg/m³; mass = density × volume of the bodies held.</summary>
    public double Density = 1000;
    public List<Body2> Bodies = new List<Body2>();
    public List<Feature> Features = new List<Feature>();
    public readonly Component2 Root;
    public List<Sheet> Sheets = new List<Sheet>();
    Sheet sheet;
    public Dictionary<string, object> Preferences = new Dictionary<string, object>();
    public bool Virtual;
    public ModelDocExtension Extension { get; }
    public SelectionMgr SelectionManager { get; }
    public SketchManager SketchManager { get; }
    public FeatureManager FeatureManager { get; }
    public double[] MaterialPropertyValues { get; set; }

    internal ModelDoc2(SldWorks app, int type, string path)
    {
        App = app; this.type = type;
        Extension = new ModelDocExtension(this); SelectionManager = new SelectionMgr(this);
        SketchManager = new SketchManager(this); FeatureManager = new FeatureManager(this);
        Root = new Component2(this, null) { Name = "" };
        if (type == 3) AddSheet("Sheet1");
        else
        {
            AddConfiguration("Default", false);
            foreach (var n in new[] { "Front", "Top", "Right" }) Features.Add(new RefPlane(this, RefPlane.Std(n)) { Name = n + " Plane" });
        }
        if (path != null) SetPath(path);
    }

    void SetPath(string p) { path = p.Replace('/', '\\'); title = Path.GetFileName(p.Replace('\\', '/')); } // the host's paths have "\" (MONO_IOMAP maps them in file I/O)
    internal ModelDoc2 T => editTarget ?? this;
    internal SelectionMgr CurSel => (App?.ActiveDoc ?? this).SelectionManager;

    // ---- events ----
    public event DAddItemNotify AddItemNotify;
    public event DFileNotify FileSaveAsNotify2;
    public event DFileNotify FileSaveNotify;
    public event DNotify DestroyNotify;
    public event DNotify NewSelectionNotify;
    public event DComponentStateChangeNotify ComponentStateChangeNotify;
    public event DComponentStateChangeNotify2 ComponentStateChangeNotify2;
    public event DObjectNotify ComponentVisualPropertiesChangeNotify;
    public event DObjectNotify ComponentDisplayStateChangeNotify;
    internal void Closed() => SldWorks.Fire(DestroyNotify);
    internal void SelectionChanged() => SldWorks.Fire(NewSelectionNotify);

    // ---- identity ----
    public new int GetType() => type;
    public string GetPathName() => path;
    public string GetTitle() => title;
    public bool SetTitle2(string NewTitle) { title = NewTitle; return true; }
    public ModelDoc2 GetNext() => App?.NextOf(this);
    public bool IsOpenedReadOnly() => readOnly;
    public int SetReadOnlyState(bool SetReadOnly) { readOnly = SetReadOnly; return 1; }
    public bool SetSaveAsFileName(string FileName) { saveAsName = FileName; return true; }
    public void ClearSelection() => SelectionManager.Clear();
    public void ClearSelection2(bool All) => SelectionManager.Clear();
    /// <summary>
    /// The host redraws the graphics area here; in this stub the call has an empty body and does
    /// nothing.
    /// </summary>
    public void GraphicsRedraw2() { }
    /// <summary>
    /// The host rebuilds the model and reports whether the rebuild succeeded; here nothing is
    /// rebuilt, TopOnly is ignored and the result is always true.
    /// </summary>
    public bool ForceRebuild3(bool TopOnly) => true;

    // ---- configurations ----
    public Configuration GetActiveConfiguration() => active;
    public string[] GetConfigurationNames() => Configurations.Select(c => c.Name).ToArray();

    /// <summary>Host side: adds a configuration, makes it active and raises AddItemNotify.</summary>
    public Configuration AddConfiguration(string Name, bool notify = true)
    {
        var c = new Configuration(this) { Name = Name };
        Configurations.Add(c); active = c;
        if (notify) SldWorks.Fire(AddItemNotify, 1, Name);
        return c;
    }


    // ---- custom properties ----
    internal CustomPropertyManager Props(string config)
    {
        config = config ?? "";
        if (!props.TryGetValue(config, out var m)) props[config] = m = new CustomPropertyManager(this);
        return m;
    }
    public string[] GetCustomInfoNames2(string Configuration) => Props(Configuration).GetNames();
    public int GetCustomInfoType3(string Configuration, string FieldName) => Props(Configuration).TypeOf(FieldName);
    public bool AddCustomInfo3(string Configuration, string FieldName, int FieldType, string FieldValue) => Props(Configuration).Add2(FieldName, FieldType, FieldValue) == 1;

    [IndexerName("CustomInfo2")]
    public string this[string Configuration, string FieldName]
    {
        get { Props(Configuration).Get4(FieldName, false, out var v, out _); return v; }
        set { var m = Props(Configuration); if (m.Set(FieldName, value) != 0) m.Add2(FieldName, 30, value); }
    }

    // ---- material, mass, bodies ----
    public string GetMaterialPropertyName2(string Configuration, out string Database) { Database = MaterialDatabase; return Material; }
    /// <summary>
    /// In this stub both material methods ignore Configuration, so one material name and database
    /// serve the whole document, unlike the host, where each configuration can carry its own
    /// material.
    /// </summary>
    public void SetMaterialPropertyName2(string Configuration, string Database, string Name) { MaterialDatabase = Database ?? ""; Material = Name ?? ""; }
    internal double Mass() => type == 2 ? Root.Children.Sum(c => c.GetModelDoc()?.Mass() ?? 0) : Density * Bodies.Sum(b => b.Volume());
    public Body2 Body() => Bodies.FirstOrDefault();
    /// <summary>
    /// Both arguments are ignored in this stub, so every body held is returned. The host filters by
    /// body type and, when BVisibleOnly is true, leaves out hidden bodies.
    /// </summary>
    public object GetBodies2(int BodyType, bool BVisibleOnly) => Bodies.Count == 0 ? null : Bodies.Cast<object>().ToArray();
    public Body2 CreateNewBody() => new Body2();

    public Feature CreateFeatureFromBody3(Body2 Body, bool MakeRefSurface, int Options)
    {
        if (Body == null) return null;
        AddBody(Body);
        var f = new Feature(this, "Imported" + Features.Count, "BaseBody");
        f.Faces.AddRange(Body.Faces);
        Features.Add(f);
        return f;
    }

    /// <summary>Host side: the part holds this body.</summary>
    public void AddBody(Body2 b) { Bodies.Add(b); b.Own(this); }

    // ---- features, selection ----
    public Feature FirstFeature() => Features.FirstOrDefault();
    public IEnumerable<Feature> AllFeatures => Features.Concat(Root.Children).Concat(Features.SelectMany(f => f.Subs));
    public Feature FeatureByName(string Name) => AllFeatures.FirstOrDefault(f => string.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase));
    public bool SelectByID(string Name, string Type, double X, double Y, double Z) => Extension.SelectByID2(Name, Type, X, Y, Z, false, 0, null, 0);
    public void HideComponent2() { foreach (var c in SelectionManager.Objects.OfType<Component2>()) c.Hidden = true; }

    // ---- sketches (in the edit target while a component is edited in place) ----
    public object GetActiveSketch2() => T.activeSketch;
    public void Insert3DSketch2(bool UpdateEditRebuild) => T.ToggleSketch(true);
    public void InsertSketch2(bool UpdateEditRebuild) => T.ToggleSketch(false);
    public void SetAddToDB(bool Setting) => SketchManager.AddToDB = Setting;
    public void SetDisplayWhenAdded(bool Setting) => SketchManager.DisplayWhenAdded = Setting;
    public bool SketchAddConstraints(string IdStr) { foreach (var e in CurSel.Objects.OfType<SketchSegment>()) e.Constraints.Add(IdStr); return true; }
    public SketchPoint CreatePoint2(double X, double Y, double Z) => SketchManager.CreatePoint(X, Y, Z);
    public SketchSegment CreateLine2(double X1, double Y1, double Z1, double X2, double Y2, double Z2) => SketchManager.CreateLine(X1, Y1, Z1, X2, Y2, Z2);

    internal void ToggleSketch(bool is3D)
    {
        if (activeSketch != null) { activeSketch = null; return; }
        var plane = CurSel.Objects.OfType<RefPlane>().FirstOrDefault();
        var face = CurSel.Objects.OfType<Face2>().FirstOrDefault();
        var frame = is3D ? new MathTransform(null) : plane?.Frame ?? face?.Frame() ?? new MathTransform(null);
        activeSketch = new Sketch(this, is3D, frame.Inverse()) { Name = (is3D ? "3DSketch" : "Sketch") + (Features.OfType<Sketch>().Count() + 1) };
        Features.Add(activeSketch);
        CurSel.Clear();
    }

    // ---- assemblies ----
    public ModelDoc2 GetEditTarget() => editTarget ?? this;
    public bool EditAssembly() { editTarget = null; return true; }

    public int InsertNewPart2(string FilePathIn, object Face)
    {
        var part = new ModelDoc2(App, 1, FilePathIn);
        part.Write(FilePathIn);
        App?.Added(part, false);
        AddComponent(part, FilePathIn, false);
        editTarget = part;
        return 1;
    }

    /// <summary>Host side: inserts the document at PATH as a component (raises AddItemNotify).</summary>
    public Component2 InsertComponent(string FilePath)
    {
        var d = App?.Find(FilePath);
        if (d == null && File.Exists(FilePath)) { d = Load(App, FilePath); App?.Added(d, false); }
        return AddComponent(d, FilePath, false);
    }

    /// <summary>Host side: inserts a new virtual part (raises AddItemNotify).</summary>
    public Component2 InsertVirtualComponent()
    {
        var d = new ModelDoc2(App, 1, null) { Virtual = true };
        d.SetTitle2("Part" + (Root.Children.Count + 1) + "^" + Path.GetFileNameWithoutExtension(title));
        App?.Added(d, false);
        return AddComponent(d, "", true);
    }

    /// <summary>Host side: saves a virtual component to a file of its own. The host prompts for the name
    /// (PromptForFilenameNotify with the model's path); unhandled, the name is FileName.</summary>
    public string SaveVirtualComponent(Component2 c, string FileName)
    {
        var m = c.GetModelDoc();
        var name = App?.PromptForFilename(m.GetPathName(), 1, 1) ?? FileName;
        m.SetPath(name); m.Virtual = c.Virtual = false; c.FilePath = name;
        m.Write(name);
        return name;
    }

    internal Component2 AddComponent(ModelDoc2 d, string file, bool isVirtual, string name = null, bool notify = true)
    {
        string stem = d != null ? Path.GetFileNameWithoutExtension(d.GetTitle()) : Path.GetFileNameWithoutExtension(file.Replace('\\', '/'));
        var c = new Component2(this, d) { FilePath = file, Virtual = isVirtual, Owner = Root.Children };
        c.Name = name ?? stem + "-" + (Root.Children.Count(x => x.Name.StartsWith(stem + "-")) + 1);
        Root.Children.Add(c);
        if (notify) SldWorks.Fire(AddItemNotify, 2, c.Name);
        return c;
    }

    // ---- drawings ----
    public Sheet GetCurrentSheet() => sheet;
    public string[] GetSheetNames() => Sheets.Select(s => s.Name).ToArray();
    public bool ActivateSheet(string Name) { var s = Sheets.FirstOrDefault(x => x.Name == Name); if (s != null) sheet = s; return s != null; }
    public View GetFirstView() => sheet?.SheetView;

    /// <summary>Host side: adds a sheet (with its format feature "Sheet Format N") and makes it current.</summary>
    public Sheet AddSheet(string Name)
    {
        var s = new Sheet(this, Name, "Sheet Format" + (Sheets.Count + 1));
        Sheets.Add(s); Features.Add(s); sheet = s;
        return s;
    }

    // ---- saving ----
    public bool Save3(int Options, ref int Errors, ref int Warnings)
    {
        Errors = 0; Warnings = 0;
        if (string.IsNullOrEmpty(path)) { Errors = 1; return false; }
        SldWorks.Fire(FileSaveNotify, path);
        Write(path);
        return true;
    }

    /// <summary>Host side: File > Save.</summary>
    public bool Save() { int e = 0, w = 0; return Save3(0, ref e, ref w); }

    /// <summary>Host side: File > Save As, where the person would type FileName. FileSaveAsNotify2 first; a non-zero
    /// result skips the host's dialog, else the host prompts (PromptForFilenameNotify). The name is the prompt's
    /// (SetPromptFilename2) if handled, else the add-in's SetSaveAsFileName, else FileName.</summary>
    public bool SaveAs(string FileName)
    {
        saveAsName = null;
        string name = null;
        if (SldWorks.Fire(FileSaveAsNotify2, path) == 0) name = App?.PromptForFilename(saveAsName ?? FileName, type, 1);
        name = name ?? saveAsName ?? FileName;
        if (string.IsNullOrEmpty(Path.GetDirectoryName(name.Replace('\\', '/'))))
            name = Path.Combine(Path.GetDirectoryName(FileName) ?? App?.GetCurrentWorkingDirectory() ?? "", name);
        if (Path.GetExtension(name) == "") name += type == 1 ? ".SLDPRT" : type == 2 ? ".SLDASM" : ".SLDDRW";
        SetPath(name);
        Virtual = false;
        Write(name);
        return true;
    }

    // ---- plain-text persistence ----
    static string E(string s) => (s ?? "").Replace("\\", "\\\\").Replace("\t", "\\t").Replace("\r", "\\r").Replace("\n", "\\n");
    static string U(string s) { var b = new System.Text.StringBuilder(); for (int i = 0; i < s.Length; i++) { char c = s[i]; if (c == '\\' && i + 1 < s.Length) { c = s[++i]; b.Append(c == 't' ? '\t' : c == 'r' ? '\r' : c == 'n' ? '\n' : c); } else b.Append(c); } return b.ToString(); }
    internal static string Nums(IEnumerable<double> d) => string.Join(" ", d.Select(x => x.ToString("R", CultureInfo.InvariantCulture)));
    internal static double[] Nums(string s) => s.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Select(x => double.Parse(x, CultureInfo.InvariantCulture)).ToArray();

    internal void Write(string file) => File.WriteAllLines(file, Lines());

    IEnumerable<string> Lines()
    {
        string L(params object[] a) => string.Join("\t", a.Select(x => x is double d ? d.ToString("R", CultureInfo.InvariantCulture) : E(Convert.ToString(x, CultureInfo.InvariantCulture))));
        yield return L("TYPE", type, title);
        foreach (var c in Configurations) yield return L("CONFIG", c.Name);
        if (active != null) yield return L("ACTIVE", active.Name);
        foreach (var kv in props) foreach (var p in kv.Value.Items) yield return L("PROP", kv.Key, p.Name, p.Type, p.Value);
        yield return L("MATERIAL", MaterialDatabase, Material, Density);
        foreach (var kv in Preferences) if (!(kv.Value is TextFormat)) yield return L("PREF", kv.Key, kv.Value);
        foreach (var b in Bodies) { yield return "BODY"; foreach (var f in b.Faces) yield return L("FACE", f.Save()); }
        foreach (var s in Features.OfType<Sketch>())
        {
            yield return L("SKETCH", s.Name, s.Is3D() ? 1 : 0, Nums(s.ModelToSketchTransform.ArrayData));
            foreach (var g in s.Segments) yield return L("SEG", g.Save());
        }
        foreach (var c in Root.Children)
        {
            yield return L("COMP", c.Name, c.FilePath, c.ReferencedConfiguration, c.Virtual ? 1 : 0, c.ExcludeFromBOM ? 1 : 0, Nums(c.Transform2.ArrayData));
            if (c.Virtual && c.GetModelDoc() != null) { foreach (var l in c.GetModelDoc().Lines()) yield return "\t" + l; yield return "END"; }
        }
        foreach (var s in Sheets)
        {
            yield return L("SHEET", s.Name, s.Format.Name);
            foreach (var n in s.Notes) yield return L("NOTE", n.Key, n.Value.Text);
            for (var v = s.SheetView.GetNextView(); v != null; v = v.GetNextView()) yield return L("VIEW", v.GetReferencedModelName(), v.ReferencedConfiguration);
        }
    }

    internal static ModelDoc2 Load(SldWorks app, string file)
    {
        string ext = Path.GetExtension(file).ToLowerInvariant();
        var lines = File.ReadAllLines(file);
        int i = 0;
        var d = Read(app, ext == ".sldasm" ? 2 : ext == ".slddrw" ? 3 : 1, lines, ref i, false);
        d.SetPath(file);
        return d;
    }

    static ModelDoc2 Read(SldWorks app, int type, string[] lines, ref int i, bool nested)
    {
        ModelDoc2 d = null;
        Body2 body = null;
        Sketch sk = null;
        Sheet sh = null;
        for (; i < lines.Length; i++)
        {
            var line = lines[i];
            if (nested) { if (line == "END") break; line = line.Substring(1); }
            var a = line.Split('\t').Select(U).ToArray();
            string A(int k) => k < a.Length ? a[k] : "";
            if (d == null)
            {
                if (a[0] == "TYPE") int.TryParse(A(1), out type);
                d = new ModelDoc2(app, type, null) { Virtual = nested };
                d.Configurations.Clear(); d.active = null; d.Sheets.Clear(); d.Features.RemoveAll(f => f is Sheet); d.sheet = null;
                if (a[0] == "TYPE") { d.title = A(2); continue; }
            }
            switch (a[0])
            {
                case "CONFIG": d.AddConfiguration(A(1), false); break;
                case "ACTIVE": d.active = d.Configurations.FirstOrDefault(x => x.Name == A(1)) ?? d.active; break;
                case "PROP": d.Props(A(1)).Add2(A(2), int.Parse(A(3)), A(4)); break;
                case "MATERIAL": d.MaterialDatabase = A(1); d.Material = A(2); d.Density = double.Parse(A(3), CultureInfo.InvariantCulture); break;
                case "PREF": d.Preferences[A(1)] = A(1)[0] == 'B' ? bool.Parse(A(2)) : A(1)[0] == 'I' ? int.Parse(A(2)) : A(1)[0] == 'D' ? double.Parse(A(2), CultureInfo.InvariantCulture) : (object)A(2); break;
                case "BODY": d.AddBody(body = new Body2()); break;
                case "FACE": body.Faces.Add(Face2.Load(A(1))); body.Own(d); break;
                case "SKETCH": d.Features.Add(sk = new Sketch(d, A(2) == "1", new MathTransform(Nums(A(3)))) { Name = A(1) }); break;
                case "SEG": sk.Load(A(1)); break;
                case "COMP":
                    ModelDoc2 cd = null;
                    if (A(4) == "1") { i++; cd = Read(app, 1, lines, ref i, true); app?.Added(cd, false); }
                    else if (A(2) != "") { cd = app?.Find(A(2)); if (cd == null && File.Exists(A(2))) { cd = Load(app, A(2)); app?.Added(cd, false); } }
                    var c = d.AddComponent(cd, A(2), A(4) == "1", A(1), false);
                    c.ReferencedConfiguration = A(3); c.ExcludeFromBOM = A(5) == "1"; c.Transform2 = new MathTransform(Nums(A(6)));
                    break;
                case "SHEET": sh = d.AddSheet(A(1)); sh.Format.Name = A(2); break;
                case "NOTE": sh.AddNote(A(1), A(2)); break;
                case "VIEW": sh.AddView(A(1), A(2)); break;
            }
        }
        return d ?? new ModelDoc2(app, type, null);
    }
}

public class ModelDocExtension
{
    readonly ModelDoc2 doc;
    internal ModelDocExtension(ModelDoc2 doc) { this.doc = doc; }

    [IndexerName("CustomPropertyManager")]
    public CustomPropertyManager this[string ConfigName] => doc.Props(ConfigName);

    public MassProperty CreateMassProperty() => new MassProperty(doc);

    /// <summary>
    /// DeleteOptions is ignored here. Only sketch segments, sketch points and non-component
    /// features are removed from their owners; any other selected object is simply deselected. The
    /// result is true whenever something was selected, even when nothing was deleted.
    /// </summary>
    public bool DeleteSelection2(int DeleteOptions)
    {
        var sel = doc.CurSel;
        foreach (var o in sel.Objects)
        {
            if (o is SketchSegment g) g.GetSketch()?.Segments.Remove(g);
            else if (o is SketchPoint p) p.Sketch?.Points.Remove(p);
            else if (o is Feature f && !(o is Component2)) doc.T.Features.Remove(f);
        }
        bool any = sel.Objects.Any();
        sel.Clear();
        return any;
    }

    /// <summary>
    /// This stub looks up only by name. Type matters only for "NOTE", and the coordinates, Callout
    /// and Option are ignored. The host also matches the entity type and can use the coordinates to
    /// pick an entity.
    /// </summary>
    public bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int Option)
    {
        object o;
        if (string.Equals(Type, "NOTE", StringComparison.OrdinalIgnoreCase))
        {
            var p = (Name ?? "").Split('@');
            o = doc.Sheets.Where(s => p.Length < 2 || s.Format.Name == p[1]).Select(s => s.Notes.TryGetValue(p[0], out var n) ? n : null).FirstOrDefault(n => n != null);
        }
        else o = doc.T.FeatureByName(Name) ?? doc.FeatureByName(Name);
        if (o == null) return false;
        doc.SelectionManager.Add(o, Append, Mark);
        return true;
    }

    // document preferences, keyed "S28", "B3", ... (string, toggle, integer, double, text format)
    T Get<T>(char kind, int pref, T dflt) => doc.Preferences.TryGetValue(kind.ToString() + pref, out var v) && v is T t ? t : dflt;
    bool Put(char kind, int pref, object value) { doc.Preferences[kind.ToString() + pref] = value; return true; }
    /// <summary>
    /// The opt argument is ignored by every getter and setter below, so one stored value serves all
    /// options. A preference that was never set gives a fixed default ("", false, 0, 0.0 or null)
    /// instead of the value the host would take from the document's settings.
    /// </summary>
    public string GetUserPreferenceString(int pref, int opt) => Get('S', pref, "");
    public bool SetUserPreferenceString(int pref, int opt, string value) => Put('S', pref, value);
    public bool GetUserPreferenceToggle(int pref, int opt) => Get('B', pref, false);
    public bool SetUserPreferenceToggle(int pref, int opt, bool value) => Put('B', pref, value);
    public int GetUserPreferenceInteger(int pref, int opt) => Get('I', pref, 0);
    public bool SetUserPreferenceInteger(int pref, int opt, int value) => Put('I', pref, value);
    public double GetUserPreferenceDouble(int pref, int opt) => Get('D', pref, 0.0);
    public bool SetUserPreferenceDouble(int pref, int opt, double value) => Put('D', pref, value);
    public TextFormat GetUserPreferenceTextFormat(int pref, int opt) => Get<TextFormat>('F', pref, null);
    public bool SetUserPreferenceTextFormat(int pref, int opt, TextFormat value) => Put('F', pref, value);
}

public class TextFormat { }

public class MassProperty
{
    readonly ModelDoc2 doc;
    internal MassProperty(ModelDoc2 doc) { this.doc = doc; }
    /// <summary>
    /// Setting this has no effect in the stub: Mass always comes back in kilograms, computed as
    /// density times body volume. The host reports values in the document's units when this is
    /// false.
    /// </summary>
    public bool UseSystemUnits { get; set; } = true;
    /// <summary>kg: density × volume of the bodies (parts), the sum of the components' masses (assemblies).</summary>
    public double Mass => doc.Mass();
}

public class CustomPropertyManager
{
    public class Property { public string Name, Value; public int Type; }
    readonly ModelDoc2 doc;
    public readonly List<Property> Items = new List<Property>();
    internal CustomPropertyManager(ModelDoc2 doc) { this.doc = doc; }

    Property Find(string name) => Items.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
    internal int TypeOf(string name) => Find(name)?.Type ?? 0;

    public string[] GetNames() => Items.Count == 0 ? null : Items.Select(p => p.Name).ToArray();

    /// <summary>
    /// UseCached is ignored here. The result is true only when the property exists, and a missing
    /// property gives "" for both outputs.
    /// </summary>
    public bool Get4(string FieldName, bool UseCached, out string ValOut, out string ResolvedValOut)
    {
        var p = Find(FieldName);
        ValOut = p?.Value ?? ""; ResolvedValOut = Resolve(ValOut);
        return p != null;
    }

    /// <summary>Resolves a "SW-Mass@..." / "SW-Material@..." link from what the document holds; other text is itself.</summary>
    string Resolve(string v)
    {
        // Only mass and material links are resolved in this stub. Any other "SW-...@" link comes
        // back as its own text, where the host evaluates it. The mass is always written with two
        // decimals in the invariant culture.
        var t = v.Trim('"');
        if (t.StartsWith("SW-Mass@", StringComparison.OrdinalIgnoreCase)) return doc.Mass().ToString("0.00", CultureInfo.InvariantCulture);
        if (t.StartsWith("SW-Material@", StringComparison.OrdinalIgnoreCase)) return doc.Material;
        return v;
    }

    public int Set(string FieldName, string FieldValue)
    {
        var p = Find(FieldName);
        if (p == null) return 1;
        p.Value = FieldValue ?? "";
        return 0;
    }

    public int Add2(string FieldName, int FieldType, string FieldValue)
    {
        if (string.IsNullOrEmpty(FieldName) || Find(FieldName) != null) return 0;
        Items.Add(new Property { Name = FieldName, Type = FieldType, Value = FieldValue ?? "" });
        return 1;
    }

    public int Delete(string FieldName) => Items.RemoveAll(p => string.Equals(p.Name, FieldName, StringComparison.OrdinalIgnoreCase)) > 0 ? 0 : 1;

    /// <summary>Names, types, values (0-based arrays); returns the count.</summary>
    public int GetAll(ref object PropNames, ref object PropTypes, ref object PropValues)
    {
        PropNames = Items.Select(p => p.Name).ToArray();
        PropTypes = Items.Select(p => p.Type).ToArray();
        PropValues = Items.Select(p => Resolve(p.Value)).ToArray();
        return Items.Count;
    }
}

public class Configuration
{
    readonly ModelDoc2 doc;
    internal Configuration(ModelDoc2 doc) { this.doc = doc; }
    public string Name { get; set; }
    public Component2 GetRootComponent() => doc.GetType() == 2 ? doc.Root : null;
}

/// <summary>A component is also its own feature in the assembly's tree (FeatureByName → GetSpecificFeature2).</summary>
public class Component2 : Feature
{
    readonly ModelDoc2 model;
    public string FilePath = "", ReferencedConfiguration = "Default";
    public bool Virtual, Hidden;
    public List<Component2> Children = new List<Component2>();
    internal Component2(ModelDoc2 owner, ModelDoc2 model) : base(owner, "", "Reference") { this.model = model; }

    public ModelDoc2 GetModelDoc() => model;
    public bool IsVirtual() => Virtual;
    public object GetChildren()
    {
        var c = model != null && model.GetType() == 2 ? model.Root.Children : Children;
        return c.Count == 0 ? null : c.Cast<object>().ToArray();
    }
    public MathTransform Transform2 { get; set; } = new MathTransform(null);
    public bool ExcludeFromBOM { get; set; }
    public bool Select4(bool Append, SelectData Data, bool ShowPopup) { Doc.CurSel.Add(this, Append, Data?.Mark ?? 0); return true; }
}

public class Sheet : Feature
{
    public readonly Feature Format;
    public readonly View SheetView;
    public Dictionary<string, Note> Notes = new Dictionary<string, Note>(StringComparer.OrdinalIgnoreCase);
    internal Sheet(ModelDoc2 doc, string name, string format) : base(doc, name, "DrSheet")
    {
        Format = new Feature(doc, format, "DrTemplate");
        Subs.Add(Format); Format.Owner = Subs;
        SheetView = new View { Model = "", Sheet = this };
    }
    public string GetName() => Name;
    /// <summary>Host side: a note named Name on this sheet's format (selected as "Name@Format").</summary>
    public Note AddNote(string Name, string Text = "") { var n = new Note { Name = Name, Text = Text }; Notes[Name] = n; return n; }
    /// <summary>Host side: a drawing view of the model at ModelPath (configuration Config).</summary>
    public View AddView(string ModelPath, string Config = "Default")
    {
        var v = SheetView;
        while (v.Next != null) v = v.Next;
        return v.Next = new View { Model = ModelPath, ReferencedConfiguration = Config, Sheet = this };
    }
}

public class View
{
    internal string Model;
    internal View Next;
    public Sheet Sheet;
    public string ReferencedConfiguration { get; set; } = "";
    public View GetNextView() => Next;
    public string GetReferencedModelName() => Model;
    /// <summary>
    /// The host loads the referenced model into memory. This stub only checks that the file exists,
    /// so the result is true exactly when a file with that path is present.
    /// </summary>
    public bool LoadModel() => File.Exists(Model);
}

public class Note
{
    public string Name, Text = "";
    public bool SetText(string Text) { this.Text = Text; return true; }
}

public class SelectData
{
    public int Mark { get; set; }
}

public class SelectionMgr
{
    class Sel { public object Obj; public int Mark; public Component2 Comp; }
    readonly ModelDoc2 doc;
    readonly List<Sel> items = new List<Sel>();
    internal SelectionMgr(ModelDoc2 doc) { this.doc = doc; }

    public IEnumerable<object> Objects => items.Select(s => s.Obj).ToList();
    internal void Clear() => items.Clear();

    /// <summary>Host side: selects Obj (seen through Comp in an assembly) with Mark.</summary>
    public void Add(object Obj, bool Append, int Mark, Component2 Comp = null)
    {
        if (!Append) items.Clear();
        items.Add(new Sel { Obj = Obj, Mark = Mark, Comp = Comp ?? (Obj as Entity)?.Comp });
        doc.SelectionChanged();
        if (doc.App?.Page != null && doc.App.ActiveDoc == doc) doc.App.Page.Selected(Obj);
    }

    Sel At(int i, int mark)
    {
        var l = items.Where(s => mark == -1 || s.Mark == mark).ToList();
        return i >= 1 && i <= l.Count ? l[i - 1] : null;
    }

    internal int IndexOf(object o) => items.FindIndex(s => s.Obj == o) + 1 is int k && k > 0 ? k : -1;
    public int GetSelectedObjectCount() => items.Count;
    public int GetSelectedObjectCount2(int Mark) => items.Count(s => Mark == -1 || s.Mark == Mark);
    public object GetSelectedObject3(int Index) => At(Index, -1)?.Obj;
    public object GetSelectedObject6(int Index, int Mark) => At(Index, Mark)?.Obj;
    public Component2 GetSelectedObjectsComponent4(int Index, int Mark) => At(Index, Mark)?.Comp;
    public SelectData CreateSelectData() => new SelectData();

    public int GetSelectedObjectType3(int Index, int Mark)
    {
        switch (At(Index, Mark)?.Obj)
        {
            case null: return 0;
            case Edge _: return 1;
            case Face2 _: return 2;
            case Vertex _: return 3;
            case RefPlane _: return 4;
            case SketchSegment _: return 9;
            case SketchPoint _: return 11;
            case Note _: return 15;
            case Component2 _: return 20;
            case Feature f: return f.GetTypeName() == "CoordSys" ? 61 : f is Sketch ? 24 : 22;
            // Any selected object not matched above, such as a body or a view, gives 0 in this
            // stub, whereas the host reports a specific type for each kind of selectable entity.
            default: return 0;
        }
    }
}
