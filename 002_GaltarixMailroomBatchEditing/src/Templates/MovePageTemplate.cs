using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Provides the base batch editing strategy for move page.
    /// </summary>
    public class MovePageTemplate : BatchEditingBase
    {
        #region Delegates

        /// <summary>
        /// The BeforeMovePage event handler.
        /// </summary>
        public delegate void BeforeMovePageEventHandler(
                                               CscXDocInfo toXDocInfo,
                                               int toPageIndex,
                                               CscXDocInfo fromXDocInfo,
                                               int fromPageIndex,
                                               ref bool cancel);

        /// <summary>
        /// The AfterMovePage event handler.
        /// </summary>
        public delegate void AfterMovePageEventHandler(
                                              CscXDocInfo toXDocInfo,
                                              int toPageIndex,
                                              CscXDocInfo fromXDocInfo,
                                              int fromPageIndex);

        #endregion Delegates

        #region Events

        /// <summary>
        /// The BeforeMovePage event.
        /// </summary>
        public event BeforeMovePageEventHandler BeforeMovePage;

        /// <summary>
        /// The AfterMovePage event.
        /// </summary>
        public event AfterMovePageEventHandler AfterMovePage;

        /// <summary>
        /// The BeforeRemoveXDocInfoEvent event of the document operation templates.
        /// </summary>
        public new event BeforeRemoveXDocInfoEventHandler BeforeRemoveXDocInfo;

        /// <summary>
        /// The DeleteXDocument event of the document operation templates.
        /// </summary>
        public new event DeleteXDocumentEventHandler DeleteXDocument;

        /// <summary>
        /// The RenameXDocument event of the document operation templates.
        /// </summary>
        public new event RenameXDocumentEventHandler RenameXDocument;

        /// <summary>
        /// The SaveRootXFolder event of the document operation templates.
        /// </summary>
        public new event SaveRootXFolderEventHandler SaveRootXFolder;

        /// <summary>
        /// The SaveXDocument event of the document operation templates.
        /// </summary>
        public new event SaveXDocumentEventHandler SaveXDocument;

        /// <summary>
        /// The ClearClipboard event of the document operation templates.
        /// </summary>
        public new event ClearClipboardEventHandler ClearClipboard;

        #endregion Events

        #region Fields

        private readonly CscProject _cscProject;
        private readonly string _className;
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="MovePageTemplate"/> class.
        /// </summary>
        /// <param name="scope">
        /// Name of the module which calls the batch editing.
        /// </param>
        /// <param name="cscProject">
        /// The CscProject
        /// </param>
        /// <param name="validationStrategy">
        /// The strategy for validate after function call in batch editing.
        /// </param>
        protected MovePageTemplate(string scope, CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("MovePageTemplate")
        {
            _className = scope + ".MovePageTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("MovePageTemplate: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        #endregion

        #region Public Methods and Operators

        protected CscProject GetCscProject()
        {
            return _cscProject;
        }

        /// <summary>
        /// Sets a value indicating whether to throw an exception when there is a problem in scripts.
        /// </summary>
        public bool ThrowScriptException
        {
            set
            {
                base.ThrowScriptException = value;
            }
        }

        /// <summary>
        /// Moves the page with the given pageIndex of the given document info to the given document info and page index.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// The xdocinfo from which document the page should be moved.
        /// </param>
        /// <param name="fromPageIndex">
        /// The from page index.
        /// </param>
        /// <param name="toXDocInfo">
        /// The xdocinfo to which document the page should be moved.
        /// </param>
        /// <param name="toPageIndex">
        /// The to page index.
        /// </param>
        /// <param name="scriptBatch">
        /// The Galtarix.Cascade.Project.CscScriptBatch.
        /// </param>
        /// <param name="checkForMasking">
        /// Indicates if MovePage should be possible with masking areas
        /// </param>
        /// <returns>
        /// <c>true</c> if the move operation was successful, <c>false</c> otherwise.
        /// </returns>
        protected bool Execute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, ICscScriptBatch scriptBatch, bool checkForMasking)
        {
            return Execute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, scriptBatch, checkForMasking, out var _);
        }

        /// <summary>
        /// Moves the page with the given pageIndex of the given document info to the given document info and page index.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// The xdocinfo from which document the page should be moved.
        /// </param>
        /// <param name="fromPageIndex">
        /// The from page index.
        /// </param>
        /// <param name="toXDocInfo">
        /// The xdocinfo to which document the page should be moved.
        /// </param>
        /// <param name="toPageIndex">
        /// The to page index.
        /// </param>
        /// <param name="scriptBatch">
        /// The Galtarix.Cascade.Project.CscScriptBatch.
        /// </param>
        /// <param name="checkForMasking">
        /// Indicates if MovePage should be possible with masking areas
        /// </param>
        /// <param name="cancel">
        /// Indicates if movepage was canceled.
        /// </param>
        /// <returns>
        /// <c>true</c> if the move operation was successful, <c>false</c> otherwise.
        /// </returns>
        protected bool Execute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, ICscScriptBatch scriptBatch, bool checkForMasking, out bool cancel)
        {
            bool localCancel = cancel = false;

            if (!CanExecute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, checkForMasking))
            {
                return false;
            }

            // Pages within one document are identified by GlobalIndex, not by reference, so two
            // different info objects for the same document are still treated as a move inside it.
            var moveInsideDocument = fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex;
            if (moveInsideDocument)
            {
                // Inside one document the target index counts positions before the page is taken
                // out, so a forward move is shifted down by one. Example: with 4 pages, moving
                // page 1 to index 3 becomes index 2, because removing page 1 first moves every
                // later page down by one. A target past PageCount is left unchanged.
                if (fromPageIndex < toPageIndex && toPageIndex <= fromXDocInfo.PageCount)
                {
                    --toPageIndex;
                }

                // After the shift a move to the slot just past the page itself comes out equal to
                // fromPageIndex, which would be a no-op, so it is refused rather than raising
                // events and saving.
                if (fromPageIndex == toPageIndex)
                {
                    BatchLogger.LogDebug(_className, "Execute", "Invalid Arguments: moving page to same position.", MethodStartEnd.Without, false);
                    return false;
                }
            }

            // Only the upper bound is checked here; the lower bound is checked by CanExecute,
            // which has already run.
            if (fromPageIndex >= fromXDocInfo.PageCount)
            {
                BatchLogger.LogDebug(_className, "Execute", $"Invalid Arguments: fromPageIndex {fromPageIndex} is out of range, pageCount: {fromXDocInfo.PageCount}", MethodStartEnd.Without, false);
                return false;
            }

            if (BeforeMovePage != null)
            {
                // The handler writes into localCancel because a ref parameter cannot be captured
                // by the lambda; its result is copied into the out parameter so callers can tell a
                // cancel from an invalid move.
                ExecuteWithStartEndDebugLog(() => BeforeMovePage.Invoke(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex, ref localCancel), _className, "Execute", "BeforeMovePage event");
                cancel = localCancel;
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = fromXDocInfo.GetRootFolder();

            // Script handlers run while folder access is denied, so a Batch_BeforeMovePage script
            // cannot change the folder while the move is still undecided. The local handlers are
            // asked first; if they cancel, the script event is never raised.
            rootXFolder.ExecuteWithFolderAccessDenied(() =>
            {
                RaiseEventBeforeMovePage(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, ref localCancel);
            });
            cancel = localCancel;
            if (cancel)
            {
                return false;
            }

            // The clipboard is cleared before the page structure changes, so any page reference
            // held on it cannot point at a shifted or removed page.
            FireClearClipboardEvent(ClearClipboard, Operation.Move, ObjectType.Page);

            try
            {
                var message = string.Empty;
                bool fromDocumentDeleted = false;
                // The message is captured by reference and only assigned inside the action, so the
                // start/end debug log receives the empty string it had when the call was made; the
                // message itself is logged once the move is done.
                ExecuteWithStartEndDebugLog(() =>
                {
                    rootXFolder.ExecuteWithFullFolderAccess(() =>
                    {
                        if (moveInsideDocument)
                        {
                            message = $"MovePage in document '{fromXDocInfo.GlobalIndex}' from pageIndex {fromPageIndex}' to pageIndex '{toPageIndex}'.";
                            scriptBatch.MovePage(fromXDocInfo, fromPageIndex, toPageIndex);
                        }
                        else
                        {
                            // A document is not left with zero pages: when the source has only one
                            // page, the whole document is merged into the target instead of moving
                            // a page out of it.
                            if (fromXDocInfo.PageCount > 1)
                            {
                                message = $"MovePage from document '{fromXDocInfo.GlobalIndex}' from pageIndex {fromPageIndex}' to document '{toXDocInfo.GlobalIndex}' to pageIndex '{toPageIndex}'.";
                                scriptBatch.MovePageTo(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex);
                            }
                            else
                            {
                                message = $"MovePage from document '{fromXDocInfo.GlobalIndex}' with one page to document '{toXDocInfo.GlobalIndex}' to pageIndex '{toPageIndex}'.";

                                // move single page from document to document as a document (not as a page)
                                FireBeforeRemoveXDocInfoEvent(BeforeRemoveXDocInfo, fromXDocInfo, "Execute");
                                // The file name is read before MergeDocuments, because afterwards
                                // the source document is removed and the delete event must still
                                // name its file.
                                string fileName = fromXDocInfo.FileName;
                                scriptBatch.MergeDocuments(toXDocInfo, fromXDocInfo);
                                FireDeleteXDocumentEvent(DeleteXDocument, fileName, Operation.Move, BatchOperationInfo.PageOutOfDocument, "Execute");

                                fromDocumentDeleted = true;
                                // The merge appends the page as the last page of the target, so it
                                // is then moved to toPageIndex. Example: the target had 3 pages,
                                // so after the merge it has 4 and the new page is at index 3; with
                                // toPageIndex 1 it is moved from 3 to 1. When toPageIndex is at or
                                // past the end, no move is needed.
                                if (toPageIndex < toXDocInfo.PageCount - 1)
                                {
                                    scriptBatch.MovePage(toXDocInfo, toXDocInfo.PageCount - 1, toPageIndex);
                                }
                            }
                        }
                    });
                }, _className, "Execute", message);
                BatchLogger.LogDebug(_className, "Execute", message, MethodStartEnd.Without, false);

                // The first page of a document gives it its name, so losing page 0 asks for a
                // rename. This is skipped when the source document was merged away, because it no
                // longer exists.
                if (fromPageIndex == 0 && !fromDocumentDeleted)
                {
                    // new 1st page in the old document
                    RequestRenameXDocument(RenameXDocument, DeleteXDocument, fromXDocInfo, Operation.Move, BatchOperationInfo.Page);
                }

                // When page 0 of the target changes, the target is also asked to rename. This
                // applies both to a move inside one document and to a move between documents.
                if (toPageIndex == 0)
                {
                    // new 1st page in the new document
                    RequestRenameXDocument(RenameXDocument, DeleteXDocument, toXDocInfo, Operation.Move, BatchOperationInfo.Page);
                }

                // Validation runs on every document whose pages changed, but a deleted source
                // document is never validated.
                if (moveInsideDocument)
                {
                    _validationStrategy.Execute(_cscProject, fromXDocInfo);
                }
                else
                {
                    if (!fromDocumentDeleted)
                    {
                        _validationStrategy.Execute(_cscProject, fromXDocInfo);
                    }

                    _validationStrategy.Execute(_cscProject, toXDocInfo);
                }

                // The events run in the same order as before the move: local handlers first, then
                // the script event while folder access is denied. Only the before events can
                // cancel.
                if (AfterMovePage != null)
                {
                    ExecuteWithStartEndDebugLog(() => AfterMovePage.Invoke(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex), _className, "Execute", "AfterMovePage event");
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() =>
                {
                    RaiseEventAfterMovePage(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex);
                });

                // A merged-away source document is not saved. Inside one document the source and
                // target are the same, so they are saved only once.
                if (!fromDocumentDeleted)
                {
                    FireSaveDocumentEvent(SaveXDocument, fromXDocInfo);
                }

                if (!moveInsideDocument)
                {
                    FireSaveDocumentEvent(SaveXDocument, toXDocInfo);
                }

                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception exception)
            {
                // Any failure after the clipboard is cleared goes through ThrowErrorWithLog. The
                // method returns true only when this block finishes or that handler does not
                // throw.
                ThrowErrorWithLog(exception, _className, "Execute");
            }

            return true;
        }

        /// <summary>
        /// Checks if a page can be moved from the given document info.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// The xdocinfo from which document the page should be moved.
        /// </param>
        /// <param name="fromPageIndex">
        /// The from page index.
        /// </param>
        /// <param name="checkMasking">
        /// Indicates if masking areas should be checked
        /// </param>
        /// <returns>
        /// <c>true</c> if page can be moved; otherwise, <c>false</c>.
        /// </returns>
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

            // Without the masking check, any existing document whose page structure is writable
            // can give up a page. fromPageIndex is not checked here.
            if (!checkMasking)
            {
                return true;
            }

            var validationForm = _cscProject.GetValidationForm(fromXDocInfo.ExtractionClass);
            if (validationForm == null)
            {
                return true;
            }

            // A page may be moved only when the validation form has no masked areas; a class with
            // no validation form counts as unmasked.
            return validationForm.MaskingSettings.MaskedAreas.Count == 0;
        }

        /// <summary>
        /// Checks if a page can be moved of the given document info to the given document info.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// The xdocinfo from which document the page should be moved.
        /// </param>
        /// <param name="fromPageIndex">
        /// The from page index.
        /// </param>
        /// <param name="toXDocInfo">
        /// The xdocinfo to which document the page should be moved.
        /// </param>
        /// <param name="toPageIndex">
        /// The to page index.
        /// </param>
        /// <param name="checkMasking">
        /// Indicates if masking areas should be checked
        /// </param>
        /// <returns>
        /// <c>true</c> if page can be moved; otherwise, <c>false</c>.
        /// </returns>
        protected bool CanExecute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, bool checkMasking)
        {
            if (fromXDocInfo == null)
            {
                return false;
            }

            // toXDocInfo is read without a null check, so only fromXDocInfo may be null here.
            if (fromXDocInfo.IsPageStructureReadOnly || toXDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            bool moveInsideDocument = fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex;
            if (moveInsideDocument)
            {
                // This repeats the index shift and no-op check from Execute, so CanExecute refuses
                // the same moves that Execute would refuse.
                if (fromPageIndex < toPageIndex && toPageIndex <= fromXDocInfo.PageCount)
                {
                    --toPageIndex;
                }

                if (fromPageIndex == toPageIndex)
                {
                    BatchLogger.LogDebug(_className, "CanExecute", "Invalid Arguments: moving page to same position.", MethodStartEnd.Without, false);
                    return false;
                }
            }

            if (fromPageIndex < 0 || fromPageIndex >= fromXDocInfo.PageCount)
            {
                BatchLogger.LogDebug(_className, "CanExecute", $"Invalid Arguments: fromPageIndex {fromPageIndex} is out of range, pageCount: {fromXDocInfo.PageCount}", MethodStartEnd.Without, false);
                return false;
            }

            if (!checkMasking)
            {
                return true;
            }

            var fromValidationForm = _cscProject.GetValidationForm(fromXDocInfo.ExtractionClass);
            if (moveInsideDocument)
            {
                if (fromValidationForm == null)
                {
                    return true;
                }

                return fromValidationForm.MaskingSettings.MaskedAreas.Count == 0;
            }
            else
            {
                var toValidationForm = _cscProject.GetValidationForm(toXDocInfo.ExtractionClass);

                // Between documents, masking on either side blocks the move; inside one document
                // only the source form is checked.
                if (fromValidationForm != null && fromValidationForm.MaskingSettings.MaskedAreas.Count > 0)
                {
                    return false;
                }

                if (toValidationForm != null && toValidationForm.MaskingSettings.MaskedAreas.Count > 0)
                {
                    return false;
                }

                return true;
            }
        }

        #endregion

        #region Methods

        #region Events

        /// <summary>
        /// Raise the 'Batch_BeforeMovePage' project script event.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// CscXDocInfo of the new source document.
        /// </param>
        /// <param name="fromPageIndex">
        /// Page index of the new source document.
        /// </param>
        /// <param name="toXDocInfo">
        /// CscXDocInfo of the new target document.
        /// </param>
        /// <param name="toPageIndex">
        /// Page index of the new target document.
        /// </param>
        /// <param name="cancel">
        /// Indicates whether the operation should be canceled.
        /// </param>
        private void RaiseEventBeforeMovePage(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, ref bool cancel)
        {
            // Cancel starts from the value the caller passed in, so a cancel that is already set
            // stays set unless the script clears it.
            bool localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeMovePage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex, ref localCancel);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, "RaiseEventBeforeMovePage");
                    // A failing Batch_BeforeMovePage script cancels the move, so the move is never
                    // done after a script failed partway through.
                    localCancel = true;
                }
            }, _className, "RaiseEventBeforeMovePage", "Project script event: Batch_BeforeMovePage");

            cancel = localCancel;
        }

        /// <summary>
        /// Raise the 'Batch_AfterMovePage' project script event.
        /// </summary>
        /// <param name="fromXDocInfo">
        /// CscXDocInfo of the old source document.
        /// </param>
        /// <param name="fromPageIndex">
        /// Page index of the old source document.
        /// </param>
        /// <param name="toXDocInfo">
        /// CscXDocInfo of the old target document.
        /// </param>
        /// <param name="toPageIndex">
        /// Page index of the old target document.
        /// </param>
        private void RaiseEventAfterMovePage(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                     _cscProject.RaiseEventAfterMovePage(toXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex);
                }
                catch (Exception exception)
                {
                    // A failing after-script does not cancel anything, because the move has
                    // already happened.
                    HandleExceptionInRaiseEvent(exception, _className, "RaiseEventAfterMovePage");
                }
            }, _className, "RaiseEventAfterMovePage", "Project script event: Batch_AfterMovePage");
        }

        #endregion Events

        #endregion
    }
}
