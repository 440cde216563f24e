/*
 * Validation-module class change, which routes the template's change step to the script batch's
 * ChangeClassValidation.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.PDFDocument;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class ChangeClass : ChangeClassTemplate
   {
      private readonly
         ICscScriptBatch
            _cscScriptBatch;


      public ChangeClass(CscProject cscProject)
         : base("Validation", cscProject)
      {
         _cscScriptBatch = cscProject.GetScriptBatch();
      }


      public override
         void ChangeClassActionImpl
            (CscXDocInfo xDocInfo, string newClassName, bool isSuggestedClass, bool isConfidentClass)
      {
         // The suggested and confident flags are not passed on; only the document and the new
         // class name reach the batch.
         _cscScriptBatch.ChangeClassValidation((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, newClassName);
      }


      public bool
         Execute
            (CscXDocInfo xDocInfo, string newClassName)
      {
         // Shortcut for a manual change, with both the suggested and the confident flag set to
         // false.
         return Execute(xDocInfo, newClassName, isClassSuggested: false, isClassConfident: false);
      }
   }
}
