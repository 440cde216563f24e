using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Cascade.XDoc;
using System;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Template for the MergeDocuments action
    /// </summary>
    public abstract class MergeDocumentsTemplate : BatchEditingBase
    {
        #region Members
        /// <summary>
        /// The .NET CfScript.Project object wrapped in a wrapper type 
        /// </summary>
        private readonly CscProject _cscProject;

        /// <summary>
        /// The class name used for logging
        /// </summary>
        private readonly string _className;

        /// <summary>
        /// The strategy used for document level validation
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;
        #endregion

        #region Delegates
        /// <summary>
        /// Callback raised before two documents are merged.
        /// </summary>
        /// <param name="firstXDocInfo">Doc one as merge result</param>
        /// <param name="secondXDocInfo">Doc two is merged into doc one</param>
        /// <param name="cancel">State of cancel parameter set by script if event should be canceled.</param>
        public delegate void BeforeMergeDocumentsEventHandler(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo, ref bool cancel);

        /// <summary>
        /// Callback raised after two documents were merged.
        /// </summary>
        /// <param name="mergedXDocInfo">Affected document</param>
        /// <param name="mergedPageIndex">Affected pageIndex</param>
        public delegate void AfterMergeDocumentsEventHandler(CscXDocInfo mergedXDocInfo, int mergedPageIndex);
        #endregion

        #region Events
        /// <summary>
        /// Listeners receive both documents and can cancel before any project script runs.
        /// </summary>
        public event BeforeMergeDocumentsEventHandler BeforeMergeDocuments;
        /// <summary>
        /// Receives the merged document and the page index at which the second document's pages
        /// begin.
        /// </summary>
        public event AfterMergeDocumentsEventHandler AfterMergeDocuments;
        /// <summary>
        /// Raised for the second document, whose file goes away after the merge.
        /// </summary>
        public event DeleteXDocumentEventHandler DeleteXDocument;
        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;
        #endregion

        #region Constructor

        /// <summary>
        /// Class constructor.
        /// </summary>
        protected MergeDocumentsTemplate(string scope, CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("MergeDocumentsTemplate")
        {
            _className = scope + ".MergeDocumentsTemplate";
            // A null project is rejected at construction, so later calls on it need no null check.
            _cscProject = cscProject ?? throw new ArgumentException("MergeDocumentsTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Sets the state of the ThrowScriptException property
        /// </summary>
        public bool ThrowScriptException
        {
            set
            {
                base.ThrowScriptException = value;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Execute an MergeDocuments action on the given document.
        /// </summary>
        /// <param name="firstXDocInfo">XDoc document to be merged with <paramref name="secondXDocInfo"/></param>
        /// <param name="secondXDocInfo">XDoc document to be merged with <paramref name="firstXDocInfo"/></param>
        /// <returns>True if the action was executed successfully otherwise false</returns>
        public bool Execute(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo)
        {
            // Prevent merging, if at least one document is read-only
            if (firstXDocInfo.IsPageStructureReadOnly || secondXDocInfo.IsPageStructureReadOnly)
            {
                // Unlike CanExecute, Execute throws for read-only documents instead of returning
                // false; null and same-document checks exist only in CanExecute.
                throw new Exception(Resources.Error_ReadOnlyDocumentOperationNotAllowed);
            }

            var cancel = false;

            if (BeforeMergeDocuments != null)
            {
                // Setting the flag stops the merge before scripts run or anything is changed.
                ExecuteWithStartEndDebugLog( () => BeforeMergeDocuments?.Invoke(firstXDocInfo, secondXDocInfo, ref cancel),
                    _className,
                    nameof(Execute),
                    "BeforeMergeDocument event");
                if (cancel) return false;
            }
            // The root is taken from the first document, which survives the merge.
            var rootXFolder = firstXDocInfo.GetRootFolder();

            // The project script runs with access denied, so it can only cancel.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeMergeDocument(firstXDocInfo, secondXDocInfo, ref cancel));

            if (cancel) return false;

            // The clipboard is cleared only after both cancel points have passed.
            FireClearClipboardEvent(ClearClipboard, Operation.Merge, ObjectType.Document);

            try
            {
                // The first document's page count before the merge is where the second document's
                // pages start; merging 3 pages with 2 gives index 3, and the result has 5 pages.
                var mergeAtPageIndex = firstXDocInfo.PageCount;

                var text = $"MergeDocuments 'first global index {firstXDocInfo.GlobalIndex}, second global index {secondXDocInfo.GlobalIndex}'";

                // The second document's file name is read now, because that document is gone after
                // the merge.
                var fileName = secondXDocInfo.FileName;

                ExecuteWithStartEndDebugLog( () => rootXFolder.ExecuteWithFullFolderAccess(() => MergeDocumentActionImpl(firstXDocInfo, secondXDocInfo)),
                _className,
                nameof(Execute),
                text);

                // Reported as a document deletion, because the merge removes the second document.
                FireDeleteXDocumentEvent(DeleteXDocument,
                    fileName,
                    Operation.Delete,
                    BatchOperationInfo.Document,
                    nameof(Execute));

                // Only the merged first document is revalidated.
                _validationStrategy.Execute(_cscProject, firstXDocInfo);

                if (AfterMergeDocuments != null)
                {
                    // Listeners get the captured start index, not the page count after the merge.
                    ExecuteWithStartEndDebugLog( () => AfterMergeDocuments?.Invoke(firstXDocInfo, mergeAtPageIndex),
                    _className,
                    nameof(Execute),
                    "AfterMergeDocument event");
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterMergeDocument(firstXDocInfo, mergeAtPageIndex));

                // The merged document is saved before the root folder.
                FireSaveDocumentEvent(SaveXDocument, firstXDocInfo);

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Errors after the clipboard was cleared go to the base handler.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        /// <summary>
        /// Check if the MergeDocuments action can be executed on the given documents.
        /// </summary>
        /// <param name="firstXDocInfo">XDoc document to be checked for merging with <paramref name="secondXDocInfo"/></param>
        /// <param name="secondXDocInfo">XDoc document to be checked for merging with <paramref name="firstXDocInfo"/></param>
        /// <returns>True if the action can be executed otherwise false</returns>
        public bool CanExecute(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo, bool checkMasking)
        {
            if (firstXDocInfo == null)
            {
                return false;
            }

            if (secondXDocInfo == null)
            {
                return false;
            }

            if (firstXDocInfo.IsPageStructureReadOnly || secondXDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            // Documents are compared by GlobalIndex, so a document cannot be merged with itself.
            if (firstXDocInfo.GlobalIndex == secondXDocInfo.GlobalIndex)
            {
                return false;
            }

            // Only the second document's form is checked; masking on the first document does not
            // block the merge.
            if (checkMasking)
            {
                var validationForm = _cscProject.GetValidationForm(secondXDocInfo.ExtractionClass);
                if (validationForm != null && validationForm.MaskingSettings.MaskedAreas.Count > 0)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventBeforeMergeDocument.
        /// </summary>
        /// <param name="firstXDocInfo">Doc one as merge result.</param>
        /// <param name="secondXDocInfo">Doc two is merged into doc one.</param>
        /// <param name="cancel">State of cancel flag. Could be set by calling script.</param>
        // ReSharper disable once FunctionComplexityOverflow
        private void RaiseEventBeforeMergeDocument(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo, ref bool cancel)
        {
            // Local copy because ref parameters cannot be used inside the lambda.
            bool localCancel = cancel;

            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeMergeDocument(firstXDocInfo, secondXDocInfo, ref localCancel);
                }
                catch (Exception exc)
                {
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventBeforeMergeDocument));
                    // A throwing script is treated as a veto.
                    localCancel = true;
                }
            },
                _className,
                nameof(RaiseEventBeforeMergeDocument),
                "Project script event: Batch_BeforeMergeDocument");

            cancel = localCancel;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventAfterMergeDocument.
        /// </summary>
        /// <param name="mergedXDocInfo">Document into which the second document was merged.</param>
        /// <param name="mergedAtPageIndex">Document was merged at page index.</param>
        private void RaiseEventAfterMergeDocument(CscXDocInfo mergedXDocInfo, int mergedAtPageIndex)
        {
            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventAfterMergeDocument(mergedXDocInfo, mergedAtPageIndex);
                }
                catch (Exception exc)
                {
                    // Exceptions after the merge are only handled; the merge stays in effect.
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventAfterMergeDocument));
                }
            },
            _className,
            nameof(RaiseEventAfterMergeDocument),
            "Project script event: Batch_AfterMergeDocument");
        }
        #endregion

        #region Abstract methods
        public abstract void MergeDocumentActionImpl(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo);
        #endregion
    }
}
