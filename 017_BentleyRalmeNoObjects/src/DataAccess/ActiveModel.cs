/*
 * Abstract description of a model, exposing its name and its read-only, indexed and
 * three-dimensional flags.
 */
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public abstract class ActiveModel
    {
        public abstract bool IsReadOnly { get; }
        public abstract bool IsIndexed { get; }
        public abstract string ModelName { get; }
        public abstract bool IsThreeD { get; }
    }
}
