/*
 * Moves a subfolder to a position under the same parent or under another folder of a batch. When
 * the parent stays the same, Execute first adjusts the target index and returns false for moves
 * that would leave the folder where it is. It then lets BeforeMoveFolder subscribers and the
 * project script cancel, and clears the clipboard. The move runs through the caller's script batch
 * with full folder access, followed by batch validation, after handlers, the script event and
 * SaveRootXFolder. The target index all event receivers see is the adjusted one.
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
    /// The constructor is protected, so only derived classes create instances.
    /// </summary>
    public class MoveFolderTemplate : BatchEditingBase
    {
        private readonly ICscProject _cscProject;
        private readonly string _className;
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        public delegate void BeforeMoveFolderEventHandler(CscXFolder xFolder, CscXFolder toXFolder, int toIndexInFolder, CscXFolder fromXFolder, int fromIndexInFolder, ref bool cancel);

        public delegate void AfterMoveFolderEventHandler(CscXFolder xFolder, CscXFolder toXFolder, int toIndexInFolder, CscXFolder fromXFolder, int fromIndexInFolder);

        public event BeforeMoveFolderEventHandler BeforeMoveFolder;

        public event AfterMoveFolderEventHandler AfterMoveFolder;

        public event SaveRootXFolderEventHandler SaveRootXFolder;

        public event ClearClipboardEventHandler ClearClipboard;

        protected MoveFolderTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("MoveFolderTemplate")
        {
            _className = scope + ".MoveFolderTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("MoveFolderTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        public bool ThrowScriptException
        {
            set => base.ThrowScriptException = value;
        }

        /// <summary>
        /// Returns false for a move that changes nothing or a cancelled move, and true otherwise.
        /// </summary>
        public bool Execute(CscXFolder movedXFolder, CscXFolder toXFolder, int toIndexInFolder, ICscScriptBatch scriptBatch)
        {
            // The origin index and parent are read before any change and passed unchanged to all
            // events.
            var fromIndexInFolder = movedXFolder.IndexInFolder;
            var fromXFolder = movedXFolder.ParentFolder;

            // The no-op checks and the index adjustment apply only when the target parent is the
            // current parent, matched by GlobalIndex.
            if (movedXFolder.ParentFolder.GlobalIndex == toXFolder.GlobalIndex)
            {
                // The target parent has only this one child and the target is its end, so nothing
                // would move; the clipboard is still cleared with ObjectType.None.
                if (toIndexInFolder == toXFolder.Folders.Count && toXFolder.Folders.Count == 1)
                {
                    // Folder Root: Moving as first child of root which has only one child
                    FireClearClipboardEvent(ClearClipboard, Operation.Move, ObjectType.None);
                    return false;
                }

                // Example: moving the folder at 1 to 4 under the same parent becomes a move to 3.
                if (toIndexInFolder > fromIndexInFolder)
                {
                    // When moving forward adjust the index by one as folder is removed from its former position. 
                    toIndexInFolder--;
                }

                // Check index should be same.
                if (fromIndexInFolder == toIndexInFolder)
                {
                    // Example: from 2 to 3 adjusts to 2, which matches the origin, so nothing
                    // moves and the clipboard is cleared with ObjectType.None.
                    FireClearClipboardEvent(ClearClipboard, Operation.Move, ObjectType.None);
                    return false;
                }
            }

            // Unlike the no-op paths above, the cancellation paths below return without clearing
            // the clipboard.
            var cancel = false;
            if (BeforeMoveFolder != null)
            {
                ExecuteWithStartEndDebugLog(() => BeforeMoveFolder(movedXFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder, ref cancel), _className, nameof(Execute),
                                            "BeforeMergeFolder event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = movedXFolder.GetRootFolder();
            // Reached only if no subscriber cancelled, and the script may still cancel.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeMoveFolder(movedXFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder, ref cancel));
            if (cancel)
            {
                return false;
            }

            // The clipboard is cleared as a folder move only after cancellation is ruled out.
            FireClearClipboardEvent(ClearClipboard, Operation.Move, ObjectType.Folder);

            try
            {
                var actionMessage = string.Empty;
                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(() =>
                {
                    // The parent is read again inside the action, after the before handlers and
                    // script have run.
                    var currentXFolder = movedXFolder.ParentFolder;
                    var isSameParentFolder = currentXFolder.GlobalIndex == toXFolder.GlobalIndex;

                    if (isSameParentFolder)
                    {
                        // Uses the captured origin index and the adjusted target index.
                        scriptBatch.MoveFolder(currentXFolder, fromIndexInFolder, toIndexInFolder);
                        actionMessage = $"MoveFolderAction: level {movedXFolder.Level} from position {fromIndexInFolder} to {toIndexInFolder}.";
                    }
                    else
                    {
                        // Uses the folder's current IndexInFolder rather than the captured origin
                        // index, and the target index exactly as requested.
                        scriptBatch.MoveFolderTo(currentXFolder, movedXFolder.IndexInFolder, toXFolder, toIndexInFolder);
                        actionMessage = $"MoveFolderAction: level {movedXFolder.Level} from folder {fromXFolder.GlobalIndex} at position {fromIndexInFolder} to {toXFolder.GlobalIndex} to position {toIndexInFolder}.";
                    }

                }), _className, nameof(Execute), actionMessage);
                // The message is set inside the action, so it is logged once the move is done.
                BatchLogger.LogDebug(_className, nameof(Execute), actionMessage);

                // Runs before any after-notification; a failure jumps to the catch and skips the
                // after events and the save.
                _validationStrategy.ValidateBatch(_cscProject, rootXFolder);
                if (AfterMoveFolder != null)
                {
                    // Gets the same adjusted target index and original origin values that the
                    // before handlers got.
                    ExecuteWithStartEndDebugLog(() => AfterMoveFolder(movedXFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder), _className, nameof(Execute), $"{nameof(AfterMoveFolder)} event");
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterMoveFolder(movedXFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder));

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // Catches failures from the move, validation, after handlers and save; if this
                // returns, Execute returns true.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        private void RaiseEventBeforeMoveFolder(CscXFolder xFolder, CscXFolder toXFolder, int toIndexInFolder, CscXFolder fromXFolder, int fromIndexInFolder, ref bool cancel)
        {
            // Lambdas cannot capture ref parameters, so cancel goes through a local that is copied
            // back.
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeMoveFolder(xFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder, ref localCancel);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeMoveFolder));
                    // A throwing script cancels the move.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeMoveFolder), "Project script event: Batch_BeforeMoveFolder");
            cancel = localCancel;
        }

        private void RaiseEventAfterMoveFolder(CscXFolder xFolder, CscXFolder toXFolder, int toIndexInFolder, CscXFolder fromXFolder, int fromIndexInFolder)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterMoveFolder(xFolder, toXFolder, toIndexInFolder, fromXFolder, fromIndexInFolder);
                }
                catch (Exception ex)
                {
                    // A script failure is handled and logged, and the move that was made stays.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterMoveFolder));
                }
            }, _className, nameof(RaiseEventAfterMoveFolder), "Project script event: Batch_AfterMoveFolder");
        }
    }
}
