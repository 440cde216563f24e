/*
 * Copies one page of a document into a new document, which it inserts at a chosen index in a
 * target folder. Execute validates the arguments and takes a suggested class name from the
 * project. The public before event and the project script event may each change that name or
 * cancel. The copy is done through the script batch, and the new document is read back from the
 * same folder index. It is then classified, invalidated and validated bottom-up, and announced.
 * After the after events it is saved. If an after handler throws, the new document is deleted.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Mailroom.Logger;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Unlike CopyPageTemplate, the copy itself is done here through ICscScriptBatch instead of
    /// through a delegate from a subclass.
    /// </summary>
    public class CopyPageToNewDocumentTemplate : BatchEditingBase
    {
        private readonly ICscProject _cscProject;
        private readonly string _className;
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// This event is fired before the page is copied to new document.
        /// </summary>
        public event BeforeCopyPageToNewDocumentHandler BeforeCopyPageToNewDocument;

        /// <summary>
        /// This event is fired after the page has been copied to new document.
        /// </summary>
        public event AfterCopyPageToNewDocumentEventHandler AfterCopyPageToNewDocument;

        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event CreatingNewXDocumentEventHandler CreatingNewXDocument;

        /// <summary>
        /// className is passed by ref so handlers can replace or clear the suggested class for the
        /// new document.
        /// </summary>
        public delegate void BeforeCopyPageToNewDocumentHandler(CscXDocInfo srcXDocInfo, int srcPageIndex, CscXFolder targetXFolder, int toDocIndexInFolder, ref string className, ref bool cancel);
        public delegate void AfterCopyPageToNewDocumentEventHandler(CscXDocInfo srcXDocInfo, int srcPageIndex, CscXDocInfo newXDocInfo);

        protected CopyPageToNewDocumentTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base(nameof(CopyPageToNewDocumentTemplate))
        {
            _className = scope + ".CopyPageToNewDocumentTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("CopyPageToNewDocumentTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// A read-only page structure throws, while bad indexes only log and return false.
        /// classifyDocumentAction receives the new document and the final suggested class name.
        /// </summary>
        public bool Execute(
                CscXDocInfo xDocInfo,
                int pageIndex,
                CscXFolder toXFolder,
                int toIndexInFolder,
                ICscScriptBatch cscScriptBatch,
                Action<CscXDocInfo, string> classifyDocumentAction)
        {
            if (xDocInfo.IsPageStructureReadOnly)
            {
                throw new Exception(Resources.Error_ReadOnlyDocumentOperationNotAllowed);
            }

            // Only the upper bound of pageIndex is checked here. With 2 pages, index 2 returns
            // false.
            if (pageIndex >= xDocInfo.PageCount)
            {
                BatchLogger.LogDebug(_className, nameof(Execute), $"Invalid argument for CopyPageToNewDocument - {nameof(pageIndex)} >= {nameof(xDocInfo)}.{nameof(xDocInfo.PageCount)}");
                return false;
            }

            // toIndexInFolder may equal the document count, which places the copy after the last
            // document. In a folder of 4 documents, indexes 0 to 4 are accepted.
            if (toIndexInFolder > toXFolder.DocInfos.Count || toIndexInFolder < 0)
            {
                BatchLogger.LogDebug(_className, nameof(Execute), $"Invalid argument for CopyPageToNewDocument - {nameof(toIndexInFolder)} > {nameof(toXFolder)}.{nameof(toXFolder.DocInfos)}.{nameof(toXFolder.DocInfos.Count)} || {nameof(toIndexInFolder)} < 0");
                return false;
            }

            // This name flows through both before events by ref, and the value left at the end
            // decides classification.
            string suggestedClassname = _cscProject.GetSuggestedClassName();
            bool cancel = false;
            if (BeforeCopyPageToNewDocument != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeCopyPageToNewDocument(xDocInfo, pageIndex, toXFolder, toIndexInFolder, ref suggestedClassname, ref cancel), _className, nameof(Execute), "BeforeCopyPageToNewDocument event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xDocInfo.GetRootFolder();
            // The script event sees the name that the public handlers left, and it can change that
            // name again.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeCopyPageToNewDocument(xDocInfo, pageIndex, ref suggestedClassname, ref cancel));
            if (cancel)
            {
                return false;
            }

            try
            {
                string message = $"CopyPageToNewDocument {xDocInfo.GlobalIndex} from pageIndex = {pageIndex} to index {toIndexInFolder} in folder{toXFolder.GlobalIndex}: ";
                // The new document is inserted at toIndexInFolder, so the next line reads it back
                // from that same index.
                rootXFolder.ExecuteWithFullFolderAccess(() => ExecuteWithStartEndDebugLog(() => cscScriptBatch.CopyPageToNewDocumentTo((Cascade.Project.CscXDocInfo)xDocInfo, pageIndex, (Cascade.Project.CscXFolder)toXFolder, toIndexInFolder), _className, nameof(Execute), message));

                var newXDocInfo = toXFolder.DocInfos.get_ItemByIndex(toIndexInFolder);

                // A null or empty name skips classification, so the new document keeps whatever
                // class the copy gave it.
                if (!string.IsNullOrEmpty(suggestedClassname))
                {
                    rootXFolder.ExecuteWithFolderAccessDenied(() => classifyDocumentAction(newXDocInfo, suggestedClassname));
                }

                // The new document ends up not valid before folder validation runs from its parent
                // folder up to the root.
                if (newXDocInfo.Valid)
                {
                    newXDocInfo.MarkDocumentAsInvalid(string.Empty);
                }

                _validationStrategy.ValidateFolderBottomUp(_cscProject, rootXFolder, newXDocInfo.ParentFolder);

                // Other code is told about the new document before the after handlers run, so they
                // see it after classification and validation.
                FireCreatingNewXDocumentEvent(CreatingNewXDocument, newXDocInfo);

                try
                {
                    if (AfterCopyPageToNewDocument != null)
                    {
                        ExecuteWithStartEndDebugLog(() => AfterCopyPageToNewDocument(xDocInfo, pageIndex, newXDocInfo), _className, nameof(Execute), "AfterCopyPageToNewDocument event");
                    }
                }
                catch (Exception)
                {
                    // A failure in an AfterCopyPageToNewDocument handler removes the new document
                    // at the same folder index and then rethrows.
                    rootXFolder.ExecuteWithFullFolderAccess(() => ExecuteWithStartEndDebugLog(() => cscScriptBatch.DeleteDocument((Cascade.Project.CscXFolder)toXFolder, toIndexInFolder), _className, nameof(Execute), "Delete document."));
                    throw;
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterCopyPageToNewDocument(xDocInfo, pageIndex, newXDocInfo));

                FireSaveDocumentEvent(SaveXDocument, newXDocInfo);
                // The document is saved before the root folder, and both saves happen only after
                // every earlier step succeeded.
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        private void RaiseEventBeforeCopyPageToNewDocument(
            CscXDocInfo pXDocInfo,
            int pageIndex,
            ref string suggestedClassname,
            ref bool cancel)
        {
            // Both ref values are copied into locals for the lambda and written back afterwards.
            // This keeps the script's changes to the class name and to cancel.
            bool localCancel = cancel;
            string localSuggestedClassName = suggestedClassname;

            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCopyPageToNewDocument((Cascade.Project.CscXDocInfo)pXDocInfo, pageIndex, ref localSuggestedClassName, ref localCancel);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeCopyPageToNewDocument));
                    // If the script throws, the copy is cancelled, and any name change it made
                    // before throwing is still written back.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeCopyPageToNewDocument), "Project script event: Batch_BeforeCopyPageToNewDocument");

            cancel = localCancel;
            suggestedClassname = localSuggestedClassName;
        }

        private void RaiseEventAfterCopyPageToNewDocument(
            CscXDocInfo xDocInfo,
            int pageIndex,
            CscXDocInfo newXDocInfo)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterCopyPageToNewDocument((Cascade.Project.CscXDocInfo)xDocInfo, pageIndex, (Cascade.Project.CscXDocInfo)newXDocInfo);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterCopyPageToNewDocument));
                }
            }, _className, nameof(RaiseEventAfterCopyPageToNewDocument), "Project script event: Batch_AfterCopyPageToNewDocument");
        }
    }
}
