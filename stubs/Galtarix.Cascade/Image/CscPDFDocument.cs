// Stand-in for the host's PDF document (Galtarix.Cascade.Image.PDFDocument): counts the page objects of a PDF file.
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace Galtarix.Cascade.Image.PDFDocument
{
    public class CscPDFDocument
    {
        private string _content;

        public void Load(string filename)
        {
            _content = Encoding.GetEncoding("ISO-8859-1").GetString(File.ReadAllBytes(filename));
            if (!_content.StartsWith("%PDF"))
                throw new InvalidDataException($"'{filename}' is not a PDF file.");
        }

        /// <summary>The number of "/Type /Page" objects (not "/Pages") in the file.</summary>
        public int GetPageCount() => Regex.Matches(_content, @"/Type\s*/Page(?![A-Za-z])").Count;

        public void Unload() => _content = null;
    }

    public class CscPDFDocumentClass : CscPDFDocument
    {
    }
}
