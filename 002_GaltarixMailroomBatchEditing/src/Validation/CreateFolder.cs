/*
 * Creates a folder in the validation module, either around a list of documents or under a given
 * parent folder. Both overloads pass the script batch to the template, which must assign the new
 * folder's global index to the out parameter.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using System.Collections.Generic;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class CreateFolder : CreateFolderTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public CreateFolder(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public bool Execute(IList<CscXDocInfo> xDocInfos, out int newGlobelFolderIndex)
      {
         return Execute(xDocInfos, _cscScriptBatch, out newGlobelFolderIndex);
      }

      public bool Execute(CscXFolder parentXFolder, out int newGlobelFolderIndex)
      {
         return Execute(parentXFolder, _cscScriptBatch, out newGlobelFolderIndex);
      }
   }
}
