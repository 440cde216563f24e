/*
 * Validation-scoped document split that hands both the split and the reclassification of a
 * document to the project's script batch, casting XDoc types to their Project counterparts.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
  public class SplitDocument : SplitDocumentTemplate
  {
    private const bool EXECUTE_VALIDATION = true;
    private const bool EXECUTE_CHECK_FOR_MASKING = true;
    private readonly ICscScriptBatch _cscScriptBatch;

    public SplitDocument(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("Validation", cscProject, EXECUTE_VALIDATION, validationStrategy)
    {
      _cscScriptBatch = cscProject.GetScriptBatch();
    }

    public override void SplitDocumentImpl(CscXDocInfo xDocInfo, int splitBeforePageIndex)
    {
      // The caller's index names the first page of the new document, while the batch call takes
      // the last page kept, so one is subtracted: splitBeforePageIndex 3 becomes
      // SplitDocumentAfterPage(..., 2).
      _cscScriptBatch.SplitDocumentAfterPage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, splitBeforePageIndex - 1);
    }

    public override void ClassifyDocumentImpl(CscXDocInfo docInfo, string className)
    {
      // Reuses the script batch fetched once in the constructor.
      _cscScriptBatch.ChangeClassValidation((Galtarix.Cascade.Project.CscXDocInfo)docInfo, className);
    }
  }
}
