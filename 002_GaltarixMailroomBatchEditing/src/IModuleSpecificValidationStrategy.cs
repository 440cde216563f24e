/*
 * Defines three module-specific validation hooks: per document, per folder given root and parent,
 * and for the whole batch from its root folder.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing
{
  public interface IModuleSpecificValidationStrategy
  {
    void Execute(ICscProject project, Galtarix.Cascade.XDoc.CscXDocInfo xDocInfo);
    void ValidateFolderBottomUp(ICscProject cscProject, CscXFolder rootFolder, CscXFolder parentFolder);
    void ValidateBatch(ICscProject cscProject, CscXFolder rootXFolder);
  }
}
