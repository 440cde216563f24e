#pragma warning disable SA1025 // Code should not contain multiple whitespace in a row

//Useful for memberwise combining of values (for instance, ObjectType.Document | ObjectType.Page)
using System;
namespace Galtarix.Mailroom.BatchEditing
{
  [Flags]
  public enum ObjectType
  {
    None = 0,
    /// <summary>
    /// Each value is a single bit so members can be combined.
    /// </summary>
    Batch = 1 << 0,
    Folder = 1 << 1,
    Document = 1 << 2,
    Page = 1 << 3,
    /// <summary>
    /// All sets every bit, so it matches any combination of the flags above.
    /// </summary>
    All = int.MaxValue
  }
}
