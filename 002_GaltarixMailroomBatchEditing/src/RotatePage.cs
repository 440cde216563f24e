/*
 * Rotates one page through RotatePageTemplate, using a helper that skips module validation and
 * never refuses the operation.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing
{
    public class RotatePage
    {
        public static bool Execute(CscProject cscProject, CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation, bool executeScriptEvents)
        {
            var helper = new RotatePageHelper(cscProject, executeScriptEvents);

            helper.Execute(xDocInfo, pageIndex, rotation);

            // Whatever helper.Execute does, callers always get true back; errors reach them only
            // as exceptions.
            return true;
        }

        protected class RotatePageHelper : RotatePageTemplate
        {
            public RotatePageHelper(CscProject cscProject, bool executeScriptEvents)
                : base("RotatePageHelper", cscProject, executeScriptEvents, new DummyValidationStrategy())
            {

            }

            /// <summary>
            /// Always permits rotation and returns an empty message, whatever document is passed.
            /// </summary>
            public override bool CanExecuteImpl(out string message, CscXDocInfo xDocInfo = null)
            {
                message = string.Empty;
                return true;
            }
        }
    }
}
