/*
 * Validation-scoped folder split: the script batch splits a folder before a given document, then
 * the folder created beside it has its fields initialised recursively.
 */
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
  public class SplitFolder : SplitFolderTemplate
  {
    private readonly CscProject _cscProject;

    public SplitFolder(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("Validation", cscProject, validationStrategy)
    {
      _cscProject = cscProject;
    }

    public override void SplitFolderActionImpl(CscXFolder splitXFolder, int splitBeforeDocumentIndex)
    {
      var cscScriptBatch = _cscProject.GetScriptBatch();
      cscScriptBatch.SplitFolderBeforeDocument((Galtarix.Cascade.Project.CscXFolder)splitXFolder, splitBeforeDocumentIndex);

      // find out the new folder
      var newCscXFolder = splitXFolder.ParentFolder.Folders.ItemByIndex[splitXFolder.IndexInFolder + 1];
      // The new folder is taken to be the sibling right after the split folder in its parent, so a
      // folder at index 2 yields the one at index 3.
      _cscProject.InitializeFolderFieldsRecursive((Galtarix.Cascade.Project.CscXFolder)newCscXFolder);
    }
  }
}
