/*
 * Runs the page and document operations of the validation module on small batches built by
 * TestBatch, and checks three results: the page layout as a string, whether documents end valid,
 * and the order in which events fire. Host handlers append to the shared Seen list, so its content
 * shows both which events were raised and in what order. Project.RaisedEvents records the script
 * events in the same way. Several tests make a handler or the script throw or cancel, and then
 * check that Execute returns false or rethrows and that the batch layout is as before.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Properties;
using Galtarix.Mailroom.BatchEditing.Validation;
using Xunit;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Tests
{
    /// <summary>
    /// The validation module's page operations on a batch built in the stand-in.
    /// </summary>
    public class PageOperationTests
    {
        /// <summary>
        /// xUnit builds a new instance of this class for every test, so every test gets its own
        /// project, batch and Seen list.
        /// </summary>
        private readonly TestBatch _b = new TestBatch();

        /// <summary>
        /// A new strategy on every access; all operations here validate as the rich client module
        /// does.
        /// </summary>
        private RichClientValidationStrategy Rich => new RichClientValidationStrategy();

        [Fact]
        public void AddPages_InsertsEveryPageOfATiffValidatesAndSaves()
        {
            var doc = _b.Doc("a1", "a2");
            var addPages = new AddPages(_b.Project, Rich);
            addPages.AfterAddPage += (d, index) => _b.Seen.Add("after " + index);
            addPages.SaveXDocument += d => _b.Seen.Add("save " + d.FileName);
            addPages.SaveRootXFolder += root => _b.Seen.Add("save root");

            // Three pages from m.tif go in at index 1, between a1 and a2; Layout prints each of
            // them as m because it uses the image file name.
            Assert.True(addPages.Execute(TestBatch.Tiff(TestBatch.NewFolder(), "m", 3), doc, 1));

            Assert.Equal("a1 m m m a2", _b.Layout());
            Assert.True(doc.Valid);
            // AfterAddPage fires once with the insertion index, not once per page, and the
            // document is saved before the root folder.
            Assert.Equal(new[] { "after 1", "save a1.xdc", "save root" }, _b.Seen);
            // The script sees one Before and one After event for the whole insert of three pages.
            Assert.Equal(new[] { "Batch_BeforeAddPage", "Batch_AfterAddPage" }, _b.Project.RaisedEvents);
        }

        [Fact]
        public void AddPages_RefusesOtherFilesAndMaskedClassesAndTakesThePagesBackWhenTheHostFails()
        {
            var doc = _b.Doc("a1");
            var folder = TestBatch.NewFolder();
            var addPages = new AddPages(_b.Project, Rich);
            addPages.ShowErrorMessageToUser += message => _b.Seen.Add(message);

            var text = Path.Combine(folder, "notes.txt");
            File.WriteAllText(text, "no image");
            // A file that is not an image gives false, not an exception, and its path is passed to
            // ShowErrorMessageToUser in the resource's message.
            Assert.False(addPages.Execute(text, doc, 0));
            Assert.Equal(new[] { string.Format(Resources.Error_NonSupportedExtensionsNotAllowed, text) }, _b.Seen);

            addPages.AfterAddPage += (d, index) => throw new InvalidOperationException("host failed");
            // The exception from a failing AfterAddPage handler reaches the caller, and the two
            // inserted pages are gone again, leaving only a1.
            Assert.Throws<InvalidOperationException>(() => addPages.Execute(TestBatch.Tiff(folder, "m", 2), doc, 1));
            Assert.Equal("a1", _b.Layout());

            // Invoice is doc's class, and one masked area on its validation form is enough for
            // CanExecute to refuse.
            _b.Mask("Invoice");
            Assert.False(addPages.CanExecute(doc, 0));
        }

        [Fact]
        public void CopyPage_ToTheFrontOfAnotherDocumentAsksForARename()
        {
            var a = _b.Doc("a1", "a2");
            var b = _b.Doc("b1");
            var copyPage = new CopyPage(_b.Project, Rich);
            copyPage.RenameXDocument += (CscXDocInfo d, ref string name) => _b.Seen.Add(d.FileName + " as " + name);
            copyPage.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation}");

            // Page 1 of a, which is a2, goes to index 0 of b, so b now starts with a2.
            Assert.True(copyPage.Execute(a, 1, b, 0));

            Assert.Equal("a1 a2|a2 b1", _b.Layout());
            // With a new first page the operation asks to rename b1.xdc to a2.xdc, then reports
            // the old name deleted with operation Copy.
            Assert.Equal(new[] { "b1.xdc as a2.xdc", "delete b1.xdc Copy" }, _b.Seen);
            // Only the target is validated; the source a was never validated after Doc made it and
            // stays invalid.
            Assert.True(b.Valid);
            Assert.False(a.Valid);
        }

        [Fact]
        public void CopyPage_IsUndoneWhenTheAfterHandlerFails()
        {
            var a = _b.Doc("a1", "a2");
            var b = _b.Doc("b1");
            var copyPage = new CopyPage(_b.Project, Rich);
            copyPage.AfterCopyPage += (to, toIndex, from, fromIndex) => throw new InvalidOperationException("host failed");

            // Page 0 of a would go to index 1 of b; the exception from AfterCopyPage reaches the
            // caller and the copy is taken back, leaving b with b1 alone.
            Assert.Throws<InvalidOperationException>(() => copyPage.Execute(a, 0, b, 1));

            Assert.Equal("a1 a2|b1", _b.Layout());
        }

        [Fact]
        public void DeletePage_RemovesThePageRenamesAndKeepsTheLastPage()
        {
            var doc = _b.Doc("a1", "a2");
            var deletePage = new DeletePage(_b.Project, Rich);
            deletePage.RenameXDocument += (CscXDocInfo d, ref string name) => _b.Seen.Add(d.FileName + " as " + name);
            deletePage.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation} {info}");
            deletePage.ClearClipboard += (operation, objectType) => _b.Seen.Add($"clear {operation} {objectType}");

            Assert.True(deletePage.Execute(doc, 0));

            Assert.Equal("a2", _b.Layout());
            // The clipboard is cleared first, for a Delete of a Page. Then a1.xdc, whose first
            // page went away, is renamed to a2.xdc, and the old name is reported deleted.
            Assert.Equal(new[] { "clear Delete Page", "a1.xdc as a2.xdc", "delete a1.xdc Delete Page" }, _b.Seen);
            Assert.True(doc.Valid);
            // A document down to one page is refused with a plain Exception, not with false.
            var error = Assert.Throws<Exception>(() => deletePage.Execute(doc, 0));
            Assert.Equal(Resources.Error_DeletePageNotSupportedForPageCountOfOne, error.Message);
        }

        [Fact]
        public void DeletePage_IsCancelledByTheHostOrTheScript()
        {
            var doc = _b.Doc("a1", "a2", "a3");
            var deletePage = new DeletePage(_b.Project, Rich);
            // The script sets the last argument of Batch_BeforeDeletePage, its cancel flag, so
            // Execute returns false.
            _b.ScriptCancels("Batch_BeforeDeletePage");
            Assert.False(deletePage.Execute(doc, 1));

            _b.Project.Script = null;
            // With no script, the host's BeforeDeletePage handler does the cancelling.
            deletePage.BeforeDeletePage += (CscXDocInfo d, int index, ref bool cancel) => cancel = true;
            Assert.False(deletePage.Execute(doc, 1));

            Assert.Equal("a1 a2 a3", _b.Layout());
            // Only the first call added a script event; the second call, without a script, added
            // none.
            Assert.Equal(new[] { "Batch_BeforeDeletePage" }, _b.Project.RaisedEvents);
        }

        [Fact]
        public void MovePage_InsideADocumentAndToAnother()
        {
            var a = _b.Doc("a1", "a2", "a3");
            var b = _b.Doc("b1");
            var movePage = new MovePage(_b.Project, Rich);
            movePage.AfterMovePage += (to, toIndex, from, fromIndex) => _b.Seen.Add($"{from.FileName}:{fromIndex} to {to.FileName}:{toIndex}");

            // Target index 3 counts positions before the page is taken out, so a1 goes to the end,
            // and the handler reports it as index 2.
            Assert.True(movePage.Execute(a, 0, a, 3));
            Assert.Equal("a2 a3 a1|b1", _b.Layout());

            Assert.True(movePage.Execute(a, 2, b, 1));
            Assert.Equal("a2 a3|b1 a1", _b.Layout());
            // The moving document is still called a1.xdc in the second event, although its first
            // page became a2 after the first move.
            Assert.Equal(new[] { "a1.xdc:0 to a1.xdc:2", "a1.xdc:2 to b1.xdc:1" }, _b.Seen);
            Assert.True(a.Valid && b.Valid);
        }

        [Fact]
        public void MovePage_RefusesTheSamePositionAndAPageOutOfRange()
        {
            var a = _b.Doc("a1", "a2", "a3");
            var movePage = new MovePage(_b.Project, Rich);

            // Moving page 1 to index 2 of the same document would leave it in place, because the
            // index counts before removal, so it is refused just like 1 to 1.
            Assert.False(movePage.CanExecute(a, 1, a, 2));
            Assert.False(movePage.Execute(a, 1, a, 2));
            Assert.False(movePage.Execute(a, 1, a, 1));
            // Index 3 is past the last of three pages, and -1 is below the first.
            Assert.False(movePage.Execute(a, 3, a, 0));
            Assert.False(movePage.CanExecute(a, -1, a, 0));

            Assert.Equal("a1 a2 a3", _b.Layout());
            // Refused moves raise no script event.
            Assert.Empty(_b.Project.RaisedEvents);
        }

        [Fact]
        public void MovePage_MergesAOnePageSourceIntoTheTarget()
        {
            var a = _b.Doc("a1");
            var b = _b.Doc("b1", "b2");
            var movePage = new MovePage(_b.Project, Rich);
            movePage.BeforeRemoveXDocInfo += d => _b.Seen.Add("remove " + d.FileName);
            movePage.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation} {info}");
            movePage.SaveXDocument += d => _b.Seen.Add("save " + d.FileName);

            // Moving the only page of a leaves a empty, so a is taken out of the batch.
            Assert.True(movePage.Execute(a, 0, b, 1));

            Assert.Equal("b1 a1 b2", _b.Layout());
            // A GlobalIndex of -1 shows that a left the batch, and b moves up to the first place.
            Assert.Equal(-1, a.GlobalIndex);
            Assert.Equal(0, b.GlobalIndex);
            // The host hears of a's removal before its file is reported deleted with operation
            // Move and info PageOutOfDocument, and b1.xdc is saved last.
            Assert.Equal(new[] { "remove a1.xdc", "delete a1.xdc Move PageOutOfDocument", "save b1.xdc" }, _b.Seen);
        }

        [Fact]
        public void MovePage_ScriptCancelsOrThrowsWithAndWithoutThrowScriptException()
        {
            var a = _b.Doc("a1", "a2", "a3");
            var movePage = new MovePage(_b.Project, Rich);
            _b.ScriptCancels("Batch_BeforeMovePage");
            Assert.False(movePage.Execute(a, 0, a, 2));

            // A script that throws: by default Execute rethrows, and the root folder's
            // FolderAccessDenied is false afterwards.
            _b.Project.Script = (name, args) => throw new InvalidOperationException("script failed");
            Assert.Throws<InvalidOperationException>(() => movePage.Execute(a, 0, a, 2));
            Assert.False(a.GetRootFolder().FolderAccessDenied);

            // With ThrowScriptException off, the same failure gives false instead of an exception.
            movePage.ThrowScriptException = false;
            Assert.False(movePage.Execute(a, 0, a, 2));

            Assert.Equal("a1 a2 a3", _b.Layout());
        }

        [Fact]
        public void MovePages_MovesEachPageInTurn()
        {
            var a = _b.Doc("a1", "a2", "a3", "a4");
            var b = _b.Doc("b1");
            // MovePages does its moves through the MovePage it is given.
            var movePages = new MovePages(new MovePage(_b.Project, Rich));

            Assert.True(movePages.CanExecute(a, new List<int> { 0, 2 }, b, 0));
            // Pages 0 and 2 (a1 and a3) go to the front of b in their original order, and moved
            // counts both of them.
            Assert.True(movePages.Execute(a, new List<int> { 0, 2 }, b, 0, out int moved));
            Assert.Equal(2, moved);
            Assert.Equal("a2 a4|a1 a3 b1", _b.Layout());

            // Page 1 of "a2 a4", which is a4, moves to index 0 of the same document.
            Assert.True(movePages.Execute(a, new List<int> { 1 }, a, 0, out moved));
            Assert.Equal("a4 a2|a1 a3 b1", _b.Layout());
        }

        [Fact]
        public void RotatePage_TurnsThePageUnlessTheClassHasMaskedAreas()
        {
            var doc = _b.Doc("a1", "a2");
            // Qualified so that it names the validation module's RotatePage and not
            // DocReview.RotatePage.
            var rotatePage = new Validation.RotatePage(_b.Project, Rich);
            rotatePage.BeforeRotatePage += (CscXDocInfo d, int index, CscRotationInfo rotation, ref bool cancel) => _b.Seen.Add($"{index} {rotation.Rotation}");
            rotatePage.ShowErrorMessageToUser += message => _b.Seen.Add(message);

            Assert.True(rotatePage.Execute(doc, 1, CscXDocRotationTypeEnum.CscXDocRotation_90));
            Assert.True(rotatePage.Execute(doc, 1, CscXDocRotationTypeEnum.CscXDocRotation_270));
            Assert.True(rotatePage.Execute(doc, 1, CscXDocRotationTypeEnum.CscXDocRotation_180));
            Assert.Equal(180, doc.XDocument.Pages[1].Rotation);
            Assert.True(doc.Valid);

            _b.Mask("Invoice");
            // With Invoice masked the rotation is refused: page 0 stays at 0, and Seen below holds
            // no BeforeRotatePage entry for index 0, only the error message.
            Assert.False(rotatePage.Execute(doc, 0, CscXDocRotationTypeEnum.CscXDocRotation_90));
            Assert.Equal(0, doc.XDocument.Pages[0].Rotation);
            Assert.Equal(new[] { "1 CscXDocRotation_90", "1 CscXDocRotation_270", "1 CscXDocRotation_180", Resources.Error_RedactedZones }, _b.Seen);
        }

        [Fact]
        public void SplitDocument_PutsTheRestIntoANewDocumentOfTheSuggestedClass()
        {
            var a = _b.Doc("a1", "a2", "a3");
            _b.Doc("b1");
            a.XDocument.ExtractionClass = "Letter";
            var splitDocument = new SplitDocument(_b.Project, Rich);
            splitDocument.SaveXDocument += d => _b.Seen.Add("save " + d.FileName);

            // Splitting at 0 or at the page count of 3 would leave one part empty, so both splits
            // are refused.
            Assert.False(splitDocument.Execute(a, 0));
            Assert.False(splitDocument.Execute(a, 3));
            Assert.True(splitDocument.Execute(a, 2));

            // Split at 2: a keeps a1 and a2, and the new document holding a3 goes right after a
            // and before b1.
            Assert.Equal("a1 a2|a3|b1", _b.Layout());
            var created = _b.Root.DocInfos[1];
            // The new document takes the suggested class Invoice, not a's class Letter.
            Assert.Equal(new[] { "Letter", "Invoice" }, new[] { a.ExtractionClass, created.ExtractionClass });
            Assert.True(a.Valid && created.Valid);
            Assert.Equal(new[] { "save a1.xdc", "save a3.xdc" }, _b.Seen);

            _b.Mask("Letter");
            // Masking a's own class Letter is enough to refuse a split.
            Assert.False(splitDocument.CanExecute(a, 1));
        }

        [Fact]
        public void MergeDocuments_AppendsTheSecondAndReportsItDeleted()
        {
            var a = _b.Doc("a1");
            var b = _b.Doc("b1", "b2");
            var mergeDocuments = new MergeDocuments(_b.Project, Rich);
            mergeDocuments.DeleteXDocument += (name, operation, info) => _b.Seen.Add($"delete {name} {operation} {info}");
            mergeDocuments.AfterMergeDocuments += (d, index) => _b.Seen.Add("merged at " + index);

            // A document cannot be merged with itself.
            Assert.False(mergeDocuments.CanExecute(a, a));
            Assert.True(mergeDocuments.CanExecute(a, b));
            Assert.True(mergeDocuments.Execute(a, b));

            Assert.Equal("a1 b1 b2", _b.Layout());
            // b's file is reported deleted, with operation Delete and info Document, before
            // AfterMergeDocuments fires with index 1.
            Assert.Equal(new[] { "delete b1.xdc Delete Document", "merged at 1" }, _b.Seen);
            Assert.True(a.Valid);
        }
    }
}
