/*
 * Supplies the fixed English messages the operations put into their errors;
 * Error_NonSupportedExtensionsNotAllowed is a format string whose {0} takes the refused file path,
 * as the tests fill it with string.Format.
 */
namespace Galtarix.Mailroom.BatchEditing.Properties
{
    /// <summary>
    /// The library's messages to the user.
    /// </summary>
    public static class Resources
    {
        public static string Error_NonSupportedExtensionsNotAllowed => "Files of this type are not supported; only image files can be added: {0}";

        public static string Error_RedactedZones => "The document's class has redacted (masked) zones, so its pages cannot be rotated.";

        public static string Error_ReadOnlyDocumentOperationNotAllowed => "The page structure of the document is read-only; the operation is not allowed.";

        public static string Error_DeletePageNotSupportedForPageCountOfOne => "The only page of a document cannot be deleted.";
    }
}
