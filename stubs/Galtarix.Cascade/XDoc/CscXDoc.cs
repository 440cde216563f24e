// Stand-in for the host's document model (Galtarix.Cascade.XDoc): a batch as a tree of folders holding
// documents, each document a list of pages, all in memory. Indexes (in folder, global, level) are
// computed from the tree when read, so they are right after every edit.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Galtarix.Cascade.XDoc
{
    public enum CscXDocSourceFileType
    {
        cscXDocSourceFileTypeFile = 0,
        CscXDocSourceFileType_Image = 1,
        CscXDocSourceFileType_PDF = 2
    }

    /// <summary>Clockwise rotation in degrees.</summary>
    public enum CscXDocRotationTypeEnum
    {
        CscXDocRotation_None = 0,
        CscXDocRotation_90 = 90,
        CscXDocRotation_180 = 180,
        CscXDocRotation_270 = 270
    }

    /// <summary>The rotation handed to rotate-page handlers, made from the rotation value.</summary>
    public class CscRotationInfo
    {
        public CscXDocRotationTypeEnum Rotation { get; private set; }

        public static implicit operator CscRotationInfo(CscXDocRotationTypeEnum rotation) => new CscRotationInfo { Rotation = rotation };
    }

    public class CscXPage
    {
        public CscXPage(string imageFilename) { ImageFilename = imageFilename; }

        public string ImageFilename { get; }
        /// <summary>Clockwise rotation in degrees (0, 90, 180, 270).</summary>
        public int Rotation { get; set; }

        internal CscXPage Copy() => new CscXPage(ImageFilename) { Rotation = Rotation };
    }

    public class CscXDocument : Project.CscXDocument
    {
        public string FileName { get; set; }
        public string ExtractionClass { get; set; } = string.Empty;
        public bool Valid { get; set; }
        public string ErrorDescription { get; set; } = string.Empty;
        public List<CscXPage> Pages { get; } = new List<CscXPage>();
    }

    public class CscXDocumentClass : CscXDocument
    {
    }

    public class CscXDocInfo : Project.CscXDocInfo
    {
        private readonly CscXDocument _xDocument;

        public CscXDocInfo(CscXDocument xDocument) { _xDocument = xDocument; }

        /// <summary>Reading the document loads it again after UnloadDocument.</summary>
        public CscXDocument XDocument { get { IsLoaded = true; return _xDocument; } }
        public bool IsLoaded { get; private set; } = true;
        public CscXFolder ParentFolder { get; internal set; }
        public int IndexInFolder => ParentFolder?.DocInfos.IndexOf(this) ?? -1;
        public int GlobalIndex => ParentFolder?.GetRootFolder().AllDocInfos().IndexOf(this) ?? -1;
        public int PageCount => _xDocument.Pages.Count;
        public string FileName => _xDocument.FileName;
        public string ExtractionClass => _xDocument.ExtractionClass;
        public bool Valid => _xDocument.Valid;
        public bool IsPageStructureReadOnly { get; set; }
        public bool Modified { get; private set; }

        public string get_ImageFilename(int pageIndex) => _xDocument.Pages[pageIndex].ImageFilename;
        public CscXFolder GetRootFolder() => ParentFolder?.GetRootFolder();
        public void SetModified(bool modified) => Modified = modified;
        public void UnloadDocument() => IsLoaded = false;

        public void MarkDocumentAsInvalid(string errorDescription = "")
        {
            _xDocument.Valid = false;
            _xDocument.ErrorDescription = errorDescription;
        }

        /// <summary>Gives the document a class of the project; it then needs validating again.</summary>
        public void ClassifyTo(Project.ICscProject project, string className)
        {
            if (project.get_ClassByName(className) == null)
                throw new ArgumentException($"The project has no class '{className}'.");
            _xDocument.ExtractionClass = className;
            MarkDocumentAsInvalid();
        }
    }

    public class CscXFolder : Project.CscXFolder
    {
        public CscXFolder()
        {
            DocInfos = new CscXDocInfos(this);
            Folders = new CscXFolders(this);
        }

        public CscXDocInfos DocInfos { get; }
        public CscXFolders Folders { get; }
        public CscXFolder ParentFolder { get; internal set; }
        Project.CscXFolder Project.CscXFolder.ParentFolder => ParentFolder;
        public bool IsRootFolder => ParentFolder == null;
        public int Level => IsRootFolder ? 0 : ParentFolder.Level + 1;
        public int IndexInFolder => ParentFolder?.Folders.IndexOf(this) ?? 0;
        public int GlobalIndex => GetRootFolder().AllFolders().IndexOf(this);
        public bool Valid { get; set; }
        public Dictionary<string, string> Fields { get; } = new Dictionary<string, string>();
        /// <summary>While set, documents and folders can't be added to or removed from the batch.</summary>
        public bool FolderAccessDenied { get; set; }

        public CscXFolder GetRootFolder() => IsRootFolder ? this : ParentFolder.GetRootFolder();
        public CscXDocInfo GetDocInfoByGlobalIndex(int globalIndex) => GetRootFolder().AllDocInfos()[globalIndex];
        public CscXFolder GetFolderByGlobalIndex(int globalIndex) => GetRootFolder().AllFolders()[globalIndex];

        /// <summary>This folder and all below it, each folder before its subfolders.</summary>
        public List<CscXFolder> AllFolders() => new[] { this }.Concat(Folders.SelectMany(f => f.AllFolders())).ToList();

        /// <summary>The documents in batch order: a folder's own documents, then those of its subfolders.</summary>
        public List<CscXDocInfo> AllDocInfos() => DocInfos.Concat(Folders.SelectMany(f => f.AllDocInfos())).ToList();
    }

    public class CscXFolderClass : CscXFolder
    {
    }

    public abstract class CscXCollection<T> : IEnumerable<T>
    {
        private readonly List<T> _items = new List<T>();
        protected readonly CscXFolder Owner;

        protected CscXCollection(CscXFolder owner) { Owner = owner; }

        public int Count => _items.Count;
        public T this[int index] => _items[index];
        public CscXCollection<T> ItemByIndex => this;
        public T get_ItemByIndex(int index) => _items[index];
        public int IndexOf(T item) => _items.IndexOf(item);

        public void Insert(int index, T item)
        {
            CheckAccess();
            _items.Insert(index, item);
            SetParent(item, Owner);
        }

        public T Remove(int index)
        {
            CheckAccess();
            var item = _items[index];
            _items.RemoveAt(index);
            SetParent(item, null);
            return item;
        }

        protected abstract void SetParent(T item, CscXFolder parent);

        private void CheckAccess()
        {
            if (Owner.GetRootFolder().FolderAccessDenied)
                throw new InvalidOperationException("Folder access denied.");
        }

        public IEnumerator<T> GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class CscXDocInfos : CscXCollection<CscXDocInfo>
    {
        internal CscXDocInfos(CscXFolder owner) : base(owner) { }

        /// <summary>Appends a document to the folder.</summary>
        public CscXDocInfo AddByXDoc(CscXDocument xDocument)
        {
            var xDocInfo = new CscXDocInfo(xDocument);
            Insert(Count, xDocInfo);
            return xDocInfo;
        }

        protected override void SetParent(CscXDocInfo item, CscXFolder parent) => item.ParentFolder = parent;
    }

    public class CscXFolders : CscXCollection<CscXFolder>
    {
        internal CscXFolders(CscXFolder owner) : base(owner) { }

        protected override void SetParent(CscXFolder item, CscXFolder parent) => item.ParentFolder = parent;
    }
}
