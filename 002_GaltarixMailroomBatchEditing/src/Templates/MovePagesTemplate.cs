/*
 * Moves a list of pages, one at a time, within one document or into another document. The caller
 * supplies the single-page move as a callback. Execute works out the index for each call and
 * rewrites the remaining source indexes after each successful move, because earlier moves shift
 * page positions. CanExecute is the check to run first: it rejects missing input, read-only page
 * structures and, on request, documents whose validation forms define masked areas. The nested
 * MovePageHelper exposes the single-page MovePageTemplate move.
 */
using System;
using System.Collections.Generic;
using Galtarix.Cascade.Extensions;
using Galtarix.Cascade.Project;
using Galtarix.Cascade.XDoc;
using Galtarix.Mailroom.Logger;
using CscXDocInfo = Galtarix.Cascade.XDoc.CscXDocInfo;

namespace Galtarix.Mailroom.BatchEditing.Templates
{
    /// <summary>
    /// Holds no project or batch; all page changes go through the movePage callback that derived
    /// classes pass in.
    /// </summary>
    public class MovePagesTemplate : BatchEditingBase
    {
        private readonly string _className;

        protected MovePagesTemplate(string scope)
            : base("MovePagesTemplate")
        {
            _className = scope + ".MovePagesTemplate";
        }

        /// <summary>
        /// movePage(from, to) returns false to stop the sequence. fromPageIndexes is changed in
        /// place, and the method always returns true; movedPageCount tells how many calls
        /// succeeded.
        /// </summary>
        protected bool Execute(CscXDocInfo fromXDocInfo, List<int> fromPageIndexes, CscXDocInfo toXDocInfo, int toPageIndex, Func<int, int, bool> movePage, out int movedPageCount)
        {
            // Out parameters cannot be captured by lambdas, so the count is kept in a local and
            // copied out after the logged block.
            var localMovedPageCount = movedPageCount = 0;

            ExecuteWithStartEndDebugLog(() =>
            {
                // Keeps the original target, because toPageIndex itself is reassigned inside the
                // loop.
                var toIndex = toPageIndex;
                localMovedPageCount = 0;

                if (fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex)
                {
                    // Moving within same XDocInfo. This requires index adjustment.
                    BatchLogger.LogDebug(_className, nameof(Execute), $"Moving {fromPageIndexes.Count} pages inside same document.");
                    // Counts pages already taken from after the target, so each later one lands
                    // behind the previous ones.
                    var delta = 0;
                    for (var i = 0; i < fromPageIndexes.Count; ++i)
                    {
                        var index = fromPageIndexes[i];
                        if (index > toPageIndex)
                        {
                            // Example: pages [5, 6] to target 1 calls movePage(5, 1) and then
                            // movePage(6, 2), keeping the pages in their order.
                            toPageIndex = toIndex + delta;
                        }

                        // The loop stops at the first failure; pages moved before it are not moved
                        // back.
                        if (!movePage(index, toPageIndex))
                        {
                            break;
                        }

                        ++localMovedPageCount;
                        // Shifts the remaining entries by one when the move passed over them.
                        // Example: [0, 1] to target 5 turns the second entry into 0, so the next
                        // call is movePage(0, 5).
                        for (var j = i + 1; j < fromPageIndexes.Count; ++j)
                        {
                            // When moving page down previously generated numbers might have been changed and must be adjusted.
                            if (fromPageIndexes[j] <= index && fromPageIndexes[j] >= toPageIndex)
                            {
                                ++fromPageIndexes[j];
                            }

                            // When moving page up previously generated numbers might have been changed and must be adjusted.
                            if (fromPageIndexes[j] > index && fromPageIndexes[j] < toPageIndex)
                            {
                                --fromPageIndexes[j];
                            }
                        }

                        if (index > toPageIndex)
                        {
                            ++delta;
                        }
                    }
                }
                else
                {
                    // Moving between different XDocInfo with appending at the end.
                    BatchLogger.LogDebug(_className, nameof(Execute), $"Moving {fromPageIndexes.Count} pages to a different document.");
                    for (var i = 0; i < fromPageIndexes.Count; ++i)
                    {
                        var index = fromPageIndexes[i];
                        // Moved pages go to consecutive positions from toPageIndex. Example: [2,
                        // 5] to target 0 calls movePage(2, 0), then movePage(4, 1).
                        if (!movePage(index, toPageIndex + localMovedPageCount))
                        {
                            break;
                        }

                        ++localMovedPageCount;
                        for (var j = i + 1; j < fromPageIndexes.Count; ++j)
                        {
                            // When moving page down previously generated numbers might have been changed and must be adjusted.
                            if (index < fromPageIndexes[j])
                            {
                                // Taking a page out of the source shifts every later page down by
                                // one.
                                --fromPageIndexes[j];
                            }
                        }
                    }
                }
            }, _className, nameof(Execute), "MovePages sequence");

            movedPageCount = localMovedPageCount;
            BatchLogger.LogDebug(_className, nameof(Execute), @"Moved PageCount: " + movedPageCount);

            return true;
        }

        /// <summary>
        /// Checks run in order: missing source or page list, then read-only page structure on
        /// either document, then masking only if checkMasking is set.
        /// </summary>
        protected bool CanExecute(CscProject cscProject, CscXDocInfo fromXDocInfo, List<int> fromPageIndexes, CscXDocInfo toXDocInfo, int toPageIndex, bool checkMasking)
        {
            if (fromXDocInfo == null)
            {
                return false;
            }

            if (fromPageIndexes == null || fromPageIndexes.Count == 0)
            {
                return false;
            }

            if (fromXDocInfo.IsPageStructureReadOnly || toXDocInfo.IsPageStructureReadOnly)
            {
                return false;
            }

            if (!checkMasking)
            {
                return true;
            }

            // Forms are looked up by each document's extraction class; a null form counts as
            // having no masked areas.
            var fromValidationForm = cscProject.GetValidationForm(fromXDocInfo.ExtractionClass);

            var isSameXDocInfo = fromXDocInfo.GlobalIndex == toXDocInfo.GlobalIndex;

            if (isSameXDocInfo)
            {
                // Within one document only the source form is checked; any masked area blocks the
                // move.
                return fromValidationForm == null || fromValidationForm.MaskingSettings.MaskedAreas.Count == 0;
            }

            var toValidationForm = cscProject.GetValidationForm(toXDocInfo.ExtractionClass);
            // Between documents, masked areas on either form block the move.
            if (fromValidationForm != null && fromValidationForm.MaskingSettings.MaskedAreas.Count > 0)
            {
                return false;
            }

            if (toValidationForm != null && toValidationForm.MaskingSettings.MaskedAreas.Count > 0)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Gives derived classes a single-page mover with the scope "MovePageHelper", passing
        /// project and validation strategy through to MovePageTemplate.
        /// </summary>
        protected class MovePageHelper : MovePageTemplate
        {
            public MovePageHelper(CscProject cscProject, IModuleSpecificValidationStrategy validationStrategy)
                : base("MovePageHelper", cscProject, validationStrategy)
            {
            }

            /// <summary>
            /// Forwards all arguments unchanged to the base Execute, including the validate flag
            /// and the cancel result.
            /// </summary>
            public bool Execute(CscXDocInfo fromXDocInfo, int fromPageIndex, CscXDocInfo toXDocInfo, int toPageIndex, ICscScriptBatch scriptBatch, bool validate, out bool cancel)
            {
                return base.Execute(fromXDocInfo, fromPageIndex, toXDocInfo, toPageIndex, scriptBatch, validate, out cancel);
            }
        }
    }
}
