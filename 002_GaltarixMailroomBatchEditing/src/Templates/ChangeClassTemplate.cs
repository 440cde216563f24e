/*
 * Changes a document's extraction class through an abstract ChangeClassActionImpl, with host
 * events and project script events around it in a fixed order. Execute first drops a change to the
 * current class. It then lets BeforeClassChanged handlers and the project's
 * Batch_BeforeChangeClass script rename the target or cancel. Only a non-empty name that differs
 * from the current class and exists in the project goes on to the change itself. The change is
 * followed by AfterClassChanged, the after-change script event, and the save events for the
 * document and its root folder. Execute returns true only when the change ran; any exception in
 * that stage is logged and rethrown.
 */
using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;


namespace Galtarix.Mailroom.BatchEditing.Templates
{
    public abstract class ChangeClassTemplate : BatchEditingBase
    {
        public delegate void BeforeClassChangedEventHandler(
            CscXDocInfo xDocInfo, ref string newClassName, ref bool cancel);

        public delegate void AfterClassChangedEventHandler(
            CscXDocInfo xDocInfo, string originalClassName);

        public event BeforeClassChangedEventHandler BeforeClassChanged;

        public event AfterClassChangedEventHandler AfterClassChanged;

        public event SaveXDocumentEventHandler SaveXDocument;

        public event SaveRootXFolderEventHandler SaveRootXFolder;

        /// <summary>
        /// Checks that the target class exists and raises the script events; the constructor
        /// rejects null.
        /// </summary>
        private readonly ICscProject _cscProject;
        private readonly string _className;

        /// <summary>
        /// The base gets the fixed scope "ChangeClassTemplate", while _className uses the caller's
        /// scope; for example, scope Mailroom gives Mailroom.ChangeClassTemplate.
        /// </summary>
        protected ChangeClassTemplate(string scope, ICscProject cscProject)
                : base("ChangeClassTemplate")
        {
            _className = scope + ".ChangeClassTemplate";
            _cscProject = cscProject ?? throw new ArgumentException(
                "ChangeClassTemplate: project must not be null.");
        }

        public bool Execute(
        CscXDocInfo xDocInfo, string newClassName, bool isClassSuggested, bool isClassConfident)
        {
            //Bug 232377 - Using this template it is still possible to change the class to the existing
            //			   class and it will result re-setting ClassScripts that already created.
            //  Hence, it is necessary to check the class name.
            if (newClassName == xDocInfo.ExtractionClass)
            {
                return false;
            }
            bool cancel = false;

            // Handlers may replace newClassName by reference, and the project script and the
            // checks below then see the replaced name.
            if (BeforeClassChanged != null)
            {
                BeforeClassChanged(xDocInfo, ref newClassName, ref cancel);
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xDocInfo.GetRootFolder();

            // cancel is passed on so the script can also cancel. It is false here because a
            // handler that cancelled has already returned.
            rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeChangeClass(xDocInfo, ref newClassName, ref cancel));

            if (cancel)
            {
                return false;
            }

            // An empty name, the document's own class (a handler or the script may have renamed
            // it to that) or one with no class in the project returns false with nothing changed.
            if (string.IsNullOrEmpty(newClassName) ||
                newClassName == xDocInfo.ExtractionClass ||
                _cscProject.get_ClassByName(newClassName) == null)
            {
                return false;
            }

            try
            {
                // Read before the change so the after-change events can report the class the
                // document had before.
                var originalClassName = xDocInfo.ExtractionClass;
                rootXFolder.ExecuteWithFolderAccessDenied(() => ChangeClassActionImpl(xDocInfo, newClassName, isClassSuggested, isClassConfident));
                AfterClassChanged?.Invoke(xDocInfo, originalClassName);

                rootXFolder.ExecuteWithFolderAccessDenied(()=> RaiseEventAfterChangeClass(xDocInfo, originalClassName));

                FireSaveDocumentEvent(SaveXDocument, xDocInfo);
                FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
            }
            catch (Exception ex)
            {
                // ThrowErrorWithLog always rethrows, so true is returned only when every step in
                // the try completed.
                ThrowErrorWithLog(ex, _className, "Execute");
            }
            return true;
        }
        public abstract void ChangeClassActionImpl(CscXDocInfo xDocInfo, string newClassName, bool isSuggestedClass, bool isConfidentClass);

        /// <summary>
        /// Lambdas cannot capture ref parameters, so newClassName and cancel are copied to locals,
        /// passed by ref to the project script, and copied back after it returns. A script
        /// exception is logged and rethrown, so Execute stops before the change.
        /// </summary>
        public void RaiseEventBeforeChangeClass(CscXDocInfo pXDocInfo, ref string newClassName, ref bool cancel)
        {
            var localNewClassName = newClassName;
            var localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventBeforeChangeClass((Galtarix.Cascade.Project.CscXDocInfo)pXDocInfo, ref localNewClassName, ref localCancel);
                }
                catch (Exception ex)
                {
                    BatchLogger.LogError(_className, "RaiseEventBeforeChangeClass", ex.Message, MethodStartEnd.None);
                    throw;
                }
            }, _className, "RaiseEventBeforeChangeClass", "Project script event: Batch_BeforeChangeClass");
            newClassName = localNewClassName;
            cancel = localCancel;
        }

        /// <summary>
        /// A script exception here is logged and rethrown. By then the class has already changed
        /// and AfterClassChanged has run, but the save events are skipped.
        /// </summary>
        void RaiseEventAfterChangeClass(CscXDocInfo pXDocInfo, string originalClassName)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterChangeClass((Galtarix.Cascade.Project.CscXDocInfo)pXDocInfo, originalClassName);
                }
                catch (Exception ex)
                {
                    BatchLogger.LogError(_className, "RaiseEventAfterChangeClass", ex.Message, MethodStartEnd.None);
                    throw;
                }
            }, _className, "RaiseEventAfterChangeClass", "Project script event: Batch_AfterChangeClass");
        }
    }
}
