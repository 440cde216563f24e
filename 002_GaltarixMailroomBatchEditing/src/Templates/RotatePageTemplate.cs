using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using System;
using Galtarix.Cascade.Extensions;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Provides the base batch rotate page template.
    /// </summary>
    public abstract class RotatePageTemplate : BatchEditingBase
    {
        #region Delegates

        /// <summary>
        /// Defines the <see cref="BeforeRotatePage"/> event handler.
        /// </summary>
        public delegate void BeforeRotatePageEventHandler(CscXDocInfo xDocInfo, int pageIndex, CscRotationInfo rotationInfo, ref bool cancel);

        /// <summary>
        /// Defines the <see cref="AfterRotatePage"/> event handler.
        /// </summary>
        public delegate void AfterRotatePageEventHandler(CscXDocInfo xDocInfo, int pageIndex, CscRotationInfo rotationInfo);

        #endregion Delegates

        #region Events

        /// <summary>
        /// The BeforeRotatePage event of the document operation templates.
        /// </summary>
        public event BeforeRotatePageEventHandler BeforeRotatePage;

        /// <summary>
        /// The AfterRotatePage event of the document operation templates.
        /// </summary>
        public event AfterRotatePageEventHandler AfterRotatePage;

        /// <summary>
        /// The ShowErrorMessageToUser event of the document operation templates.
        /// </summary>
        public new event ShowErrorMessageToUserEventHandler ShowErrorMessageToUser;

        /// <summary>
        /// The SaveXDocument event of the document operation templates.
        /// </summary>
        public new event SaveXDocumentEventHandler SaveXDocument;

        #endregion Events

        #region Fields

        private readonly CscProject _cscProject;
        private readonly string _className;
        /// <summary>
        /// When false, the Batch_BeforeRotatePage and Batch_AfterRotatePage project script events
        /// are never raised; only the local handlers run.
        /// </summary>
        private readonly bool _executeScriptEvents;

        private readonly IModuleSpecificValidationStrategy _validationStrategy;

        #endregion Fields

        #region Public Methods and Operators

        /// <summary>
        /// Checks if a document is a pdf and this page can be rotated.
        /// </summary>
        /// <param name="message">
        /// Possible message to the user about why page cannot be rotated.
        /// </param>
        /// <param name="xDocInfo">
        /// Document to rotate.
        /// </param>
        /// <returns>
        /// Returns <c>true</c> if document can be rotated, <c>false</c> otherwise.
        /// </returns>
        public abstract bool CanExecuteImpl(out string message, CscXDocInfo xDocInfo);

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="RotatePageTemplate"/> class.
        /// </summary>
        /// <param name="scope">
        /// Name of the module which calls the batch editing.
        /// </param>
        /// <param name="cscProject">
        /// Necessary to run events.
        /// </param>
        /// <param name="executeScriptEvents">
        /// If true before rotate page and after rotate page with scripting project events are called.
        /// </param>
        /// <param name="validationStrategy">
        /// The strategy for validate after function call in batch editing.
        /// </param>
        protected RotatePageTemplate(string scope, CscProject cscProject, bool executeScriptEvents, IModuleSpecificValidationStrategy validationStrategy)
            : base(scope)
        {
            _className = scope + ".RotatePageTemplate";
            _cscProject = cscProject ?? throw new ArgumentException("RotatePageTemplate: project must not be null.");
            _executeScriptEvents = executeScriptEvents;
            _validationStrategy = validationStrategy;
        }

        #endregion

        #region Public Methods and Operators

        /// <summary>
        /// Sets whether to throw an exception when there is a problem in scripts.
        /// </summary>
        public bool ThrowScriptException
        {
            set { base.ThrowScriptException = value; }
        }

        /// <summary>
        /// Rotate the page of a xdoc file with a certain angle.
        /// </summary>
        /// <param name="xDocInfo">
        /// Document of the page to rotate.
        /// </param>
        /// <param name="pageIndex">
        /// Page to rotate.
        /// </param>
        /// <param name="rotation">
        /// The rotation angle.
        /// </param>
        /// <returns>
        /// The <see cref="bool"/>.
        /// </returns>
        public bool Execute(
            CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation)
        {
            int pageCount = xDocInfo.PageCount;
            // An index out of range throws here instead of returning false, and this happens
            // before CanExecuteImpl is asked.
            if (pageCount <= pageIndex || pageIndex < 0)
            {
                throw new Exception("No rotation applied, pageIndex out of bounds.");
            }

            string message;
            // A refusal is reported to the user through ShowErrorMessageToUser using the message
            // from the subclass; BeforeRotatePage and the script events are then not raised.
            if (!CanExecuteImpl(out message, xDocInfo))
            {
                ShowErrorMessageToUser?.Invoke(message);
                return false;
            }
            var cancel = false;

            if (BeforeRotatePage != null)
            {
                // The rotation value is passed to handlers that take CscRotationInfo.
                ExecuteWithStartEndDebugLog(() => BeforeRotatePage.Invoke(xDocInfo, pageIndex, rotation, ref cancel), _className, "Execute", "BeforeRotatePage event");
                if (cancel)
                {
                    return false;
                }
            }

            var rootXFolder = xDocInfo.GetRootFolder();

            if (_executeScriptEvents)
            {
                // The script event runs while folder access is denied. A cancel already set by the
                // local handlers returns before this point, so the script is only asked when they
                // allowed the rotation.
                rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeRotatePage(xDocInfo, pageIndex, rotation, ref cancel));
                if (cancel)
                {
                    return false;
                }
            }
            
            string actionMessage = string.Empty;
            // The rotation itself is outside the try block, so its exceptions go straight to the
            // caller without ThrowErrorWithLog.
            ExecuteWithStartEndDebugLog(() =>
            {
                rootXFolder.ExecuteWithFullFolderAccess(() =>
                {
                    actionMessage = $"Page rotated at position {pageIndex}.";
                    _cscProject.GetScriptBatch().RotatePage(xDocInfo, rotation, pageIndex);
                });
            }, _className, "Execute", "RotatePage");

            try
            {
                // The document is validated before any after-handlers run, so those handlers see
                // the validated state.
                _validationStrategy.Execute(_cscProject, xDocInfo);
                AfterRotatePage?.Invoke(xDocInfo, pageIndex, rotation);

                if (_executeScriptEvents)
                {
                    rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterRotatePage(xDocInfo, pageIndex, rotation));
                }

                FireSaveDocumentEvent(SaveXDocument, xDocInfo);
            }
            catch (Exception exception)
            {
                ThrowErrorWithLog(exception, _className, "Execute");
            }

            return true;
        }

        #endregion

        #region Events

        /// <summary>
        /// Raise the 'Batch_BeforeRotatePage' project script event.
        /// </summary>
        /// <param name="xDocInfo">
        /// XDocInfo to which the rotation is applied.
        /// </param>
        /// <param name="pageIndex">
        /// The page index of the page to rotate.
        /// </param>
        /// <param name="rotation">
        /// The rotation angle.
        /// </param>
        /// <param name="cancel">
        /// Indicates whether the operation should be canceled.
        /// </param>
        private void RaiseEventBeforeRotatePage(CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation, ref bool cancel)
        {
            bool localCancel = cancel;
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                   _cscProject.RaiseEventBeforeRotatePage(xDocInfo, pageIndex, rotation, ref localCancel);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, "RaiseEventBeforeRotatePage");
                    // A failing Batch_BeforeRotatePage script cancels the rotation.
                    localCancel = true;
                }
            }, _className, "RaiseEventBeforeRotatePage", "Project script event: Batch_BeforeRotatePage");

            cancel = localCancel;
        }

        /// <summary>
        /// Raise the 'Batch_AfterRotatePage' project script event.
        /// </summary>
        /// <param name="xDocInfo">
        /// XDocInfo to which the rotation is applied.
        /// </param>
        /// <param name="pageIndex">
        /// The page index of the rotated page.
        /// </param>
        /// <param name="rotation">
        /// The rotation angle.
        /// </param>
        private void RaiseEventAfterRotatePage(CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation)
        {
            ExecuteWithStartEndDebugLog(() =>
            {
                try
                {
                    _cscProject.RaiseEventAfterRotatePage(xDocInfo, pageIndex, rotation);
                }
                catch (Exception exception)
                {
                    HandleExceptionInRaiseEvent(exception, _className, "RaiseEventAfterRotatePage");
                }
            }, _className, "RaiseEventAfterRotatePage", "Project script event: Batch_AfterRotatePage");
        }

        #endregion Events
    }
}
