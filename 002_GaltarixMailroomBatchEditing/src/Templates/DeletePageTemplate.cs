using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Cascade.XDoc;
using System;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Template for the DeletePage action
    /// </summary>
    public abstract class DeletePageTemplate : BatchEditingBase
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
        /// State for masking check 
        /// </summary>
        private readonly bool _executeCheckForMasking;

        /// <summary>
        /// The strategy used for document level validation
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;
        #endregion

        #region Delegates
        /// <summary>
        /// Callback raised before a page is deleted.
        /// </summary>
        /// <param name="xDocInfo">Affected document</param>
        /// <param name="pageIndex">Affected pageIndex</param>
        /// <param name="cancel">State of cancel parameter set by script if event should be canceled.</param>
        public delegate void BeforeDeletePageEventHandler(CscXDocInfo xDocInfo, int pageIndex, ref bool cancel);

        /// <summary>
        /// Callback raised after a page was deleted.
        /// </summary>
        /// <param name="xDocInfo">Affected document</param>
        /// <param name="pageIndex">Affected pageIndex</param>
        public delegate void AfterDeletePageEventHandler(CscXDocInfo xDocInfo, int pageIndex);
        #endregion

        #region Events
        /// <summary>
        /// Listeners can cancel the page deletion after CanExecute has passed.
        /// </summary>
        public event BeforeDeletePageEventHandler BeforeDeletePage;
        public event AfterDeletePageEventHandler AfterDeletePage;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        /// <summary>
        /// The document itself is saved as well as the root folder, since its page list changed.
        /// </summary>
        public event SaveXDocumentEventHandler SaveXDocument;
        public event ClearClipboardEventHandler ClearClipboard;
        public event RenameXDocumentEventHandler RenameXDocument;
        public event DeleteXDocumentEventHandler DeleteXDocument;
        #endregion

        #region Constructor

        /// <summary>
        /// When executeCheckForMasking is true, pages of documents whose validation form has masked
        /// areas cannot be deleted.
        /// </summary>
        protected DeletePageTemplate(string scope, CscProject cscProject, bool executeCheckForMasking, IModuleSpecificValidationStrategy validationStrategy)
            : base("DeletePageTemplate")
        {
            _className = scope + ".DeletePageTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("DeletePageTemplate: project must not be null.");
            _executeCheckForMasking = executeCheckForMasking;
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
        /// Execute an DeletePage action on the given document.
        /// </summary>
        /// <param name="xDocInfo">XDoc document whose page should be deleted</param>
        /// <param name="pageIndex">Index of page to be deleted
        /// </param>
        /// <returns>True if the action was executed successfully otherwise false</returns>
        public bool Execute(CscXDocInfo xDocInfo, int pageIndex)
        {
            // Prevent deleting last page from document.
            // This implies that after each document has at least one valid page.
            if (xDocInfo.PageCount == 1)
            {
                // A document with one page is rejected with an exception, not a false return, so a
                // document always keeps at least one page.
                throw new Exception(Resources.Error_DeletePageNotSupportedForPageCountOfOne);
            }

            // Failed preconditions return false quietly, unlike the single-page case above.
            if (!CanExecute(xDocInfo, pageIndex)) return false;

            var cancel = false;

            if (BeforeDeletePage != null)
            {
                // Setting the flag stops the action before scripts run or the clipboard changes.
                ExecuteWithStartEndDebugLog( () => BeforeDeletePage?.Invoke(xDocInfo, pageIndex, ref cancel),
                    _className,
                    nameof(Execute),
                    "BeforeDeletePage event");
                if (cancel) return false;
            }

            var rootXFolder = xDocInfo.GetRootFolder();

            // The project script may only cancel; folder access is denied while it runs.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeDeletePage(xDocInfo, pageIndex, ref cancel));

            if (cancel) return false;

            // The clipboard is cleared only once the deletion is sure to be attempted.
            FireClearClipboardEvent(ClearClipboard, Operation.Delete, ObjectType.Page);

            try
            {
                var text = "DeletePage with pageIndex: " + pageIndex;
                // Only the deletion itself runs with full folder access.
                ExecuteWithStartEndDebugLog( () => rootXFolder.ExecuteWithFullFolderAccess(() => DeletePageImpl(xDocInfo, pageIndex)),
                    _className,
                    nameof(Execute),
                    text);

                // The document's file may need a new name after its pages changed, so rename or
                // delete handling is requested right after the deletion.
                RequestRenameXDocument(RenameXDocument, DeleteXDocument, xDocInfo, Operation.Delete, BatchOperationInfo.Page);

                // Only the changed document is revalidated, not the folder chain.
                _validationStrategy.Execute(_cscProject, xDocInfo);

                if (AfterDeletePage != null)
                {
                    ExecuteWithStartEndDebugLog( () => AfterDeletePage?.Invoke(xDocInfo, pageIndex),
                    _className,
                    nameof(Execute),
                    "AfterDeletePage event");
                }

                // The deleted index is passed on; by now it refers to the page that followed, or
                // to nothing if the last page was removed.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterDeletePage(xDocInfo, pageIndex));

                // The document is saved before the root folder so that the folder save reflects
                // the saved document.
                FireSaveDocumentEvent(SaveXDocument, xDocInfo);

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        /// <summary>
        /// Check if the DeletePage action can be executed
        /// </summary>
        /// <param name="xDocInfo">XDoc document whose page should be checked for deletion</param>
        /// <param name="pageIndex">Index of page to be checked
        /// </param>
        /// <returns>True if the action can be executed otherwise false</returns>
        public bool CanExecute(CscXDocInfo xDocInfo, int pageIndex)
        {
            // A null document yields false instead of throwing, so callers can use this to enable
            // or disable the action.
            if (xDocInfo == null)
            {
                return false;
            }

            if (xDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            // Valid indices run from 0 to PageCount - 1; with 3 pages, only 0, 1 and 2 pass.
            if (pageIndex < 0 || pageIndex >= xDocInfo.PageCount)
            {
                return false;
            }

            // The form is looked up by the document's extraction class; with no form, masking does
            // not block the deletion.
            if (_executeCheckForMasking)
            {
                var validationForm = _cscProject.GetValidationForm(xDocInfo.ExtractionClass);
                if (validationForm != null && validationForm.MaskingSettings.MaskedAreas.Count > 0)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventBeforeDeletePage.
        /// </summary>
        /// <param name="pXDocInfo">Document to delete.</param>
        /// <param name="pageIndex">Page index of on the document to delete.</param>
        /// <param name="cancel">State of cancel flag. Could be set by calling script.</param>
        // ReSharper disable once FunctionComplexityOverflow
        private void RaiseEventBeforeDeletePage(CscXDocInfo pXDocInfo, int pageIndex, ref bool cancel)
        {
            // Copied into a local because a ref parameter cannot be captured by the lambda.
            bool localCancel = cancel;

            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeDeletePage(pXDocInfo, pageIndex, ref localCancel);
                }
                catch (Exception exc)
                {
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventBeforeDeletePage));
                    // A script exception cancels the deletion.
                    localCancel = true;
                }
            },
                _className,
                nameof(RaiseEventBeforeDeletePage),
                "Project script event: Batch_BeforeDeletePage");

            cancel = localCancel;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventAfterDeletePage.
        /// </summary>
        /// <param name="pXDocInfo">Document to delete.</param>
        /// <param name="pageIndex">Page index of on the document to delete.</param>
        private void RaiseEventAfterDeletePage(CscXDocInfo pXDocInfo, int pageIndex)
        {
            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventAfterDeletePage(pXDocInfo, pageIndex);
                }
                catch (Exception exc)
                {
                    // Exceptions from the after-script are handled only; the page is already gone.
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventAfterDeletePage));
                }
            },
            _className,
            nameof(RaiseEventAfterDeletePage),
            "Project script event: Batch_AfterDeletePage");
        }
        #endregion

        #region Abstract methods
        public abstract void DeletePageImpl(CscXDocInfo xDocInfo, int pageIndex);
        #endregion
    }
}
