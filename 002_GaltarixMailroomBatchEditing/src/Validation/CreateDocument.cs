/*
 * Builds a new document in the validation module from a list of pages. It passes the script batch
 * and the masking check to the template, and the ref parameter lets the template hand back the
 * created document.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using System.Collections.Generic;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class CreateDocument : CreateDocumentTemplate
   {
      private const
         bool EXECUTE_CHECK_FOR_MASKING = true;

      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public CreateDocument(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public bool
         Execute
            (CscXFolder rootXFolder, List<PageDto> pages, ref CscXDocInfo createdXDocInfo)
      {
         // Execute and CanExecute both pass EXECUTE_CHECK_FOR_MASKING, so the check and the actual
         // run apply the same masking rule.
         return Execute(rootXFolder, pages, _cscScriptBatch, EXECUTE_CHECK_FOR_MASKING, ref createdXDocInfo);
      }

      public bool
         CanExecute
            (CscXFolder rootXFolder, List<PageDto> pages)
      {
         return CanExecute(rootXFolder, pages, EXECUTE_CHECK_FOR_MASKING);
      }

      public override void ClassifyDocumentActionImpl(CscXDocInfo xDocInfo, string className)
      {
         // Classification of the new document goes through ChangeClassValidation, the same call
         // the other validation operations use.
         _cscScriptBatch.ChangeClassValidation((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, className);
      }
   }
}
