using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using System;
using System.Collections.Generic;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    public abstract class CreateFolderTemplate : BatchEditingBase
    {
        private readonly ICscProject _cscProject;
        private readonly string _className;
        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        /// <summary>
        /// Event to handle the before create folder
        /// </summary>
        /// <param name="newXFolder">XFolder for folder just created</param>
        /// <param name="totalDocumentCount">number of XDocInfo objects parameter passed to the method with list of XDocInfos</param>
        /// <param name="cancel">flag that used for cancel the event</param>
        public delegate void BeforeCreateFolderEventHandler(CscXFolder newXFolder, int totalDocumentCount, ref bool cancel);

        /// <summary>
        /// Event to handle the before create folder while moving document
        /// Sample XDocInfo object parameter passed to the method with list of XDocInfos 
        /// </summary>
        /// <param name="xDocInfo">XDocInfo</param>
        /// <param name="targetXFolder">XFolder for folder which is target place for moving</param>
        /// <param name="targetIndex">location place in the targetXFolder's XDocInfos list where list of argument XDocInfos was inserted</param>
        /// <param name="sourceXFolder">XFolder for folder which is source place for getting the XDocInfos object</param>
        /// <param name="sourceIndex">index in the sourceXFolder's XDocInfos list</param>
        /// <param name="cancel">flag that used for cancel the event</param>
        public delegate void BeforeCreateFolderMovingDocumentEventHandler(CscXDocInfo xDocInfo, CscXFolder targetXFolder, int targetIndex, CscXFolder sourceXFolder, int sourceIndex, ref bool cancel);

        /// <summary>
        /// Event to handle the after the create folder
        /// XFolder for folder just created
        /// </summary>
        /// <param name="newXFolder">XFolder for folder just created</param>
        public delegate void AfterCreateFolderEventHandler(CscXFolder newXFolder);

        /// <summary>
        /// Event to handle the before create folder
        /// </summary>
        public event BeforeCreateFolderEventHandler BeforeCreateFolder;

        /// <summary>
        /// Event to handle the before create folder while moving document
        /// </summary>
        public event BeforeCreateFolderMovingDocumentEventHandler BeforeCreateFolderMovingDocument;

        /// <summary>
        /// Event to handle the after the create folder
        /// </summary>
        public event AfterCreateFolderEventHandler AfterCreateFolder;

        public event ClearClipboardEventHandler ClearClipboard;
        public event SaveRootXFolderEventHandler SaveRootXFolder;

        protected CreateFolderTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) : base(nameof(CreateFolderTemplate))
        {
            _className = scope + $".{nameof(CreateFolderTemplate)}";
            _cscProject = cscProject ?? throw new ArgumentException($"{nameof(CreateFolderTemplate)}: project must not be null.");
            _validationStrategy = validationStrategy;
        }

        public bool ThrowScriptException
        {
            set { base.ThrowScriptException = value; }
        }

        /// <summary>
        /// Picks the folder whose access rules apply: the shared parent when all documents are in
        /// one folder, else the root folder. Throws on an empty list; use the overload without a
        /// list to create an empty folder.
        /// </summary>
        protected bool Execute(IList<CscXDocInfo> xDocInfos, ICscScriptBatch scriptBatch, out int newFolderGlobalIndex)
        {
            if (xDocInfos.Count == 0)
            {
                throw new ArgumentException("XDocInfo list must not be empty.");
            }

            CscXFolder rootXFolder = xDocInfos[0].ParentFolder;

            // Comparing neighbours is enough; any one difference means the parents are not all the
            // same.
            for (int i = 0; i < xDocInfos.Count - 1; i++)
            {
                if (xDocInfos[i].ParentFolder.GlobalIndex != xDocInfos[i + 1].ParentFolder.GlobalIndex)
                {
                    // We need a common parent folder, to whom we have sufficient access rights
                    rootXFolder = xDocInfos[i].GetRootFolder();
                    break;
                }
            }

            return Execute(rootXFolder, xDocInfos, scriptBatch, out newFolderGlobalIndex);
        }

        protected bool Execute(CscXFolder parentXFolder, ICscScriptBatch scriptBatch, out int newFolderGlobalIndex)
        {
            return Execute(parentXFolder, new List<CscXDocInfo>(), scriptBatch, out newFolderGlobalIndex);
        }

        internal bool Execute(CscXFolder parentXFolder, IList<CscXDocInfo> xDocInfos, ICscScriptBatch scriptBatch, out int newFolderGlobalIndex)
        {
            // Stays -1 whenever the folder is not created.
            newFolderGlobalIndex = -1;
            // The folder exists only in memory until AddFolder, so a refusal needs no undo.
            var newXFolder = new CscXFolderClass();

            bool cancel = false;

            if (BeforeCreateFolder != null)
            {
                ExecuteWithStartEndDebugLog(() => { BeforeCreateFolder.Invoke(newXFolder, xDocInfos.Count, ref cancel); }, _className, nameof(Execute), "BeforeCreateFolder event");
                if (cancel)
                {
                    return false;
                }
            }

            CscXFolder rootXFolder = parentXFolder.GetRootFolder();

            rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventBeforeCreateFolder(newXFolder, xDocInfos.Count, ref cancel); });

            if (cancel)
            {
                return false;
            }

            for (int i = 0; i < xDocInfos.Count; i++)
            {
                int localDocumentIndex = i;
                var xDocInfo = xDocInfos[localDocumentIndex];
                if (BeforeCreateFolderMovingDocument != null)
                {
                    // Unlike the other handler calls this one is not wrapped in debug logging. The
                    // target index is the position in the list, not in the folder.
                    BeforeCreateFolderMovingDocument.Invoke(xDocInfo, newXFolder, localDocumentIndex, xDocInfo.ParentFolder, xDocInfo.IndexInFolder, ref cancel);
                    if (cancel)
                    {
                        return false;
                    }
                }

                rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventBeforeCreateFolderMovingDocument(xDocInfo, newXFolder, localDocumentIndex, xDocInfo.ParentFolder, xDocInfo.IndexInFolder, ref cancel); });

                if (cancel)
                {
                    return false;
                }
            }

            FireClearClipboardEvent(ClearClipboard, Operation.Create, ObjectType.Folder);

            // Consent must be complete before this point; nothing below is undone.
            scriptBatch.AddFolder(parentXFolder, newXFolder);

            var addedFolder = rootXFolder.GetFolderByGlobalIndex(newXFolder.GlobalIndex);
            // Looked up through the root folder so field initialisation works on the folder as
            // added to the tree.
            _cscProject.InitializeFolderFieldsRecursive(addedFolder);

            newFolderGlobalIndex = newXFolder.GlobalIndex;

            int targetDocIndex = 0;
            foreach (var xDocInfo in xDocInfos)
            {
                // Each document goes to its position in the list, the target index that the
                // before-events announced. The source index is read at move time, after earlier
                // moves may have shifted it.
                scriptBatch.MoveDocumentTo(xDocInfo.ParentFolder, xDocInfo.IndexInFolder, newXFolder, targetDocIndex++);
            }

            _validationStrategy.ValidateFolderBottomUp(_cscProject, rootXFolder, newXFolder);

            if (AfterCreateFolder != null)
            {
                ExecuteWithStartEndDebugLog(() => { AfterCreateFolder.Invoke(newXFolder); }, _className, nameof(Execute), "AfterCreateFolder event");
            }

            rootXFolder.ExecuteWithFolderAccessDenied(() => { RaiseEventAfterCreateFolder(newXFolder); });

            SaveRootXFolder?.Invoke(rootXFolder);
            return true;
        }

        private void RaiseEventBeforeCreateFolder(CscXFolder newXFolder, int totalDocumentCount, ref bool cancel)
        {
            bool localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCreateFolder(newXFolder, totalDocumentCount, ref localCancel);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, nameof(RaiseEventBeforeCreateFolder));
                    // A failing script counts as a refusal, before anything was changed.
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeCreateFolder), "Project script event: Batch_BeforeCreateFolder");

            cancel = localCancel;
        }

        private void RaiseEventBeforeCreateFolderMovingDocument(CscXDocInfo xDocInfo, CscXFolder newXFolder, int targetDocIndex, CscXFolder sourceXFolder, int sourceDocIndex, ref bool cancel)
        {
            bool localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeCreateFolderMovingDocument(xDocInfo, newXFolder, targetDocIndex, sourceXFolder, sourceDocIndex, ref localCancel);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, nameof(RaiseEventBeforeCreateFolderMovingDocument));
                    localCancel = true;
                }
            }, _className, nameof(RaiseEventBeforeCreateFolderMovingDocument), "Project script event: Batch_BeforeCreateFolderMovingDocument");
            cancel = localCancel;
        }

        private void RaiseEventAfterCreateFolder(CscXFolder newXFolder)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterCreateFolder(newXFolder);
                }
                catch (Exception exception)
                {
                    Logger.BatchLogger.LogError(_className, nameof(RaiseEventAfterCreateFolder), exception.Message);
                    // Rethrown after logging; the folder and moved documents stay in place.
                    throw;
                }
            }, _className, nameof(RaiseEventAfterCreateFolder), "Project script event: Batch_AfterCreateFolder");
        }
    }
}
