/*
 * Chooses the validation strategy that matches the project's script execution mode and module
 * type.
 */
using System.ComponentModel;
using Galtarix.Cascade.Project;
using Galtarix.Mailroom.BatchEditing.DocReview;
using Galtarix.Mailroom.BatchEditing.Validation;


namespace Galtarix.Mailroom.BatchEditing
{
   public static class ModuleValidatorFactory
   {
      public static
         IModuleSpecificValidationStrategy Create(CscProject project)
      {
         // In validation mode, a module type other than rich or thin client falls through to the
         // DocReview check and then to the exception.
         if(project.ScriptExecutionMode == CscScriptExecutionMode.CscScriptExecutionMode_Validation)
         {
            if(project.ScriptExecutionModuleType == CscScriptExecutionModuleType.CscScriptExecutionModuleType_RichClient)
               return new RichClientValidationStrategy();

            if(project.ScriptExecutionModuleType == CscScriptExecutionModuleType.CscScriptExecutionModuleType_ThinClient)
               return new ThinClientValidationStrategy();
         }

         if(project.ScriptExecutionMode == CscScriptExecutionMode.CscScriptExecutionMode_DocReview)
            return new DocumentReviewValidationStrategy();

         // Any other mode, or an unmatched module type in validation mode, throws instead of
         // returning null.
         throw new InvalidEnumArgumentException();
      }
   }
}
