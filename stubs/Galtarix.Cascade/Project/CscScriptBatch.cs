// Stand-in for the host's script batch (Galtarix.Cascade.Project.ICscScriptBatch): does the edits on the
// in-memory batch. Page and document indexes are the positions the moved or new item takes.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Galtarix.Cascade.Image;
using Galtarix.Cascade.Image.PDFDocument;
using Galtarix.Cascade.XDoc;
using Galtarix.Transformation.Shared.FileExtensions;
using X = Galtarix.Cascade.XDoc;

namespace Galtarix.Cascade.Project
{
    public interface ICscScriptBatch
    {
        void AddDocumentMulti(CscXFolder xFolder, ref string[] filenames, CscXDocSourceFileType fileType, int toDocIndex);
        void AddPageMulti(CscXDocInfo xDocInfo, string filename, CscXDocSourceFileType fileType, int pageIndex);
        void ChangeClassValidation(CscXDocInfo xDocInfo, string className);
        void ChangeClassDocReview(CscXDocInfo xDocInfo, string className, bool checkMasking, bool validate);
        void CopyDocument(CscXFolder xFolder, int fromIndex, int toIndex);
        void CopyDocumentTo(CscXFolder xFolder, int fromIndex, CscXFolder toXFolder, int toIndex);
        void DeleteDocument(CscXFolder xFolder, int index);
        void MoveDocument(CscXFolder xFolder, int fromIndex, int toIndex);
        void MoveDocumentTo(CscXFolder xFolder, int fromIndex, CscXFolder toXFolder, int toIndex);
        void MergeDocuments(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo);
        void SplitDocumentAfterPage(CscXDocInfo xDocInfo, int pageIndex);
        void CopyPage(CscXDocInfo xDocInfo, int fromPageIndex, int toPageIndex);
        void CopyPageTo(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex);
        void CopyPageToNewDocumentTo(CscXDocInfo xDocInfo, int pageIndex, CscXFolder toXFolder, int toIndex);
        void DeletePage(CscXDocInfo xDocInfo, int pageIndex);
        void MovePage(CscXDocInfo xDocInfo, int fromPageIndex, int toPageIndex);
        void MovePageTo(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex);
        void MovePageTo2(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex);
        void RotatePage(CscXDocInfo xDocInfo, CscXDocRotationTypeEnum rotation, int pageIndex);
        void AddFolder(CscXFolder parentXFolder, CscXFolder newXFolder);
        void DeleteFolder(CscXFolder parentXFolder, int index);
        void MergeFolders(CscXFolder firstXFolder, CscXFolder secondXFolder);
        void MoveFolder(CscXFolder parentXFolder, int fromIndex, int toIndex);
        void MoveFolderTo(CscXFolder parentXFolder, int fromIndex, CscXFolder toXFolder, int toIndex);
        void SplitFolderBeforeDocument(CscXFolder xFolder, int documentIndex);
    }

    public class CscScriptBatch : ICscScriptBatch
    {
        private readonly CscProject _project;

        public CscScriptBatch(CscProject project) { _project = project; }

        private static X.CscXDocInfo D(CscXDocInfo xDocInfo) => (X.CscXDocInfo)xDocInfo;
        private static X.CscXFolder F(CscXFolder xFolder) => (X.CscXFolder)xFolder;
        private static List<CscXPage> P(CscXDocInfo xDocInfo) => D(xDocInfo).XDocument.Pages;

        private static X.CscXDocInfo NewDocInfo(IEnumerable<CscXPage> pages, string className)
        {
            var xDocument = new CscXDocumentClass { ExtractionClass = className };
            xDocument.Pages.AddRange(pages);
            xDocument.FileName = Path.ChangeExtension(xDocument.Pages[0].ImageFilename, "xdc");
            return new X.CscXDocInfo(xDocument);
        }

        /// <summary>One page for each page of the file: PDF pages counted in the file, TIFF frames, or one for another image.</summary>
        private static IEnumerable<CscXPage> ReadPages(string filename, CscXDocSourceFileType fileType)
        {
            int count = 1;
            if (fileType == CscXDocSourceFileType.CscXDocSourceFileType_PDF ||
                fileType == CscXDocSourceFileType.cscXDocSourceFileTypeFile && SupportedFileExtensions.IsPdfExtension(Path.GetExtension(filename)))
            {
                var pdf = new CscPDFDocumentClass();
                pdf.Load(filename);
                count = pdf.GetPageCount();
                pdf.Unload();
            }
            else
            {
                var image = new CscImageClass();
                image.Load(filename, 0);
                if (image.SupportsMultiplePages)
                    count = image.StgFilterControl(CscImageFileFormat.CscIFF_TIF, CscStgControlOptions.CscSCO_CountOnly, filename, 0, 0);
            }
            return Enumerable.Range(0, count).Select(i => new CscXPage(filename)).ToList();
        }

        public void AddDocumentMulti(CscXFolder xFolder, ref string[] filenames, CscXDocSourceFileType fileType, int toDocIndex) =>
            F(xFolder).DocInfos.Insert(toDocIndex, NewDocInfo(filenames.SelectMany(f => ReadPages(f, fileType)).ToList(), string.Empty));

        public void AddPageMulti(CscXDocInfo xDocInfo, string filename, CscXDocSourceFileType fileType, int pageIndex) =>
            P(xDocInfo).InsertRange(pageIndex, ReadPages(filename, fileType));

        /// <summary>Sets the class and validates the document by it.</summary>
        public void ChangeClassValidation(CscXDocInfo xDocInfo, string className) => ChangeClassDocReview(xDocInfo, className, false, true);

        public void ChangeClassDocReview(CscXDocInfo xDocInfo, string className, bool checkMasking, bool validate)
        {
            if (checkMasking && _project.get_ClassByName(className)?.HasMaskingAreas(_project.ScriptExecutionInstance) == true)
                throw new System.InvalidOperationException($"The class '{className}' has masked areas.");
            D(xDocInfo).ClassifyTo(_project, className);
            if (validate)
                _project.get_ClassByName(className).Validate(D(xDocInfo).XDocument);
        }

        public void CopyDocument(CscXFolder xFolder, int fromIndex, int toIndex) => CopyDocumentTo(xFolder, fromIndex, xFolder, toIndex);

        public void CopyDocumentTo(CscXFolder xFolder, int fromIndex, CscXFolder toXFolder, int toIndex)
        {
            var source = F(xFolder).DocInfos[fromIndex].XDocument;
            var copy = NewDocInfo(source.Pages.Select(p => p.Copy()), source.ExtractionClass);
            copy.XDocument.FileName = source.FileName;
            copy.XDocument.Valid = source.Valid;
            F(toXFolder).DocInfos.Insert(toIndex, copy);
        }

        public void DeleteDocument(CscXFolder xFolder, int index) => F(xFolder).DocInfos.Remove(index);

        public void MoveDocument(CscXFolder xFolder, int fromIndex, int toIndex) => MoveDocumentTo(xFolder, fromIndex, xFolder, toIndex);

        public void MoveDocumentTo(CscXFolder xFolder, int fromIndex, CscXFolder toXFolder, int toIndex) =>
            F(toXFolder).DocInfos.Insert(toIndex, F(xFolder).DocInfos.Remove(fromIndex));

        /// <summary>Appends the second document's pages to the first and removes the second.</summary>
        public void MergeDocuments(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo)
        {
            P(firstXDocInfo).AddRange(P(secondXDocInfo));
            D(secondXDocInfo).ParentFolder.DocInfos.Remove(D(secondXDocInfo).IndexInFolder);
        }

        /// <summary>The pages after pageIndex become a new document of the same class, right after this one.</summary>
        public void SplitDocumentAfterPage(CscXDocInfo xDocInfo, int pageIndex)
        {
            var pages = P(xDocInfo);
            var newXDocInfo = NewDocInfo(pages.Skip(pageIndex + 1).ToList(), D(xDocInfo).ExtractionClass);
            pages.RemoveRange(pageIndex + 1, newXDocInfo.PageCount);
            D(xDocInfo).ParentFolder.DocInfos.Insert(D(xDocInfo).IndexInFolder + 1, newXDocInfo);
        }

        public void CopyPage(CscXDocInfo xDocInfo, int fromPageIndex, int toPageIndex) => CopyPageTo(xDocInfo, fromPageIndex, xDocInfo, toPageIndex);

        public void CopyPageTo(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex) =>
            P(toXDocInfo).Insert(toPageIndex, P(xDocInfo)[fromPageIndex].Copy());

        public void CopyPageToNewDocumentTo(CscXDocInfo xDocInfo, int pageIndex, CscXFolder toXFolder, int toIndex) =>
            F(toXFolder).DocInfos.Insert(toIndex, NewDocInfo(new[] { P(xDocInfo)[pageIndex].Copy() }, string.Empty));

        public void DeletePage(CscXDocInfo xDocInfo, int pageIndex) => P(xDocInfo).RemoveAt(pageIndex);

        public void MovePage(CscXDocInfo xDocInfo, int fromPageIndex, int toPageIndex) => MovePageTo(xDocInfo, fromPageIndex, xDocInfo, toPageIndex);

        public void MovePageTo(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
        {
            var page = P(xDocInfo)[fromPageIndex];
            P(xDocInfo).RemoveAt(fromPageIndex);
            P(toXDocInfo).Insert(toPageIndex, page);
        }

        /// <summary>As MovePageTo, and a source document left without pages is removed.</summary>
        public void MovePageTo2(CscXDocInfo xDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
        {
            MovePageTo(xDocInfo, fromPageIndex, toXDocInfo, toPageIndex);
            if (D(xDocInfo).PageCount == 0)
                D(xDocInfo).ParentFolder.DocInfos.Remove(D(xDocInfo).IndexInFolder);
        }

        public void RotatePage(CscXDocInfo xDocInfo, CscXDocRotationTypeEnum rotation, int pageIndex)
        {
            var page = P(xDocInfo)[pageIndex];
            page.Rotation = (page.Rotation + (int)rotation) % 360;
        }

        public void AddFolder(CscXFolder parentXFolder, CscXFolder newXFolder) => F(parentXFolder).Folders.Insert(F(parentXFolder).Folders.Count, F(newXFolder));

        public void DeleteFolder(CscXFolder parentXFolder, int index) => F(parentXFolder).Folders.Remove(index);

        /// <summary>Appends the second folder's documents and subfolders to the first and removes the second.</summary>
        public void MergeFolders(CscXFolder firstXFolder, CscXFolder secondXFolder)
        {
            X.CscXFolder first = F(firstXFolder), second = F(secondXFolder);
            while (second.DocInfos.Count > 0)
                first.DocInfos.Insert(first.DocInfos.Count, second.DocInfos.Remove(0));
            while (second.Folders.Count > 0)
                first.Folders.Insert(first.Folders.Count, second.Folders.Remove(0));
            second.ParentFolder.Folders.Remove(second.IndexInFolder);
        }

        public void MoveFolder(CscXFolder parentXFolder, int fromIndex, int toIndex) => MoveFolderTo(parentXFolder, fromIndex, parentXFolder, toIndex);

        public void MoveFolderTo(CscXFolder parentXFolder, int fromIndex, CscXFolder toXFolder, int toIndex) =>
            F(toXFolder).Folders.Insert(toIndex, F(parentXFolder).Folders.Remove(fromIndex));

        /// <summary>The documents from documentIndex on go to a new folder, right after this one in its parent.</summary>
        public void SplitFolderBeforeDocument(CscXFolder xFolder, int documentIndex)
        {
            var folder = F(xFolder);
            var newXFolder = new CscXFolderClass();
            folder.ParentFolder.Folders.Insert(folder.IndexInFolder + 1, newXFolder);
            while (folder.DocInfos.Count > documentIndex)
                newXFolder.DocInfos.Insert(newXFolder.DocInfos.Count, folder.DocInfos.Remove(documentIndex));
        }
    }
}
