/*
 * Holds one pending cut or copy of a batch-editing object and decides whether it can be pasted
 * onto a target of a given kind. Copy and Cut store the object, its ObjectType and the Action, and
 * Clear resets all three; the constructor starts from that cleared state. CanPaste reads this
 * shared state and refuses while Action is None. Otherwise its answer depends on the held kind
 * paired with the target kind, plus folder levels for a cut folder pasted onto a folder.
 */
using Galtarix.Cascade.XDoc;

namespace Galtarix.Mailroom.BatchEditing
{
    public class Clipboard
    {
        public Clipboard()
        {
            Clear();
        }

        public Action Action { get; set; }
        public object ClipboardObject { get; set; }
        public ObjectType ObjectType { get; set; }

        public void Clear()
        {
            this.ClipboardObject = null;
            this.Action = Action.None;
            this.ObjectType = ObjectType.None;
        }

        public void Copy(ObjectType objectType, object copiedObject)
        {
            // A batch or folder can't be copied: asking to copy one empties the clipboard, so no
            // earlier copy or cut stays pasteable.
            if (objectType == ObjectType.Batch || objectType == ObjectType.Folder)
            {
                Clear();
            }
            else
            {
                this.ObjectType = objectType;
                this.ClipboardObject = copiedObject;

                // Action becomes Copy only when an object was supplied; without one the clipboard
                // is emptied.
                if (this.ClipboardObject != null)
                {
                    this.Action = Action.Copy;
                }
                else
                {
                    Clear();
                }
            }
        }

        public void Cut(ObjectType objectType, object cutObject)
        {
            // Only a batch is refused on cut, so unlike Copy a folder can be cut and held.
            if (objectType == ObjectType.Batch)
            {
                Clear();
            }
            else
            {
                // Action and type are set before the null check, and Clear below undoes both when
                // no object is given.
                Action = Action.Cut;
                this.ObjectType = objectType;

                if (cutObject != null)
                {
                    this.ClipboardObject = cutObject;
                }
                else
                {
                    // Without an object nothing is held, so no earlier object stays under the new
                    // type.
                    Clear();
                }
            }
        }

        /// <summary>
        /// The result depends on the held Action, then on the target kind, then on the held kind.
        /// destinationFolderLevel is read only when a cut folder or batch goes onto a folder. With
        /// its default of -1, that paste succeeds only for a held folder at level 0 or -1.
        /// </summary>
        public bool CanPaste(ObjectType toObjectType, int destinationFolderLevel = -1)
        {
            switch (this.Action)
            {
                case Action.None:
                    return false;

                case Action.Cut:
                    switch (toObjectType)
                    {
                        case ObjectType.Batch:
                            switch (ObjectType)
                            {
                                case ObjectType.Folder:
                                    // A cut folder goes straight into the batch only when its
                                    // parent is the root folder; the cast expects the held object
                                    // to be a CscXFolder.
                                    CscXFolder clipboardFolder = (CscXFolder)ClipboardObject;
                                    return clipboardFolder.ParentFolder.IsRootFolder;

                                case ObjectType.Document:
                                    return true;

                                default:
                                    return false;
                            }

                        case ObjectType.Folder:
                            switch (ObjectType)
                            {
                                case ObjectType.Batch:
                                case ObjectType.Folder:
                                    // A cut folder may land on a folder one level above it or on
                                    // one at the same level. For example, with the destination at
                                    // level 2, a held folder at level 3 or 2 passes, while one at
                                    // level 4 or 1 is refused.
                                    CscXFolder clipboardFolder = (CscXFolder)ClipboardObject;
                                    if (destinationFolderLevel + 1 == clipboardFolder.Level)
                                    {
                                        return true;
                                    }
                                    else if (destinationFolderLevel == clipboardFolder.Level)
                                    {
                                        return true;
                                    }

                                    return false;

                                case ObjectType.Document:
                                    return true;

                                default:
                                    return false;
                            }

                        case ObjectType.Document:
                            switch (ObjectType)
                            {
                                case ObjectType.Document:
                                case ObjectType.Page:
                                    return true;

                                default:
                                    return false;
                            }

                        case ObjectType.Page:
                            if (ObjectType == ObjectType.Page)
                            {
                                return true;
                            }

                            return false;
                    }

                    // Reached when the target kind matches no case above; control falls through to
                    // the final false.
                    break;

                case Action.Copy:
                    switch (toObjectType)
                    {
                        // A copied object can be placed in a batch or folder only if it is a
                        // document.
                        case ObjectType.Batch:
                        case ObjectType.Folder:
                            if (ObjectType == ObjectType.Document)
                            {
                                return true;
                            }

                            return false;

                        case ObjectType.Document:
                            switch (ObjectType)
                            {
                                // A copied folder may be pasted onto a document, though a cut
                                // folder may not.
                                case ObjectType.Folder:
                                case ObjectType.Document:
                                case ObjectType.Page:
                                    return true;

                                default:
                                    return false;
                            }

                        case ObjectType.Page:
                            if (ObjectType == ObjectType.Page)
                            {
                                return true;
                            }

                            return false;
                    }

                    break;
            }

            // Any Action or target kind not handled above is treated as not pasteable.
            return false;
        }
    }
}
