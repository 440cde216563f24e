using System;
using System.IO;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Image;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Mailroom.Logger;
using Galtarix.Transformation.Shared.Exceptions;
using Galtarix.Transformation.Shared.Images;
using Galtarix.Transformation.Shared.FileExtensions;
using Galtarix.Cascade.PDFDocument;
using Galtarix.Transformation.Shared.PDF;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
  /// <summary>
  /// Inserts pages from one image file into a document, with checks, host and script events,
  /// rollback if the host's after-event throws, revalidation and save.
  /// </summary>
  public class AddPagesTemplate : BatchEditingBase
  {

    public delegate void BeforeAddPageEventHandler(CscXDocInfo xDocInfo, ref bool cancel);
    public event BeforeAddPageEventHandler BeforeAddPage;

    public delegate void AfterAddPageEventHandler(CscXDocInfo xDocInfo, int pageIndex);
    public event AfterAddPageEventHandler AfterAddPage;

    public new event ShowErrorMessageToUserEventHandler ShowErrorMessageToUser;
    public new event DeleteXDocumentEventHandler DeleteXDocument;
    public new event RenameXDocumentEventHandler RenameXDocument;
    public new event SaveXDocumentEventHandler SaveXDocument;
    public new event SaveRootXFolderEventHandler SaveRootXFolder;
    public new event ClearClipboardEventHandler ClearClipboard;

    private readonly CscProject _cscProject;
    private readonly string _className;
    private readonly bool _executeCheckForMasking;
    private readonly IModuleSpecificValidationStrategy _validationStrategy;
    private readonly ICscScriptBatch _scriptBatch;

    protected AddPagesTemplate(string scope, CscProject cscProject, bool executeCheckForMasking, IModuleSpecificValidationStrategy validationStrategy) :
      base("AddPagesTemplate")
    {
      _className = scope + ".AddPagesTemplate";
      _cscProject = cscProject ?? throw new ArgumentException("AddPagesTemplate: project must not be null.");
      _scriptBatch = cscProject.GetScriptBatch();
      _validationStrategy = validationStrategy;
      _executeCheckForMasking = executeCheckForMasking;
    }

    /// <summary>
    /// Loads the file once to prove it is readable; on failure the user sees the message and null
    /// is returned.
    /// </summary>
    private CscImage TestLoadImage(string imageFilename)
    {
      CscImage cscImage = new CscImageClass();
      try
      {
        cscImage.Load(imageFilename, 0);
      }
      catch (Exception ex)
      {
        ShowErrorMessageToUser?.Invoke(ex.Message);
        return null;
      }

      return cscImage;
    }

    /// <summary>
    /// This method raises the BeforeAddPage, AfterAddPage, SaveXDocument and SaveRootXFolder events.
    /// </summary>
    /// <param name="filename">The filename containing the page(s) to add.</param>
    /// <param name="xDocInfo">The document to add to.</param>
    /// <param name="pageIndex">The index to add the page(s) to.</param>
    /// <returns>TRUE if added; FALSE if not</returns>
    public bool Execute(string filename, CscXDocInfo xDocInfo, int pageIndex)
    {
      // 1. First check if we can execute (if the page structure is readonly for example, or a masked document)
      if (!CanExecute(xDocInfo, pageIndex))
        return false;

      //2. check for file type
      string extension = Path.GetExtension(filename);

      // Only image extensions are accepted; other files are rejected before any event fires.
      if (!SupportedFileExtensions.IsImageExtension(extension))
      {
        ShowErrorMessageToUser?.Invoke(String.Format(Resources.Error_NonSupportedExtensionsNotAllowed, filename));
        return false;
      }

      //3. Fire the BeforeAddPage event
      var cancel = false;
      if (BeforeAddPage != null)
      {
        ExecuteWithStartEndDebugLog(() => BeforeAddPage(xDocInfo, ref cancel), _className, "Execute", "BeforeAddPage event");
        if (cancel)
          return false;
      }

      var rootXFolder = xDocInfo.GetRootFolder();
      // Runs even when no host handler exists, so the project script always gets a chance to
      // cancel.
      rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeAddPage(xDocInfo, ref cancel));

      if (cancel)
        return false;

      //4. Test whether it's loadable by CScInteractively
      CscImage image = null;
      ExecuteWithStartEndDebugLog(() => image = TestLoadImage(filename), _className, "Execute", "TestLoadImage");
      if (image == null)
        return false;

      FireClearClipboardEvent(ClearClipboard, Operation.Add, ObjectType.Page);
      //5. Execute the default insert, using the project's script methods.

      int oldPageCount = xDocInfo.PageCount;
      try
      {
        ExecuteWithStartEndDebugLog(() =>
        {
          rootXFolder.ExecuteWithFullFolderAccess(() =>
          {
            _scriptBatch.AddPageMulti((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, filename, CscXDocSourceFileType.cscXDocSourceFileTypeFile, pageIndex);
          });
        }, _className, "Execute", "AddPageMulti");

        int numberOfAddedPages = xDocInfo.PageCount - oldPageCount;
        // Inserting at index 0 changes the first page, which the document name is tied to, so a
        // rename is requested.
        if (pageIndex == 0)
        {
          RequestRenameXDocument(RenameXDocument, DeleteXDocument, xDocInfo, Operation.Add, BatchOperationInfo.Page);
        }

        _validationStrategy.Execute(_cscProject, xDocInfo);
        try
        {
          //7. Fire the AfterAddPage event
          if (AfterAddPage != null)
          {
            ExecuteWithStartEndDebugLog(() => AfterAddPage(xDocInfo, pageIndex), _className, "Execute", "AfterAddPage event");
          }
        }
        catch (Exception)
        {
          // Added pages sit at pageIndex onward, so deleting at pageIndex that many times removes
          // exactly them before the error is rethrown.
          for (int i = 0; i < numberOfAddedPages; i++)
          {
            _scriptBatch.DeletePage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, pageIndex);
          }

          throw;
        }

        //9. Fire the RaiseEventAfterAddPage event
        rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterAddPage(xDocInfo, pageIndex));

        //10. Fire the SaveXDocument event
        FireSaveDocumentEvent(SaveXDocument, xDocInfo);
        //11. Fire the SaveRootXFolder event
        FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
      }
      catch (Exception ex)
      {
        ThrowErrorWithLog(ex, _className, "Execute");
      }
      return true;
    }

    /// <summary>
    /// Allowed positions run from 0 to PageCount inclusive, where PageCount means append; for 4
    /// pages, 0 to 4.
    /// </summary>
    public bool CanExecute(CscXDocInfo xDocInfo, int pageIndex)
    {
      if (xDocInfo == null)
        return false;

      if (xDocInfo.IsPageStructureReadOnly)
        return false;

      if ((pageIndex < 0) || (pageIndex > xDocInfo.PageCount))
        return false;

      // Masking is checked only when the subclass asked for it at construction.
      if (!_executeCheckForMasking)
        return true;

      var validationForm = _cscProject.GetValidationForm(xDocInfo.ExtractionClass);
      if (validationForm == null)
        return true;
      // Any masked area on the class's validation form blocks adding pages, since new pages would
      // not be covered by that layout.
      return validationForm.MaskingSettings.MaskedAreas.Count == 0;
    }

    /// <summary>
    /// This method is called before the add page operation to give the project script the opportunity to abort the operation.
    /// </summary>
    /// <param name="xDocInfo">CscXDocInfo object representing the page(s).</param>
    /// <param name="cancel">Set to TRUE to cancel the page add; otherwise set to FALSE.</param>
    private void RaiseEventBeforeAddPage(CscXDocInfo xDocInfo, ref bool cancel)
    {
      var localCancel = cancel;

      ExecuteWithStartEndDebugLog(() =>
      {
        try
        {
          _cscProject.RaiseEventBeforeAddPage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, ref localCancel);
        }
        catch (Exception ex)
        {
          HandleExceptionInRaiseEvent(ex, _className, "RaiseEventBeforeAddPage");
          // A throwing script is treated as cancel, so the page is not added.
          localCancel = true;
        }
      }, _className, "RaiseEventBeforeAddPage", "Project script event: Batch_BeforeAddPage");

      cancel = localCancel;
    }

    /// <summary>
    /// This method is called after the add page operation successfully completes.
    /// </summary>
    /// <param name="xDocInfo">CscXDocInfo object representing the page(s).</param>
    /// <param name="pageIndex">Page# of first page added.</param>
    private void RaiseEventAfterAddPage(CscXDocInfo xDocInfo, int pageIndex)
    {
      ExecuteWithStartEndDebugLog(() =>
      {
        try
        {
          _cscProject.RaiseEventAfterAddPage((Galtarix.Cascade.Project.CscXDocInfo)xDocInfo, pageIndex);
        }
        catch (Exception ex)
        {
          HandleExceptionInRaiseEvent(ex, _className, "RaiseEventAfterAddPage");
        }
      }, _className, "RaiseEventAfterAddPage", "Project script event: Batch_AfterAddPage");
    }
  }
}
