/*
 * Validation strategy that checks a document against its extraction class, then validates its
 * parent folder chain bottom-up, and offers the same folder pass and whole-batch validation
 * separately. Every folder and batch check runs inside the root folder's
 * ExecuteWithFolderAccessDenied scope.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
  public class ThinClientValidationStrategy : IModuleSpecificValidationStrategy
  {
    public void Execute(ICscProject project, CscXDocInfo xDocInfo)
    {
      var documentClass = project.ClassByName[xDocInfo.ExtractionClass];
      // With no matching class nothing is validated, so the folder pass is skipped too.
      if (documentClass == null)
        return;

      var xDoc = (Galtarix.Cascade.Project.CscXDocument)xDocInfo.XDocument;
      documentClass.Validate(xDoc);
      var rootFolder = xDocInfo.GetRootFolder();
      // Only the folder pass runs inside the access-denied scope; document validation above runs
      // outside it.
      rootFolder.ExecuteWithFolderAccessDenied(() =>
      {
        project.ValidateFolderBottomUp(xDocInfo.ParentFolder);
      });
    }

    public void ValidateFolderBottomUp(ICscProject cscProject, CscXFolder rootFolder, CscXFolder parentFolder)
    {
      rootFolder.ExecuteWithFolderAccessDenied(() =>
      {
        cscProject.ValidateFolderBottomUp(parentFolder);
      });
    }

    public void ValidateBatch(ICscProject cscProject, CscXFolder rootXFolder)
    {
      rootXFolder.ExecuteWithFolderAccessDenied(() =>
      {
        // ValidateBatch takes the Project folder type, hence the cast.
        cscProject.ValidateBatch((Galtarix.Cascade.Project.CscXFolder)rootXFolder);
      });
    }
  }
}
