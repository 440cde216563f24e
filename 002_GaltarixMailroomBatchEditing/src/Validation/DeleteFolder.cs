/*
 * Validation-module folder deletion, forwarded to the script batch.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class DeleteFolder : DeleteFolderTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public DeleteFolder
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }


      public override
         void DeleteFolderActionImpl
            (Galtarix.Cascade.Project.CscXFolder xFolder, int folderIndex)
      {
         // xFolder already has the Project type, so no cast is needed. The deletion is addressed
         // to its parent folder at folderIndex.
         _cscScriptBatch.DeleteFolder(xFolder.ParentFolder, folderIndex);
      }
   }
}
