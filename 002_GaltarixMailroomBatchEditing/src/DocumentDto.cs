/*
 * Holds a document's global index, file name and page count as a plain value.
 */
namespace Galtarix.Mailroom.BatchEditing
{
  public struct DocumentDto
  {
    public int GlobalIndex;
    public string Filename;
    public int PageCount;
  }
}
