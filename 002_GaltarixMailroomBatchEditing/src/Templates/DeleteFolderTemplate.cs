using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Cascade.XDoc;
using System;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Template for the DeleteFolder action
    /// </summary>
    public abstract class DeleteFolderTemplate : BatchEditingBase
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
        /// Callback raised before a folder is deleted.
        /// </summary>
        /// <param name="xFolder">Folder to delete</param>
        /// <param name="cancel">State of cancel parameter set by script if event should be canceled.</param>
        public delegate void BeforeDeleteFolderEventHandler(CscXFolder xFolder, ref bool cancel);

        /// <summary>
        /// Callback raised after a folder was deleted.
        /// </summary>
        /// <param name="parentXFolder">Affected parentXFolder</param>
        /// <param name="deletedFolderIndex">Folder index of deleted folder.</param>
        public delegate void AfterDeleteFolderEventHandler(CscXFolder parentXFolder, int deletedFolderIndex);
        #endregion

        #region Events
        /// <summary>
        /// Listeners can cancel the folder deletion before any project script runs.
        /// </summary>
        public event BeforeDeleteFolderEventHandler BeforeDeleteFolder;
        public event AfterDeleteFolderEventHandler AfterDeleteFolder;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;
        #endregion

        #region Constructor

        /// <summary>
        /// Class constructor.
        /// </summary>
        protected DeleteFolderTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("DeleteFolderTemplate")
        {
            _className = scope + ".DeleteFolderTemplate";
            // A null project is rejected at construction, so later calls on it need no null check.
            _cscProject = cscProject ?? throw new ArgumentException("DeleteFolderTemplate: project must not be null.");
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

        #region Abstract methods
        public abstract void DeleteFolderActionImpl(Galtarix.Cascade.Project.CscXFolder xFolder, int folderIndex);
        #endregion

        #region Methods

        /// <summary>
        /// Execute an DeleteFolder action on the given folder.
        /// </summary>
        /// <param name="xFolder">XFolder object to be deleted</param>
        /// <returns>True if the action was executed successfully otherwise false</returns>

        public bool Execute(CscXFolder xFolder)
        {
            var cancel = false;

            if (BeforeDeleteFolder != null)
            {
                // Setting the flag ends the action here with false, before scripts run or anything
                // is changed.
                ExecuteWithStartEndDebugLog(() => BeforeDeleteFolder?.Invoke(xFolder, ref cancel),
                    _className,
                    nameof(Execute),
                    "BeforeDeleteFolder event");
                if (cancel) return false;
            }

            var rootXFolder = xFolder.GetRootFolder();

            // The project script runs with folder access denied, so it can only veto and cannot
            // restructure the tree.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeDeleteFolder(xFolder, ref cancel));

            if (cancel) return false;

            // The clipboard is cleared only after both cancel points have passed.
            FireClearClipboardEvent(ClearClipboard, Operation.Delete, ObjectType.Folder);
            try
            {
                // Index and parent are captured before deletion because the folder is detached
                // afterwards.
                var indexInFolder = xFolder.IndexInFolder;

                var text = $"DeleteFolder with global index (index in folder): {xFolder.GlobalIndex} ({indexInFolder})";

                var parentXFolder = xFolder.ParentFolder;

                // IndexInFolder is read again here, before the deletion, so it matches the
                // captured value.
                ExecuteWithStartEndDebugLog( () => rootXFolder.ExecuteWithFullFolderAccess(() => DeleteFolderActionImpl(xFolder, xFolder.IndexInFolder)),
                    _className,
                    nameof(Execute),
                             text);

                // Revalidation starts at the former parent, the lowest folder whose contents
                // changed.
                _validationStrategy.ValidateFolderBottomUp(_cscProject, rootXFolder, parentXFolder);

                if (AfterDeleteFolder != null)
                {
                    ExecuteWithStartEndDebugLog( () => AfterDeleteFolder?.Invoke(parentXFolder, indexInFolder),
                        _className,
                        nameof(Execute),
                        "AfterDeleteFolder event");
                }

                // Listeners and the script both receive the parent and the index the folder had
                // before it was removed.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterDeleteFolder(parentXFolder, indexInFolder));

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Errors go to the base handler; false means a cancellation, never a failure.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }
            return true;
        }


        /// <summary>
        /// Performs the actual calling of RaiseEventBeforeDeleteFolder.
        /// </summary>
        /// <param name="xFolder">Folder to delete.</param>
        /// <param name="cancel">State of cancel flag. Could be set by calling script.</param>
        private void RaiseEventBeforeDeleteFolder(CscXFolder xFolder, ref bool cancel)
        {
            bool localCancel = cancel;

            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeDeleteFolder(xFolder, ref localCancel);
                }
                catch (Exception exc)
                {
                    // A throwing script is treated as a veto, so a script failure never lets a
                    // deletion through.
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventBeforeDeleteFolder));
                    localCancel = true;
                }
            },
                _className,
                nameof(RaiseEventBeforeDeleteFolder),
                "Project script event: Batch_BeforeDeleteFolder");

            cancel = localCancel;
        }

        /// <summary>
        /// Performs the actual calling of RaiseEventAfterDeleteFolder.
        /// </summary>
        /// <param name="parentXFolder">Parent Folder.</param>
        /// <param name="deletedFolderIndex">Deleted Folder index.</param>
        private void RaiseEventAfterDeleteFolder(CscXFolder parentXFolder, int deletedFolderIndex)
        {
            ExecuteWithStartEndDebugLog( () =>
            {
                try
                {
                    _cscProject.RaiseEventAfterDeleteFolder(parentXFolder, deletedFolderIndex);
                }
                catch (Exception exc)
                {
                    // Exceptions after the deletion are handled but cannot undo it.
                    HandleExceptionInRaiseEvent(exc, _className, nameof(RaiseEventAfterDeleteFolder));
                }
            },
            _className,
            nameof(RaiseEventAfterDeleteFolder),
            "Project script event: Batch_AfterDeleteFolder");
        }
        #endregion
    }
}
