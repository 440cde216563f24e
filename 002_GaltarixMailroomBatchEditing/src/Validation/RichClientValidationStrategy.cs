/*
 * Rich-client validation. It checks one document against its extraction class and then its folders
 * bottom-up, or checks a whole batch. Each folder run is wrapped in the root folder's
 * ExecuteWithFolderAccessDenied.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class RichClientValidationStrategy : IModuleSpecificValidationStrategy
   {
      public void Execute
         (ICscProject project, CscXDocInfo xDocInfo)
      {
         CscClass
            extractionClass = project.get_ClassByName(xDocInfo.ExtractionClass);

         // An extraction class name that the project does not know ends the call early, so neither
         // document nor folder validation happens.
         if (extractionClass == null)
            return;

         Galtarix.Cascade.Project.CscXDocument
            xDocument = (Galtarix.Cascade.Project.CscXDocument)xDocInfo.XDocument;

         bool
            bIsValid = extractionClass.Validate(xDocument);

         // A failed check marks the document invalid; a passing check does not clear an earlier
         // mark.
         if(!bIsValid)
            xDocInfo.MarkDocumentAsInvalid();

         CscXFolder
            rootXFolder = xDocInfo.GetRootFolder();

         // Folder validation starts at the document's parent folder and runs only after the
         // document check has finished.
         rootXFolder.ExecuteWithFolderAccessDenied(
            () => project.ValidateFolderBottomUp(xDocInfo.ParentFolder));
      }


      public void ValidateFolderBottomUp(ICscProject cscProject, CscXFolder rootFolder, CscXFolder parentFolder)
      {
         rootFolder.ExecuteWithFolderAccessDenied(
            () => cscProject.ValidateFolderBottomUp(parentFolder));
      }


      public void ValidateBatch(ICscProject cscProject, CscXFolder rootXFolder)
      {
         rootXFolder.ExecuteWithFolderAccessDenied(
            () => cscProject.ValidateBatch((Galtarix.Cascade.Project.CscXFolder)rootXFolder));
      }
   }
}
