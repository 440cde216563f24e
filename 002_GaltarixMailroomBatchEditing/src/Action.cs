/*
 * Lists the action kinds None, Cut and Copy with explicit numeric values.
 */
namespace Galtarix.Mailroom.BatchEditing
{
  public enum Action
  {
    None = 0,
    Cut = 1,
    Copy = 2
  }
}
