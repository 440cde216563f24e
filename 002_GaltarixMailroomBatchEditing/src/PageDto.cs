/*
 * Holds a page's index and file name with a value copy of its document's data.
 */
namespace Galtarix.Mailroom.BatchEditing
{
  public struct PageDto
  {
    public int Index;
    public string Filename;
    public DocumentDto Document;
  }
}
