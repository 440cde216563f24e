/*
 * Immutable pair of a document's global index and a page index inside that document, both set once
 * by the constructor.
 */
namespace Galtarix.Mailroom.BatchEditing
{
    public class ClipboardPageInfo
    {
        public ClipboardPageInfo(int globalDocIndex, int pageIndex)
        {
            GlobalDocumentIndex = globalDocIndex;
            PageIndex = pageIndex;
        }


        public int GlobalDocumentIndex { get; }

        public int PageIndex { get; }
    }
}
