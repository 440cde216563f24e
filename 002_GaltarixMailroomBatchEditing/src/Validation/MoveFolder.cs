/*
 * Moves a folder to a position inside another folder in the validation module, giving the template
 * the script batch to perform the move with.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MoveFolder : MoveFolderTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public MoveFolder(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }


      public bool Execute
         (CscXFolder movedXFolder, CscXFolder toXFolder, int toIndexInFolder)
      {
         return Execute(movedXFolder, toXFolder, toIndexInFolder, _cscScriptBatch);
      }
   }
}
