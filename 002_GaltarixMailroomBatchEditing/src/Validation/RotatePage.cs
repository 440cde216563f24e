/*
 * Validation-scoped page rotation that refuses a document whose extraction class has masking areas
 * and reports the redacted-zones message; all other behaviour is inherited from
 * RotatePageTemplate.
 */
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using Galtarix.Mailroom.BatchEditing.Properties;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
  public class RotatePage : RotatePageTemplate
  {

    private const bool EXECUTE_SCRIPT_EVENTS = true;
    private readonly CscProject _cscProject;


    public RotatePage(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy) :
      base("Validation", cscProject, EXECUTE_SCRIPT_EVENTS, validationStrategy)
    {
      _cscProject = cscProject;
    }

    /// <summary>
    /// An unknown extraction class (the lookup returns null) or a class without masking areas
    /// yields true with an empty message; the message is assigned first so every return path sets
    /// the out parameter.
    /// </summary>
    public override bool CanExecuteImpl(out string message, CscXDocInfo xDocInfo)
    {
      message = string.Empty;

      var documentClass = _cscProject.ClassByName[xDocInfo.ExtractionClass];
      if (documentClass == null)
        return true;

      if (!documentClass.HasMaskingAreas(_cscProject.ScriptExecutionInstance))
        return true;

      message = Resources.Error_RedactedZones;
      return false;
    }
  }
}
