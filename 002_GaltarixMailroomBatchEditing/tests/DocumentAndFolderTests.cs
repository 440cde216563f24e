/*
 * Exercises each document and folder operation of the validation module on a fresh batch. Results
 * are checked through TestBatch.Layout, handler notifications collected in Seen, and the script
 * events recorded in RaisedEvents. In the layout strings, pages of one document are separated by
 * spaces, documents and folders at one level by |, and a folder's content is wrapped in braces.
 * Scripts are simulated by assigning Project.Script or calling ScriptCancels, and masking by
 * calling Mask, to reach the refusal and cancel paths.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Mailroom.BatchEditing.Validation;
using Xunit;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;
using CscXFolder = Galtarix.Cascade.XDoc.CscXFolder;

namespace Galtarix.Mailroom.BatchEditing.Tests
{
    /// <summary>
    /// The validation module's document and folder operations on a batch built in the stand-in.
    /// </summary>
    public class DocumentAndFolderTests
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test starts from its own empty
        /// batch.
        /// </summary>
        private readonly TestBatch _b = new TestBatch();

        /// <summary>
        /// A new strategy is created on every access, so no two operations share one.
        /// </summary>
        private RichClientValidationStrategy Rich => new RichClientValidationStrategy();

        /// <summary>
        /// Writes a blank 4x4 PNG and returns its path, for use as a one-page image input.
        /// </summary>
        private static string Png(string folder, string name)
        {
            var path = Path.Combine(folder, name + ".png");
            using (var bitmap = new Bitmap(4, 4))
                bitmap.Save(path, ImageFormat.Png);
            return path;
        }

        [Fact]
        public void AddDocument_MakesOneDocumentOfAllPagesOfTheImages()
        {
            var folder = TestBatch.NewFolder();
            _b.Doc("b1");
            var addDocument = new AddDocument(_b.Project, Rich);
            int? announcedPages = null;
            // Records the page count the before handler is told, so the test can check that it
            // covers all the images.
            addDocument.BeforeAddDocument += (ref string className, int pageCount, ref bool cancel) => announcedPages = pageCount;
            addDocument.AfterAddDocument += d => _b.Seen.Add("added " + Path.GetFileName(d.FileName));

            // Three TIFF pages plus one PNG, inserted at index 0 before the existing b1.
            Assert.True(addDocument.Execute(new[] { TestBatch.Tiff(folder, "t", 3), Png(folder, "p") }, _b.Root, 0));

            // 3 + 1 = 4 pages are announced, and the new document is named after the first image,
            // t.xdc.
            Assert.Equal(4, announcedPages);
            Assert.Equal("t t t p|b1", _b.Layout());
            var added = _b.Root.DocInfos[0];
            Assert.Equal("Invoice", added.ExtractionClass);
            Assert.True(added.Valid);
            Assert.Equal(new[] { "added t.xdc" }, _b.Seen);
        }

        [Fact]
        public void AddDocument_CountsThePagesOfAPdfAndRefusesANonImageAfterAnImage()
        {
            var folder = TestBatch.NewFolder();
            var pdf = Path.Combine(folder, "scan.pdf");
            // A minimal PDF text whose page tree lists two pages; the expected layout shows that
            // both are counted.
            File.WriteAllText(pdf, "%PDF-1.4\n1 0 obj << /Type /Pages /Kids [2 0 R 3 0 R] /Count 2 >> endobj\n" +
                "2 0 obj << /Type /Page /Parent 1 0 R >> endobj\n3 0 obj << /Type/Page /Parent 1 0 R >> endobj\n%%EOF\n");
            var addDocument = new AddDocument(_b.Project, Rich);

            Assert.True(addDocument.Execute(new[] { pdf }, _b.Root, 0));
            Assert.Equal("scan scan", _b.Layout());

            // With an image first, the PDF is rejected. The message carries the PDF path and the
            // batch stays as it was, so the check runs before anything is added.
            var error = Assert.Throws<Exception>(() => addDocument.Execute(new[] { Png(folder, "p"), pdf }, _b.Root, 1));
            Assert.Equal(string.Format(Resources.Error_NonSupportedExtensionsNotAllowed, pdf), error.Message);
            Assert.Equal("scan scan", _b.Layout());
        }

        [Fact]
        public void ChangeClass_SetsTheNewClassAndTellsTheOldOne()
        {
            var doc = _b.Doc("a1");
            var changeClass = new ChangeClass(_b.Project);
            changeClass.AfterClassChanged += (d, original) => _b.Seen.Add(original + " to " + d.ExtractionClass);

            // The same class and an unknown class are both refused; only the change to Letter
            // succeeds and reports the old class.
            Assert.False(changeClass.Execute(doc, "Invoice"));
            Assert.False(changeClass.Execute(doc, "Unknown"));
            Assert.True(changeClass.Execute(doc, "Letter"));

            Assert.Equal("Letter", doc.ExtractionClass);
            Assert.True(doc.Valid);
            Assert.Equal(new[] { "Invoice to Letter" }, _b.Seen);
            // There are two Before events for three calls, so one refused call stops before the
            // script; After is raised only for the success.
            Assert.Equal(new[] { "Batch_BeforeChangeClass", "Batch_BeforeChangeClass", "Batch_AfterChangeClass" }, _b.Project.RaisedEvents);
        }

        [Fact]
        public void ChangeClass_TheScriptMayRenameTheClassOrCancel()
        {
            var doc = _b.Doc("a1");
            var changeClass = new ChangeClass(_b.Project);
            // The script writes args[1], which the operation then uses as the class name, so
            // asking for Memo yields Letter.
            _b.Project.Script = (name, args) => args[1] = "Letter";

            Assert.True(changeClass.Execute(doc, "Memo"));
            Assert.Equal("Letter", doc.ExtractionClass);

            _b.ScriptCancels("Batch_BeforeChangeClass");
            Assert.False(changeClass.Execute(doc, "Invoice"));
            Assert.Equal("Letter", doc.ExtractionClass);
        }

        [Fact]
        public void CopyDocument_InsideTheFolderAndToAnother()
        {
            var a = _b.Doc("a1", "a2");
            _b.Doc("b1");
            var folder = _b.Folder(_b.Root);
            var copyDocument = new CopyDocument(_b.Project, Rich);
            // Names every copy; the delete notification then carries that chosen name once for
            // each copy.
            copyDocument.CreatingNewXDocument += (ref string name) => name = "copy.xdc";
            copyDocument.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation}");

            // Index 2 in the root places the copy after b1, and index 0 in the new folder puts the
            // second copy first there.
            Assert.True(copyDocument.Execute(a, _b.Root, 2));
            Assert.True(copyDocument.Execute(a, folder, 0));

            Assert.Equal("a1 a2|b1|a1 a2|{a1 a2}", _b.Layout());
            Assert.Equal("copy.xdc", folder.DocInfos[0].FileName);
            Assert.Equal(new[] { "delete copy.xdc Copy", "delete copy.xdc Copy" }, _b.Seen);
            Assert.True(folder.DocInfos[0].Valid);
        }

        [Fact]
        public void CopyDocument_IsUndoneWhenTheAfterHandlerFails()
        {
            var a = _b.Doc("a1");
            var copyDocument = new CopyDocument(_b.Project, Rich);
            // The exception from the after handler propagates, and the root again holds only the
            // original instance.
            copyDocument.AfterCopyDocument += (copy, original) => throw new InvalidOperationException("host failed");

            Assert.Throws<InvalidOperationException>(() => copyDocument.Execute(a, _b.Root, 0));

            Assert.Equal("a1", _b.Layout());
            Assert.Same(a, _b.Root.DocInfos[0]);
        }

        [Fact]
        public void CreateDocument_TakesPagesFromOtherDocumentsAndFindsThemAfterTheIndexesMoved()
        {
            var a = _b.Doc("a1", "a2");
            var folder = _b.Folder(_b.Root);
            var b = _b.Doc(folder, "b1");
            var c = _b.Doc(folder, "c1", "c2");
            // Pages are identified by global document index and page index: a2 is page 1 of
            // document 0, and b1 and c1 are page 0 of documents 1 and 2.
            var pages = new List<PageDto>
            {
                new PageDto { Index = 1, Filename = "a2.tif", Document = new DocumentDto { GlobalIndex = 0 } },
                new PageDto { Index = 0, Filename = "b1.tif", Document = new DocumentDto { GlobalIndex = 1 } },
                new PageDto { Index = 0, Filename = "c1.tif", Document = new DocumentDto { GlobalIndex = 2 } }
            };
            var createDocument = new CreateDocument(_b.Project, Rich);
            createDocument.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation}");
            CscXDocInfo created = null;

            Assert.True(createDocument.CanExecute(_b.Root, pages));
            // Trace: the new document lands after a in the root and takes a2, b1 and c1. b is left
            // empty and removed (global index -1), c keeps c2 and becomes 2, and the new document
            // becomes 1.
            Assert.True(createDocument.Execute(_b.Root, pages, ref created));

            Assert.False(c.IsLoaded);
            Assert.Equal("a1|a2 b1 c1|{c2}", _b.Layout());
            Assert.Equal(new[] { 1, 2, -1 }, new[] { created.GlobalIndex, c.GlobalIndex, b.GlobalIndex });
            // The new document is named after the first listed page, a2, and a delete is reported
            // for b1 and c1 but not for a.
            Assert.Equal("a2.xdc", created.FileName);
            Assert.Equal(new[] { "delete b1.xdc Create", "delete c1.xdc Create" }, _b.Seen);
            Assert.True(created.Valid && a.Valid && c.Valid);
        }

        [Fact]
        public void CreateDocument_RemovesTheNewDocumentWhenAPageIsRefused()
        {
            _b.Doc("a1", "a2");
            var pages = new List<PageDto> { new PageDto { Index = 0, Filename = "a1.tif", Document = new DocumentDto { GlobalIndex = 0 } } };
            var createDocument = new CreateDocument(_b.Project, Rich);
            CscXDocInfo created = null;
            // Cancelling the per-page script event makes Execute return false.
            _b.ScriptCancels("Batch_BeforeCreateDocumentMovingPage");

            Assert.False(createDocument.Execute(_b.Root, pages, ref created));
            _b.Project.Script = (name, args) => { if (name == "Batch_BeforeCreateDocument") throw new InvalidOperationException("script failed"); };
            // A throwing Before script propagates; in both cases the layout below shows that
            // nothing was added.
            Assert.Throws<InvalidOperationException>(() => createDocument.Execute(_b.Root, pages, ref created));

            Assert.Equal("a1 a2", _b.Layout());
            // Masking the Invoice class makes CanExecute refuse the same pages.
            _b.Mask("Invoice");
            Assert.False(createDocument.CanExecute(_b.Root, pages));
        }

        [Fact]
        public void DeleteDocument_RemovesItAndReportsTheFile()
        {
            var folder = _b.Folder(_b.Root);
            _b.Doc(folder, "a1");
            var b = _b.Doc(folder, "b1");
            var deleteDocument = new DeleteDocument(_b.Project, Rich);
            deleteDocument.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation} {info}");
            deleteDocument.AfterDeleteDocument += (parent, index) => _b.Seen.Add($"after {parent.GlobalIndex}:{index}");

            // b is at index 1 of the folder with global index 1, which the after handler reports
            // as 1:1.
            Assert.True(deleteDocument.Execute(b));

            Assert.Equal("{a1}", _b.Layout());
            Assert.Equal(new[] { "delete b1.xdc Delete Document", "after 1:1" }, _b.Seen);
            Assert.Equal(new[] { "Batch_BeforeDeleteDocument", "Batch_AfterDeleteDocument" }, _b.Project.RaisedEvents);
        }

        [Fact]
        public void DeleteDocument_ScriptFailureCancelsOnlyWithoutThrowScriptException()
        {
            var a = _b.Doc("a1");
            var deleteDocument = new DeleteDocument(_b.Project, Rich);
            _b.Project.Script = (name, args) => throw new InvalidOperationException("script failed");

            // With the default setting the script failure throws; after the flag is set to false
            // the same failure cancels and returns false, and the document stays.
            Assert.Throws<InvalidOperationException>(() => deleteDocument.Execute(a));
            deleteDocument.ThrowScriptException = false;
            Assert.False(deleteDocument.Execute(a));

            Assert.Equal("a1", _b.Layout());
        }

        [Fact]
        public void MoveDocument_InsideTheFolderAndToAnother()
        {
            var a = _b.Doc("a1");
            var b = _b.Doc("b1");
            _b.Doc("c1");
            var folder = _b.Folder(_b.Root);
            var moveDocument = new MoveDocument(_b.Project, Rich);
            moveDocument.AfterMoveDocument += (d, to, toIndex, from, fromIndex) => _b.Seen.Add($"{d.FileName} {from.GlobalIndex}:{fromIndex} to {to.GlobalIndex}:{toIndex}");

            // Moving a document to the index it already has is refused.
            Assert.False(moveDocument.Execute(a, _b.Root, 0));
            // Index 3 is past the last of three documents; the after handler reports the resulting
            // index 2, as 0:0 to 0:2.
            Assert.True(moveDocument.Execute(a, _b.Root, 3));
            Assert.Equal("b1|c1|a1|{}", _b.Layout());

            Assert.True(moveDocument.Execute(b, folder, 0));
            Assert.Equal("c1|a1|{b1}", _b.Layout());
            // Global indexes number the root's documents first, then the folder's: c1 0, a1 1, b1
            // 2.
            Assert.Equal(new[] { 0, 1, 2 }, new[] { _b.Root.DocInfos[0], a, b }.Select(d => d.GlobalIndex));
            Assert.Equal(new[] { "a1.xdc 0:0 to 0:2", "b1.xdc 0:0 to 1:0" }, _b.Seen);
        }

        [Fact]
        public void CreateFolder_AroundDocumentsAndUnderAParent()
        {
            // A folder field name in the project appears as a field on each created folder.
            _b.Project.FolderFieldNames.Add("Customer");
            var a = _b.Doc("a1");
            _b.Doc("b1");
            var c = _b.Doc("c1");
            // Both documents that go into the folder are marked valid beforehand, and the new
            // folder is then expected to be valid.
            a.XDocument.Valid = c.XDocument.Valid = true;
            var createFolder = new CreateFolder(_b.Project, Rich);
            createFolder.AfterCreateFolder += f => _b.Seen.Add($"created level {f.Level}");

            // The folder is made at the end of the root around a and c, leaving b1 before it, and
            // its global index comes back through out.
            Assert.True(createFolder.Execute(new List<CscXDocInfo> { a, c }, out int globalIndex));
            Assert.Equal("b1|{a1|c1}", _b.Layout());
            var created = _b.Root.GetFolderByGlobalIndex(globalIndex);
            Assert.Same(_b.Root.Folders[0], created);
            Assert.True(created.Fields.ContainsKey("Customer"));
            Assert.True(created.Valid);

            // Creating a folder under the new one makes a level 2 child with global index 2, after
            // the root at 0 and the first folder at 1.
            Assert.True(createFolder.Execute(created, out globalIndex));
            Assert.Equal("b1|{a1|c1|{}}", _b.Layout());
            Assert.Equal(2, globalIndex);
            Assert.Equal(new[] { "created level 1", "created level 2" }, _b.Seen);
        }

        [Fact]
        public void CreateFolder_IsCancelledForADocumentByTheScript()
        {
            var a = _b.Doc("a1");
            _b.ScriptCancels("Batch_BeforeCreateFolderMovingDocument");

            // A cancelled document move cancels the whole creation: the out index is -1 and the
            // batch is unchanged.
            Assert.False(new CreateFolder(_b.Project, Rich).Execute(new List<CscXDocInfo> { a }, out int globalIndex));

            Assert.Equal(-1, globalIndex);
            Assert.Equal("a1", _b.Layout());
        }

        [Fact]
        public void DeleteFolder_RemovesItWithItsDocuments()
        {
            var first = _b.Folder(_b.Root);
            var second = _b.Folder(_b.Root);
            _b.Doc(second, "a1");
            var deleteFolder = new DeleteFolder(_b.Project, Rich);
            deleteFolder.AfterDeleteFolder += (parent, index) => _b.Seen.Add($"after {parent.GlobalIndex}:{index}");

            // The folder at index 1 of the root goes with its document, and the after handler gets
            // parent 0 and the old index 1.
            Assert.True(deleteFolder.Execute(second));

            Assert.Equal("{}", _b.Layout());
            Assert.Equal(new[] { "after 0:1" }, _b.Seen);
            // A host cancel on the remaining folder leaves it in place.
            deleteFolder.BeforeDeleteFolder += (CscXFolder f, ref bool cancel) => cancel = true;
            Assert.False(deleteFolder.Execute(first));
            Assert.Single(_b.Root.Folders);
        }

        [Fact]
        public void MergeFolder_AppendsTheSecondFoldersDocuments()
        {
            var first = _b.Folder(_b.Root);
            var second = _b.Folder(_b.Root);
            _b.Doc(first, "a1");
            _b.Doc(second, "b1");
            _b.Doc(second, "c1");
            var mergeFolder = new MergeFolder(_b.Project, Rich);
            mergeFolder.AfterMergeFolder += (f, index) => _b.Seen.Add("merged at " + index);

            // b1 and c1 follow a1 in the first folder and the second folder is gone; the after
            // handler receives index 1 here.
            Assert.True(mergeFolder.Execute(first, second));

            Assert.Equal("{a1|b1|c1}", _b.Layout());
            Assert.Equal(new[] { "merged at 1" }, _b.Seen);
        }

        [Fact]
        public void MoveFolder_InsideItsParentAndIntoAnotherFolder()
        {
            var first = _b.Folder(_b.Root);
            var second = _b.Folder(_b.Root);
            var third = _b.Folder(_b.Root);
            _b.Doc(first, "a1");
            _b.Doc(third, "c1");
            var moveFolder = new MoveFolder(_b.Project, Rich);

            // Index 1 is right after the folder itself, so its position would not change and the
            // move is refused.
            Assert.False(moveFolder.Execute(first, _b.Root, 1));
            Assert.True(moveFolder.Execute(first, _b.Root, 3));
            Assert.Equal("{}|{c1}|{a1}", _b.Layout());

            // Moving into second at 0 makes first level 2; depth-first numbering then gives root
            // 0, second 1, first 2 and third 3.
            Assert.True(moveFolder.Execute(first, second, 0));
            Assert.Equal("{{a1}}|{c1}", _b.Layout());
            Assert.Equal(2, first.Level);
            Assert.Equal(new[] { 2, 3 }, new[] { first.GlobalIndex, third.GlobalIndex });
            // Index 1 in second is again right after first's own place, so the move is refused.
            Assert.False(moveFolder.Execute(first, second, 1));
        }

        [Fact]
        public void SplitFolder_MovesTheRestIntoANewFolderWithItsFields()
        {
            _b.Project.FolderFieldNames.Add("Customer");
            var folder = _b.Folder(_b.Root);
            _b.Doc(folder, "a1");
            _b.Doc(folder, "b1");
            _b.Doc(folder, "c1");
            var splitFolder = new SplitFolder(_b.Project, Rich);
            splitFolder.AfterSplitFolder += (f, created) => _b.Seen.Add($"{f.GlobalIndex} split into {created.GlobalIndex}");

            // The root cannot be split, and index 0 would leave the original folder empty.
            Assert.False(splitFolder.Execute(_b.Root, 1));
            Assert.False(splitFolder.Execute(folder, 0));
            // Splitting before index 1 keeps a1 and moves b1 and c1 into the new folder with
            // global index 2, which also gets the Customer field.
            Assert.True(splitFolder.Execute(folder, 1));

            Assert.Equal("{a1}|{b1|c1}", _b.Layout());
            Assert.True(_b.Root.Folders[1].Fields.ContainsKey("Customer"));
            Assert.Equal(new[] { "1 split into 2" }, _b.Seen);
        }
    }
}
