using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Tests
{
    /// <summary>
    /// A validation project with the classes Invoice (shown in keying) and Letter, and a batch the
    /// test builds in the stand-in.
    /// </summary>
    public class TestBatch
    {
        public readonly CscProject Project = new CscProject
        {
            ScriptExecutionMode = CscScriptExecutionMode.CscScriptExecutionMode_Validation,
            ScriptExecutionModuleType = CscScriptExecutionModuleType.CscScriptExecutionModuleType_RichClient
        };

        public readonly CscXFolder Root = new CscXFolderClass();

        /// <summary>What the host's event handlers saw, in order.</summary>
        public readonly List<string> Seen = new List<string>();

        public TestBatch()
        {
            Project.Classes.Add(new CscClass(1, "Invoice") { ShowInKeyingModules = true });
            Project.Classes.Add(new CscClass(2, "Letter"));
        }

        /// <summary>A document of class Invoice named after its first page: Doc("a1", "a2") is a1.xdc with a1.tif, a2.tif.</summary>
        public CscXDocInfo Doc(params string[] pages) => Doc(Root, pages);

        public CscXDocInfo Doc(CscXFolder folder, params string[] pages)
        {
            var xDocument = new CscXDocumentClass { FileName = pages[0] + ".xdc", ExtractionClass = "Invoice" };
            xDocument.Pages.AddRange(pages.Select(p => new CscXPage(p + ".tif")));
            return folder.DocInfos.AddByXDoc(xDocument);
        }

        public CscXFolder Folder(CscXFolder parent)
        {
            var folder = new CscXFolderClass();
            Project.GetScriptBatch().AddFolder(parent, folder);
            return folder;
        }

        public void Mask(string className)
        {
            var form = new CscValidationForm();
            form.MaskingSettings.MaskedAreas.Add(new Rectangle(0, 0, 10, 10));
            Project.ScriptExecutionInstance.ValidationForms[className] = form;
        }

        /// <summary>Documents as their pages, "|" between documents, subfolders in braces: "a1 a2|b1|{c1}".</summary>
        public string Layout(CscXFolder folder = null)
        {
            folder = folder ?? Root;
            return string.Join("|", folder.DocInfos.Select(d => string.Join(" ", d.XDocument.Pages.Select(p => Path.GetFileNameWithoutExtension(p.ImageFilename))))
                .Concat(folder.Folders.Select(f => "{" + Layout(f) + "}")));
        }

        /// <summary>Makes the script answer the event with cancel.</summary>
        public void ScriptCancels(string eventName) =>
            Project.Script = (name, args) => { if (name == eventName) args[args.Length - 1] = true; };

        public static string NewFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>Writes an uncompressed TIFF with the given number of 1x1 grey pages.</summary>
        public static string Tiff(string folder, string name, int pages)
        {
            var stream = new MemoryStream();
            var writer = new BinaryWriter(stream);
            writer.Write(new byte[] { 0x49, 0x49, 42, 0 });
            writer.Write(8);
            for (int page = 0; page < pages; page++)
            {
                int pixel = (int)stream.Position + 2 + 8 * 12 + 4;
                writer.Write((short)8);
                // tag, value: width, height, bits per sample, no compression, black is zero, strip offset, rows per strip, strip bytes
                foreach (var tag in new[] { new[] { 256, 1 }, new[] { 257, 1 }, new[] { 258, 8 }, new[] { 259, 1 }, new[] { 262, 1 }, new[] { 273, pixel }, new[] { 278, 1 }, new[] { 279, 1 } })
                {
                    writer.Write((short)tag[0]);
                    writer.Write((short)4);
                    writer.Write(1);
                    writer.Write(tag[1]);
                }
                writer.Write(page == pages - 1 ? 0 : pixel + 2);
                writer.Write((short)0x7f);
            }
            var path = Path.Combine(folder, name + ".tif");
            File.WriteAllBytes(path, stream.ToArray());
            return path;
        }
    }
}
