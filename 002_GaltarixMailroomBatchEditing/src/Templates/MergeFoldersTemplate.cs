/*
 * Runs a folder merge as a fixed sequence around a merge step that derived classes supply. Execute
 * gives BeforeMergeFolder subscribers and then the project's script event a chance to cancel, and
 * clears the clipboard. It then runs MergeFolderActionImpl inside ExecuteWithFullFolderAccess and
 * validates the batch through the module strategy. After that it notifies AfterMergeFolder
 * subscribers and the script event and fires SaveRootXFolder. Both script events are raised inside
 * ExecuteWithFolderAccessDenied on the root folder of the first folder.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Derived classes supply only MergeFolderActionImpl; the order of events, validation and save
    /// stays in Execute.
    /// </summary>
    public abstract class MergeFoldersTemplate : BatchEditingBase
    {
        private readonly ICscProject _cscProject;
        /// <summary>
        /// Scope-qualified name used as the class label in every log call.
        /// </summary>
        private readonly string _className;
        /// <summary>
        /// Not null-checked here, yet Execute calls it after every merge that is not cancelled.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        public delegate void BeforeMergeFolderEventHandler(CscXFolder firstXFolder, CscXFolder secondXFolder, ref bool cancel);

        public delegate void AfterMergeFolderEventHandler(CscXFolder mergedXFolder, int mergedDocumentIndex);

        public event BeforeMergeFolderEventHandler BeforeMergeFolder;

        public event AfterMergeFolderEventHandler AfterMergeFolder;

        public event SaveRootXFolderEventHandler SaveRootXFolder;

        public event ClearClipboardEventHandler ClearClipboard;

        /// <summary>
        /// A null project throws ArgumentException, not ArgumentNullException; scope only prefixes
        /// the log class name.
        /// </summary>
        protected MergeFoldersTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
          : base("MergeFoldersTemplate")
        {
            _className = scope + ".MergeFoldersTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("MergeFoldersTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// Write-only pass-through to the base class property; nothing in this class reads it.
        /// </summary>
        public bool ThrowScriptException
        {
            set => base.ThrowScriptException = value;
        }

        /// <summary>
        /// Called once per Execute, inside full folder access and start/end debug logging; any
        /// exception it throws reaches the catch in Execute.
        /// </summary>
        public abstract void MergeFolderActionImpl(CscXFolder firstXFolder, CscXFolder secondXFolder);

        /// <summary>
        /// Returns false when a subscriber or the script cancels, and true otherwise.
        /// </summary>
        public bool Execute(CscXFolder firstXFolder, CscXFolder secondXFolder)
        {
            var cancel = false;
            // Guards the invocation, because raising an event with no subscribers would throw.
            if (BeforeMergeFolder != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeMergeFolder(firstXFolder, secondXFolder, ref cancel), _className, nameof(Execute), $"{nameof(BeforeMergeFolder)} event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = firstXFolder.GetRootFolder();
            // Reuses the same cancel flag, but only when no subscriber cancelled, since that case
            // has already returned.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeMergeFolder(firstXFolder, secondXFolder, ref cancel));

            if (cancel)
            {
                return false;
            }

            // Cleared only after both cancellation chances have passed, and reported as a folder
            // delete.
            FireClearClipboardEvent(ClearClipboard, Operation.Delete, ObjectType.Folder);
            try
            {
                var actionMessage = $"MergeFolder with first folder global index (index in folder): {firstXFolder.GlobalIndex} ({firstXFolder.IndexInFolder}) " +
                                    $"and second folder global index (index in folder): {secondXFolder.GlobalIndex} ({secondXFolder.IndexInFolder}) ";

                // Read before the merge runs, so it is the first folder's original document count;
                // with 3 documents it is 3, whatever the merge then adds.
                var mergedDocumentIndex = firstXFolder.DocInfos.Count;

                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(() => MergeFolderActionImpl(firstXFolder, secondXFolder)), _className, nameof(Execute), actionMessage);

                // Runs before any after-notification, so a validation failure jumps to the catch
                // and skips the after events and the save.
                _validationStrategy.ValidateBatch(_cscProject, rootXFolder);

                if (AfterMergeFolder != null)
                {
                    ExecuteWithStartEndDebugLog(() => AfterMergeFolder(firstXFolder, mergedDocumentIndex), _className, nameof(Execute), "AfterDeleteFolder event");
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterMergeFolder(firstXFolder, mergedDocumentIndex));

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Failures from the merge, validation, after handlers and save all end here; if
                // this returns instead of throwing, Execute still returns true.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        private void RaiseEventBeforeMergeFolder(CscXFolder firstXFolder, CscXFolder secondXFolder, ref bool cancel)
        {
            // C# lambdas cannot capture ref parameters, so the flag is copied into a local and
            // written back after the call.
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeMergeFolder(firstXFolder, secondXFolder, ref localCancel);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeMergeFolder));
                    // A throwing script counts as a cancellation, so the merge does not happen.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeMergeFolder), "Project script event: Batch_BeforeMergeFolder");

            cancel = localCancel;
        }

        /// <summary>
        /// Has no cancel flag; a script exception is handled and logged, and the merge that already
        /// happened stays in place.
        /// </summary>
        private void RaiseEventAfterMergeFolder(CscXFolder mergedXFolder, int mergedDocumentIndex)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterMergeFolder(mergedXFolder, mergedDocumentIndex);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterMergeFolder));
                }
            }, _className, nameof(RaiseEventAfterMergeFolder), "Project script event: Batch_AfterMergeFolder");
        }
    }
}
