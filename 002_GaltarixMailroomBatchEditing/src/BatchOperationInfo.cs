/*
 * Lists folder, document and page cases, numbered from zero in declaration order.
 */
namespace Galtarix.Mailroom.BatchEditing
{
  public enum BatchOperationInfo
  {
    Folder,
    Document,
    DocumentNoMorePages,
    Page,
    PageInDocument,
    PageOutOfDocument,
    PageWasFirst,
    PageGetsFirst
  }
}
