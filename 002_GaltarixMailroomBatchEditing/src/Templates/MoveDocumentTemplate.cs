/*
 * Moves one document to a position in the same folder or in another folder of a batch. Execute
 * rejects a move to the document's current spot. When ExecuteEventHandlers is set, it lets
 * BeforeMoveDocument subscribers and the project script cancel the move. It then clears the
 * clipboard and performs the move through the caller's script batch with full folder access.
 * Finally it validates the batch and, again only when ExecuteEventHandlers is set, notifies after
 * handlers and the script and fires SaveRootXFolder. Script events run inside
 * ExecuteWithFolderAccessDenied.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// The constructor is protected, so instances come only from derived classes.
    /// </summary>
    public class MoveDocumentTemplate : BatchEditingBase
    {
        private readonly ICscProject _cscProject;
        private readonly string _className;
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        public delegate void BeforeMoveDocumentEventHandler(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder, CscXFolder fromXFolder, int fromDocIndexInFolder,
                                                            ref bool cancel);

        public delegate void AfterMoveDocumentEventHandler(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder, CscXFolder fromXFolder, int fromDocIndexInFolder);

        public event BeforeMoveDocumentEventHandler BeforeMoveDocument;

        public event AfterMoveDocumentEventHandler AfterMoveDocument;

        public event SaveRootXFolderEventHandler SaveRootXFolder;

        public event ClearClipboardEventHandler ClearClipboard;

        protected MoveDocumentTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("MoveDocumentTemplate")
        {
            _className = scope + ".MoveDocumentTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("MoveDocumentTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
            // Defaults to true, so callers have to switch notifications off explicitly.
            ExecuteEventHandlers = true;
        }

        public bool ThrowScriptException
        {
            set => base.ThrowScriptException = value;
        }

        /// <summary>
        /// When false, Execute skips the before and after handlers, both script events and the save
        /// event, but still clears the clipboard and validates.
        /// </summary>
        public bool ExecuteEventHandlers { get; set; }

        /// <summary>
        /// Returns false for a move to the same position or a cancelled move, and true otherwise;
        /// the origin folder and index are read before anything changes.
        /// </summary>
        public bool Execute(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder, ICscScriptBatch scriptBatch)
        {
            var fromXFolder = xDocInfo.ParentFolder;
            var fromDocIndexInFolder = xDocInfo.IndexInFolder;

            // Folders are compared by GlobalIndex, and the requested target index is compared
            // before the same-folder adjustment; on this path the clipboard is left alone.
            if (fromDocIndexInFolder == toDocIndexInFolder && toXFolder.GlobalIndex == fromXFolder.GlobalIndex)
            {
                BatchLogger.LogDebug(_className, nameof(Execute), "Invalid Arguments: moving document to same position.");
                return false;
            }

            if (ExecuteEventHandlers)
            {
                var cancel = false;
                if (BeforeMoveDocument != null)
                {
                    // A subscriber sets cancel to stop the move before the script event is raised.
                    ExecuteWithStartEndDebugLog(() => BeforeMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder, ref cancel), _className,
                                                nameof(Execute), $"{nameof(BeforeMoveDocument)} event");
                    if (cancel)
                    {
                        return false;
                    }
                }

                var root = xDocInfo.GetRootFolder();
                // Reached only when no subscriber cancelled; the script may still set cancel.
                root.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder, ref cancel));
                if (cancel)
                {
                    return false;
                }
            }

            // Reported as a document move, and cleared even when ExecuteEventHandlers is false.
            FireClearClipboardEvent(ClearClipboard, Operation.Move, ObjectType.Document);

            try
            {
                var actionMessage = string.Empty;
                var rootXFolder = xDocInfo.GetRootFolder();

                ExecuteWithStartEndDebugLog(() => rootXFolder.ExecuteWithFullFolderAccess(() =>
                {
                    // A move within one folder uses MoveDocument with two indexes in that folder;
                    // any other move uses MoveDocumentTo with both folders.
                    if (fromXFolder.GlobalIndex == toXFolder.GlobalIndex)
                    {
                        // Example: moving the document at index 1 to index 4 in the same folder
                        // calls MoveDocument(folder, 1, 3); moving from 4 to 1 leaves the target
                        // at 1.
                        if (fromDocIndexInFolder < toDocIndexInFolder)
                        {
                            // When two indexes are the same MoveDocument call doesn't
                            // actually move any document. It also doesn't send any error messages.
                            // Therefore must adjust index to avoid issue.
                            // The captured parameter itself is adjusted, so after-handlers and
                            // the script event receive the adjusted index.
                            --toDocIndexInFolder;
                        }

                        actionMessage = $"MoveDocument in folder '{fromXFolder.GlobalIndex}' from position {fromDocIndexInFolder}' to position '{toDocIndexInFolder}'.";

                        scriptBatch.MoveDocument(fromXFolder, fromDocIndexInFolder, toDocIndexInFolder);
                    }
                    else
                    {
                        actionMessage = $"MoveDocument from folder '{fromXFolder.GlobalIndex}' from position {fromDocIndexInFolder}' to folder '{toXFolder.GlobalIndex}' to position '{toDocIndexInFolder}'.";
                        // A move between folders passes the requested target index unchanged.
                        scriptBatch.MoveDocumentTo(fromXFolder, fromDocIndexInFolder, toXFolder, toDocIndexInFolder);
                    }

                }), _className, nameof(Execute), actionMessage);
                // The message is set inside the action, so it is logged once the move is done.
                BatchLogger.LogDebug(_className, nameof(Execute), actionMessage);

                // Runs after every performed move, whether or not event handlers are enabled; a
                // failure skips the after events and the save.
                _validationStrategy.ValidateBatch(_cscProject, rootXFolder);

                if (ExecuteEventHandlers)
                {
                    if (AfterMoveDocument != null)
                    {
                        // Receives the target index after any same-folder adjustment, together
                        // with the original origin values.
                        ExecuteWithStartEndDebugLog(() => AfterMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder), _className, nameof(Execute),
                                                    $"{nameof(AfterMoveDocument)} event");
                    }

                    rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder));

                    // The save event is only fired when handlers are enabled, so with
                    // ExecuteEventHandlers false the caller has to save.
                    FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
                }

            }
            catch (Exception ex)
            {
                // Catches failures from the move, validation, after handlers and save; if this
                // returns, Execute returns true.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }

            return true;
        }

        private void RaiseEventBeforeMoveDocument(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder, CscXFolder fromXFolder, int fromDocIndexInFolder, ref bool cancel)
        {
            // C# lambdas cannot capture ref parameters, so cancel goes through a local that is
            // copied back at the end.
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder, ref localCancel);
                }
                catch (Exception ex)
                {
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventBeforeMoveDocument));
                    // A throwing script cancels the move.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeMoveDocument), "Project script event: Batch_BeforeMoveDocument");

            cancel = localCancel;
        }

        private void RaiseEventAfterMoveDocument(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder, CscXFolder fromXFolder, int fromDocIndexInFolder)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterMoveDocument(xDocInfo, toXFolder, toDocIndexInFolder, fromXFolder, fromDocIndexInFolder);
                }
                catch (Exception ex)
                {
                    // A script failure here is only handled and logged; the document stays where
                    // it was moved.
                    HandleExceptionInRaiseEvent(ex, _className, nameof(RaiseEventAfterMoveDocument));
                }
            }, _className, nameof(RaiseEventAfterMoveDocument), "Project script event: Batch_AfterMoveDocument");
        }
    }
}
