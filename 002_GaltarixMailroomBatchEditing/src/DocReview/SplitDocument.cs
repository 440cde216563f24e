/*
 * Adapts the split-document template to the DocumentReview module by forwarding splits and
 * reclassification to the project's script batch, with validation and masking checks off.
 */
using System.Diagnostics.CodeAnalysis;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;

namespace Galtarix.Mailroom.BatchEditing.DocReview
{
  public class SplitDocument : SplitDocumentTemplate
  {
    private const bool EXECUTE_VALIDATION = false;
    private const bool EXECUTE_CHECK_FOR_MASKING = false;
    private readonly ICscScriptBatch _cscScriptBatch;
    public SplitDocument(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("DocumentReview", cscProject, EXECUTE_VALIDATION, validationStrategy)
    {
      _cscScriptBatch = cscProject.GetScriptBatch();
    }
    public override void SplitDocumentImpl(Galtarix.Cascade.XDoc.CscXDocInfo xDocInfo, int splitBeforePageIndex)
    {
      // The template passes the first page of the new part, so subtracting one gives the last page
      // kept; for example, splitting before page 3 splits after page 2.
      _cscScriptBatch.SplitDocumentAfterPage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, splitBeforePageIndex - 1);
    }

    public override void ClassifyDocumentImpl(Galtarix.Cascade.XDoc.CscXDocInfo docInfo, string className)
    {
      _cscScriptBatch.ChangeClassDocReview((Galtarix.Cascade.Project.CscXDocInfo)docInfo, className, EXECUTE_CHECK_FOR_MASKING, EXECUTE_VALIDATION);
    }
  }
}
