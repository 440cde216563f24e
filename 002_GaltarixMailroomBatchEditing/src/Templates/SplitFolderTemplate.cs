/*
 * Runs a folder split as a veto, act, validate, notify and save sequence around the abstract
 * SplitFolderActionImpl. Host handlers and then the project script can cancel before anything
 * changes. The clipboard is cleared only after both vetoes, and only the split itself runs with
 * full folder access. Afterwards the new folder is taken as the sibling right after the original.
 * The whole batch is then validated from the root, the after events fire, and the host is asked to
 * save the root folder.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Splits a folder before a document: that document and the ones after it go to a new folder
    /// right after the original in its parent. The batch is validated and saved afterwards.
    /// </summary>
    public abstract class SplitFolderTemplate : BatchEditingBase
    {
        /// <summary>
        /// cancel is by ref, so any handler in the list can veto; unlike a document split, there is
        /// no class name to change.
        /// </summary>
        public delegate void BeforeSplitFolderEventHandler(CscXFolder xFolder, int splitBeforeDocumentIndex, ref bool cancel);
        public delegate void AfterSplitFolderEventHandler(CscXFolder xFolder, CscXFolder newXFolder);

        public event BeforeSplitFolderEventHandler BeforeSplitFolder;
        public event AfterSplitFolderEventHandler AfterSplitFolder;
        /// <summary>
        /// Only the root folder is saved; this class has no per-document save, rename or delete
        /// event.
        /// </summary>
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;

        private readonly CscProject _cscProject;
        private readonly string _className;
        /// <summary>
        /// Validates the entire batch after the split, not just the two folders.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// A null project throws ArgumentException here, so no later method checks it again.
        /// </summary>
        protected SplitFolderTemplate(string scope, CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("SplitFolderTemplate")
        {
            _className = scope + ".SplitFolderTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("SplitFolderTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        /// <summary>
        /// Setter only; it hides the base member, so through this type the flag cannot be read.
        /// </summary>
        public bool ThrowScriptException
        {
            set => base.ThrowScriptException = value;
        }

        /// <summary>
        /// Must leave the new folder at IndexInFolder + 1 in the same parent, because Execute reads
        /// it from there.
        /// </summary>
        public abstract void SplitFolderActionImpl(CscXFolder splitXFolder, int splitBeforeDocumentIndex);

        public bool Execute(CscXFolder xFolder, int splitBeforeDocumentIndex)
        {
            if (!CanExecute(xFolder, splitBeforeDocumentIndex))
            {
                return false;
            }

            var cancel = false;
            if (BeforeSplitFolder != null)
            {
                // A host cancel returns before the project script event is raised.
                ExecuteWithStartEndDebugLog(() => BeforeSplitFolder(xFolder, splitBeforeDocumentIndex, ref cancel), _className, nameof(Execute), $"{nameof(BeforeSplitFolder)} event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xFolder.GetRootFolder();
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeSplitFolder(xFolder, splitBeforeDocumentIndex, ref cancel));
            if (cancel)
            {
                return false;
            }

            // Cleared only after both veto points, so a cancelled split leaves the clipboard
            // untouched.
            FireClearClipboardEvent(ClearClipboard, Operation.Split, ObjectType.Folder);

            try
            {
                var actionMessage = $"SplitFolder with global index (index in folder): {xFolder.GlobalIndex} ({xFolder.IndexInFolder}) before document {splitBeforeDocumentIndex}";
                // Only the split itself runs with full folder access; the script events around it
                // run with access denied.
                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(() => SplitFolderActionImpl(xFolder, splitBeforeDocumentIndex)), _className, nameof(Execute), actionMessage);

                // The new folder follows the original in its parent.
                var newXFolder = xFolder.ParentFolder.Folders.ItemByIndex[xFolder.IndexInFolder + 1];

                // The whole root is validated, so documents outside the split folder are
                // revalidated too.
                _validationStrategy.ValidateBatch(_cscProject, rootXFolder);

                if (AfterSplitFolder != null)
                {
                    ExecuteWithStartEndDebugLog(() => AfterSplitFolder(xFolder, newXFolder), _className, nameof(Execute), $"{nameof(AfterSplitFolder)} event");
                }

                // A failing after script sets no cancel, and the split stays.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterSplitFolder(xFolder, newXFolder));

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        /// <summary>
        /// The root folder cannot be split, and both parts keep at least one document.
        /// </summary>
        public bool CanExecute(CscXFolder xFolder, int splitBeforeDocumentIndex)
        {
            // The root has no parent to hold a new sibling folder, so splitting it is refused even
            // when it has documents.
            if (xFolder == null || xFolder.IsRootFolder)
            {
                return false;
            }

            // Example: with three documents, indexes 1 and 2 are allowed; 0 or 3 would leave one
            // of the folders empty.
            return splitBeforeDocumentIndex >= 1 && splitBeforeDocumentIndex < xFolder.DocInfos.Count;
        }

        private void RaiseEventBeforeSplitFolder(CscXFolder xFolder, int splitBeforeDocumentIndex, ref bool cancel)
        {
            // Copied to a local because a lambda cannot capture a ref parameter; the value is
            // written back after the lambda has run.
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeSplitFolder(xFolder, splitBeforeDocumentIndex, ref localCancel);
                }
                catch (Exception ex)
                {
                    // Only when this helper returns instead of throwing does the split get
                    // cancelled.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeSplitFolder));
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeSplitFolder), "Project script event: Batch_BeforeSplitFolder");
            cancel = localCancel;
        }

        private void RaiseEventAfterSplitFolder(CscXFolder xFolder, CscXFolder newXFolder)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterSplitFolder(xFolder, newXFolder);
                }
                catch (Exception ex)
                {
                    // Logged through the same helper, but no cancel is set because the folder is
                    // already split.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterSplitFolder));
                }
            }, _className, nameof(RaiseEventAfterSplitFolder), "Project script event: Batch_AfterSplitFolder");
        }
    }
}
