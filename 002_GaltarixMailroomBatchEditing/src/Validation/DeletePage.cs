/*
 * Deletes a page in the validation module. The masking check is switched on for the template, and
 * the deletion itself goes to the script batch.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class DeletePage : DeletePageTemplate
   {
      private const
         bool EXECUTE_CHECK_FOR_MASKING = true;

      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public DeletePage(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, EXECUTE_CHECK_FOR_MASKING, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public override
         void DeletePageImpl
            (CscXDocInfo xDocInfo, int pageIndex)
      {
         // The page index is used exactly as the template supplies it; nothing is adjusted here.
         _cscScriptBatch.DeletePage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, pageIndex);
      }
   }
}
