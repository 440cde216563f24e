/*
 * Moves a document to a position in a folder in the validation module. The public Execute adds the
 * script batch so the template can perform the move with it.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MoveDocument : MoveDocumentTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public MoveDocument(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }


      public bool
         Execute
            (CscXDocInfo xDocInfo, CscXFolder toXFolder, int toDocIndexInFolder)
      {
         return Execute(xDocInfo, toXFolder, toDocIndexInFolder, _cscScriptBatch);
      }
   }
}
