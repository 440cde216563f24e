/*
 * Checks the document review operations and the static rotation helper on batches from TestBatch.
 * Also checks the clipboard's paste rules, how the project picks a suggested class, which
 * validation strategy the factory picks, and what each strategy does to Valid flags. Results are
 * read from page rotation, layout strings, Valid flags, the script events in Project.RaisedEvents,
 * and the clipboard's Action and CanPaste answers. Mask and ScriptCancels set up masked classes
 * and cancelling scripts before an operation runs.
 */
using System.ComponentModel;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.DocReview;
using Galtarix.Mailroom.BatchEditing.Validation;
using Xunit;

namespace Galtarix.Mailroom.BatchEditing.Tests
{
    /// <summary>
    /// Document review's operations, the static rotation, the clipboard, the suggested class and the
    /// validation strategies.
    /// </summary>
    public class ReviewAndHelperTests
    {
        /// <summary>
        /// A new TestBatch for every test, since xUnit builds a new instance of this class for each
        /// one.
        /// </summary>
        private readonly TestBatch _b = new TestBatch();

        [Fact]
        public void DocReviewRotatePage_RotatesMaskedClassesAndMarksTheDocumentForReview()
        {
            var doc = _b.Doc("a1");
            // Set valid first so the test can see the operation clear the flag.
            doc.XDocument.Valid = true;
            _b.Mask("Invoice");

            // The validation module's RotatePage refuses a masked class, but this one still turns
            // page 0 to 90.
            Assert.True(new DocReview.RotatePage(_b.Project, new DocumentReviewValidationStrategy()).Execute(doc, 0, CscXDocRotationTypeEnum.CscXDocRotation_90));

            Assert.Equal(90, doc.XDocument.Pages[0].Rotation);
            Assert.False(doc.Valid);
            Assert.Equal(new[] { "Batch_BeforeRotatePage", "Batch_AfterRotatePage" }, _b.Project.RaisedEvents);
        }

        [Fact]
        public void DocReviewSplitDocument_SplitsMaskedClassesWithoutValidating()
        {
            // Document review mode, with a valid document of the masked class Letter.
            _b.Project.ScriptExecutionMode = CscScriptExecutionMode.CscScriptExecutionMode_DocReview;
            var a = _b.Doc("a1", "a2");
            a.XDocument.ExtractionClass = "Letter";
            a.XDocument.Valid = true;
            _b.Mask("Letter");

            Assert.True(new DocReview.SplitDocument(_b.Project, new DocumentReviewValidationStrategy()).Execute(a, 1));

            // Split at 1 gives two one-page documents.
            Assert.Equal("a1|a2", _b.Layout());
            var created = _b.Root.DocInfos[1];
            // The new document gets the suggested class Invoice, and both documents end invalid
            // although a was valid before.
            Assert.Equal("Invoice", created.ExtractionClass);
            Assert.False(a.Valid || created.Valid);
        }

        [Fact]
        public void StaticRotatePage_RotatesWithoutValidationAndReportsSuccessEvenWhenTheScriptCancels()
        {
            var doc = _b.Doc("a1");

            // With false as the last argument no script event is raised, and the document is not
            // validated.
            Assert.True(RotatePage.Execute(_b.Project, doc, 0, CscXDocRotationTypeEnum.CscXDocRotation_180, false));
            Assert.Equal(180, doc.XDocument.Pages[0].Rotation);
            Assert.False(doc.Valid);
            Assert.Empty(_b.Project.RaisedEvents);

            _b.ScriptCancels("Batch_BeforeRotatePage");
            // With true, the script's cancel leaves the page at 180, yet Execute still returns
            // true.
            Assert.True(RotatePage.Execute(_b.Project, doc, 0, CscXDocRotationTypeEnum.CscXDocRotation_90, true));
            Assert.Equal(180, doc.XDocument.Pages[0].Rotation);
        }

        [Fact]
        public void Clipboard_CopyHoldsDocumentsAndPagesButNoFolders()
        {
            var folder = _b.Folder(_b.Root);
            var clipboard = new Clipboard();
            Assert.False(clipboard.CanPaste(ObjectType.Page));

            // A copied page can be pasted onto a page or a document, but not into a folder.
            clipboard.Copy(ObjectType.Page, "page");
            Assert.True(clipboard.CanPaste(ObjectType.Page));
            Assert.True(clipboard.CanPaste(ObjectType.Document));
            Assert.False(clipboard.CanPaste(ObjectType.Folder));

            // A copied document can be pasted into the batch or a folder, but not onto a page.
            clipboard.Copy(ObjectType.Document, "document");
            Assert.True(clipboard.CanPaste(ObjectType.Batch));
            Assert.True(clipboard.CanPaste(ObjectType.Folder));
            Assert.False(clipboard.CanPaste(ObjectType.Page));

            // Copying a folder is not taken: it clears the clipboard, dropping the document copied
            // before.
            clipboard.Copy(ObjectType.Folder, folder);
            Assert.Equal(Action.None, clipboard.Action);
            Assert.Null(clipboard.ClipboardObject);
            Assert.False(clipboard.CanPaste(ObjectType.Document));
        }

        [Fact]
        public void Clipboard_CutFolderGoesOneLevelUpOrToItsOwnLevel()
        {
            var level1 = _b.Folder(_b.Root);
            var level2 = _b.Folder(level1);
            var clipboard = new Clipboard();

            // A cut folder directly below the root can go into the batch.
            clipboard.Cut(ObjectType.Folder, level1);
            Assert.True(clipboard.CanPaste(ObjectType.Batch));
            // A folder one level deeper cannot go into the batch; into a folder it may go with the
            // second argument 1 or 2, but not 0 or 3.
            clipboard.Cut(ObjectType.Folder, level2);
            Assert.False(clipboard.CanPaste(ObjectType.Batch));
            Assert.True(clipboard.CanPaste(ObjectType.Folder, 1));
            Assert.True(clipboard.CanPaste(ObjectType.Folder, 2));
            Assert.False(clipboard.CanPaste(ObjectType.Folder, 0));
            Assert.False(clipboard.CanPaste(ObjectType.Folder, 3));
            Assert.False(clipboard.CanPaste(ObjectType.Document));

            // Cut documents go into the batch, a folder or a document, but not onto a page; cut
            // pages go onto a page or a document, but not into a folder.
            clipboard.Cut(ObjectType.Document, "document");
            Assert.True(clipboard.CanPaste(ObjectType.Batch) && clipboard.CanPaste(ObjectType.Folder) && clipboard.CanPaste(ObjectType.Document));
            Assert.False(clipboard.CanPaste(ObjectType.Page));
            clipboard.Cut(ObjectType.Page, "page");
            Assert.True(clipboard.CanPaste(ObjectType.Page) && clipboard.CanPaste(ObjectType.Document));
            Assert.False(clipboard.CanPaste(ObjectType.Folder));

            // Cutting the batch itself leaves nothing to paste.
            clipboard.Cut(ObjectType.Batch, _b.Root);
            Assert.Equal(Action.None, clipboard.Action);

            clipboard.Copy(ObjectType.Document, "document");
            // Cutting a null folder clears the document copied just before.
            clipboard.Cut(ObjectType.Folder, null);
            Assert.False(clipboard.CanPaste(ObjectType.Batch));
        }

        [Fact]
        public void GetSuggestedClassName_TakesTheOnlyKeyingClassOrAKeyingDefault()
        {
            // Invoice is the only class shown in keying, so it is suggested.
            Assert.Equal("Invoice", _b.Project.GetSuggestedClassName());

            _b.Project.get_ClassByName("Letter").ShowInKeyingModules = true;
            // With two keying classes nothing is suggested, unless the default class is one of
            // them, as Letter with id 2 is.
            Assert.Equal(string.Empty, _b.Project.GetSuggestedClassName());
            _b.Project.DefaultClassId = 2;
            Assert.Equal("Letter", _b.Project.GetSuggestedClassName());

            _b.Project.Classes.Add(new CscClass(3, "Memo"));
            // Memo, with id 3, is not shown in keying, so as the default class it gives an empty
            // name.
            _b.Project.DefaultClassId = 3;
            Assert.Equal(string.Empty, _b.Project.GetSuggestedClassName());
        }

        [Fact]
        public void ModuleValidatorFactory_PicksTheStrategyByModeAndModuleType()
        {
            Assert.IsType<RichClientValidationStrategy>(ModuleValidatorFactory.Create(_b.Project));
            _b.Project.ScriptExecutionModuleType = CscScriptExecutionModuleType.CscScriptExecutionModuleType_ThinClient;
            Assert.IsType<ThinClientValidationStrategy>(ModuleValidatorFactory.Create(_b.Project));
            _b.Project.ScriptExecutionModuleType = (CscScriptExecutionModuleType)99;
            // An unknown module type in validation mode throws InvalidEnumArgumentException.
            Assert.Throws<InvalidEnumArgumentException>(() => ModuleValidatorFactory.Create(_b.Project));

            _b.Project.ScriptExecutionMode = CscScriptExecutionMode.CscScriptExecutionMode_DocReview;
            // Document review mode picks its strategy while the module type is still the unknown
            // 99, so that mode does not read the module type.
            Assert.IsType<DocumentReviewValidationStrategy>(ModuleValidatorFactory.Create(_b.Project));
            _b.Project.ScriptExecutionMode = (CscScriptExecutionMode)99;
            Assert.Throws<InvalidEnumArgumentException>(() => ModuleValidatorFactory.Create(_b.Project));
        }

        [Fact]
        public void ClientStrategies_ValidateTheDocumentByItsClassThenItsFolders()
        {
            var folder = _b.Folder(_b.Root);
            // doc sits in a subfolder so the test can see validity reach both the folder and the
            // root.
            var doc = _b.Doc(folder, "a1");
            IModuleSpecificValidationStrategy[] strategies = { new RichClientValidationStrategy(), new ThinClientValidationStrategy() };
            foreach (var strategy in strategies)
            {
                // Reset before each strategy so that each one has to validate the document again.
                doc.MarkDocumentAsInvalid();
                strategy.Execute(_b.Project, doc);
                Assert.True(doc.Valid && folder.Valid && _b.Root.Valid);
            }

            // A class rule that fails turns the document, its folder and the root invalid.
            _b.Project.get_ClassByName("Invoice").ValidationRule = xDocument => false;
            new RichClientValidationStrategy().Execute(_b.Project, doc);
            Assert.False(doc.Valid || folder.Valid || _b.Root.Valid);
        }

        [Fact]
        public void DocumentReviewStrategy_MarksKnownClassesForReview()
        {
            var known = _b.Doc("a1");
            var unknown = _b.Doc("b1");
            known.XDocument.Valid = unknown.XDocument.Valid = true;
            unknown.XDocument.ExtractionClass = "Unknown";

            var strategy = new DocumentReviewValidationStrategy();
            strategy.Execute(_b.Project, known);
            strategy.Execute(_b.Project, unknown);

            // Only a document of a class the project knows is marked for review; the one with
            // class Unknown stays valid.
            Assert.False(known.Valid);
            Assert.True(unknown.Valid);
        }
    }
}
