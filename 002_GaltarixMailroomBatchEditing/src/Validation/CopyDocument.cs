/*
 * Copies a document in the validation module by giving the copy template three callbacks: the copy
 * itself, classification of the copy, and undo. Validation is requested with validate: true.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class CopyDocument : CopyDocumentTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public CopyDocument(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public bool Execute(CscXDocInfo xDocInfo, CscXFolder toXFolder, int toIndexInFolder)
      {
         return Execute(xDocInfo, toXFolder, toIndexInFolder,
            copyDocumentAction: () =>
            {
               // Folders are matched by GlobalIndex. Within one folder, CopyDocument takes a
               // source index and a target index. Across folders, CopyDocumentTo names both the
               // source and the target folder.
               if (xDocInfo.ParentFolder.GlobalIndex == toXFolder.GlobalIndex)
               {
                  _cscScriptBatch.CopyDocument
                  (
                     (Galtarix.Cascade.Project.CscXFolder)toXFolder,
                     xDocInfo.IndexInFolder,
                     toIndexInFolder
                  );
               }
               else
               {
                  _cscScriptBatch.CopyDocumentTo
                  (
                     (Galtarix.Cascade.Project.CscXFolder)xDocInfo.ParentFolder,
                     xDocInfo.IndexInFolder,
                     (Galtarix.Cascade.Project.CscXFolder)toXFolder,
                     toIndexInFolder
                  );
               }
            },
            classifyDocumentAction: (docInfo, className) =>
            {
               _cscScriptBatch.ChangeClassValidation((Galtarix.Cascade.Project.CscXDocInfo)docInfo, className);
            },
            undoCopyDocumentAction: () =>
            {
               // Undo deletes whatever document sits at toIndexInFolder in toXFolder, so it relies
               // on the copy having landed at exactly that position.
               _cscScriptBatch.DeleteDocument((Galtarix.Cascade.Project.CscXFolder)toXFolder, toIndexInFolder);
            },
            validate: true);
      }
   }
}
