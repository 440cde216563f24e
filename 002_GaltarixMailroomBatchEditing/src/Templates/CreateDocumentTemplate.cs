/*
 * Builds a new document in the batch from pages taken out of existing documents. Execute first
 * asks CanExecute, which rejects empty lists, read-only source documents and, optionally, sources
 * whose validation form has masked areas. It then adds an empty document next to the first page's
 * source and lets C# subscribers and project scripts cancel or change the class name, once for the
 * document and once per page; a cancel or a failing document-level script removes the new document
 * again. Only then are pages moved, emptied sources announced for deletion, the remaining sources
 * validated, renamed and saved, and the new document classified and saved.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using System;
using System.Collections.Generic;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Subclasses supply ClassifyDocumentActionImpl and call the protected Execute; each instance
    /// holds the project and validation strategy given at construction.
    /// </summary>
    public abstract class CreateDocumentTemplate : BatchEditingBase
    {
        /// <summary>
        /// Used for the suggested class name, classification, validation forms and the project
        /// script events.
        /// </summary>
        private readonly CscProject _cscProject;
        /// <summary>
        /// Log scope built as the given scope plus ".CreateDocumentTemplate", passed to the debug
        /// and error log calls below.
        /// </summary>
        private readonly string _className;
        /// <summary>
        /// Run on each source document that still holds pages after the move.
        /// </summary>
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// Classifies the created document to the given class
        /// </summary>
        /// <param name="xDocInfo">XDocInfo of the created document</param>
        /// <param name="className">the name of class</param>
        public abstract void ClassifyDocumentActionImpl(CscXDocInfo xDocInfo, string className);

        /// <summary>
        /// Event to handle the before create document
        /// </summary>
        public event BeforeCreateDocumentEventHandler BeforeCreateDocument;

        /// <summary>
        /// Event to handle the before create document moving page
        /// </summary>
        public event BeforeCreateDocumentMovingPageEventHandler BeforeCreateDocumentMovingPage;

        /// <summary>
        /// Event to handle the after the create document
        /// </summary>
        public event AfterCreateDocumentEventHandler AfterCreateDocument;

        /// <summary>
        /// These events are raised through base-class helpers in Execute; CreatingNewXDocument
        /// receives the new file name by reference, so the name given to the new document is
        /// whatever comes back.
        /// </summary>
        public event SaveXDocumentEventHandler SaveXDocument;
        public event SaveRootXFolderEventHandler SaveRootXFolder;
        public event ClearClipboardEventHandler ClearClipboard;
        public event CreatingNewXDocumentEventHandler CreatingNewXDocument;
        public event RenameXDocumentEventHandler RenameXDocument;
        public event DeleteXDocumentEventHandler DeleteXDocument;
        public event BeforeRemoveXDocInfoEventHandler BeforeRemoveXDocInfo;
        public event QueryUnloadXDocumentEventHandler QueryUnloadXDocument;

        /// <summary>
        /// defines the event before create document
        /// </summary>
        /// <param name="newXDocInfo">new XDocInfo</param>
        /// <param name="totalPageCount">total page count</param>
        /// <param name="className">the name of class</param>
        /// <param name="cancel">flag that used for cancel the event</param>
        public delegate void BeforeCreateDocumentEventHandler(CscXDocInfo newXDocInfo, int totalPageCount, ref string className, ref bool cancel);

        /// <summary>
        /// defines the event before create document moving page
        /// </summary>
        /// <param name="newXDocInfo">XDocInfo</param>
        /// <param name="newPageIndex">page Index</param>
        /// <param name="fromXDocInfo">new fromXDocInfo</param>
        /// <param name="fromPageIndex">page Index</param>
        /// <param name="cancel">flag that used for cancel the event</param> 
        public delegate void BeforeCreateDocumentMovingPageEventHandler(CscXDocInfo newXDocInfo, int newPageIndex, CscXDocInfo fromXDocInfo, int fromPageIndex, ref bool cancel);

        /// <summary>
        /// defines the event after create document
        /// </summary>
        /// <param name="newXDocInfo">new XDocInfo</param>
        public delegate void AfterCreateDocumentEventHandler(CscXDocInfo newXDocInfo);


        protected CreateDocumentTemplate(string scope, CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) : base(nameof(CreateDocumentTemplate))
        {
            _className = scope + $".{nameof(CreateDocumentTemplate)}";
            // A null project throws ArgumentException rather than ArgumentNullException.
            _cscProject = cscProject ?? throw new ArgumentException($"{nameof(CreateDocumentTemplate)}: project must not be null.");
            _validationStrategy = validationStrategy;
        }


        /// <summary>
        /// Returns false when CanExecute fails or any hook cancels, true once the pages have moved;
        /// createdXDocInfo is assigned as soon as the document is added, before any hook can
        /// cancel.
        /// </summary>
        protected bool Execute(CscXFolder rootXFolder, List<PageDto> pages, ICscScriptBatch scriptBatch, bool validate, ref CscXDocInfo createdXDocInfo)
        {
            if (!CanExecute(rootXFolder, pages, validate))
            {
                return false;
            }

            // pages[0] exists here because CanExecute rejects null and empty lists; the new
            // document goes into the folder of this first page's source.
            CscXDocInfo firstXDocInfo = rootXFolder.GetDocInfoByGlobalIndex(pages[0].Document.GlobalIndex);

            // For example "scan001.tif" becomes "scan001.xdc".
            string newFileName = System.IO.Path.ChangeExtension(pages[0].Filename, "xdc");

            FireCreatingNewXDocumentEvent(CreatingNewXDocument, ref newFileName);

            var newDocument = new Galtarix.Cascade.XDoc.CscXDocumentClass()
            {
                FileName = newFileName
            };

            createdXDocInfo = firstXDocInfo.ParentFolder.DocInfos.AddByXDoc(newDocument);

            // A ref parameter cannot be captured by a lambda, so the removal and hook lambdas
            // below use this local copy.
            var localCreatedXDocInfo = createdXDocInfo;

            // Adding the document shifts the global indexes of documents at or after it, so the
            // page entries are adjusted before the GetDocInfoByGlobalIndex lookups that follow.
            CorrectGlobalDocIndexes(pages, localCreatedXDocInfo);

            int totalPageCount = pages.Count;
            // Handlers and scripts may replace this name; an empty or null result skips both
            // classification steps.
            string suggestedClassName = _cscProject.GetSuggestedClassName();
            bool cancel = false;

            if (BeforeCreateDocument != null)
            {
                // C# subscribers run before the project script; a cancel here means the script is
                // never raised.
                ExecuteWithStartEndDebugLog(() => { BeforeCreateDocument.Invoke(localCreatedXDocInfo, totalPageCount, ref suggestedClassName, ref cancel); }, _className, nameof(Execute), "BeforeCreateDocument event");

                if (cancel)
                {
                    // Removal goes by the new document's current position in its folder and needs
                    // full folder access.
                    rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                    return false;
                }
            }
            try
            {
                // The script runs with folder access denied and may rewrite suggestedClassName and
                // cancel through the ref arguments.
                rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventBeforeCreateDocument(localCreatedXDocInfo, totalPageCount, ref suggestedClassName, ref cancel); });
            }
            catch
            {
                // A failing script leaves no empty document behind.
                rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                throw;
            }

            if (cancel)
            {
                rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                return false;
            }

            if (!string.IsNullOrEmpty(suggestedClassName))
            {
                // The document is classified before the per-page hooks run and again through
                // ClassifyDocumentActionImpl after the move.
                localCreatedXDocInfo.ClassifyTo(_cscProject, suggestedClassName);
            }


            // Every page is offered to the hooks before any page moves, so a cancel at any page
            // leaves the source documents untouched.
            for (int i = 0; i < totalPageCount; i++)
            {
                // Per-iteration copy so each lambda sees its own index rather than the loop
                // variable.
                int localPageIndex = i;
                CscXDocInfo fromXDocInfo = rootXFolder.GetDocInfoByGlobalIndex(pages[i].Document.GlobalIndex);
                if (BeforeCreateDocumentMovingPage != null)
                {
                    // newPageIndex is the position in the list; fromPageIndex is the page's index
                    // within its source document.
                    ExecuteWithStartEndDebugLog(() => { BeforeCreateDocumentMovingPage.Invoke(localCreatedXDocInfo, localPageIndex, fromXDocInfo, pages[localPageIndex].Index, ref cancel); }, _className, nameof(Execute), "BeforeCreateDocumentMovingPage event");
                    if (cancel)
                    {
                        rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                        return false;
                    }
                }

                try
                {
                    // Script failures are turned into a cancel inside
                    // RaiseEventBeforeCreateDocumentMovingPage; the catch still removes the new
                    // document if anything escapes.
                    rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventBeforeCreateDocumentMovingPage(localCreatedXDocInfo, localPageIndex, fromXDocInfo, pages[localPageIndex].Index, ref cancel); });
                }
                catch
                {
                    rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                    throw;
                }

                if (cancel)
                {
                    rootXFolder.ExecuteWithFullFolderAccess(() => { firstXDocInfo.ParentFolder.DocInfos.Remove(localCreatedXDocInfo.IndexInFolder); });
                    return false;
                }
            }

            // Raised once every hook has agreed, just before the first page moves.
            FireClearClipboardEvent(ClearClipboard, Operation.Create, ObjectType.Document);

            try
            {
                // Keyed by global index, so the later validation, rename and save loops visit kept
                // sources in ascending global index order.
                SortedList<int, CscXDocInfo> docsToKeep = new SortedList<int, CscXDocInfo>();
                // Walking back to front and inserting each page at position 0 keeps list order:
                // for pages A, B, C, C goes in first, then B before it, then A, giving A, B, C.
                for (int i = totalPageCount - 1; i >= 0; i--)
                {
                    var oldXDocInfo = rootXFolder.GetDocInfoByGlobalIndex(pages[i].Document.GlobalIndex);

                    // A count of 1 means this move empties the source; since each move lowers the
                    // count, a source with several selected pages qualifies only at its last one.
                    var removeOldDocument = oldXDocInfo.PageCount == 1;
                    if (removeOldDocument)
                    {
                        // Example: a two-page source with both pages selected is added to
                        // docsToKeep when its first page moves (count 2) and taken out again when
                        // the second moves (count 1).
                        if (docsToKeep.ContainsKey(oldXDocInfo.GlobalIndex))
                        {
                            docsToKeep.Remove(oldXDocInfo.GlobalIndex);
                        }
                        // Announced before the move while the source still holds its page; the
                        // delete event follows after the move.
                        FireBeforeRemoveXDocInfoEvent(BeforeRemoveXDocInfo, oldXDocInfo, nameof(Execute));
                    }
                    else if (!docsToKeep.ContainsKey(oldXDocInfo.GlobalIndex))
                    {
                        docsToKeep.Add(oldXDocInfo.GlobalIndex, oldXDocInfo);
                    }

                    // The page index comes from the entry itself; entries are not re-read after
                    // earlier moves from the same source.
                    scriptBatch.MovePageTo2(oldXDocInfo, pages[i].Index, localCreatedXDocInfo, 0);
                    oldXDocInfo.SetModified(true);

                    if (removeOldDocument)
                    {
                        FireDeleteXDocumentEvent(DeleteXDocument, oldXDocInfo.FileName, Operation.Create, BatchOperationInfo.Document, nameof(Execute));
                    }
                }

                // The new document is renamed first, then each kept source in the loop below.
                RequestRenameXDocument(RenameXDocument, DeleteXDocument, localCreatedXDocInfo, Operation.Create, BatchOperationInfo.Document);

                foreach (var doc in docsToKeep)
                {
                    // Validation runs only on sources that keep pages; emptied sources were handed
                    // to the delete event instead.
                    _validationStrategy.Execute(_cscProject, doc.Value);
                    RequestRenameXDocument(RenameXDocument, DeleteXDocument, doc.Value, Operation.Create, BatchOperationInfo.Document);
                }
                if (!string.IsNullOrEmpty(suggestedClassName))
                {
                    // Subclass classification runs with folder access denied, after all pages have
                    // moved.
                    rootXFolder.ExecuteWithFolderAccessDenied(() => { ClassifyDocumentActionImpl(localCreatedXDocInfo, suggestedClassName); });
                }

                if (AfterCreateDocument != null)
                {
                    // C# subscribers are notified before the project script, mirroring the order
                    // of the before-events.
                    ExecuteWithStartEndDebugLog(() => { AfterCreateDocument.Invoke(localCreatedXDocInfo); }, _className, nameof(Execute), "AfterCreateDocument event");
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventAfterCreateDocument(localCreatedXDocInfo); });

                // Kept sources are saved and offered for unloading before the new document and the
                // root folder are saved.
                foreach (var doc in docsToKeep)
                {
                    FireSaveDocumentEvent(SaveXDocument, doc.Value);
                    RequestQueryUnloadDocumentEvent(QueryUnloadXDocument, doc.Value);
                }

                FireSaveDocumentEvent(SaveXDocument, localCreatedXDocInfo);
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
                createdXDocInfo = localCreatedXDocInfo;
            }
            catch (Exception ex)
            {
                // Any failure after the clipboard is cleared goes to ThrowErrorWithLog; the new
                // document is not removed in this phase, so pages moved so far stay where they
                // are.
                ThrowErrorWithLog(ex, _className, nameof(Execute));
            }
            return true;
        }


        /// <summary>
        /// One read-only source, or with checkMasking one source whose extraction class has a
        /// validation form with masked areas, rejects the whole list.
        /// </summary>
        protected bool CanExecute(CscXFolder rootXFolder, List<PageDto> pages, bool checkMasking)
        {
            if (pages == null || (pages.Count == 0))
            {
                return false;
            }

            for (int pageIndex = 0; pageIndex < pages.Count; pageIndex++)
            {
                var page = pages[pageIndex];

                var docInfo = rootXFolder.GetDocInfoByGlobalIndex(page.Document.GlobalIndex);
                if (docInfo.IsPageStructureReadOnly)
                {
                    return false;
                }

                if (checkMasking)
                {
                    // Looked up per page, so several pages of one source repeat the same lookup.
                    var validationForm = _cscProject.GetValidationForm(docInfo.ExtractionClass);
                    if (validationForm != null)
                    {
                        if (validationForm.MaskingSettings.MaskedAreas.Count > 0)
                        {
                            return false;
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Example: if the new document got global index 5, entries whose document had index 5 or 7
        /// now hold 6 or 8, while an entry with 3 is left alone.
        /// </summary>
        private static void CorrectGlobalDocIndexes(List<PageDto> pages, CscXDocInfo localCreatedXDocInfo)
        {
            for (int i = 0; i < pages.Count; i++)
            {
                DocumentDto document = pages[i].Document;
                if (document.GlobalIndex >= localCreatedXDocInfo.GlobalIndex)
                {
                    document.GlobalIndex++;
                    // A rebuilt entry carrying the adjusted document is written back into the
                    // caller's list, so Execute's later lookups see the new index.
                    pages[i] = new PageDto { Index = pages[i].Index, Filename = pages[i].Filename, Document = document };
                }
            }
        }

        /// <summary>
        /// The ref arguments are copied into locals for the lambda and written back once the
        /// wrapped call returns.
        /// </summary>
        private void RaiseEventBeforeCreateDocument(CscXDocInfo pXDocInfo, int totalPageCount, ref string suggestedClassname, ref bool cancel)
        {
            bool localCancel = cancel;
            string localSuggestedClassName = suggestedClassname;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCreateDocument(pXDocInfo, totalPageCount, ref localSuggestedClassName, ref localCancel);
                }
                catch (Exception exception)
                {
                    Logger.BatchLogger.LogError(_className, nameof(RaiseEventBeforeCreateDocument), exception.Message);
                    // Unlike the moving-page hook, a script failure here is not turned into a
                    // cancel; it is rethrown before any page moved, and Execute removes the new
                    // document.
                    throw;
                }
            }, _className, nameof(RaiseEventBeforeCreateDocument), "Project script event: Batch_BeforeCreateDocument");
            // Only reached when the script did not throw; on an exception Execute's catch removes
            // the document.
            cancel = localCancel;
            suggestedClassname = localSuggestedClassName;
        }

        private void RaiseEventBeforeCreateDocumentMovingPage(CscXDocInfo newXDocInfo, int toPageIndex, CscXDocInfo fromXDocInfo, int fromPageIndex, ref bool cancel)
        {
            // Starts from the caller's flag, so a cancel already set by a C# subscriber is carried
            // into the script call.
            bool localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCreateDocumentMovingPage(newXDocInfo, toPageIndex, fromXDocInfo, fromPageIndex, ref localCancel);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, nameof(RaiseEventBeforeCreateDocumentMovingPage));
                    // A failing per-page script counts as a cancel, so Execute removes the new
                    // document and moves no pages.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeCreateDocumentMovingPage), "Project script event: Batch_BeforeCreateDocumentMovingPage");

            cancel = localCancel;
        }

        /// <summary>
        /// Runs after all pages have moved; an exception is passed to HandleExceptionInRaiseEvent,
        /// with no cancel flag to set.
        /// </summary>
        private void RaiseEventAfterCreateDocument(CscXDocInfo newXDocInfo)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterCreateDocument(newXDocInfo);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, nameof(RaiseEventAfterCreateDocument));
                }

            }, _className, nameof(RaiseEventAfterCreateDocument), "Project script event: Batch_AfterCreateDocument");
        }
    }
}
