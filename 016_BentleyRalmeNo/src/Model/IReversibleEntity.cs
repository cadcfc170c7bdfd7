/*
 * Exposes a read-only reverse status and a method that reverses the entity.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
    public interface IReversibleEntity
    {
        bool ReverseStatus { get; }
        void Reverse();
    }
}
