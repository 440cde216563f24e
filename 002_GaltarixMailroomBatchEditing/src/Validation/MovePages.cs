/*
 * Moves several pages by repeating a single-page move. The template is given a callback that moves
 * one page at a time, using a source index and a target index that the template supplies, and the
 * wrapped MovePage carries each move out.
 */
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.BatchEditing.Templates;
using System.Collections.Generic;

namespace Galtarix.Mailroom.BatchEditing.Validation
{
   public class MovePages : MovePagesTemplate
   {
      private readonly
         MovePage
            _movePage;

      public MovePages(MovePage movePage)
         : base("Validation")
      {
         _movePage = movePage;
      }

      public bool
         Execute
            (CscXDocInfo fromXDocInfo, List<int> fromPageIndexes, CscXDocInfo toXDocInfo, int toPageIndex,
             out int movedPageCount)
      {
         return Execute(fromXDocInfo, fromPageIndexes, toXDocInfo, toPageIndex,
            movePage:
               (fromPageIndex, localToPageIndex) =>
                  _movePage.Execute(fromXDocInfo, fromPageIndex, toXDocInfo, localToPageIndex),
            movedPageCount: out movedPageCount);
      }

      public bool CanExecute
         (CscXDocInfo fromXDocInfo, List<int> fromPageIndexes, CscXDocInfo toXDocInfo, int toPageIndex)
      {
         // The check uses the wrapped MovePage's project and passes true for the template's final
         // flag.
         return CanExecute(_movePage.GetCscProject(), fromXDocInfo, fromPageIndexes, toXDocInfo, toPageIndex, true);
      }
   }
}
