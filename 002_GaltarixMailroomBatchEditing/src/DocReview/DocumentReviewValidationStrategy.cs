/*
 * Implements the module validation strategy for document review: a document whose extraction class
 * is found in the project is marked invalid with an empty message, and folder and batch validation
 * do nothing.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.DocReview
{
  public class DocumentReviewValidationStrategy : IModuleSpecificValidationStrategy
  {
    public void Execute(ICscProject project, Galtarix.Cascade.XDoc.CscXDocInfo xDocInfo)
    {
      var cscClass = project.ClassByName[xDocInfo.ExtractionClass];
      // When the class lookup yields null, the document is left as it is.
      if (cscClass == null)
      {
        return;
      }
      xDocInfo.MarkDocumentAsInvalid(string.Empty);
    }
    public void ValidateFolderBottomUp(ICscProject cscProject, CscXFolder rootFolder, CscXFolder parentFolder)
    {
    }

    public void ValidateBatch(ICscProject cscProject, CscXFolder rootXFolder)
    {
    }
  }
}
