// The host's part, for the example program and for tests: loads an add-in, connects it to the host stand-in
// (stubs/SolidWorks) and performs what a person at the host's screen would do.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swpublished;

namespace Host
{
    public class HostRunner
    {
        public const string Usage = "actions: open PATH | new part|assembly|drawing | saveas PATH | save | addconfig NAME | addcomponent PATH | addvirtual | savevirtual [PATH]\n"
            + "         | select NAME | select face|edge|segment N | select clear | commands | command NAME | page ok|cancel";
        static readonly string[] OneArg = { "open", "new", "saveas", "addconfig", "addcomponent", "command", "page", "select" };

        public readonly SldWorks App;
        public readonly object Addin;
        public TextWriter Out = Console.Out;

        public HostRunner(SldWorks app, object addin) { App = app; Addin = addin; }

        /// <summary>Loads the assembly (others it needs resolve from its folder) and creates its public class that implements SwAddin.</summary>
        public static object LoadAddin(string dllPath)
        {
            var dir = Path.GetDirectoryName(Path.GetFullPath(dllPath));
            AppDomain.CurrentDomain.AssemblyResolve += (o, e) =>
            {
                var f = Path.Combine(dir, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(f) ? Assembly.LoadFrom(f) : null;
            };
            var asm = Assembly.LoadFrom(Path.GetFullPath(dllPath));
            var t = asm.GetExportedTypes().FirstOrDefault(x => typeof(SwAddin).IsAssignableFrom(x) && x.IsClass && !x.IsAbstract);
            if (t == null) throw new InvalidOperationException("no public class implementing SwAddin in " + dllPath);
            return Activator.CreateInstance(t);
        }

        /// <summary>Load, connect (cookie 1), run the actions, disconnect. Returns the exit code.</summary>
        public static int RunAddin(string dllPath, params string[] actions)
        {
            var runner = new HostRunner(new SldWorks(), LoadAddin(dllPath));
            if (!runner.Connect()) { Console.Error.WriteLine("ConnectToSW returned False"); return 1; }
            runner.Run(actions);
            runner.Out.WriteLine("DisconnectFromSW: " + runner.Disconnect());
            return 0;
        }

        public bool Connect(int cookie = 1) => ((SwAddin)Addin).ConnectToSW(App, cookie);
        /// <summary>DisconnectFromSW; an exception in the add-in is reported (as the host would) and gives False.</summary>
        public bool Disconnect()
        {
            try { return ((SwAddin)Addin).DisconnectFromSW(); }
            catch (Exception e) { Console.Error.WriteLine("add-in error in DisconnectFromSW: " + e); return false; }
        }

        /// <summary>Actions as whole strings ("open a.sldprt") or as separate words ("open", "a.sldprt").</summary>
        public void Run(params string[] actions)
        {
            for (int i = 0; i < actions.Length; i++)
            {
                var a = actions[i].Trim();
                int sp = a.IndexOf(' ');
                string verb = sp < 0 ? a : a.Substring(0, sp), arg = sp < 0 ? null : a.Substring(sp + 1).Trim();
                if (arg == null && OneArg.Contains(verb.ToLowerInvariant()) && i + 1 < actions.Length) arg = actions[++i];
                if (verb == "select" && (arg == "face" || arg == "edge" || arg == "segment") && i + 1 < actions.Length) arg += " " + actions[++i];
                Out.WriteLine("> " + verb + (arg == null ? "" : " " + arg));
                Do(verb.ToLowerInvariant(), arg ?? "");
            }
        }

        ModelDoc2 Active => App.ActiveDoc;

        void Do(string verb, string arg)
        {
            int err = 0, warn = 0;
            switch (verb)
            {
                case "open":
                    string ext = Path.GetExtension(arg).ToLowerInvariant();
                    var d = App.OpenDoc6(arg, ext == ".sldasm" ? 2 : ext == ".slddrw" ? 3 : 1, 1, "", ref err, ref warn);
                    Out.WriteLine(d == null ? "cannot open " + arg + " (errors " + err + ")" : "opened " + d.GetTitle());
                    break;
                case "new":
                    var t = arg.StartsWith("a") ? "Assembly.asmdot" : arg.StartsWith("d") ? "Drawing.drwdot" : App.GetUserPreferenceStringValue(8);
                    Out.WriteLine("new " + App.NewDocument(t, 0, 0, 0).GetTitle());
                    break;
                case "saveas":
                    if (Need()) { Active.SaveAs(Path.GetFullPath(arg)); Print(Active); }
                    break;
                case "save":
                    if (!Need()) break;
                    if (Active.GetPathName() == "") Out.WriteLine("not saved yet: use saveas PATH");
                    else { Active.Save(); Print(Active); }
                    break;
                case "addconfig":
                    if (Need()) Active.AddConfiguration(arg);
                    break;
                case "addcomponent":
                    if (Need(2)) Out.WriteLine("component " + Active.InsertComponent(Path.GetFullPath(arg)).Name);
                    break;
                case "addvirtual":
                    if (Need(2)) Out.WriteLine("component " + Active.InsertVirtualComponent().Name);
                    break;
                case "savevirtual":
                    var vc = Need(2) ? Active.Root.Children.FirstOrDefault(c => c.Virtual) : null;
                    if (vc != null) Out.WriteLine("saved " + Active.SaveVirtualComponent(vc, arg == "" ? App.GetCurrentWorkingDirectory() + vc.Name + ".SLDPRT" : Path.GetFullPath(arg)));
                    else if (Need(2)) Out.WriteLine("no virtual component");
                    break;
                case "select":
                    if (Need()) Select(arg);
                    break;
                case "commands":
                    foreach (var c in App.Commands.Items) Out.WriteLine($"{c.Name} [{c.CallbackFunction}/{c.EnableMethod}] user id {c.UserID}");
                    break;
                case "command":
                    Command(arg);
                    break;
                case "page":
                    if (App.Page == null) Out.WriteLine("no page open");
                    else App.Page.Close(arg.ToLowerInvariant() == "ok");
                    break;
                default:
                    Out.WriteLine("unknown action " + verb + "\n" + Usage);
                    break;
            }
        }

        bool Need(int type = 0)
        {
            if (Active != null && (type == 0 || Active.GetType() == type)) return true;
            Out.WriteLine(type == 2 ? "no active assembly" : "no active document");
            return false;
        }

        /// <summary>select NAME (feature, plane, component, Note@Format) | select face|edge|segment N (1-based) | select clear.</summary>
        void Select(string arg)
        {
            var sel = Active.SelectionManager;
            var w = arg.Split(' ');
            if (w[0] == "clear") { Active.ClearSelection2(true); return; }
            if (w.Length == 2 && int.TryParse(w[1], out int n) && (w[0] == "face" || w[0] == "edge" || w[0] == "segment"))
            {
                var all = Entities(w[0]).ToList();
                if (n < 1 || n > all.Count) { Out.WriteLine("no " + w[0] + " " + n); return; }
                var e = all[n - 1];
                sel.Add(e.Key, true, 0, e.Value);
                Out.WriteLine("selected " + w[0] + " " + n);
                return;
            }
            bool ok = Active.Extension.SelectByID2(arg, arg.Contains("@") ? "NOTE" : "", 0, 0, 0, true, 0, null, 0);
            Out.WriteLine(ok ? "selected " + arg : "nothing named " + arg);
        }

        /// <summary>Faces, edges or sketch segments of the active document (in an assembly, those of its components).</summary>
        IEnumerable<KeyValuePair<Entity, Component2>> Entities(string kind)
        {
            IEnumerable<Entity> Of(ModelDoc2 d)
            {
                var faces = d.Bodies.SelectMany(b => b.Faces).Concat(d.Features.SelectMany(f => f.Faces)).Distinct().ToList();
                if (kind == "face") return faces;
                if (kind == "edge") return faces.SelectMany(f => f.Edges).Distinct();
                return d.Features.OfType<Sketch>().SelectMany(s => s.Segments);
            }
            foreach (var e in Of(Active)) yield return new KeyValuePair<Entity, Component2>(e, null);
            if (Active.GetType() == 2)
                foreach (var c in Active.Root.Children.Where(c => c.GetModelDoc() != null))
                    foreach (var e in Of(c.GetModelDoc())) { e.Comp = c; yield return new KeyValuePair<Entity, Component2>(e, c); }
        }

        /// <summary>Runs a registered command after its enable function (if any) returns 1, by name on the callback object.</summary>
        public bool Command(string name)
        {
            var item = App.Commands.Items.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));
            if (item == null) { Out.WriteLine("no command " + name); return false; }
            if (!string.IsNullOrEmpty(item.EnableMethod) && Convert.ToInt32(Call(item.EnableMethod) ?? 0) != 1) { Out.WriteLine(name + " is disabled"); return false; }
            Call(item.CallbackFunction);
            return true;
        }

        object Call(string method)
        {
            var o = App.AddinCallback;
            // Finds the callback by reflection, ignoring case and accepting non-public methods
            // too, so a method the real host could not call through the add-in's COM interface
            // still runs here.
            var m = o?.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.IgnoreCase, null, Type.EmptyTypes, null);
            if (m == null) { Out.WriteLine("no method " + method + " on the add-in"); return null; }
            try { return m.Invoke(o, null); }
            catch (TargetInvocationException e) { Console.Error.WriteLine("add-in error in " + method + ": " + e.InnerException); return null; }
        }

        /// <summary>Prints the document's custom properties: document level, then each configuration.</summary>
        public void Print(ModelDoc2 doc)
        {
            Out.WriteLine("properties of " + doc.GetPathName() + ":");
            foreach (var cfg in new[] { "" }.Concat(doc.GetConfigurationNames()))
            {
                var m = doc.Extension[cfg];
                foreach (var p in m.Items)
                {
                    m.Get4(p.Name, false, out var v, out var r);
                    Out.WriteLine("  " + (cfg == "" ? "" : "[" + cfg + "] ") + p.Name + " = " + v + (r != v ? " (" + r + ")" : ""));
                }
            }
        }
    }
}
