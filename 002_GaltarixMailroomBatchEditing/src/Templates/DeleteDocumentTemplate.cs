using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Cascade.XDoc;
using System;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Template for the DeleteDocument action
    /// </summary>
    public abstract class DeleteDocumentTemplate : BatchEditingBase
    {
        #region Members
        /// <summary>
        /// The .NET CfScript.Project object wrapped in a wrapper type 
        /// </summary>
        private readonly ICscProject _cscProject;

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
        /// Callback raised before a document is deleted.
        /// </summary>
        /// <param name="xDocInfo">Affected document</param>
        /// <param name="cancel">State of cancel parameter set by script if event should be canceled.</param>
        public delegate void BeforeDeleteDocumentEventHandler(CscXDocInfo xDocInfo, ref bool cancel);

        /// <summary>
        /// Callback raised after a document was deleted.
        /// </summary>
        /// <param name="parentXFolder">Affected parentXFolder</param>
        /// <param name="deletedDocIndexInFolder">Index of deleted document in folder.</param>
        public delegate void AfterDeleteDocumentEventHandler(CscXFolder parentXFolder, int deletedDocIndexInFolder);
        #endregion

        #region Events
        /// <summary>
        /// Listeners get the document before any project script runs and can cancel the deletion by
        /// setting the flag.
        /// </summary>
        public event BeforeDeleteDocumentEventHandler BeforeDeleteDocument;
        /// <summary>
        /// Receives the parent folder and the former index, because the document no longer exists
        /// when this is raised.
        /// </summary>
        public event AfterDeleteDocumentEventHandler AfterDeleteDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event DeleteXDocumentEventHandler DeleteXDocument;
        public event ClearClipboardEventHandler ClearClipboard;
        #endregion

        #region Constructor

        /// <summary>
        /// The scope prefixes the class name used in every log entry of this instance.
        /// </summary>
        protected DeleteDocumentTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("DeleteDocumentTemplate")
        {
            _className = scope + ".DeleteDocumentTemplate";
            // A null project is rejected here, so later calls on it need no null checks; the
            // validation strategy is not checked.
            _cscProject = cscProject ?? throw new ArgumentException("DeleteDocumentTemplate: project must not be null.");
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
        /// Execute an DeleteDocument action on the given document.
        /// </summary>
        /// <param name="xDocInfo">XDoc document to be deleted</param>
        /// <returns>True if the action was executed successfully otherwise false</returns>
        public bool Execute(CscXDocInfo xDocInfo)
        {
            var cancel = false;

            if (BeforeDeleteDocument != null)
            {
                // A listener that sets the flag stops the action before scripts run or anything is
                // changed.
                ExecuteWithStartEndDebugLog(() => BeforeDeleteDocument?.Invoke(xDocInfo, ref cancel),
                    _className,
                    nameof(Execute),
                    "BeforeDeleteDocument event");
                if (cancel) return false;
            }

            // The root folder is resolved while the document is still attached, because it is
            // needed again after the deletion.
            var rootXFolder = xDocInfo.GetRootFolder();

            // The script event runs with folder access denied, so the script can only cancel and
            // cannot change the folder tree.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeDeleteDocument(xDocInfo, ref cancel));

            if (cancel) return false;
            // The clipboard is cleared only after both cancel points have passed, so a cancelled
            // deletion leaves it untouched.
            FireClearClipboardEvent(ClearClipboard, Operation.Delete, ObjectType.Document);
            try
            {
                // Index, parent and file name are read before the deletion, because afterwards the
                // document can no longer report them.
                var indexInFolder = xDocInfo.IndexInFolder;

                var text = $"DeleteDocument with global index (index in folder): {xDocInfo.GlobalIndex} ({indexInFolder})";

                var parentXFolder = xDocInfo.ParentFolder;

                var fileName = xDocInfo.FileName;

                // Only the concrete deletion runs with full folder access.
                ExecuteWithStartEndDebugLog( () => rootXFolder.ExecuteWithFullFolderAccess(() => DeleteDocumentActionImpl(xDocInfo)),
                    _className,
                    nameof(Execute),
                    text);

                // Uses the file name captured earlier, since the deleted document can no longer
                // supply it.
                FireDeleteXDocumentEvent(DeleteXDocument,
                    fileName,
                    Operation.Delete,
                    BatchOperationInfo.Document,
                    nameof(Execute));

                // Revalidates from the former parent folder upward, since its contents changed.
                _validationStrategy.ValidateFolderBottomUp(_cscProject, rootXFolder, parentXFolder);

                if (AfterDeleteDocument != null)
                {

                    ExecuteWithStartEndDebugLog( () => AfterDeleteDocument?.Invoke(parentXFolder, indexInFolder),
                    _className,
                     nameof(Execute),
                    "AfterDeleteDocument event");
                }

                // The script sees the same parent and former index as the listeners did.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterDeleteDocument(parentXFolder, indexInFolder));

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Any failure after the clipboard was cleared goes to the base error handling;
                // true is returned only if that handling does not rethrow.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventBeforeDeleteDocument.
        /// </summary>
        /// <param name="pXDocInfo">Document to delete.</param>
        /// <param name="cancel">State of cancel flag. Could be set by calling script.</param>
        // ReSharper disable once FunctionComplexityOverflow
        private void RaiseEventBeforeDeleteDocument(CscXDocInfo pXDocInfo, ref bool cancel)
        {
            // A local copy is needed because a ref parameter cannot be captured inside the lambda.
            bool localCancel = cancel;

            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeDeleteDocument(pXDocInfo, ref localCancel);
                }
                catch (Exception exc)
                {
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventBeforeDeleteDocument));
                    // A script that throws is treated as a cancellation, so a failing script
                    // blocks the deletion.
                    localCancel = true;
                }
            },
                _className,
                nameof(RaiseEventBeforeDeleteDocument),
                "Project script event: Batch_BeforeDeleteDocument");

            cancel = localCancel;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventAfterDeleteDocument.
        /// </summary>
        /// <param name="parentXFolder">Parent folder of the deleted document.</param>
        /// <param name="deleteDocIndexInFolder">Folder idex for deleted document.</param>
        private void RaiseEventAfterDeleteDocument(CscXFolder parentXFolder, int deleteDocIndexInFolder)
        {
            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventAfterDeleteDocument(parentXFolder, deleteDocIndexInFolder);
                }
                catch (Exception exc)
                {
                    // An exception here is only handled, not turned into a cancellation, because
                    // the deletion has already happened.
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventAfterDeleteDocument));
                }
            },
            _className,
            nameof(RaiseEventAfterDeleteDocument),
            "Project script event: Batch_AfterDeleteDocument");
        }
        #endregion

        #region Abstract methods
        public abstract void DeleteDocumentActionImpl(CscXDocInfo xDocInfo);
        #endregion
    }
}
