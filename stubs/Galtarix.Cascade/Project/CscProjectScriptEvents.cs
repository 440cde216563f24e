// Stand-in for the host's project script events (Galtarix.Cascade.Project, the project's RaiseEvent...
// methods): each raises the event "Batch_<name>" through ICscProject.RaiseScriptEvent and reads the
// cancel flag and class name back as the script left them.
using Galtarix.Cascade.XDoc;

namespace Galtarix.Cascade.Project
{
    public static class CscProjectScriptEvents
    {
        private static bool Cancel(object[] args) => (bool)args[args.Length - 1];

        private static bool Cancel(object[] args, ref string className)
        {
            className = (string)args[args.Length - 2];
            return (bool)args[args.Length - 1];
        }

        public static void RaiseEventBeforeAddPage(this ICscProject p, CscXDocInfo xDocInfo, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeAddPage", xDocInfo, cancel));
        public static void RaiseEventAfterAddPage(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex) => p.RaiseScriptEvent("Batch_AfterAddPage", xDocInfo, pageIndex);
        public static void RaiseEventBeforeCopyPage(this ICscProject p, CscXDocInfo toXDocInfo, int toPageIndex, CscXDocInfo xDocInfo, int pageIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCopyPage", toXDocInfo, toPageIndex, xDocInfo, pageIndex, cancel));
        public static void RaiseEventAfterCopyPage(this ICscProject p, CscXDocInfo toXDocInfo, int toPageIndex, CscXDocInfo xDocInfo, int pageIndex) => p.RaiseScriptEvent("Batch_AfterCopyPage", toXDocInfo, toPageIndex, xDocInfo, pageIndex);
        public static void RaiseEventBeforeDeletePage(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeDeletePage", xDocInfo, pageIndex, cancel));
        public static void RaiseEventAfterDeletePage(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex) => p.RaiseScriptEvent("Batch_AfterDeletePage", xDocInfo, pageIndex);
        public static void RaiseEventBeforeMovePage(this ICscProject p, CscXDocInfo toXDocInfo, int toPageIndex, CscXDocInfo xDocInfo, int pageIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeMovePage", toXDocInfo, toPageIndex, xDocInfo, pageIndex, cancel));
        public static void RaiseEventAfterMovePage(this ICscProject p, CscXDocInfo toXDocInfo, int toPageIndex, CscXDocInfo xDocInfo, int pageIndex) => p.RaiseScriptEvent("Batch_AfterMovePage", toXDocInfo, toPageIndex, xDocInfo, pageIndex);
        public static void RaiseEventBeforeRotatePage(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeRotatePage", xDocInfo, pageIndex, rotation, cancel));
        public static void RaiseEventAfterRotatePage(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex, CscXDocRotationTypeEnum rotation) => p.RaiseScriptEvent("Batch_AfterRotatePage", xDocInfo, pageIndex, rotation);
        public static void RaiseEventBeforeMergeDocument(this ICscProject p, CscXDocInfo firstXDocInfo, CscXDocInfo secondXDocInfo, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeMergeDocument", firstXDocInfo, secondXDocInfo, cancel));
        public static void RaiseEventAfterMergeDocument(this ICscProject p, CscXDocInfo xDocInfo, int mergedAtPageIndex) => p.RaiseScriptEvent("Batch_AfterMergeDocument", xDocInfo, mergedAtPageIndex);
        public static void RaiseEventBeforeSplitDocument(this ICscProject p, CscXDocInfo xDocInfo, int splitBeforePageIndex, ref string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeSplitDocument", xDocInfo, splitBeforePageIndex, className, cancel), ref className);
        public static void RaiseEventAfterSplitDocument(this ICscProject p, CscXDocInfo xDocInfo, CscXDocInfo newXDocInfo) => p.RaiseScriptEvent("Batch_AfterSplitDocument", xDocInfo, newXDocInfo);
        public static void RaiseEventBeforeCopyPageToNewDocument(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex, ref string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCopyPageToNewDocument", xDocInfo, pageIndex, className, cancel), ref className);
        public static void RaiseEventAfterCopyPageToNewDocument(this ICscProject p, CscXDocInfo xDocInfo, int pageIndex, CscXDocInfo newXDocInfo) => p.RaiseScriptEvent("Batch_AfterCopyPageToNewDocument", xDocInfo, pageIndex, newXDocInfo);
        public static void RaiseEventBeforeConfirmClass(this ICscProject p, CscXDocInfo xDocInfo, string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeConfirmClass", xDocInfo, className, cancel));
        public static void RaiseEventAfterConfirmClass(this ICscProject p, CscXDocInfo xDocInfo) => p.RaiseScriptEvent("Batch_AfterConfirmClass", xDocInfo);
        public static void RaiseEventBeforeChangeClass(this ICscProject p, CscXDocInfo xDocInfo, ref string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeChangeClass", xDocInfo, className, cancel), ref className);
        public static void RaiseEventAfterChangeClass(this ICscProject p, CscXDocInfo xDocInfo, string originalClassName) => p.RaiseScriptEvent("Batch_AfterChangeClass", xDocInfo, originalClassName);
        public static void RaiseEventBeforeAddDocument(this ICscProject p, ref string className, int pageCount, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeAddDocument", pageCount, className, cancel), ref className);
        public static void RaiseEventAfterAddDocument(this ICscProject p, CscXDocInfo xDocInfo) => p.RaiseScriptEvent("Batch_AfterAddDocument", xDocInfo);
        public static void RaiseEventBeforeCopyDocument(this ICscProject p, CscXDocInfo xDocInfo, ref string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCopyDocument", xDocInfo, className, cancel), ref className);
        public static void RaiseEventAfterCopyDocument(this ICscProject p, CscXDocInfo newXDocInfo, CscXDocInfo xDocInfo) => p.RaiseScriptEvent("Batch_AfterCopyDocument", newXDocInfo, xDocInfo);
        public static void RaiseEventBeforeCreateDocument(this ICscProject p, CscXDocInfo newXDocInfo, int pageCount, ref string className, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCreateDocument", newXDocInfo, pageCount, className, cancel), ref className);
        public static void RaiseEventBeforeCreateDocumentMovingPage(this ICscProject p, CscXDocInfo newXDocInfo, int newPageIndex, CscXDocInfo xDocInfo, int pageIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCreateDocumentMovingPage", newXDocInfo, newPageIndex, xDocInfo, pageIndex, cancel));
        public static void RaiseEventAfterCreateDocument(this ICscProject p, CscXDocInfo newXDocInfo) => p.RaiseScriptEvent("Batch_AfterCreateDocument", newXDocInfo);
        public static void RaiseEventBeforeDeleteDocument(this ICscProject p, CscXDocInfo xDocInfo, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeDeleteDocument", xDocInfo, cancel));
        public static void RaiseEventAfterDeleteDocument(this ICscProject p, CscXFolder parentXFolder, int indexInFolder) => p.RaiseScriptEvent("Batch_AfterDeleteDocument", parentXFolder, indexInFolder);
        public static void RaiseEventBeforeMoveDocument(this ICscProject p, CscXDocInfo xDocInfo, CscXFolder toXFolder, int toIndex, CscXFolder fromXFolder, int fromIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeMoveDocument", xDocInfo, toXFolder, toIndex, fromXFolder, fromIndex, cancel));
        public static void RaiseEventAfterMoveDocument(this ICscProject p, CscXDocInfo xDocInfo, CscXFolder toXFolder, int toIndex, CscXFolder fromXFolder, int fromIndex) => p.RaiseScriptEvent("Batch_AfterMoveDocument", xDocInfo, toXFolder, toIndex, fromXFolder, fromIndex);
        public static void RaiseEventBeforeCreateFolder(this ICscProject p, CscXFolder newXFolder, int documentCount, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCreateFolder", newXFolder, documentCount, cancel));
        public static void RaiseEventBeforeCreateFolderMovingDocument(this ICscProject p, CscXDocInfo xDocInfo, CscXFolder newXFolder, int toIndex, CscXFolder fromXFolder, int fromIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeCreateFolderMovingDocument", xDocInfo, newXFolder, toIndex, fromXFolder, fromIndex, cancel));
        public static void RaiseEventAfterCreateFolder(this ICscProject p, CscXFolder newXFolder) => p.RaiseScriptEvent("Batch_AfterCreateFolder", newXFolder);
        public static void RaiseEventBeforeDeleteFolder(this ICscProject p, CscXFolder xFolder, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeDeleteFolder", xFolder, cancel));
        public static void RaiseEventAfterDeleteFolder(this ICscProject p, CscXFolder parentXFolder, int indexInFolder) => p.RaiseScriptEvent("Batch_AfterDeleteFolder", parentXFolder, indexInFolder);
        public static void RaiseEventBeforeMergeFolder(this ICscProject p, CscXFolder firstXFolder, CscXFolder secondXFolder, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeMergeFolder", firstXFolder, secondXFolder, cancel));
        public static void RaiseEventAfterMergeFolder(this ICscProject p, CscXFolder xFolder, int mergedDocumentIndex) => p.RaiseScriptEvent("Batch_AfterMergeFolder", xFolder, mergedDocumentIndex);
        public static void RaiseEventBeforeMoveFolder(this ICscProject p, CscXFolder xFolder, CscXFolder toXFolder, int toIndex, CscXFolder fromXFolder, int fromIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeMoveFolder", xFolder, toXFolder, toIndex, fromXFolder, fromIndex, cancel));
        public static void RaiseEventAfterMoveFolder(this ICscProject p, CscXFolder xFolder, CscXFolder toXFolder, int toIndex, CscXFolder fromXFolder, int fromIndex) => p.RaiseScriptEvent("Batch_AfterMoveFolder", xFolder, toXFolder, toIndex, fromXFolder, fromIndex);
        public static void RaiseEventBeforeSplitFolder(this ICscProject p, CscXFolder xFolder, int splitBeforeDocumentIndex, ref bool cancel) => cancel = Cancel(p.RaiseScriptEvent("Batch_BeforeSplitFolder", xFolder, splitBeforeDocumentIndex, cancel));
        public static void RaiseEventAfterSplitFolder(this ICscProject p, CscXFolder xFolder, CscXFolder newXFolder) => p.RaiseScriptEvent("Batch_AfterSplitFolder", xFolder, newXFolder);
    }
}
