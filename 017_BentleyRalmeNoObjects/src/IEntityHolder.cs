/*
 * Declares a contract for types that expose a single held entity, read-only.
 */
namespace Bentley.RalmeNo.Objects
{
  public interface IEntityHolder
  {
    /// <summary>
    /// Typed as object, so callers must cast it to use members of the entity's own type.
    /// </summary>
    object Entity { get; }
  }
}
