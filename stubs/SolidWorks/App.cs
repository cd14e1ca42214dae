// Stand-in for the CAD host's interop (application, commands, task pane, property-manager pages).
// Written from the add-ins' callers, not from the vendor library; it only holds and computes plainly.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SolidWorks.Interop.swpublished;

namespace SolidWorks.Interop.sldworks;

public delegate int DNotify();
public delegate int DFileNotify(string FileName);
public delegate int DDocumentLoadNotify2(string docTitle, string docPath);
public delegate int DFileNewNotify2(object NewDoc, int DocType, string TemplateName);
public delegate int DPromptForFilenameNotify(int openOrSave, string suggestedFileName, int docType, int cause);
public delegate int DPromptForMultipleFileNamesNotify(int openOrSave, ref object suggestedFileNames, ref object docTypes, int cause);
public delegate int DAddItemNotify(int EntityType, string itemName);
public delegate int DComponentStateChangeNotify(object componentModel, short oldCompState, short newCompState);
public delegate int DComponentStateChangeNotify2(object componentModel, string CompName, short oldCompState, short newCompState);
public delegate int DObjectNotify(object swObject);

/// <summary>The application. "new SldWorks()" starts a fresh session; CreateObject("SldWorks.Application") joins the running one.</summary>
public class SldWorks
{
    internal class Session
    {
        public List<ModelDoc2> Docs = new List<ModelDoc2>();
        public ModelDoc2 Active;
        public DNotify ActiveDocChange, ActiveModelDocChange;
        public DDocumentLoadNotify2 DocumentLoad;
        public DFileNewNotify2 FileNew;
        public DFileNotify FileOpenPost;
        public DPromptForFilenameNotify Prompt;
        public DPromptForMultipleFileNamesNotify PromptMulti;
        public string PromptFile, Cwd = Directory.GetCurrentDirectory() + "\\";
        public object PromptFiles;
        /// <summary>
        /// Only these two preferences are preset, to fixed values, and any other key reads as an
        /// empty string, whereas the real application returns the settings configured on the
        /// machine.
        /// </summary>
        public Dictionary<int, string> Prefs = new Dictionary<int, string> { { 28, "" }, { 8, "Part.prtdot" } };
        public HashSet<int> Hidden = new HashSet<int>();
        public ICommandManager Commands = new ICommandManager();
        public object Callback;
        public PropertyManagerPage2 Page;
        public List<TaskpaneView> Panes = new List<TaskpaneView>();
        public List<string> Log = new List<string>();
        public bool ShowMessages = true;
        public int[] NewCount = new int[4];
    }

    internal readonly Session s;
    public static SldWorks Current { get; private set; }

    public SldWorks() : this(null) { }
    protected SldWorks(SldWorks running) { s = running != null ? running.s : new Session(); if (running == null) Current = this; }

    // ---- events (all return Integer) ----
    public event DNotify ActiveDocChangeNotify { add { s.ActiveDocChange += value; } remove { s.ActiveDocChange -= value; } }
    public event DNotify ActiveModelDocChangeNotify { add { s.ActiveModelDocChange += value; } remove { s.ActiveModelDocChange -= value; } }
    public event DDocumentLoadNotify2 DocumentLoadNotify2 { add { s.DocumentLoad += value; } remove { s.DocumentLoad -= value; } }
    public event DFileNewNotify2 FileNewNotify2 { add { s.FileNew += value; } remove { s.FileNew -= value; } }
    public event DFileNotify FileOpenPostNotify { add { s.FileOpenPost += value; } remove { s.FileOpenPost -= value; } }
    public event DPromptForFilenameNotify PromptForFilenameNotify { add { s.Prompt += value; } remove { s.Prompt -= value; } }
    public event DPromptForMultipleFileNamesNotify PromptForMultipleFileNamesNotify { add { s.PromptMulti += value; } remove { s.PromptMulti -= value; } }

    /// <summary>Calls every handler; an exception in an add-in is reported and the host goes on. Returns the last non-zero result.</summary>
    internal static int Fire(Delegate d, params object[] a)
    {
        int r = 0;
        if (d == null) return 0;
        foreach (var h in d.GetInvocationList())
        {
            try { var v = h.DynamicInvoke(a); if (v is int i && i != 0) r = i; }
            catch (TargetInvocationException e) { Console.Error.WriteLine("add-in error in " + h.Method.Name + ": " + e.InnerException); }
        }
        return r;
    }

    // ---- host side (used by the example host and tests) ----
    public IList<ModelDoc2> Documents => s.Docs;
    public List<string> Log => s.Log;
    public object AddinCallback => s.Callback;
    public ICommandManager Commands => s.Commands;
    public PropertyManagerPage2 Page { get => s.Page; internal set => s.Page = value; }
    public List<TaskpaneView> TaskPanes => s.Panes;
    /// <summary>False: SendMsgToUser2 only logs and prints (for runs without a person at the screen).</summary>
    public bool ShowMessages { get => s.ShowMessages; set => s.ShowMessages = value; }
    public void SetUserPreferenceStringValue(int pref, string value) => s.Prefs[pref] = value;

    public void Activate(ModelDoc2 doc)
    {
        if (doc == null || s.Active == doc) return;
        s.Active = doc;
        Fire(s.ActiveDocChange);
        Fire(s.ActiveModelDocChange);
    }

    internal void Added(ModelDoc2 doc, bool activate)
    {
        if (!s.Docs.Contains(doc)) s.Docs.Add(doc);
        if (activate && !s.Hidden.Contains(doc.GetType())) Activate(doc);
    }

    /// <summary>Host's file-name prompt; returns the name the add-in set when it handled it (non-zero), else null.</summary>
    public string PromptForFilename(string suggested, int docType, int cause)
    {
        s.PromptFile = null;
        int r = Fire(s.Prompt, 0, suggested?.Replace('/', '\\'), docType, cause);
        return r != 0 && !string.IsNullOrEmpty(s.PromptFile) ? s.PromptFile : null;
    }

    /// <summary>Host's multiple file-name prompt; returns the names the add-in set when it handled it, else null.</summary>
    public string[] PromptForFileNames(string[] suggested, int[] docTypes, int cause)
    {
        s.PromptFiles = null;
        object n = suggested.Select(x => x?.Replace('/', '\\')).ToArray(), t = docTypes;
        int r = Fire(s.PromptMulti, 0, n, t, cause);
        return r != 0 && s.PromptFiles is Array a ? a.Cast<object>().Select(o => o as string).ToArray() : null;
    }

    // ---- documents ----
    public ModelDoc2 ActiveDoc => s.Active;
    public ModelDoc2 GetFirstDocument() => s.Docs.FirstOrDefault();
    internal ModelDoc2 NextOf(ModelDoc2 d) { int i = s.Docs.IndexOf(d); return i >= 0 && i + 1 < s.Docs.Count ? s.Docs[i + 1] : null; }
    internal ModelDoc2 Find(string name) => s.Docs.FirstOrDefault(d => Same(d.GetPathName(), name)) ?? s.Docs.FirstOrDefault(d => Same(d.GetTitle(), name));
    internal static bool Same(string a, string b) => !string.IsNullOrEmpty(a) && string.Equals(a.Replace('\\', '/'), (b ?? "").Replace('\\', '/'), StringComparison.OrdinalIgnoreCase);

    /// <summary>
    /// Type, Options and Configuration are ignored and the document is found or loaded by name
    /// alone, unlike the real call, which uses them to pick the document type, the open mode and
    /// the configuration.
    /// </summary>
    public ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
    {
        Errors = 0; Warnings = 0;
        var doc = Find(FileName);
        if (doc != null) { Added(doc, true); return doc; }
        if (string.IsNullOrEmpty(FileName) || !File.Exists(FileName)) { Errors = 2; return null; }
        doc = ModelDoc2.Load(this, FileName);
        s.Docs.Add(doc);
        Fire(s.FileOpenPost, FileName);
        Fire(s.DocumentLoad, doc.GetTitle(), FileName);
        Added(doc, true);
        return doc;
    }

    public void DocumentVisible(bool Visible, int Type) { if (Visible) s.Hidden.Remove(Type); else s.Hidden.Add(Type); }

    /// <summary>
    /// The document type comes only from the template's extension, and PaperSize, Width and Height
    /// are ignored; the real call opens and reads the template file itself.
    /// </summary>
    public ModelDoc2 NewDocument(string TemplateName, int PaperSize, double Width, double Height)
    {
        string ext = Path.GetExtension(TemplateName ?? "").ToLowerInvariant();
        int type = ext == ".asmdot" ? 2 : ext == ".drwdot" ? 3 : 1;
        var doc = new ModelDoc2(this, type, null);
        doc.SetTitle2((type == 1 ? "Part" : type == 2 ? "Assem" : "Draw") + (++s.NewCount[type]));
        s.Docs.Add(doc);
        Fire(s.FileNew, doc, type, TemplateName);
        Added(doc, true);
        return doc;
    }

    public ModelDoc2 ActivateDoc3(string Name, bool Silent, int Options, ref int Errors)
    {
        var doc = Find(Name);
        Errors = doc == null ? 1 : 0;
        Activate(doc);
        return doc;
    }

    public void QuitDoc(string Name)
    {
        var doc = Find(Name);
        if (doc == null) return;
        s.Docs.Remove(doc);
        doc.Closed();
        if (s.Active == doc) { s.Active = null; Activate(s.Docs.LastOrDefault()); }
    }

    // ---- settings and services ----
    public string RevisionNumber() => "30.1.0";
    public string GetCurrentWorkingDirectory() => s.Cwd; // ends with "\": the add-ins append file names to it
    public bool SetCurrentWorkingDirectory(string CurrentWorkingDirectory) { s.Cwd = CurrentWorkingDirectory; return true; }
    public string GetUserPreferenceStringValue(int UserPreferenceValue) => s.Prefs.TryGetValue(UserPreferenceValue, out var v) ? v : "";
    public bool SetAddinCallbackInfo(int ModuleHandle, object AddinCallbacks, int Cookie) { s.Callback = AddinCallbacks; return true; }
    public ICommandManager GetCommandManager(int Cookie) => s.Commands;
    public MathUtility GetMathUtility() => new MathUtility();
    public Modeler GetModeler() => new Modeler();
    /// <summary>
    /// Configuration is ignored here; only the file name is kept for the prompt.
    /// </summary>
    public bool SetPromptFilename2(string FileName, string Configuration) { s.PromptFile = FileName; return true; }
    public bool SetMultipleFilenamesPrompt(object FileNames) { s.PromptFiles = FileNames; return true; }

    public TaskpaneView CreateTaskpaneView2(string Bitmap, string ToolTip)
    {
        var v = new TaskpaneView(this) { Bitmap = Bitmap, Title = ToolTip };
        s.Panes.Add(v);
        return v;
    }

    public PropertyManagerPage2 CreatePropertyManagerPage(string Title, int Options, object Handler, ref int Errors)
    {
        Errors = 0;
        return new PropertyManagerPage2(this, Title, Options, Handler);
    }

    /// <summary>
    /// Only checks that the file exists and logs the call; no macro is run, unlike the real call,
    /// which executes the named procedure.
    /// </summary>
    public bool RunMacro2(string FilePathName, string ModuleName, string ProcedureName, int Options, ref int Error)
    {
        bool ok = File.Exists(FilePathName);
        Error = ok ? 0 : 1;
        Say("RunMacro2: " + FilePathName + " " + ModuleName + "." + ProcedureName + (ok ? "" : " (file not found)"));
        return ok;
    }

    /// <summary>
    /// Icon and Buttons are ignored and the result is always 1, whereas the real call shows the
    /// chosen icon and buttons and returns the button the user pressed.
    /// </summary>
    public int SendMsgToUser2(string Message, int Icon, int Buttons)
    {
        Say("SendMsgToUser2: " + Message);
        if (s.ShowMessages) MessageBox.Show(Message, "Host");
        return 1;
    }

    internal void Say(string line) { s.Log.Add(line); Console.WriteLine(line); }
}

/// <summary>What CreateObject("SldWorks.Application") makes: a view of the running session.</summary>
[ComVisible(true), ProgId("SldWorks.Application")]
public class SldWorksApplication : SldWorks
{
    public SldWorksApplication() : base(Current) { }
}

// ---- command manager ----
public class CommandItem
{
    public string Name, HintString, ToolTip, CallbackFunction, EnableMethod;
    public int UserID, MenuTBOption, ImageListIndex, Index, ID;
    public ICommandGroup Group;
    public bool IsSpacer => Name == null;
}

public class ICommandManager
{
    /// <summary>
    /// Group data lives in this static map only for the life of the process, whereas the real
    /// command manager reads what earlier sessions wrote to the Windows registry.
    /// </summary>
    static readonly Dictionary<int, int[]> registry = new Dictionary<int, int[]>();
    static int nextId = 32000;
    public List<ICommandGroup> Groups = new List<ICommandGroup>();
    public List<ICommandTab> Tabs = new List<ICommandTab>();

    public IEnumerable<CommandItem> Items => Groups.SelectMany(g => g.Items).Where(i => !i.IsSpacer);
    internal static int NewId() => ++nextId;
    internal static void Store(int id, int[] userIds) => registry[id] = userIds;

    public bool GetGroupDataFromRegistry(int UserID, ref object RegistryIDs)
    {
        if (!registry.TryGetValue(UserID, out var ids)) return false;
        RegistryIDs = ids.ToArray();
        return true;
    }

    public ICommandGroup CreateCommandGroup2(int UserID, string Title, string ToolTip, string Hint, int Position, bool IgnorePreviousVersion, ref int Errors)
    {
        Errors = 0;
        RemoveCommandGroup(UserID);
        var g = new ICommandGroup { UserID = UserID, Title = Title, ToolTip = ToolTip, IgnorePreviousVersion = IgnorePreviousVersion };
        Groups.Add(g);
        return g;
    }

    public bool RemoveCommandGroup(int UserID) => Groups.RemoveAll(g => g.UserID == UserID) > 0;
    public ICommandTab GetCommandTab(int DocumentType, string Name) => Tabs.FirstOrDefault(t => t.DocumentType == DocumentType && t.Name == Name);
    public ICommandTab AddCommandTab(int DocumentType, string Name) { var t = new ICommandTab { DocumentType = DocumentType, Name = Name }; Tabs.Add(t); return t; }
    public bool RemoveCommandTab(ICommandTab Tab) => Tabs.Remove(Tab);
}

public class ICommandGroup
{
    public int UserID;
    public string Title, ToolTip;
    public bool IgnorePreviousVersion, Activated;
    public List<CommandItem> Items = new List<CommandItem>();
    public string LargeIconList { get; set; }
    public string SmallIconList { get; set; }
    public string LargeMainIcon { get; set; }
    public string SmallMainIcon { get; set; }
    public bool HasToolbar { get; set; }
    public bool HasMenu { get; set; }

    /// <summary>
    /// Position is ignored: the item is always appended, and its index is its place in the list.
    /// </summary>
    public int AddCommandItem2(string Name, int Position, string Hint, string Tip, int Image, string Callback, string Enable, int UserID, int Options)
    {
        var i = new CommandItem { Name = Name, HintString = Hint, ToolTip = Tip, ImageListIndex = Image, CallbackFunction = Callback, EnableMethod = Enable, UserID = UserID, MenuTBOption = Options, Index = Items.Count, Group = this };
        Items.Add(i);
        return i.Index;
    }

    public int AddSpacer2(int Position, int MenuTBOption) { Items.Add(new CommandItem { Index = Items.Count, MenuTBOption = MenuTBOption, Group = this }); return Items.Count - 1; }

    public bool Activate()
    {
        foreach (var i in Items) if (i.ID == 0) i.ID = ICommandManager.NewId();
        ICommandManager.Store(UserID, Items.Where(i => !i.IsSpacer).Select(i => i.UserID).ToArray());
        return Activated = true;
    }

    [System.Runtime.CompilerServices.IndexerName("CommandID")]
    public int this[int Index] => Index >= 0 && Index < Items.Count ? Items[Index].ID : 0;
}

public class ICommandTab
{
    public int DocumentType;
    public string Name;
    public List<CommandTabBox> Boxes = new List<CommandTabBox>();
    public CommandTabBox AddCommandTabBox() { var b = new CommandTabBox(); Boxes.Add(b); return b; }
}

public class CommandTabBox
{
    public int[] CommandIDs = new int[0], TextTypes = new int[0];
    public bool AddCommands(object CommandIDs, object TextTypes)
    {
        this.CommandIDs = ((Array)CommandIDs).Cast<object>().Select(Convert.ToInt32).ToArray();
        this.TextTypes = ((Array)TextTypes).Cast<object>().Select(Convert.ToInt32).ToArray();
        return true;
    }
}

// ---- task pane ----
public class TaskpaneView
{
    readonly SldWorks app;
    public string Bitmap, Title;
    public object Control;
    internal TaskpaneView(SldWorks app) { this.app = app; }

    /// <summary>Creates the named control class from the loaded assemblies.</summary>
    public object AddControl(string ProgId, string LicenseKey)
    {
        foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
        {
            Type t = null;
            try { t = a.GetType(ProgId, false) ?? a.GetTypes().FirstOrDefault(x => x.GetCustomAttribute<ProgIdAttribute>()?.Value == ProgId); } catch { }
            if (t != null) return Control = Activator.CreateInstance(t);
        }
        return null;
    }

    public bool DeleteView() { app.TaskPanes.Remove(this); Control = null; return true; }
}

// ---- property-manager pages ----
public class PropertyManagerPage2
{
    internal readonly SldWorks app;
    public string Title;
    public int Options;
    public object Handler;
    public bool Shown;
    public List<PropertyManagerPageGroup> Groups = new List<PropertyManagerPageGroup>();
    internal PropertyManagerPageSelectionbox Focus;

    internal PropertyManagerPage2(SldWorks app, string title, int options, object handler) { this.app = app; Title = title; Options = options; Handler = handler; }

    public PropertyManagerPageGroup AddGroupBox(int Id, string Caption, int Options)
    {
        var g = new PropertyManagerPageGroup(this) { Id = Id, Caption = Caption, Options = Options };
        Groups.Add(g);
        return g;
    }

    public int Show() { Shown = true; app.Page = this; return 0; }

    public IEnumerable<PropertyManagerPageControl> Controls => Groups.SelectMany(g => g.Controls);

    /// <summary>The host closes the page: OK (true) or Cancel (false) → handler.OnClose(reason), then AfterClose.</summary>
    public void Close(bool Okay)
    {
        var h = Handler as PropertyManagerPage2Handler;
        if (h != null) h.OnClose(Okay ? 1 : 2);
        Shown = false;
        if (app.Page == this) app.Page = null;
        if (h != null) h.AfterClose();
    }

    /// <summary>A selection made while the page is open goes into the focused selection box.</summary>
    internal void Selected(object obj)
    {
        var box = Focus ?? Controls.OfType<PropertyManagerPageSelectionbox>().FirstOrDefault();
        if (box == null) return;
        box.Items.Add(obj);
        (Handler as PropertyManagerPage2Handler)?.OnSelectionboxListChanged(box.Id, box.Items.Count);
    }

}

public class PropertyManagerPageGroup
{
    public readonly PropertyManagerPage2 Page;
    public int Id, Options;
    public string Caption;
    public List<PropertyManagerPageControl> Controls = new List<PropertyManagerPageControl>();
    internal PropertyManagerPageGroup(PropertyManagerPage2 page) { Page = page; }

    public object AddControl(int Id, int ControlType, string Caption, int LeftAlign, int Options, string Tip)
    {
        // Only selection boxes, checkboxes and number boxes are built; any other control type
        // returns null here, although the real page supports many more.
        PropertyManagerPageControl c = ControlType == 10 ? new PropertyManagerPageSelectionbox() : ControlType == 2 ? new PropertyManagerPageCheckbox() : ControlType == 6 ? (PropertyManagerPageControl)new PropertyManagerPageNumberbox() : null;
        if (c == null) return null;
        c.Id = Id; c.Caption = Caption; c.Tip = Tip; c.Options = Options; c.Page = Page;
        Controls.Add(c);
        return c;
    }
}

public class PropertyManagerPageControl
{
    public int Id, Options;
    public string Caption, Tip, PictureLabel;
    public PropertyManagerPage2 Page;
    public bool SetStandardPictureLabel(int Bitmap) { PictureLabel = Bitmap.ToString(); return true; }
    public bool SetPictureLabelByName(string ColorBitmap, string MaskBitmap) { PictureLabel = ColorBitmap; return true; }
}

public class PropertyManagerPageSelectionbox : PropertyManagerPageControl
{
    public List<object> Items = new List<object>();
    public int[] Filters = new int[0];
    public bool SingleEntityOnly { get; set; }
    public int Height { get; set; } = 10;
    public int ItemCount => Items.Count;
    public bool SetSelectionFilters(object Filters) { this.Filters = ((Array)Filters).Cast<object>().Select(Convert.ToInt32).ToArray(); return true; }
    public void SetSelectionFocus() { Page.Focus = this; }
    /// <summary>The 1-based selection-manager index of item i (0-based), or -1.</summary>
    public int SelectionIndex(int Index)
    {
        var doc = Page.app.ActiveDoc;
        return Index < 0 || Index >= Items.Count || doc == null ? -1 : doc.SelectionManager.IndexOf(Items[Index]);
    }
}

public class PropertyManagerPageCheckbox : PropertyManagerPageControl
{
    public bool Checked { get; set; }
}

public class PropertyManagerPageNumberbox : PropertyManagerPageControl
{
    public double Value { get; set; }
    public double Minimum, Maximum;
    /// <summary>
    /// Only the bounds are stored: Units, Inclusive and the increments are ignored, and Value is
    /// never clamped to the range.
    /// </summary>
    public bool SetRange2(int Units, double Minimum, double Maximum, bool Inclusive, double Inc, double FastInc, double SlowInc)
    {
        this.Minimum = Minimum; this.Maximum = Maximum;
        return true;
    }
}
