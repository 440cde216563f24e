/*
 * Runs a document split as a fixed sequence around an abstract split step that subclasses supply.
 * Execute checks CanExecute, lets host handlers and then the project script veto the split or
 * change the new part's class, clears the clipboard, and runs SplitDocumentImpl with full folder
 * access. It then takes the new document from right after the original, reclassifies and renames
 * it, and validates both parts. Finally it raises the after events and asks the host to save both
 * documents and then the root folder. Script failures go to HandleExceptionInRaiseEvent; before
 * the split, a failure that returns from there cancels it.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Splits a document before a page: that page and the ones after it become a new document right
    /// after the original in its folder. The new document gets the suggested class; both are
    /// validated and saved.
    /// </summary>
    public abstract class SplitDocumentTemplate : BatchEditingBase
    {
        /// <summary>
        /// className and cancel are passed by ref, so each handler in the invocation list sees and
        /// can overwrite the value left by the one before it.
        /// </summary>
        public delegate void BeforeSplitDocumentEventHandler(CscXDocInfo xDocInfo, int splitBeforePageIndex, ref string className, ref bool cancel);
        public delegate void AfterSplitDocumentEventHandler(CscXDocInfo xDocInfo, CscXDocInfo newXDocInfo);

        /// <summary>
        /// Handlers may replace the class name for the new document or cancel.
        /// </summary>
        public event BeforeSplitDocumentEventHandler BeforeSplitDocument;
        /// <summary>
        /// Raised after the new document is classified, renamed and validated, with the original
        /// first and the new document second.
        /// </summary>
        public event AfterSplitDocumentEventHandler AfterSplitDocument;
        /// <summary>
        /// The save, clipboard, rename and delete events are handed to base-class helpers rather
        /// than raised here; SaveXDocument fires once for each part.
        /// </summary>
        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;
        public event RenameXDocumentEventHandler RenameXDocument;
        public event DeleteXDocumentEventHandler DeleteXDocument;

        /// <summary>
        /// Never null after construction; it supplies the suggested class, the validation form and
        /// the script events.
        /// </summary>
        private readonly CscProject _cscProject;
        /// <summary>
        /// Scope-prefixed name passed to every log and error helper call; for example, scope "Mod"
        /// gives "Mod.SplitDocumentTemplate".
        /// </summary>
        private readonly string _className;
        /// <summary>
        /// When true, a document whose validation form has masked areas cannot be split.
        /// </summary>
        private readonly bool _executeValidation;
        /// <summary>
        /// Validates the original and the new document once the split and the reclassification are
        /// done.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// A null project throws ArgumentException here, so no later method checks it again.
        /// </summary>
        protected SplitDocumentTemplate(string scope, CscProject cscProject, bool executeValidation, IModuleSpecificValidationStrategy validationStrategy)
            : base("SplitDocumentTemplate")
        {
            _className = scope + ".SplitDocumentTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("SplitDocumentTemplate: project must not be null.");
            _executeValidation = executeValidation;
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// Declares only a setter and hides the base member, so through this type the flag can be
        /// set but not read.
        /// </summary>
        public bool ThrowScriptException
        {
            set { base.ThrowScriptException = value; }
        }

        /// <summary>
        /// splitBeforePageIndex is the index of the first page of the new document.
        /// </summary>
        public abstract void SplitDocumentImpl(CscXDocInfo xDocInfo, int splitBeforePageIndex);

        /// <summary>
        /// Called only on the new document, and only when the class name left by the before
        /// handlers is non-empty.
        /// </summary>
        public abstract void ClassifyDocumentImpl(CscXDocInfo docInfo, string className);

        public bool Execute(CscXDocInfo xDocInfo, int splitBeforePageIndex)
        {
            // A refused split returns before any handler, script or clipboard event runs.
            if (!CanExecute(xDocInfo, splitBeforePageIndex))
            {
                return false;
            }

            // Default class for the new part, which both the host handlers and the project script
            // may replace.
            string suggestedClassname = _cscProject.GetSuggestedClassName();
            var cancel = false;
            // Host handlers run before the project script, and a host cancel returns without
            // raising the script event at all.
            if (BeforeSplitDocument != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeSplitDocument(xDocInfo, splitBeforePageIndex, ref suggestedClassname, ref cancel), _className, nameof(Execute), "BeforeSplitDocument event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xDocInfo.GetRootFolder();
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeSplitDocument(xDocInfo, splitBeforePageIndex, ref suggestedClassname, ref cancel));
            if (cancel)
            {
                return false;
            }

            // The clipboard is cleared only after both veto points, so a cancelled split leaves it
            // untouched.
            FireClearClipboardEvent(ClearClipboard, Operation.Split, ObjectType.Document);

            try
            {
                var message = $"SplitDocument {xDocInfo.GlobalIndex} before page index {splitBeforePageIndex}";
                // Only the structural split runs with full folder access; the script events and
                // the reclassification around it run with access denied.
                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(() => SplitDocumentImpl(xDocInfo, splitBeforePageIndex)), _className, nameof(Execute), message);

                // The new document follows the original in its folder.
                var newXDocInfo = xDocInfo.ParentFolder.DocInfos.get_ItemByIndex(xDocInfo.IndexInFolder + 1);

                // An empty class name leaves the new document with the class the split gave it.
                if (!string.IsNullOrEmpty(suggestedClassname))
                {
                    rootXFolder.ExecuteWithFolderAccessDenied(() => ClassifyDocumentImpl(newXDocInfo, suggestedClassname));
                }

                // The rename request comes after reclassification, so the handler receives the new
                // document with its final class.
                RequestRenameXDocument(RenameXDocument, DeleteXDocument, newXDocInfo, Operation.Split, BatchOperationInfo.Document);

                // The original is validated before the new part; both need it because pages left
                // the first and the second is new.
                _validationStrategy.Execute(_cscProject, xDocInfo);
                _validationStrategy.Execute(_cscProject, newXDocInfo);

                // The after events follow validation, host first and then the project script, the
                // same order as the before events.
                if (AfterSplitDocument != null)
                {
                    ExecuteWithStartEndDebugLog(() => AfterSplitDocument(xDocInfo, newXDocInfo), _className, nameof(Execute), "AfterSplitDocument event");
                }

                // A script failure here sets no cancel, and nothing undoes the split.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterSplitDocument(xDocInfo, newXDocInfo));

                // Both documents are saved before the root folder, which is saved last.
                FireSaveDocumentEvent(SaveXDocument, xDocInfo);
                FireSaveDocumentEvent(SaveXDocument, newXDocInfo);
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Any failure from the split onward, including an exception from a host handler,
                // goes to the base error helper with this class's name.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        /// <summary>
        /// Both parts keep at least one page, so splitBeforePageIndex runs from 1 to PageCount - 1.
        /// </summary>
        public bool CanExecute(CscXDocInfo xDocInfo, int splitBeforePageIndex)
        {
            // A null document, or one whose page structure is read-only, cannot be split.
            if (xDocInfo == null || xDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            // Example: PageCount 5 allows 1 to 4. Index 0 would leave the original empty and 5
            // would leave the new part empty, and a one-page document allows no index at all.
            if (splitBeforePageIndex < 1 || splitBeforePageIndex >= xDocInfo.PageCount)
            {
                return false;
            }

            // Without validation, the masking check is skipped entirely.
            if (!_executeValidation)
            {
                return true;
            }

            // The form is looked up by the document's current class; either no form or zero masked
            // areas allows the split.
            var validationForm = _cscProject.GetValidationForm(xDocInfo.ExtractionClass);
            return validationForm == null || validationForm.MaskingSettings.MaskedAreas.Count == 0;
        }

        private void RaiseEventBeforeSplitDocument(CscXDocInfo xDocInfo, int splitBeforePageIndex, ref string suggestedClassname, ref bool cancel)
        {
            // Copied into locals because C# lambdas cannot capture ref parameters; the results are
            // written back after the lambda has run.
            var localCancel = cancel;
            var localSuggestedClassName = suggestedClassname;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeSplitDocument(xDocInfo, splitBeforePageIndex, ref localSuggestedClassName, ref localCancel);
                }
                catch (Exception ex)
                {
                    // The base class decides whether a failure throws from here; only when the
                    // helper returns does the split get cancelled.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeSplitDocument));
                    // A failing script cancels the split.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeSplitDocument), "Project script event: Batch_BeforeSplitDocument");
            cancel = localCancel;
            suggestedClassname = localSuggestedClassName;
        }

        private void RaiseEventAfterSplitDocument(CscXDocInfo xDocInfo, CscXDocInfo newXDocInfo)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    // Failures go to the same helper but set no cancel, since the split has
                    // already been done.
                    _cscProject.RaiseEventAfterSplitDocument(xDocInfo, newXDocInfo);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterSplitDocument));
                }
            }, _className, nameof(RaiseEventAfterSplitDocument), "Project script event: Batch_AfterSplitDocument");
        }
    }
}
