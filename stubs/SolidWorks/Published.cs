// Stand-in for the CAD host's interop (add-in interfaces and attribute); written from the add-ins' callers.
using System;

namespace SolidWorks.Interop.swpublished
{
    public interface SwAddin { bool ConnectToSW(object ThisSW, int Cookie); bool DisconnectFromSW(); }
    public interface SwAddinAdvancedOptionBroker { void GetMessageIDs(ref object IDs, ref object Message); void SetMessageIDs(object IDs); }
    /// <summary>
    /// Only three callbacks here; the SolidWorks interface also declares others, such as
    /// OnButtonPress.
    /// </summary>
    public interface PropertyManagerPage2Handler { void OnClose(int Reason); void AfterClose(); void OnSelectionboxListChanged(int Id, int Count); }
}

namespace SolidWorksTools
{
    [AttributeUsage(AttributeTargets.Class)]
    public class SwAddinAttribute : Attribute
    {
        public string Description { get; set; }
        public string Title { get; set; }
        public bool LoadAtStartup { get; set; }
    }
}

namespace SolidWorksTools.File
{
    public static class Placeholder { }
}
