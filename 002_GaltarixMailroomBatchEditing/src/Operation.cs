/*
 * Lists batch editing operations, from copy and move to rotate.
 */
namespace Galtarix.Mailroom.BatchEditing
{
  public enum Operation
  {
    Copy,
    Move,
    Split,
    Merge,
    Delete,
    Add,
    Create,
    Rotate
  }
}
