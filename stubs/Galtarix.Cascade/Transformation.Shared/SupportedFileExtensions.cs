// Stand-in for the product's shared helpers (Galtarix.Transformation.Shared.FileExtensions): which file
// extensions are images or PDF.
using System;
using System.Linq;

namespace Galtarix.Transformation.Shared.FileExtensions
{
    public static class SupportedFileExtensions
    {
        private static readonly string[] ImageExtensions = { ".tif", ".tiff", ".jpg", ".jpeg", ".png", ".bmp", ".gif" };

        public static bool IsPdfExtension(string extension) => string.Equals(extension, ".pdf", StringComparison.OrdinalIgnoreCase);

        public static bool IsImageExtension(string extension) => ImageExtensions.Contains((extension ?? string.Empty).ToLowerInvariant());
    }
}
