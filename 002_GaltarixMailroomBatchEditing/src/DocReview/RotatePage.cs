/*
 * Sets up the rotate-page template for the DocumentReview module, with script events enabled and
 * the given validation strategy.
 */
using System.Diagnostics.CodeAnalysis;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.DocReview;
using Galtarix.Mailroom.BatchEditing.Templates;
using Galtarix.Mailroom.Logger;

namespace Galtarix.Mailroom.BatchEditing.DocReview
{
  public class RotatePage : RotatePageTemplate
  {
    private const bool EXECUTE_SCRIPT_EVENTS = true;

    public RotatePage(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("DocumentReview", cscProject, EXECUTE_SCRIPT_EVENTS, validationStrategy)
    {
    }

    /// <summary>
    /// Always allows execution and returns an empty message, whatever document is passed.
    /// </summary>
    public override bool CanExecuteImpl(out string message, Galtarix.Cascade.XDoc.CscXDocInfo xDocInfo)
    {
      message = string.Empty;
      return true;
    }
  }
}
