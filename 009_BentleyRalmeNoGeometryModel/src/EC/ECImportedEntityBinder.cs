/*
 * Builds and caches the lightweight EC class "ImportedEntity", derived from the entity class, and
 * binds its four properties and one relationship to fields of ImportedEntity objects. The Class
 * getter creates the class on first use. It registers one Int32 property and three string
 * properties, which share one getter/setter pair per value type, and installs object-holder
 * delegates. At run time the EC layer calls these static delegates with the native object as
 * instanceData. Each delegate casts that object and picks the field by property or relationship
 * name, so the name constants must match between registration and lookup.
 */
using System;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Schema.XmlSerialization;
using Bentley.ECObjects.DataAccess; 

using Bentley.ECObjects.Lightweight; 


namespace Bentley.RalmeNo.GeometryModel.EC
{
    internal class ECImportedEntityBinder
    {
        /// <summary>
        /// Schema name of the EC class; the property constants below are used both to register the
        /// properties and to match them in the delegates.
        /// </summary>
        private const String CLASS_ImportedEntity = "ImportedEntity";

        private const String PROP_ImportedEntity_Name = "Name";
        private const String PROP_ImportedEntity_Type = "Type";
        private const String PROP_ImportedEntity_ApplicationName = "ApplicationName";
        private const String PROP_ImportedEntity_hParent = "ParentName";

        private static ModelLightweightClass m_class;
        /// <summary>
        /// The first read builds and configures the class, and every later read returns the cached
        /// m_class.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Created first with the entity class as parent and ImportedEntity.Create as
                    // the creation delegate, since the properties below are added to this
                    // instance.
                    m_class = ModelLightweightClass.Create<ImportedEntity>(CLASS_ImportedEntity, ECClassBinder<ECEntityBinder>.Class, true, ImportedEntity.Create);

                    // One type object per value kind is shared by every property of that kind,
                    // which is why the delegates must switch on the property name.
                    LightweightStringType stringType = new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    LightweightInt32Type integerType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);

                    // The property data argument is 0 for all four properties, so it carries
                    // nothing; dispatch relies on the name alone.
                    m_class.Add (new LightweightProperty (PROP_ImportedEntity_Type, integerType, 0));
                    m_class.Add (new LightweightProperty (PROP_ImportedEntity_Name, stringType, 0));
                    m_class.Add (new LightweightProperty (PROP_ImportedEntity_ApplicationName, stringType, 0));
                    m_class.Add (new LightweightProperty (PROP_ImportedEntity_hParent, stringType, 0));

                    m_class.SetObjectHolderDelegates (SetObjectHolder, GetObjectHolder);

                }

                return m_class;
            }
        }

        private static int GetInt32Delegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            // Type is the only Int32 property; any other name reads as 0, and the setter ignores
            // it.
            if (propVal.Property.Name == PROP_ImportedEntity_Type)
            {
                return ((ImportedEntity)instanceData).Type;
            }
            return 0;
        }
        private static void SetInt32Delegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
        {
            if (propVal.Property.Name == PROP_ImportedEntity_Type)
            {
                ((ImportedEntity)instanceData).Type = value;
            }
        }

        private static string GetStringDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            ImportedEntity importedEntity = (ImportedEntity)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_ImportedEntity_Name:
                {
                    return importedEntity.Name;
                }

                case PROP_ImportedEntity_ApplicationName:
                {
                    return importedEntity.ApplicationIdentifyingName;
                }

                case PROP_ImportedEntity_hParent:
                {
                    return importedEntity.HorzParentName;
                }

                // Unknown property names read as an empty string rather than throwing.
                default:
                    return "";
            }
        }

        /// <summary>
        /// Names not matched below, including Type, fall through the switch and the value is
        /// discarded.
        /// </summary>
        private static void SetStringDelegate (Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, String value)
        {
            ImportedEntity importedEntity = (ImportedEntity)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_ImportedEntity_Name:
                    {
                        importedEntity.Name = value;
                        break;
                    }

                case PROP_ImportedEntity_ApplicationName:
                    {
                        importedEntity.ApplicationIdentifyingName = value;
                        break;
                    }

                case PROP_ImportedEntity_hParent:
                    {
                        importedEntity.HorzParentName = value;
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns the holder only for the forward direction of ImportedEntity__Entity; every other
        /// relationship or direction yields null.
        /// </summary>
        private static IObjectHolder GetObjectHolder (Object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;

            if (relation.RelationshipClass.Name == "ImportedEntity__Entity")
            {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    holder = (instance as ImportedEntity).EntityHolder;
                }
            }

            return holder;
        }
        /// <summary>
        /// Mirrors GetObjectHolder: stores the holder only in the forward ImportedEntity__Entity
        /// case and ignores all other calls.
        /// </summary>
        private static void SetObjectHolder (Object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "ImportedEntity__Entity")
            {
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                {
                    (instance as ImportedEntity).EntityHolder = holder;
                }
            }
        }
    }
}
