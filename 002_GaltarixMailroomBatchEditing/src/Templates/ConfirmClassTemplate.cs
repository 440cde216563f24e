/*
 * Confirms a document's class through an abstract ConfirmClassActionImpl, using the same event
 * order as the class-change flow. BeforeClassConfirmed handlers and the project's before-confirm
 * script may cancel. Neither can alter the suggested class name, which is passed by value. After
 * the confirmation, AfterClassConfirmed, the after-confirm script event and the document and
 * root-folder save events run in turn. Unlike the change flow, this flow does not check the name
 * for emptiness or against the project's classes.
 */
using System;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using Galtarix.Cascade.Extensions;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    public abstract class ConfirmClassTemplate : BatchEditingBase
    {
        public delegate void BeforeConfirmClassEventHandler(
            CscXDocInfo xDocInfo, string newClassName, ref bool cancel);
        public delegate void AfterConfirmClassEventHandler(CscXDocInfo xDocInfo);

        public event BeforeConfirmClassEventHandler BeforeClassConfirmed;
        public event AfterConfirmClassEventHandler AfterClassConfirmed;

        public event SaveXDocumentEventHandler SaveXDocument;

        public event SaveRootXFolderEventHandler SaveRootXFolder;

        /// <summary>
        /// Raises the confirm script events; the constructor rejects null.
        /// </summary>
        private readonly ICscProject _cscProject;
        private readonly string _className;

        protected ConfirmClassTemplate(string scope, ICscProject cscProject): base("ConfirmClassTemplate")
        {
            _className = scope + ".ConfirmClassTemplate";
            _cscProject = cscProject ?? throw new ArgumentException(
                "ChangeClassTemplate: project must not be null.");
        }

        public bool Execute(CscXDocInfo xDocInfo, string suggestedClassname)
        {
            bool cancel = false;
            if (BeforeClassConfirmed != null)
            {
                BeforeClassConfirmed(xDocInfo, suggestedClassname, ref cancel);
                if (cancel)
                {
                    return false;
                }
            }
            var rootXFolder = xDocInfo.GetRootFolder();

            // Reached only when no handler cancelled, so cancel is false going in and afterwards
            // reflects the script alone.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeConfirmClass(xDocInfo, suggestedClassname, ref cancel));
            if (cancel)
            {
                return false;
            }

            try
            {
                var msg = "ConfirmClass with classname as: " + suggestedClassname;
                // The debug entries carry the class name being confirmed as their message.
                ExecuteWithStartEndDebugLog(() =>
                {
                    rootXFolder.ExecuteWithFolderAccessDenied(() => ConfirmClassActionImpl(xDocInfo, suggestedClassname));
                }, _className, "Execute", msg);
                AfterClassConfirmed?.Invoke(xDocInfo);
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterConfirmClass(xDocInfo));
                FireSaveDocumentEvent(SaveXDocument, xDocInfo);
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // ThrowErrorWithLog rethrows, so a failure anywhere in the try, including in a
                // script event, ends Execute without returning true and skips the remaining saves.
                ThrowErrorWithLog(ex, _className, "Execute");
            }
            return true;
        }
        public abstract void ConfirmClassActionImpl(CscXDocInfo xDocInfo, string className);

        /// <summary>
        /// The ref cancel is copied to a local because the logging lambda cannot capture a ref
        /// parameter; the script's value is copied back afterwards.
        /// </summary>
        private void RaiseEventBeforeConfirmClass(CscXDocInfo pXDocInfo, string suggestedClassname, ref bool cancel)
        {
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeConfirmClass((Galtarix.Cascade.Project.CscXDocInfo)pXDocInfo, suggestedClassname, ref localCancel);
                }
                catch (Exception ex)
                {
                    BatchLogger.LogError(_className, "RaiseEventBeforeConfirmClass", ex.Message, MethodStartEnd.None);
                    throw;
                }
            }, _className, "RaiseEventBeforeConfirmClass", string.Empty);
            cancel = localCancel;
        }

        /// <summary>
        /// Script exceptions are logged and rethrown into Execute's catch.
        /// </summary>
        void RaiseEventAfterConfirmClass(CscXDocInfo pXDocInfo)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterConfirmClass((Galtarix.Cascade.Project.CscXDocInfo)pXDocInfo);
                }
                catch (Exception ex)
                {
                    BatchLogger.LogError(_className, "RaiseEventAfterConfirmClass", ex.Message, MethodStartEnd.None);
                    throw;
                }
            }, _className, "RaiseEventAfterConfirmClass", string.Empty);
        }
    }
}
