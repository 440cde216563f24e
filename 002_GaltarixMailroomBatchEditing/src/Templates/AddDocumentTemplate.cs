using System;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Image;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using Galtarix.Cascade.PDFDocument;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;


namespace Galtarix.Mailroom.BatchEditing.Templates
{
  /// <summary>
  /// Adds documents to a folder: host and project script may cancel or choose a class, then the
  /// document is added, classified, validated, announced and saved.
  /// </summary>
  public abstract class AddDocumentTemplate : BatchEditingBase
  {

    public delegate void BeforeAddDocumentEventHandler(ref string className, int totalPageCount, ref bool cancel);
    public event BeforeAddDocumentEventHandler BeforeAddDocument;

    public delegate void AfterAddDocumentEventHandler(CscXDocInfo newXDocInfo);
    public event AfterAddDocumentEventHandler AfterAddDocument;

    public new event SaveXDocumentEventHandler SaveXDocument;
    public new event SaveRootXFolderEventHandler SaveRootXFolder;
    public new event ClearClipboardEventHandler ClearClipboard;

    private readonly ICscProject _cscProject;
    private readonly string _className;
    private readonly IModuleSpecificValidationStrategy _validationStrategy;

    protected AddDocumentTemplate(string scope, ICscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("AddDocumentTemplate")
    {
      _className = scope + ".AddDocumentTemplate";
      _cscProject = cscProject ?? throw new ArgumentException("AddDocumentTemplate: project must not be null.");
      _validationStrategy = validationStrategy;
    }

    /// <summary>
    /// This method is called whenever a folder add a document action is invoked.
    /// This method raises the BeforeAddDocument, AfterAddDocument, SaveXDocument and SaveRootXFolder events.
    /// </summary>
    /// <param name="filenames">String array of fully qualified path names of files to add</param>
    /// <param name="xFolder">The folder add the document(s) to.</param>
    /// <param name="toDocIndex">The index to add the document(s) to.</param>
    /// <returns>TRUE if added; FALSE if not</returns>
    public bool Execute(string[] filenames, CscXFolder xFolder, int toDocIndex)
    {
      var totalPageCount = GetTotalPageCount(filenames);

      string suggestedClassname = _cscProject.GetSuggestedClassName();
      var cancel = false;
      if (BeforeAddDocument != null)
      {
        // The host handler may change the suggested class name and set cancel; both carry into the
        // project script event below.
        ExecuteWithStartEndDebugLog(() => BeforeAddDocument(ref suggestedClassname, totalPageCount, ref cancel), _className,
          "Execute", "BeforeAddDocument event");
      }

      if (cancel)
        return false;

      var rootXFolder = xFolder.GetRootFolder();
      // The project script runs with folder access denied on the root, so it cannot alter folder
      // contents while deciding.
      rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventBeforeAddDocument(ref suggestedClassname, totalPageCount, ref cancel));

      if (cancel)
        return false;

      // Clipboard contents may refer to the structure about to change, so listeners clear it
      // before the add.
      FireClearClipboardEvent(ClearClipboard, Operation.Add, ObjectType.Document);

      try
      {
        // add the document to the selected folder
        ExecuteWithStartEndDebugLog(() =>
        {
          // Adding documents changes folder contents, so full folder access is granted only for
          // this step.
          rootXFolder.ExecuteWithFullFolderAccess(() =>
          {
            AddDocumentActionImpl(filenames, xFolder, toDocIndex);
          });
        },
          _className, "Execute", $"AddDocument with pageCount of {totalPageCount}");

        // determine the new XDocInfo
        var newXDocInfo = xFolder.DocInfos.ItemByIndex[toDocIndex];

        // An empty class name from the events means the document keeps whatever class the add gave
        // it.
        if (!string.IsNullOrEmpty(suggestedClassname))
        {
          rootXFolder.ExecuteWithFolderAccessDenied(() => ClassifyDocumentActionImpl(newXDocInfo, suggestedClassname));
        }
        _validationStrategy.Execute(_cscProject, newXDocInfo);

        if (AfterAddDocument != null)
        {
          ExecuteWithStartEndDebugLog(() => AfterAddDocument(newXDocInfo), _className, "Execute", "AfterAddDocument event");
        }
        rootXFolder.ExecuteWithFolderAccessDenied(() => RaiseEventAfterAddDocument(newXDocInfo));

        FireSaveDocumentEvent(SaveXDocument, newXDocInfo);
        FireSaveRootXFolderEvent(SaveRootXFolder, rootXFolder);
      }
      catch (Exception ex)
      {
        // Failures after the cancellation checks are logged and rethrown, so reaching the final
        // return means the add completed.
        ThrowErrorWithLog(ex, _className, "Execute");
      }

      return true;
    }

    /// <summary>
    /// This method is called before the add document operation to give the the project script the opportunity to 
    /// establish the document class name, or to abort the operation.
    /// </summary>
    /// <param name="suggestedClassname">The default class name.</param>
    /// <param name="totalPageCount">The total number of pages in the document(s).</param>
    /// <param name="cancel">Set to TRUE to cancel the document(s) add operation; otherwise set to FALSE.</param>
    private void RaiseEventBeforeAddDocument(ref string suggestedClassname, int totalPageCount,
      ref bool cancel)
    {
      // A ref parameter cannot be captured by a lambda, so the values are copied in and written
      // back afterwards.
      var localCancel = cancel;
      string localSuggestedClassName = suggestedClassname;

      ExecuteWithStartEndDebugLog(() =>
      {
        try
        {
          _cscProject.RaiseEventBeforeAddDocument(ref localSuggestedClassName, totalPageCount, ref localCancel);
        }
        catch (Exception ex)
        {
          HandleExceptionInRaiseEvent(ex, _className, "RaiseEventBeforeAddDocument");
          // A throwing script counts as a cancellation, so a broken Batch_BeforeAddDocument stops
          // the add.
          localCancel = true;
        }
      }, _className, "RaiseEventBeforeAddDocument", "Project script event: Batch_BeforeAddDocument");

      cancel = localCancel;
      suggestedClassname = localSuggestedClassName;
    }

    /// <summary>
    /// This method is called immediately following the successful add operation.
    /// </summary>
    /// <param name="newXDocInfo">The added document.</param>
    private void RaiseEventAfterAddDocument(CscXDocInfo newXDocInfo)
    {
      ExecuteWithStartEndDebugLog(() =>
      {
        try
        {
          _cscProject.RaiseEventAfterAddDocument((Galtarix.Cascade.Project.CscXDocInfo)newXDocInfo);
        }
        catch (Exception ex)
        {
          // Failures in the after-add script are logged but do not undo the add, since the
          // document already exists.
          HandleExceptionInRaiseEvent(ex, _className, "RaiseEventAfterAddDocument");
        }
      }, _className, "RaiseEventAfterAddDocument", "Project script event: Batch_AfterAddDocument");
    }

    public abstract void AddDocumentActionImpl(string[] filenames, CscXFolder xFolder, int toDocIndex);

    public abstract void ClassifyDocumentActionImpl(CscXDocInfo xDocInfo, string classname);
  }
}
