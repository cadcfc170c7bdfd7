/*
 * Immutable pair of an ObjectKey and a string set together at construction; no other behavior.
 */
namespace Bentley.RalmeNo.Objects.Engine
    {
    #region Helper classes
    internal class QualifiedInstanceKeyHolder
        {
        public ObjectKey Key { get; }
        public string AssociatedString { get; }

        public QualifiedInstanceKeyHolder(ObjectKey key, string associatedString)
            {
            Key = key;
            AssociatedString = associatedString;
            }
        }    
    #endregion
    }
