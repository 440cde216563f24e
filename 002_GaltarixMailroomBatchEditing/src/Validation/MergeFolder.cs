/*
 * Merges two folders in the validation module by forwarding the template's merge step to the
 * script batch.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Cascade.Extensions;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MergeFolder : MergeFoldersTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public MergeFolder(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public override void MergeFolderActionImpl(CscXFolder firstXFolder, CscXFolder secondXFolder)
      {
         // Both folders are cast to the Project type, and their order is kept; a folder that is
         // not that type throws InvalidCastException.
         _cscScriptBatch.MergeFolders((Galtarix.Cascade.Project.CscXFolder)firstXFolder, (Galtarix.Cascade.Project.CscXFolder)secondXFolder);
      }
   }
}
