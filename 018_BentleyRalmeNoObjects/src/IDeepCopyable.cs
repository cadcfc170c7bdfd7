/*
 * Types implementing this return a deep copy as a plain object.
 */
namespace Bentley.RalmeNo.Objects
    {
    public interface IDeepCopyable
        {
        object GetDeepCopy();
        }
    }
