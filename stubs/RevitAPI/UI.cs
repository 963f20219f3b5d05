// Stand-in for the Revit 2016 API (RevitAPIUI and the application services), written from the
// add-in's calls: the application, the active document and selection, the command interface and
// the command attributes. A host (a test or an example program) builds these with the public
// constructors below, which Revit itself would otherwise provide.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.ApplicationServices
{
    public enum LanguageType { English_USA, Chinese_Simplified }

    /// <summary>The Revit session: version 2016, the UI language, the content library folders.</summary>
    public class Application : APIObject
    {
        private readonly Dictionary<string, string> m_libraryPaths;
        private readonly Dictionary<string, DefinitionFile> m_sharedFiles = new Dictionary<string, DefinitionFile>(StringComparer.OrdinalIgnoreCase);

        /// <summary>libraryPaths maps a library name to its folder.</summary>
        public Application(LanguageType language = LanguageType.English_USA, IDictionary<string, string> libraryPaths = null)
        {
            Language = language;
            m_libraryPaths = libraryPaths == null ? new Dictionary<string, string>() : new Dictionary<string, string>(libraryPaths);
            Create = new Creation.Application();
        }

        public string VersionNumber => "2016";
        public string VersionName => "Autodesk Revit 2016";
        public string VersionBuild => "20160101_0000(x64)";
        public LanguageType Language { get; }
        public Creation.Application Create { get; }

        public IDictionary<string, string> GetLibraryPaths() => new Dictionary<string, string>(m_libraryPaths);

        public string SharedParametersFilename { get; set; } = "";

        /// <summary>
        /// The shared parameter file named by SharedParametersFilename, which must exist. Its
        /// groups and definitions live in memory for the session, one set per path; the file's
        /// contents are neither read nor written.
        /// </summary>
        public DefinitionFile OpenSharedParameterFile()
        {
            if (string.IsNullOrEmpty(SharedParametersFilename) || !System.IO.File.Exists(SharedParametersFilename)) return null;
            string key = System.IO.Path.GetFullPath(SharedParametersFilename);
            if (!m_sharedFiles.TryGetValue(key, out var file)) m_sharedFiles[key] = file = new DefinitionFile(key);
            return file;
        }
    }
}

namespace Autodesk.Revit.Attributes
{
    public enum TransactionMode { Automatic, Manual, ReadOnly }
    public enum RegenerationOption { Manual }

    [AttributeUsage(AttributeTargets.Class)]
    public class TransactionAttribute : Attribute
    {
        public TransactionAttribute(TransactionMode mode) { Mode = mode; }
        internal TransactionMode Mode { get; }
    }

    [AttributeUsage(AttributeTargets.Class)]
    public class RegenerationAttribute : Attribute
    {
        public RegenerationAttribute(RegenerationOption option) { Option = option; }
        internal RegenerationOption Option { get; }
    }
}

namespace Autodesk.Revit.UI
{
    public enum Result { Failed = -1, Succeeded = 0, Cancelled = 1 }

    public interface IExternalCommand
    {
        Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements);
    }

    public class ExternalCommandData
    {
        public ExternalCommandData(UIApplication application) { Application = application; }
        public UIApplication Application { get; }
    }

    public class UIApplication : APIObject
    {
        public UIApplication(ApplicationServices.Application application, UIDocument activeUIDocument)
        {
            Application = application;
            ActiveUIDocument = activeUIDocument;
        }

        public ApplicationServices.Application Application { get; }
        public UIDocument ActiveUIDocument { get; }
    }

    public class UIDocument : APIObject
    {
        /// <summary>The document, with the given elements selected (none when null).</summary>
        public UIDocument(Document document, ICollection<ElementId> selectedIds = null)
        {
            Document = document;
            Selection = new Selection.Selection(selectedIds);
        }

        public Document Document { get; }
        public Selection.Selection Selection { get; }
    }
}

namespace Autodesk.Revit.UI.Selection
{
    public class Selection : APIObject
    {
        private readonly List<ElementId> m_ids;
        internal Selection(ICollection<ElementId> ids) { m_ids = ids == null ? new List<ElementId>() : ids.ToList(); }

        /// <summary>A copy of the selected ids.</summary>
        public ICollection<ElementId> GetElementIds() => new List<ElementId>(m_ids);
    }
}

namespace Autodesk.Revit.UI.Events
{
    /// <summary>A dialog about to show: a handler may answer it with OverrideResult.</summary>
    public class DialogBoxShowingEventArgs : EventArgs
    {
        public DialogBoxShowingEventArgs(int helpId) { HelpId = helpId; }
        public int HelpId { get; }
        internal int? Result { get; private set; }

        public bool OverrideResult(int resultCode)
        {
            Result = resultCode;
            return true;
        }
    }
}
