using System;
using Bentley.RalmeNo.Objects;
namespace Bentley.RalmeNo.Model
{
   /// <summary>
   /// A class that wraps a reference to an entity. The reference is an entity identifier, i.e. a string.
   /// </summary>
   internal class EntityTag
   {
      /// <summary>
      /// Gets the entity identifier.
      /// </summary>
      /// <value>The entity identifier.</value>
      public string ID
      {
         get;
         private set;
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="EntityTag"/> class.
      /// </summary>
      /// <param name="instanceId">The entity identifier of the entity held by this instance of the class.</param>
      internal EntityTag(string instanceId)
      {
         // The stored ID is the instance ID part returned by the descriptor, not necessarily the
         // string passed in, so two tags built from different strings can compare equal.
         ID = InstanceIdHelper.GetInstanceIdDescriptor(instanceId).InstanceID;
      }

      /// <summary>
      /// Returns whether this object is an equivalent of the given object.
      /// </summary>
      /// <param name="obj">The object to compare with</param>
      /// <returns></returns>
      public override bool Equals(Object obj)
      {
         EntityTag tag = obj as EntityTag;

         if (tag == null)
            return false;

         // Equality and the hash code both rest on ID alone, so tags with the same identifier are
         // interchangeable as dictionary keys.
         return ID == tag.ID;
      }
      /// <summary>
      /// Serves as a hash function for a particular type.
      /// </summary>
      /// <returns>
      /// A hash code for the current <see cref="T:System.Object"/>.
      /// </returns>
      public override int GetHashCode()
      {
         return ID.GetHashCode();
      }
   }
}
