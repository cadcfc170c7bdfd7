/*
 * Identifies an instance inside one ObjectSpace and forwards every query about that instance to
 * that space. Each lookup converts the stored InstanceId to an object key with
 * InstanceIdHelper.GetObjectKey and hands the key to the matching ObjectSpace method. Changing
 * InstanceId through its internal setter therefore redirects all later lookups.
 */
using System.Collections.Generic;
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public class QualifiedInstanceId
    {
        string m_instanceId;
        Bentley.RalmeNo.Objects.Engine.ObjectSpace m_objectSpace;
        public string AssociatedString { get; }
        public string InstanceId
        {
            get { return m_instanceId; }
            internal set { m_instanceId = value; }
        }
        public string AsEncodedString
        {
            // Joins the space ID and the instance ID with a colon; for an ID of 3 and instance
            // "12" this yields "3:12".
            get { return m_objectSpace.ID.ToString() + ":" + m_instanceId; }
        }
        internal Bentley.RalmeNo.Objects.Engine.ObjectSpace ObjectSpace
        {
            get { return m_objectSpace; }
        }
        internal QualifiedInstanceId(Bentley.RalmeNo.Objects.Engine.ObjectSpace objectSpace, string instanceId, string associatedString)
        {
            m_instanceId = instanceId;
            m_objectSpace = objectSpace;
            AssociatedString = associatedString;
        }
        public bool TryGetExtendedData<Type>(out Type data) where Type : class
        {
            // Two steps: the key is first resolved to the stored object, and extended data of type
            // Type is then looked up for that object.
            object objectKey = ObjectSpace.GetObject(InstanceIdHelper.GetObjectKey(InstanceId));
            return ObjectSpace.TryGetExtendedData<Type>(objectKey, out data);
        }
        public IEnumerable<QualifiedInstanceId> GetRelatedInstances(string relSchemaName, string relClassName, RelatedInstanceDirection dir, string relatedSchemaName, string relatedClassName)
        {
            // This is a deferred iterator: the related-instance query runs only when enumeration
            // starts. Each key holder found is turned back into a QualifiedInstanceId by the same
            // space.
            foreach (Bentley.RalmeNo.Objects.Engine.QualifiedInstanceKeyHolder id in ObjectSpace.GetRelatedInstances(InstanceIdHelper.GetObjectKey(InstanceId), relSchemaName, relClassName,
                dir, relatedSchemaName, relatedClassName))
            {
                yield return ObjectSpace.GetQualifiedInstanceId(id);
            }
        }
        public bool TryGetAssociatedString(string schemaName, string className, RelatedInstanceDirection dir, out string associatedString)
        {
            return ObjectSpace.TryGetAssociatedString(InstanceIdHelper.GetObjectKey(InstanceId), schemaName, className, dir, out associatedString);
        }
        public bool TryGetAssociatedInstance(string schemaName, string className, RelatedInstanceDirection dir, out IECInstance ecInstance)
        {
            return ObjectSpace.TryGetAssociatedInstance(InstanceIdHelper.GetObjectKey(InstanceId), schemaName, className, dir, out ecInstance);
        }
        public IECInstance GetHWInstance()
        {
            return ObjectSpace.GetHWInstance(InstanceIdHelper.GetObjectKey(InstanceId));
        }
        public Bentley.ECObjects.Lightweight.LightweightInstance GetLWInstance()
        {
            return ObjectSpace.GetLWInstance(InstanceIdHelper.GetObjectKey(InstanceId));
        }
    }
}
