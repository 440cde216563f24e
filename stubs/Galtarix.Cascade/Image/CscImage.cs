// Stand-in for the host's image library (Galtarix.Cascade.Image): loads an image file through System.Drawing
// and counts the pages of a multi-page TIFF.
using System.Drawing.Imaging;
using System.IO;

namespace Galtarix.Cascade.Image
{
    public enum CscImageFileFormat
    {
        CscIFF_TIF = 1
    }

    public enum CscStgControlOptions
    {
        CscSCO_CountOnly = 1
    }

    public class CscImage
    {
        /// <summary>True for TIFF, the one format that holds several pages.</summary>
        public bool SupportsMultiplePages { get; private set; }

        public void Load(string filename, int pageIndex)
        {
            using (var image = Open(filename))
            {
                SupportsMultiplePages = image.RawFormat.Equals(ImageFormat.Tiff);
                image.SelectActiveFrame(FrameDimension.Page, pageIndex);
            }
        }

        /// <summary>With CscSCO_CountOnly: the number of pages in the file.</summary>
        public int StgFilterControl(CscImageFileFormat format, CscStgControlOptions options, string filename, int firstPage, int pageCount)
        {
            using (var image = Open(filename))
                return image.GetFrameCount(FrameDimension.Page);
        }

        private static System.Drawing.Image Open(string filename)
        {
            try
            {
                return System.Drawing.Image.FromFile(filename);
            }
            catch (System.OutOfMemoryException)
            {
                // GDI+ reports a file it can't decode this way.
                throw new InvalidDataException($"'{filename}' is not a readable image.");
            }
        }
    }

    public class CscImageClass : CscImage
    {
    }
}
