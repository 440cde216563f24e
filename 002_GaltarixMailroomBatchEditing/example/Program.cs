/*
 * Builds a small validation-mode project with two classes, writes five blank single-page PNG scans
 * to a fresh temporary folder, and drives one root folder through a fixed sequence of batch edits.
 * Each operation is built from the same project and, except ChangeClass, the same rich-client
 * strategy. Its boolean result goes to Show, which prints it and then the whole tree through the
 * recursive Print. Order matters: each later call picks documents by their current position in
 * root.DocInfos after the earlier edits.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Validation;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace BatchEditingExample
{
    /// <summary>
    /// The validation module's part: a batch in the stand-in built from image files made here, edited through the
    /// library's Validation classes, its tree printed after each operation.
    /// </summary>
    internal static class Program
    {
        private static void Main()
        {
            var project = new CscProject
            {
                ScriptExecutionMode = CscScriptExecutionMode.CscScriptExecutionMode_Validation,
                ScriptExecutionModuleType = CscScriptExecutionModuleType.CscScriptExecutionModuleType_RichClient
            };
            // Only class 1 is shown in keying modules; the letter gets class Letter later through
            // an explicit ChangeClass.
            project.Classes.Add(new CscClass(1, "Invoice") { ShowInKeyingModules = true });
            project.Classes.Add(new CscClass(2, "Letter"));
            var strategy = new RichClientValidationStrategy();
            var root = new CscXFolderClass();

            // One scanned stack of single-page images: two invoices with a letter between them.
            var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            // The names are listed in scan order, and that array order becomes the page order of
            // the single added document.
            var scans = new[] { "invoice1-p1", "invoice1-p2", "letter-p1", "invoice2-p1", "letter-p2" }.Select(name =>
            {
                var path = Path.Combine(folder, name + ".png");
                // The bitmap is disposed right after saving, because only the file on disk is
                // used.
                using (var bitmap = new Bitmap(8, 8))
                    bitmap.Save(path, ImageFormat.Png);
                return path;
            }).ToArray();

            // All five images become one five-page document at index 0 of the empty root.
            Show("AddDocument of the 5 scans", new AddDocument(project, strategy).Execute(scans, root, 0), root);
            var splitDocument = new SplitDocument(project, strategy);
            // Page index 2 starts the new document: invoice1-p1 and invoice1-p2 stay, and the
            // other three pages form a second document.
            Show("SplitDocument after page 2", splitDocument.Execute(root.DocInfos[0], 2), root);
            // Splitting the second document before page index 1 leaves letter-p1 alone and puts
            // invoice2-p1 and letter-p2 into a third.
            Show("SplitDocument after page 1 of the second", splitDocument.Execute(root.DocInfos[1], 1), root);
            // Page index 1 of the third document is letter-p2, and it goes to index 1 of the
            // second, right after letter-p1.
            Show("MovePage letter-p2 to the letter", new MovePage(project, strategy).Execute(root.DocInfos[2], 1, root.DocInfos[1], 1), root);
            Show("ChangeClass of the letter to Letter", new ChangeClass(project).Execute(root.DocInfos[1], "Letter"), root);
            // With three documents in the root, index 3 is past the last one, so the letter ends
            // up after both invoices.
            Show("MoveDocument the letter to the end", new MoveDocument(project, strategy).Execute(root.DocInfos[1], root, 3), root);
            // After the move, DocInfos[0] and [1] are the two invoices; the new folder's global
            // index is discarded.
            Show("CreateFolder around both invoices", new CreateFolder(project, strategy)
                .Execute(new List<CscXDocInfo> { root.DocInfos[0], root.DocInfos[1] }, out int _), root);
            Directory.Delete(folder, true);
        }

        private static void Show(string operation, bool done, CscXFolder root)
        {
            Console.WriteLine($"{operation}: {(done ? "done" : "refused")}");
            Print(root, "  ");
            Console.WriteLine();
        }

        private static void Print(CscXFolder folder, string indent)
        {
            // Valid is appended only when set, so an invalid folder prints no marker.
            Console.WriteLine($"{indent}folder {folder.GlobalIndex}, level {folder.Level}{(folder.Valid ? ", valid" : "")}");
            foreach (var doc in folder.DocInfos)
            {
                Console.WriteLine($"{indent}  document {doc.GlobalIndex} {Path.GetFileName(doc.FileName)}, class {doc.ExtractionClass}, {doc.PageCount} page(s)");
                // Pages print 1-based, while get_ImageFilename takes the 0-based index.
                for (int page = 0; page < doc.PageCount; page++)
                    Console.WriteLine($"{indent}    page {page + 1} {Path.GetFileName(doc.get_ImageFilename(page))}");
            }
            // Subfolders print after the folder's own documents, indented two more spaces per
            // level.
            foreach (var subfolder in folder.Folders)
                Print(subfolder, indent + "  ");
        }
    }
}
