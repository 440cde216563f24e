/*
 * Merges two documents in the validation module. CanExecute fixes the template's extra flag to
 * true, and the merge itself is carried out by the script batch.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MergeDocuments : MergeDocumentsTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public MergeDocuments(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public bool CanExecute(CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo)
      {
         return CanExecute(firstXDocInfo, secondXDocInfo, true);
      }

      public override void MergeDocumentActionImpl
         (CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo)
      {
         // Both infos are cast to the Project type before the call; one that is not that type
         // throws InvalidCastException before anything is merged.
         _cscScriptBatch.MergeDocuments((Galtarix.Cascade.Project.CscXDocInfo)firstXDocInfo, (Galtarix.Cascade.Project.CscXDocInfo)secondXDocInfo);
      }
   }
}
