/*
 * Copies a page in the validation module. The template runs the steps and calls back for the copy
 * and for its undo, while both CanExecute overloads fix the template's trailing flag to true.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class CopyPage : CopyPageTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public CopyPage
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }

      public bool Execute
         (CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
      {
         return Execute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex,
            copyPageAction: () =>
            {
               // Documents are matched by GlobalIndex. Within one document, CopyPage takes two
               // page indexes. Across documents, CopyPageTo names both the source and the target
               // document.
               if (fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex)
               {
                  _cscScriptBatch.CopyPage
                  (
                     (Galtarix.Cascade.Project.CscXDocInfo)toXDocInfo,
                     fromPageIndex,
                     toPageIndex
                  );
               }
               else
               {
                  _cscScriptBatch.CopyPageTo
                  (
                     (Galtarix.Cascade.Project.CscXDocInfo)fromXDocInfo,
                     fromPageIndex,
                     (Galtarix.Cascade.Project.CscXDocInfo)toXDocInfo,
                     toPageIndex
                  );
               }
            },
            undoCopyPageAction: () =>
            {
               // Undo removes the page at toPageIndex of the target document, so it relies on the
               // copy having been inserted at exactly that index.
               _cscScriptBatch.DeletePage((Galtarix.Cascade.Project.CscXDocInfo)toXDocInfo, toPageIndex);
            },
            validate: true);
      }

      /// <summary>
      /// Source-only check, for when no target has been chosen yet.
      /// </summary>
      public bool CanExecute(CscXDocInfo fromXDocInfo, int fromPageIndex)
      {
         return CanExecute(fromXDocInfo, fromPageIndex, true);
      }

      public bool CanExecute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
      {
         return CanExecute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, true);
      }
   }
}
