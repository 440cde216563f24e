/*
 * No-op validation strategy. All three members return immediately, so any operation built with it,
 * such as page rotation, runs no document, folder or batch validation.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing
{
    public class DummyValidationStrategy : IModuleSpecificValidationStrategy
    {
        public void Execute(ICscProject project, CscXDocInfo xDocInfo)
        {
        }


        public void ValidateFolderBottomUp(ICscProject cscProject, CscXFolder rootFolder, CscXFolder parentFolder)
        {
        }


        public void ValidateBatch(ICscProject cscProject, CscXFolder rootXFolder)
        {
        }
    }
}
