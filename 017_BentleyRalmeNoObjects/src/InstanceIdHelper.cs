/*
 * Converts between string instance ids and object keys, splits ids of the form "digits:rest" into
 * a numeric object-space id and the remainder, and builds relationship ids. GetObjectKeyInternal
 * trims its input. A null or blank id yields no key. Persisted ids start with ":", so their
 * object-space prefix is empty.
 */
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using System;

namespace Bentley.RalmeNo.Objects
{
    public static class InstanceIdHelper
    {
        public static ObjectKey GetObjectKey(string instanceId)
        {
            return GetObjectKeyInternal(instanceId);
        }

        internal static ObjectKeyInternal GetObjectKeyInternal(string instanceId)
        {
            // Null, empty and whitespace-only ids give null rather than throwing, and the key
            // stores the trimmed id.
            if (instanceId != null)
            {
                instanceId = instanceId.Trim();
                if (instanceId != String.Empty)
                {
                    return new ObjectKeyInternal(instanceId, null);
                }
            }

            return null;
        }

        public static string GetInstanceId(ObjectKey objectKey)
        {
            // Only keys of the internal type carry an id; for any other ObjectKey, or null, this
            // returns null.
            if (objectKey is ObjectKeyInternal objectKeyInternal)
            {
                return objectKeyInternal.InstanceId;
            }

            return null;
        }

        /// <summary>
        /// For example, "7" and "abc" give "7:abc".
        /// </summary>
        public static string GetInstanceId(string objectSpaceId, string instanceId)
        {
            return objectSpaceId + ":" + instanceId;
        }

        public static InstanceIdDescriptor GetInstanceIdDescriptor(string instanceId)
        {
            // architecturally determined that persisted elements will have no objectSpaceId.
            int i = 0;
            string testInstanceId;
            UInt32 objectSpaceId = 0;
            // Accumulates decimal digits up to the first ':'. For example, "12:ab" gives 12 and
            // "ab", and ":ab" gives 0 and "ab".
            do
            {
                char character = instanceId[i++];

                if (character == ':')
                {
                    testInstanceId = instanceId.Substring(i);
                    break;
                }

                objectSpaceId = (objectSpaceId * 10) + (uint)(character - '0');
            } while (true);

            return new InstanceIdDescriptor(objectSpaceId, testInstanceId);
        }

        /// <summary>
        /// A leading colon means an empty prefix, which GetInstanceIdDescriptor reads as object
        /// space 0.
        /// </summary>
        public static bool IsPersisted(string instanceId)
        {
            return instanceId.StartsWith(":");
        }

        public static string CreateRelationshipInstanceId(string sourceInstanceId, string targetInstanceId, IECRelationshipClass relationshipClass)
        {
            // For example, "a", "b", schema "S" and class "R" give "a:::b:::S:::R".
            return sourceInstanceId + ":::" + targetInstanceId + ":::" + relationshipClass.Schema.FullName + ":::" + relationshipClass.Name;
        }

        public static string CreateRelationshipInstanceId(IECRelationshipInstance relationshipInstance)
        {
            return CreateRelationshipInstanceId(relationshipInstance.Source.InstanceId, relationshipInstance.Target.InstanceId, relationshipInstance.ClassDefinition as IECRelationshipClass);
        }
    }
}
