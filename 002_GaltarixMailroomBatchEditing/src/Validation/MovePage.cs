/*
 * Moves a page in the validation module with the masking check always on. Every public entry point
 * passes CHECK_FOR_MASKING to the template, and MovePages reaches the project through
 * GetCscProject.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MovePage : MovePageTemplate
   {
      private const
         bool CHECK_FOR_MASKING = true;

      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public MovePage
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
            : base("Validation", cscProject, validationStrategy)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }


      public bool
         Execute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
      {
         return Execute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, _cscScriptBatch, CHECK_FOR_MASKING);
      }

      /// <summary>
      /// "new" hides the template's four-argument CanExecute, so callers holding a MovePage
      /// reference get the masking check added.
      /// </summary>
      public new bool
         CanExecute
            (CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex)
      {
         return CanExecute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, CHECK_FOR_MASKING);
      }

      public bool
         CanExecute
            (CscXDocInfo fromXDocInfo, int fromPageIndex)
      {
         return CanExecute(fromXDocInfo, fromPageIndex, CHECK_FOR_MASKING);
      }

      /// <summary>
      /// Exposes the template's project so that MovePages can check a set of pages against the same
      /// project.
      /// </summary>
      public CscProject GetCscProject()
      {
         return base.GetCscProject();
      }
   }
}
