/*
 * Copies a document into a target folder using actions the subclass supplies, with host and
 * project script events around the copy. The project's suggested class name is offered to
 * BeforeCopyDocument handlers and to the before-copy script, and either may change the name or
 * cancel. After the clipboard is cleared and the copy action runs, the new document is read back
 * at toIndexInFolder and classified if a name remains. It is then validated and offered for file
 * naming, rename and delete. A failure in AfterCopyDocument handlers triggers the undo action
 * before the exception is rethrown, and ThrowScriptException decides whether project script
 * exceptions stop the copy.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    public abstract class CopyDocumentTemplate: BatchEditingBase
    {
        public delegate void BeforeCopyDocumentEventHandler(
                CscXDocInfo xDocInfo, ref string className, ref bool cancel);
        public delegate void AfterCopyDocumentEventHandler(
                CscXDocInfo newXDocInfo,CscXDocInfo originalXDocInfo);

        public event BeforeCopyDocumentEventHandler BeforeCopyDocument;
        public event AfterCopyDocumentEventHandler AfterCopyDocument;

        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;

        public event ClearClipboardEventHandler ClearClipboard;

        public event CreatingNewXDocumentEventHandler CreatingNewXDocument;

        public event RenameXDocumentEventHandler RenameXDocument;
        public event DeleteXDocumentEventHandler DeleteXDocument;

        private readonly ICscProject _cscProject;
        private readonly string _className;
        /// <summary>
        /// Module-specific check run on each new copy after classification.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        protected CopyDocumentTemplate(string scope, ICscProject cscProject,
             IModuleSpecificValidationStrategy validationStrategy) : base("CopyDocumentTemplate")
        {
            _className = scope + ".CopyDocumentTemplate";
            _cscProject = cscProject ?? throw new ArgumentException(
                "CopyDocumentTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// copyDocumentAction must leave the copy at toIndexInFolder in toXFolder, because the new
        /// document is fetched from that position afterwards.
        /// </summary>
        protected bool Execute(CscXDocInfo xDocInfo, CscXFolder toXFolder,
            int toIndexInFolder, System.Action copyDocumentAction,
            Action<CscXDocInfo, string> classifyDocumentAction,
            System.Action undoCopyDocumentAction, bool validate)
        {
            // An empty name, whether from here or from the events, skips classification but not
            // the copy.
            string suggestedClassname = _cscProject.GetSuggestedClassName();
            bool cancel = false;
            if (BeforeCopyDocument != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeCopyDocument(xDocInfo, ref suggestedClassname, ref cancel), _className, "Execute", "BeforeCopyDocument event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xDocInfo.GetRootFolder();
            // If a script exception here is not rethrown, it sets cancel, so the copy is abandoned
            // and false is returned.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeCopyDocument(xDocInfo, ref suggestedClassname, ref cancel));
            if (cancel)
            {
                return false;
            }

            // The clipboard is cleared only after both cancel points have passed and before the
            // copy starts.
            FireClearClipboardEvent(ClearClipboard, Operation.Copy, ObjectType.Document);
            try
            {

                string message ="CopyDocument to index in folder: " + toIndexInFolder;
                // Only the copy action runs with full folder access; the script events and
                // classification run with access denied.
                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(copyDocumentAction), _className, "Execute", message);

                var newXDocInfo = toXFolder.DocInfos.get_ItemByIndex(toIndexInFolder);
                if (!string.IsNullOrEmpty(suggestedClassname))
                {
                    rootXFolder.ExecuteWithFolderAccessDenied(() => classifyDocumentAction(newXDocInfo, suggestedClassname));
                }

                _validationStrategy.Execute(_cscProject, newXDocInfo);

                // Lets a handler replace the new document's file name before AfterCopyDocument
                // handlers see it.
                FireCreatingNewXDocumentEvent(CreatingNewXDocument, newXDocInfo);
                try
                {
                    if (AfterCopyDocument != null)
                    {
                        ExecuteWithStartEndDebugLog(() => AfterCopyDocument(newXDocInfo, xDocInfo), _className, "Execute", "AfterCopyDocument event");
                    }
                }
                catch (Exception)
                {
                    // Undo runs only for AfterCopyDocument failures; an exception from an earlier
                    // step in the try goes straight to the outer catch without undo.
                    rootXFolder.ExecuteWithFullFolderAccess(()=>
                        ExecuteWithStartEndDebugLog(undoCopyDocumentAction, _className,
                            "Execute", "Undo copy document action.")
                    );
                    throw;
                }
                // The method takes the original document first, but passes the new document first
                // to the project.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterCopyDocument(xDocInfo, newXDocInfo));

                // Renames the copy to match its first image and fires DeleteXDocument for its old
                // file name when the target differs from it, ignoring case.
                RequestRenameXDocument(RenameXDocument, DeleteXDocument, newXDocInfo,
                        Operation.Copy, BatchOperationInfo.Document);

                FireSaveDocumentEvent(SaveXDocument, newXDocInfo);
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // The error is logged and rethrown, so true is returned only after both save
                // events have run.
                ThrowErrorWithLog(ex, _className, "Execute");
            }
            return true;
        }

        private void RaiseEventBeforeCopyDocument(CscXDocInfo pXDocInfo, ref string suggestedClassname, ref bool cancel)
        {
            var localCancel = cancel;
            var localSuggestedClassName = suggestedClassname;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCopyDocument((Galtarix.Cascade.Project.CscXDocInfo)pXDocInfo, ref localSuggestedClassName, ref localCancel);
                }
                catch (Exception ex)
                {
                    // With ThrowScriptException set to false, the exception is only logged and the
                    // copy is cancelled instead.
                    HandleExceptionInRaiseEvent(ex, _className, "RaiseEventBeforeCopyDocument");
                    localCancel = true;
                }
            }, _className, "RaiseEventBeforeCopyDocument", "Project script event: Batch_BeforeCopyDocument");
            cancel = localCancel;
            suggestedClassname = localSuggestedClassName;
        }

        void RaiseEventAfterCopyDocument(CscXDocInfo originalXDocInfo, CscXDocInfo newXDocInfo)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterCopyDocument((Galtarix.Cascade.Project.CscXDocInfo)newXDocInfo, (Galtarix.Cascade.Project.CscXDocInfo)originalXDocInfo);
                }
                catch (Exception ex)
                {
                    // With ThrowScriptException set to false, a script failure here is only logged
                    // and the copy goes on to rename and save.
                    HandleExceptionInRaiseEvent(ex, _className, "RaiseEventAfterCopyDocument");
                }
            }, _className, "RaiseEventAfterCopyDocument", "Project script event: Batch_AfterCopyDocument");
        }
    }
}
