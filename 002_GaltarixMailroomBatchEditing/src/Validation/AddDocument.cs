/*
 * Validation-module import and classification of documents. The template drives the steps and
 * calls these overrides, which forward to the project's script batch.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class AddDocument : AddDocumentTemplate
   {
      private const
         bool EXECUTE_VALIDATION = true;

      private readonly
         ICscScriptBatch
            _cscScriptBatch;

      public AddDocument
         (CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
         : base("Validation", cscProject, validationStrategy)
      {
         // The script batch is fetched once here and reused for every add and classify call.
         _cscScriptBatch = cscProject.GetScriptBatch();
      }



      public override
         void AddDocumentActionImpl
            (string[] filenames, CscXFolder xFolder, int toDocIndex)
      {
         // Only the first file decides the import type: if IsPdf accepts "a.pdf", then
         // ["a.pdf","b.tif"] is imported entirely as PDF. An empty array throws
         // IndexOutOfRangeException.
         CscXDocSourceFileType
            importFileType = (IsPdf(filenames[0])) ? CscXDocSourceFileType.CscXDocSourceFileType_PDF : CscXDocSourceFileType.CscXDocSourceFileType_Image;

         _cscScriptBatch.AddDocumentMulti((Galtarix.Cascade.Project.CscXFolder)xFolder, ref filenames, importFileType, toDocIndex);
      }


      public override
         void ClassifyDocumentActionImpl(CscXDocInfo xDocInfo, string classname)
      {
         // The XDoc info is cast to the Project type that the batch expects; a value that is not
         // one throws InvalidCastException.
         _cscScriptBatch.ChangeClassValidation((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, classname);
      }
   }
}
