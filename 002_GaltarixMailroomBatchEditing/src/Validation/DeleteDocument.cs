/*
 * Deletes a document in the validation module; the template decides when to call
 * DeleteDocumentActionImpl.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class DeleteDocument : DeleteDocumentTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public DeleteDocument
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public override
         void DeleteDocumentActionImpl
            (CscXDocInfo xDocInfo)
      {
         // The batch deletes by position, meaning the parent folder plus the index within it, so
         // xDocInfo must still describe the document's current place.
         _cscScriptBatch.DeleteDocument((Galtarix.Cascade.Project.CscXFolder)xDocInfo.ParentFolder, xDocInfo.IndexInFolder);
      }
   }
}
