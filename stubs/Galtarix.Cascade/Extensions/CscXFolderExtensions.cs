// Stand-in for the host's SDK helpers (Galtarix.Cascade.Extensions): run an action on a batch whose
// folder structure is locked (script events) or open (the edit itself), restoring the state afterwards.
using System;
using Galtarix.Cascade.XDoc;

namespace Galtarix.Cascade.Extensions
{
    public static class CscXFolderExtensions
    {
        public static void ExecuteWithFolderAccessDenied(this CscXFolder rootXFolder, Action action) => Execute(rootXFolder, true, action);

        public static void ExecuteWithFullFolderAccess(this CscXFolder rootXFolder, Action action) => Execute(rootXFolder, false, action);

        private static void Execute(CscXFolder rootXFolder, bool denied, Action action)
        {
            var previous = rootXFolder.FolderAccessDenied;
            rootXFolder.FolderAccessDenied = denied;
            try
            {
                action();
            }
            finally
            {
                rootXFolder.FolderAccessDenied = previous;
            }
        }
    }
}
