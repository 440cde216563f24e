// Stand-in for the host's project SDK (Galtarix.Cascade.Project): the project with its classes, validation
// forms, script execution mode and module type, folder and batch validation, and the project script
// events. A caller answers the script events through Script: it gets each event's name and arguments,
// may change the arguments (a cancel flag or class name is the last ones), or throw.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using X = Galtarix.Cascade.XDoc;

namespace Galtarix.Cascade.Project
{
    /// <summary>The batch types as the project side sees them; the XDoc types implement them.</summary>
    public interface CscXDocInfo
    {
    }

    public interface CscXFolder
    {
        CscXFolder ParentFolder { get; }
    }

    public interface CscXDocument
    {
    }

    public enum CscScriptExecutionMode
    {
        CscScriptExecutionMode_Validation = 1,
        CscScriptExecutionMode_DocReview = 2
    }

    public enum CscScriptExecutionModuleType
    {
        CscScriptExecutionModuleType_RichClient = 1,
        CscScriptExecutionModuleType_ThinClient = 2
    }

    public class CscMaskingSettings
    {
        public List<Rectangle> MaskedAreas { get; } = new List<Rectangle>();
    }

    public class CscValidationForm
    {
        public CscMaskingSettings MaskingSettings { get; } = new CscMaskingSettings();
    }

    /// <summary>The running project script, holding the validation form of each class by class name.</summary>
    public class CscScriptExecutionInstance
    {
        public Dictionary<string, CscValidationForm> ValidationForms { get; } = new Dictionary<string, CscValidationForm>();
    }

    public interface ICscClass
    {
        string Name { get; }
    }

    public class CscClass : ICscClass
    {
        public CscClass(int classId, string name)
        {
            ClassID = classId;
            Name = name;
        }

        public int ClassID { get; }
        public string Name { get; }
        public bool ShowInKeyingModules { get; set; }
        /// <summary>The class's validation rule; by default a document with pages is valid.</summary>
        public Predicate<X.CscXDocument> ValidationRule { get; set; } = xDocument => xDocument.Pages.Count > 0;

        /// <summary>Runs the rule; a document that passes becomes valid.</summary>
        public bool Validate(CscXDocument xDocument)
        {
            var document = (X.CscXDocument)xDocument;
            bool valid = ValidationRule(document);
            if (valid)
                document.Valid = true;
            return valid;
        }

        public bool HasMaskingAreas(CscScriptExecutionInstance instance) =>
            instance.ValidationForms.TryGetValue(Name, out var form) && form.MaskingSettings.MaskedAreas.Count > 0;
    }

    public class CscClassesByName
    {
        private readonly ICscProject _project;

        public CscClassesByName(ICscProject project) { _project = project; }

        public CscClass this[string name] => _project.get_ClassByName(name);
    }

    public interface ICscProject
    {
        int ClassCount { get; }
        int DefaultClassId { get; }
        CscClassesByName ClassByName { get; }
        CscClass get_ClassByIndex(int index);
        CscClass get_ClassByID(int classId);
        CscClass get_ClassByName(string name);
        void ValidateFolderBottomUp(CscXFolder xFolder);
        void ValidateBatch(CscXFolder rootXFolder);
        void InitializeFolderFieldsRecursive(CscXFolder xFolder);
        /// <summary>Raises a project script event; returns its arguments as the script left them.</summary>
        object[] RaiseScriptEvent(string eventName, params object[] args);
    }

    public class CscProject : ICscProject
    {
        private ICscScriptBatch _scriptBatch;

        public List<CscClass> Classes { get; } = new List<CscClass>();
        public int ClassCount => Classes.Count;
        public int DefaultClassId { get; set; }
        public CscClassesByName ClassByName => new CscClassesByName(this);
        public CscScriptExecutionMode ScriptExecutionMode { get; set; }
        public CscScriptExecutionModuleType ScriptExecutionModuleType { get; set; }
        public CscScriptExecutionInstance ScriptExecutionInstance { get; } = new CscScriptExecutionInstance();
        /// <summary>The folder fields every folder of the batch has.</summary>
        public List<string> FolderFieldNames { get; } = new List<string>();
        /// <summary>The project script: gets each raised event's name and its arguments.</summary>
        public Action<string, object[]> Script { get; set; }
        public List<string> RaisedEvents { get; } = new List<string>();

        public CscClass get_ClassByIndex(int index) => Classes[index];
        public CscClass get_ClassByID(int classId) => Classes.FirstOrDefault(c => c.ClassID == classId);
        public CscClass get_ClassByName(string name) => Classes.FirstOrDefault(c => c.Name == name);
        public ICscScriptBatch GetScriptBatch() => _scriptBatch ?? (_scriptBatch = new CscScriptBatch(this));

        public CscValidationForm GetValidationForm(string className) =>
            ScriptExecutionInstance.ValidationForms.TryGetValue(className ?? string.Empty, out var form) ? form : null;

        public object[] RaiseScriptEvent(string eventName, params object[] args)
        {
            RaisedEvents.Add(eventName);
            Script?.Invoke(eventName, args);
            return args;
        }

        public void InitializeFolderFieldsRecursive(CscXFolder xFolder)
        {
            foreach (var folder in ((X.CscXFolder)xFolder).AllFolders())
                foreach (var name in FolderFieldNames.Where(n => !folder.Fields.ContainsKey(n)))
                    folder.Fields[name] = string.Empty;
        }

        /// <summary>A folder is valid when all its documents and subfolders are; checked from xFolder up to the root.</summary>
        public void ValidateFolderBottomUp(CscXFolder xFolder)
        {
            for (var folder = (X.CscXFolder)xFolder; folder != null; folder = folder.ParentFolder)
                ValidateFolder(folder);
        }

        public void ValidateBatch(CscXFolder rootXFolder)
        {
            foreach (var folder in Enumerable.Reverse(((X.CscXFolder)rootXFolder).AllFolders()))
                ValidateFolder(folder);
        }

        private static void ValidateFolder(X.CscXFolder folder) =>
            folder.Valid = folder.DocInfos.All(d => d.Valid) && folder.Folders.All(f => f.Valid);
    }
}
