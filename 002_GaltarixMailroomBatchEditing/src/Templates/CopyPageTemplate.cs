/*
 * Copies one page from a source document into a position in a target document, wrapping a copy
 * action and an undo action that derived classes pass in. Execute first checks both documents with
 * CanExecute. It then raises the public BeforeCopyPage event and the project script event, and
 * either can cancel. Next it clears the clipboard, runs the copy, and runs the validation strategy
 * on the target. After that it raises the after events and asks for a save. If an AfterCopyPage
 * handler throws, the undo action runs and the exception goes on to ThrowErrorWithLog.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Derived classes supply the real copy and undo work as delegates, and this class adds the
    /// checks, events, validation and save requests around them.
    /// </summary>
    public abstract class CopyPageTemplate : BatchEditingBase
    {
        private readonly CscProject _cscProject;
        private readonly string _className;
        /// <summary>
        /// Execute calls this on the target document straight after the copy, before any
        /// AfterCopyPage handler sees the result.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// This event is fired before the page is copied to someone XD1 document's position.
        /// </summary>
        public event BeforeCopyPageEventHandler BeforeCopyPage;

        /// <summary>
        /// This event is fired after the page has been copied to someone XD1 document's position.
        /// </summary>
        public event AfterCopyPageEventHandler AfterCopyPage;

        /// <summary>
        /// Target arguments come before source arguments. A handler that sets cancel to true stops
        /// the copy before anything is changed.
        /// </summary>
        public delegate void BeforeCopyPageEventHandler(
            CscXDocInfo toXDocInfo,
            int toPageIndex,
            CscXDocInfo xDocInfo,
            int copiedPageIndex,
            ref bool cancel);

        public delegate void AfterCopyPageEventHandler(
            CscXDocInfo toXDocInfo,
            int toPageIndex,
            CscXDocInfo xDocInfo,
            int copiedPageIndex);

        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;
        public event RenameXDocumentEventHandler RenameXDocument;
        public event DeleteXDocumentEventHandler DeleteXDocument;

        protected CopyPageTemplate(string scope, CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base(nameof(CopyPageTemplate))
        {
            // The scope prefixes the name used in every log entry, so scope "X" logs as
            // "X.CopyPageTemplate".
            _className = scope + ".CopyPageTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("CopyPageTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// Returns false when the checks fail or either before event cancels. Returns true once the
        /// copy, validation, events and save requests have completed. The validate flag controls
        /// only the masking check in CanExecute.
        /// </summary>
        protected bool Execute(
            CscXDocInfo fromXDocInfo,
            int fromPageIndex,
            CscXDocInfo toXDocInfo,
            int toPageIndex,
            System.Action copyPageAction,
            System.Action undoCopyPageAction,
            bool validate)
        {
            if (!CanExecute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, validate))
            {
                return false;
            }

            // One cancel flag is shared by both before events. If the public handlers set it, the
            // project script event is never raised.
            bool cancel = false;
            if (BeforeCopyPage != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeCopyPage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex, ref cancel), _className, "Execute", "BeforeCopyPage event");
            }

            if (cancel)
            {
                return false;
            }

            var rootXFolder = fromXDocInfo.GetRootFolder();
            // The script event runs inside ExecuteWithFolderAccessDenied, while the copy itself
            // runs inside ExecuteWithFullFolderAccess.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeCopyPage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex, ref cancel));

            if (cancel)
            {
                return false;
            }

            // The clipboard is cleared before the copy, so it happens even if the copy later
            // fails.
            FireClearClipboardEvent(ClearClipboard, Operation.Copy, ObjectType.Page);

            try
            {
                string message = $"CopyPage from page index {fromPageIndex} (globalDocId: {fromXDocInfo.GlobalIndex}) to page index {toPageIndex} (globalDocId: {toXDocInfo.GlobalIndex}): ";
                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(copyPageAction), _className, "Execute", message);

                // Validation runs before AfterCopyPage, so handlers see the target after
                // validation.
                _validationStrategy.Execute(_cscProject, toXDocInfo);

                try
                {
                    if (AfterCopyPage != null)
                    {
                        ExecuteWithStartEndDebugLog(() => AfterCopyPage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex), _className, "Execute", "AfterCopyPage event");
                    }
                }
                catch (Exception)
                {
                    // Only a failure in the public AfterCopyPage handlers reverses the copy. The
                    // undo runs with full folder access, and the original exception is then
                    // rethrown to the outer catch.
                    ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(undoCopyPageAction), _className, "Execute", "Undo copy page action.");
                    throw;
                }

                // Script failures in this event are handled inside RaiseEventAfterCopyPage, so
                // they neither undo the copy nor stop the save.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterCopyPage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex));

                // A rename is requested only when the copied page lands at index 0 of the target.
                if (toPageIndex == 0)
                {
                    RequestRenameXDocument(RenameXDocument, DeleteXDocument, toXDocInfo, Operation.Copy, BatchOperationInfo.Page);
                }

                FireSaveDocumentEvent(SaveXDocument, toXDocInfo);
                // Saving the document comes before saving the root folder. Both happen only when
                // every earlier step succeeded.
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Any failure after the clipboard was cleared ends here and is handed to
                // ThrowErrorWithLog.
                ThrowErrorWithLog(ex, _className, "Execute");
            }

            return true;
        }

        /// <summary>
        /// Performs a fast re-check whether the operation can be executed for the source xDoc page.
        /// </summary>
        /// <param name="fromXDocInfo">Source xdoc</param>
        /// <param name="fromPageIndex">Page in the source xDoc</param>
        /// <param name="checkMasking">Whether or not to perform check on disabled masking.</param>
        protected bool CanExecute(CscXDocInfo fromXDocInfo, int fromPageIndex, bool checkMasking)
        {
            if (fromXDocInfo == null)
            {
                return false;
            }

            if (fromXDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            // Valid indexes run from 0 to PageCount minus 1. With 3 pages, index 3 is rejected.
            if (fromPageIndex < 0 || fromPageIndex >= fromXDocInfo.PageCount)
            {
                return false;
            }

            if (!checkMasking)
            {
                return true;
            }

            var formFrom = _cscProject.GetValidationForm(fromXDocInfo.ExtractionClass);
            // A document passes when its extraction class has no validation form or that form has
            // no masked areas.
            return formFrom == null || formFrom.MaskingSettings.MaskedAreas.Count == 0;
        }

        /// <summary>
        /// Uses the same rules as the single-document overload, applied to both documents. The
        /// target page index is not range-checked here.
        /// </summary>
        protected bool CanExecute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, bool checkMasking)
        {
            if (fromXDocInfo == null || toXDocInfo == null)
            {
                return false;
            }

            if (fromXDocInfo.IsPageStructureReadOnly || toXDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            if (fromPageIndex < 0 || fromPageIndex >= fromXDocInfo.PageCount)
            {
                return false;
            }

            if (!checkMasking)
            {
                return true;
            }

            var formFrom = _cscProject.GetValidationForm(fromXDocInfo.ExtractionClass);
            // Documents are treated as the same when their GlobalIndex values match, and then only
            // one masking check is needed.
            bool sameDoc = fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex;
            if (sameDoc)
            {
                // Check masked areas only once...if any
                return formFrom == null || formFrom.MaskingSettings.MaskedAreas.Count == 0;
            }

            var formTo = _cscProject.GetValidationForm(toXDocInfo.ExtractionClass);
            if (formFrom != null && formFrom.MaskingSettings.MaskedAreas.Count > 0)
            {
                return false;
            }

            if (formTo != null && formTo.MaskingSettings.MaskedAreas.Count > 0)
            {
                return false;
            }

            return true;
        }

        private void RaiseEventBeforeCopyPage(
             CscXDocInfo toXDocInfo,
             int toPageIndex,
             CscXDocInfo fromXDocInfo,
             int fromPageIndex,
             ref bool cancel)
        {
            // C# lambdas cannot capture ref parameters, so the flag is copied into a local and
            // written back after the lambda runs.
            bool localCancel = cancel;

            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCopyPage((Cascade.Project.CscXDocInfo)toXDocInfo, toPageIndex, (Cascade.Project.CscXDocInfo)fromXDocInfo, fromPageIndex, ref localCancel);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeCopyPage));
                    // If the script event throws, the copy is cancelled rather than carried out
                    // after a failed script.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeCopyPage), "Project script event: Batch_BeforeCopyPage");

            cancel = localCancel;
        }

        private void RaiseEventAfterCopyPage(
            CscXDocInfo toXDocInfo,
            int toPageIndex,
            CscXDocInfo fromXDocInfo,
            int fromPageIndex)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterCopyPage((Cascade.Project.CscXDocInfo)toXDocInfo, toPageIndex, (Cascade.Project.CscXDocInfo)fromXDocInfo, fromPageIndex);
                }
                catch (Exception ex)
                {
                    // Exceptions are handled here and not rethrown, because the copy has already
                    // been made by this point.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterCopyPage));
                }
            }, _className, nameof(RaiseEventAfterCopyPage), "Project script event: Batch_AfterCopyPage");
        }
    }
}
