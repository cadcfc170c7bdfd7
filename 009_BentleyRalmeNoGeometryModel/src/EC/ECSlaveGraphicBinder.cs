/*
 * Registers the SlaveGraphic lightweight EC class, parented on the GraphicContainer class, with an
 * Int32 Tag property, a holder for the SlaveGraphic__Entity_Master relationship and dirty-checking
 * delegates. When a snapshot is requested, GetSnapShot records the object's
 * TouchForPersistenceOnlyCount in a SnapShot. That snapshot later reports a presentation change
 * when the count differs, and it can write the recorded count back. All setup happens inside the
 * Class getter the first time it runs.
 */
using System;

using Bentley.RalmeNo.Objects;

using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using System.Diagnostics.CodeAnalysis;

namespace Bentley.RalmeNo.GeometryModel.EC
{	
	public class ECSlaveGraphicBinder
	{	
        /// <summary>
        /// Captures only TouchForPersistenceOnlyCount, at construction time, from the object being
        /// tracked.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "Instantiated using reflection dynamically.")]
        private class SnapShot : ObjectSnapShot
        {
            public SnapShot(SlaveGraphic obj)
            {
                m_touchForPersistenceOnlyCount = obj.TouchForPersistenceOnlyCount;
            }            

            public override bool IsDifferent(object obj)
            {
                // Always false, because no field comparison is made here. Only the presentation
                // check below compares state.
                return false;
            }

            public override bool IsDifferentForPresentationSynchronization(object obj)
            {
                // The base comparison is checked first and wins. Otherwise the saved count is
                // compared: saved 2 against current 3 gives true, and saved 3 against current 3
                // gives false.
                if (base.IsDifferentForPresentationSynchronization(obj))
                    return true;

                SlaveGraphic o = (SlaveGraphic)obj;

                return !(m_touchForPersistenceOnlyCount == o.TouchForPersistenceOnlyCount);
            }

            /// <summary>
            /// Puts the count saved at construction back onto the object.
            /// </summary>
            public override void RestoreObjectFrom(object obj)
            {
                (obj as SlaveGraphic).TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
            }

            private int m_touchForPersistenceOnlyCount;
        }

        private static ModelLightweightClass m_class;

        private const string CLASS_SlaveGraphic = "SlaveGraphic";
        private const string PROP_Tag = "Tag";

        private enum PropertyIndex
        {
            Tag = 1
        }

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    m_class = ModelLightweightClass.Create<SlaveGraphic>(CLASS_SlaveGraphic,
                                ECClassBinder<ECGraphicContainerBinder>.Class, new System.Func<SlaveGraphic>(SlaveGraphic.Create));

                    ECHelpers.SetClassIsGraphicAttribute(m_class);

                    LightweightInt32Type.ValueDelegate fetchTagFromrDelegate = new LightweightInt32Type.ValueDelegate(GetInt32Delegate);
                    LightweightInt32Type.SetDelegate setTagDelegate = new LightweightInt32Type.SetDelegate(SetInt32Delegate);
                    LightweightInt32Type TagDelegate = new LightweightInt32Type(fetchTagFromrDelegate, setTagDelegate);
                    LightweightProperty TagProp = new LightweightProperty(PROP_Tag, TagDelegate, PropertyIndex.Tag);
                    m_class.Add(TagProp);

                    m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));

                    // GetSnapShot supplies the SnapShot above. CopyContent and Dispose have empty
                    // bodies, so synchronizing or disposing does nothing for this class.
                    m_class.SetDirtyCheckingDelegates(
                        new GetSnapshotDelegate(GetSnapShot),
                        new SynchronizeInstanceDelegate(CopyContent),
                        new DisposeDelegate(Dispose));
                }

                return m_class;
            }
        }

        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder holder = null;
            // Only SlaveGraphic__Entity_Master is mapped, to MasterEntityHolder. Every other
            // relationship gives null.
            if (((IECNamed)relation.RelationshipClass).Name == "SlaveGraphic__Entity_Master")
            {
                return ((SlaveGraphic)instance).MasterEntityHolder;
            }

            return holder;
        }

        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (((IECNamed)relation.RelationshipClass).Name == "SlaveGraphic__Entity_Master")
            {
                ((SlaveGraphic)instance).MasterEntityHolder = holder;
            }
        }

        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Matches on the property name rather than on propertyData. Any other property reads
            // as 0.
            if (propVal.Property.Name == PROP_Tag)
                return (instanceData as SlaveGraphic).Tag;

            return 0;
        }

        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            // Writes only when the property is Tag. Other names leave the object untouched.
            if (propVal.Property.Name == PROP_Tag)
                (instanceData as SlaveGraphic).Tag = value;
        }

        private static ObjectSnapShot GetSnapShot(object obj)
        {
            return new SnapShot((SlaveGraphic)obj);
        }

        private static void CopyContent(object targetObject, object sourceObject)
        {
        }

        private static void Dispose(object obj)
        {
        }
        
	}
}
