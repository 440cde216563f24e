/*
 * Provides shared plumbing for batch-editing templates. It raises host event delegates only when a
 * handler is attached, and brackets actions with start and end debug log entries. It also logs
 * errors and rethrows them, aligns a document's file name with its first image and deletes the old
 * name, unloads a document unless a handler vetoes it, and counts pages in PDF or image source
 * files. Derived templates pass their own event fields into the Fire and Request helpers. Most of
 * these helpers go through ExecuteWithStartEndDebugLog, so each handler call gets Start and End
 * entries in BatchLogger. The _throwScriptException flag decides whether
 * HandleExceptionInRaiseEvent rethrows; it is true unless a subclass clears it.
 */
using System;
using System.IO;
using Galtarix.Cascade.Image;
using Galtarix.Cascade.Image.PDFDocument;
using Galtarix.Cascade.XDoc;
using Galtarix.Cascade.Extensions;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Mailroom.Logger;

using Galtarix.Transformation.Shared.FileExtensions;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    public abstract class BatchEditingBase
    {
        public delegate void BeforeRemoveXDocInfoEventHandler(CscXDocInfo xDocInfo);
        public delegate void ClearClipboardEventHandler(Operation operation, ObjectType objectType);
        /// <summary>
        /// Handlers of the delegates with ref parameters report back by assigning them, for example
        /// a replacement file name or cancel set to true.
        /// </summary>
        public delegate void CreatingNewXDocumentEventHandler(ref string filename);
        public delegate void DeleteXDocumentEventHandler(string xDocFilename, Operation operation, BatchOperationInfo info);
        public delegate void QueryUnloadXDocumentEventHandler(CscXDocInfo xDocInfo, ref bool cancel);
        public delegate void RenameXDocumentEventHandler(CscXDocInfo xDocInfo, ref string newFilename);
        public delegate void SaveRootXFolderEventHandler(CscXFolder rootXFolder);
        public delegate void SaveXDocumentEventHandler(CscXDocInfo xDocInfo);
        public delegate void ShowErrorMessageToUserEventHandler(string message);

        /// <summary>
        /// Class name used in log entries from this base; for example, scope "ChangeClassTemplate"
        /// gives "ChangeClassTemplate.BatchEditingBase".
        /// </summary>
        private readonly string _classname;
        /// <summary>
        /// Defaults to true, so exceptions passed to HandleExceptionInRaiseEvent are rethrown
        /// unless a subclass sets ThrowScriptException to false.
        /// </summary>
        private bool _throwScriptException = true;

        protected BatchEditingBase(string scope)
        {
            _classname = scope + ".BatchEditingBase";
        }

        /// <summary>
        /// Write-only; subclasses use it to switch HandleExceptionInRaiseEvent between rethrowing
        /// and only logging.
        /// </summary>
        protected bool ThrowScriptException
        {
            set { _throwScriptException = value; }
        }

        protected void FireShowErrorMessageToUser(
            ShowErrorMessageToUserEventHandler handler, string message)
        {
            if (handler != null)
            {
                ExecuteWithStartEndDebugLog(() => handler(message), _classname, "FireShowErrorMessageToUser", string.Empty);
            }
        }

        protected void FireSaveDocumentEvent(
            SaveXDocumentEventHandler handler, CscXDocInfo xDocInfo)
        {
            if (handler != null)
            {
                ExecuteWithStartEndDebugLog(() => handler(xDocInfo), _classname, "FireSaveDocumentEvent", string.Empty);
            }
        }

        protected void FireSaveRootXFolderEvent(
            SaveRootXFolderEventHandler handler, CscXFolder rootXFolder)
        {
            if (handler != null)
            {
                ExecuteWithStartEndDebugLog(() => handler(rootXFolder), _classname, "FireSaveRootXFolderEvent", string.Empty);
            }
        }

        /// <summary>
        /// Unlike most Fire helpers, this calls the clipboard handler directly, without Start and
        /// End debug entries.
        /// </summary>
        protected void FireClearClipboardEvent(
            ClearClipboardEventHandler handler, Operation operation, ObjectType objectType)
        {
            if (handler != null)
            {
                handler(operation, objectType);
            }
        }

        /// <summary>
        /// A property cannot be passed by ref, so the file name is copied to a local, offered to
        /// the handler and written back; with no handler the same name is simply reassigned.
        /// </summary>
        protected void FireCreatingNewXDocumentEvent(
            CreatingNewXDocumentEventHandler handler, CscXDocInfo xDocInfo)
        {
            string filename = xDocInfo.XDocument.FileName;
            FireCreatingNewXDocumentEvent(handler, ref filename);
            xDocInfo.XDocument.FileName = filename;
        }

        protected void FireCreatingNewXDocumentEvent(
            CreatingNewXDocumentEventHandler handler, ref string filename)
        {
            if (handler != null)
            {
                handler(ref filename);
            }
        }

        protected void FireDeleteXDocumentEvent(
            DeleteXDocumentEventHandler handler, string xDocFilename,
            Operation operation, BatchOperationInfo info, string funcName)
        {
            if (handler != null)
            {
                // Logs under the caller's funcName with the event name as the message, so the
                // entries appear under the operation that triggered the delete.
                ExecuteWithStartEndDebugLog(() => handler(xDocFilename, operation, info), _classname, funcName, "FireDeleteXDocumentEvent");
            }
        }

        /// <summary>
        /// Aligns the document's file name with its first image: the target is that image's path
        /// with extension xdc, so image C:\batch\page1.tif gives C:\batch\page1.xdc. The rename
        /// handler may replace the target by reference. If the final target differs from the old
        /// name, the delete handler fires for the old file name; this method does not itself assign
        /// the new name to the document.
        /// </summary>
        protected void RequestRenameXDocument(
            RenameXDocumentEventHandler renameDocHandler,
            DeleteXDocumentEventHandler deleteDocHandler,
            CscXDocInfo xDocInfo,
            Operation operation, BatchOperationInfo info)
        {
            string xDocFilenameFromFirstImage =
                Path.ChangeExtension(xDocInfo.get_ImageFilename(0), "xdc");

            string oldFilename = xDocInfo.FileName;

            // This first check is case-sensitive, while the check after the handler ignores case.
            if (oldFilename == xDocFilenameFromFirstImage)
            {
                return;
            }

            if (renameDocHandler != null)
            {
                ExecuteWithStartEndDebugLog(() => renameDocHandler(xDocInfo, ref xDocFilenameFromFirstImage), _classname, "RequestRenameXDocument", "FireRenameXDocumentEvent");
            }

            // Example: old name doc1.xdc and first image Doc1.tif give target Doc1.xdc. The first
            // check fails on case alone; if the handler leaves the target unchanged, this check
            // matches and nothing is deleted. With no handler attached, any target that differs by
            // more than case leads to the delete event.
            if (string.Equals(
                xDocFilenameFromFirstImage, oldFilename, StringComparison.CurrentCultureIgnoreCase))
            {
                // No new file name from the event handler;
                // hence, no need to delete the original document.
                return;
            }

            FireDeleteXDocumentEvent(
               deleteDocHandler, oldFilename, operation, info, "RequestRenameXDocument");
        }

        protected void FireBeforeRemoveXDocInfoEvent(
            BeforeRemoveXDocInfoEventHandler handler, CscXDocInfo xDocInfo, string funcName)
        {
            if (handler != null)
            {
                ExecuteWithStartEndDebugLog(() => handler(xDocInfo), _classname, funcName, "FireBeforeRemoveXDocInfoEvent");
            }
        }

        /// <summary>
        /// The handler may veto unloading by setting cancel; with no handler attached the document
        /// is always unloaded.
        /// </summary>
        protected void RequestQueryUnloadDocumentEvent(
            QueryUnloadXDocumentEventHandler handler, CscXDocInfo xDocInfo)
        {
            if (handler != null)
            {
                bool cancel = false;
                ExecuteWithStartEndDebugLog(() => handler(xDocInfo, ref cancel), _classname, "RequestQueryUnloadDocumentEvent", "QueryUnloadXDocumentEvent");
                if (cancel)
                {
                    return;
                }
            }
            xDocInfo.UnloadDocument();
        }

        /// <summary>
        /// The End entry is written in finally, so it is logged even when the action throws; the
        /// exception still propagates to the caller.
        /// </summary>
        protected void ExecuteWithStartEndDebugLog(System.Action action, string className, string functionName, string message)
        {
            BatchLogger.LogDebug(className, functionName, message, MethodStartEnd.Start);
            try
            {
                action();
            }
            finally
            {
                BatchLogger.LogDebug(className, functionName, message, MethodStartEnd.End);
            }
        }

        /// <summary>
        /// Same as the Action overload but takes a Func; the value that func returns is not passed
        /// back.
        /// </summary>
        protected void ExecuteWithStartEndDebugLog<T>(Func<T> func, string className, string functionName, string message)
        {
            BatchLogger.LogDebug(className, functionName, message, MethodStartEnd.Start);
            try
            {
                func();
            }
            finally
            {
                BatchLogger.LogDebug(className, functionName, message, MethodStartEnd.End);
            }
        }
        /// <summary>
        /// Logs the exception and rethrows it only when _throwScriptException is true. Otherwise
        /// the caller continues, as RaiseEventBeforeCopyDocument does by turning the failure into a
        /// cancel.
        /// </summary>
        protected void HandleExceptionInRaiseEvent(Exception ex, string className, string funcName)
        {
            BatchLogger.LogError(className, funcName, ex.Message, MethodStartEnd.None);
            if (_throwScriptException)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Always throws after logging, so code after a call to this in a catch block is never
        /// reached.
        /// </summary>
        protected void ThrowErrorWithLog(Exception ex, string className, string funcName)
        {
            BatchLogger.LogError(className, funcName, ex.Message, MethodStartEnd.None);
            throw ex;
        }
        protected bool IsPdf(string filename)
        {
            var extStr = Path.GetExtension(filename);
            return SupportedFileExtensions.IsPdfExtension(extStr);
        }

        /// <summary>
        /// The file type is judged by the first file only. For a PDF, only that first file is
        /// loaded and its page count returned; the document is unloaded in finally even when Load
        /// throws. Otherwise each file must have an image extension, or an exception naming it is
        /// thrown. An empty array fails at index 0 with IndexOutOfRangeException.
        /// </summary>
        protected int GetTotalPageCount(string[] sourceFilenames)
        {
            // We have ensured that all source files are of the same type
            var sourceFilename = sourceFilenames[0];
            var extStr = Path.GetExtension(sourceFilename);
            if (SupportedFileExtensions.IsPdfExtension(extStr))
            {
                // PDF source files
                CscPDFDocument pdfDoc = null;
                try
                {
                    pdfDoc = new CscPDFDocumentClass();
                    pdfDoc.Load(sourceFilename);
                    return pdfDoc.GetPageCount();
                }
                finally
                {
                    if (pdfDoc != null)
                    {
                        pdfDoc.Unload();
                    }
                }
            }
            // get total page count
            int totalCount = 0;
            foreach (var srcFilename in sourceFilenames)
            {
                var ext = Path.GetExtension(srcFilename);
                if (!SupportedFileExtensions.IsImageExtension(ext))
                {
                    throw new Exception(String.Format(Resources.Error_NonSupportedExtensionsNotAllowed, srcFilename));
                }
                var img = new CscImageClass();
                img.Load(srcFilename, 0);
                // Each single-page file counts as one page; for example, two JPEG files plus a
                // 5-page TIFF give 1 + 1 + 5 = 7.
                if (!img.SupportsMultiplePages)
                {
                    totalCount++;
                    continue;
                }

                // Multi-Page TIFF (which is the only supported file type supporting multi-page)
                var pageCount = img.StgFilterControl(CscImageFileFormat.CscIFF_TIF, CscStgControlOptions.CscSCO_CountOnly, srcFilename, 0, 0);
                totalCount += pageCount;
            }
            return totalCount;
        }
    }
}
