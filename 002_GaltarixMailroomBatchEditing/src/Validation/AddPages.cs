/*
 * Validation-module page adding. The template does all the work; this class only supplies the
 * "Validation" label, the project, validation switched on and the strategy.
 */
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.Templates;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class AddPages : AddPagesTemplate
   {
      private const
         bool VALIDATE = true;

      private const
         bool EXECUTE_CHECK_FOR_MASKING = true;

      private readonly
         ICscScriptBatch
            _cscScriptBatch;


      public AddPages
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, VALIDATE, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }
   }
}
