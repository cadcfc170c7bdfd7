/*
 * Describes the abstract BaseCorridorElement class to the EC lightweight layer. A class object,
 * built once, registers snapshot delegates for dirty checking, one binary property that reads and
 * writes the element's SyncId, and holder delegates for two relationships. The EC layer calls the
 * private static methods with the element as instanceData and the property index as propertyData,
 * so the enum values and the switch cases must agree. Relationships are matched by relationship
 * class name, and the get and set holder methods list the same two names.
 */
using System;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Persistence;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Collections;
using Bentley.ECObjects;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
        public class ECBaseCorridorElementBinder
        {
                /// <summary>
                /// Null until the first read of Class, then holds the one class object returned to
                /// every later caller.
                /// </summary>
                static private ModelLightweightClass m_class;
                private const string CLASS_BaseCorridorElement = "BaseCorridorElement";
                private const string PROP_BaseCorridorElement_SyncId = "BaseCorridorElement_SyncId";


                /// <summary>
                /// SyncId is 0; the binary delegates compare propertyData against this value.
                /// </summary>
                private enum PropertyIndex
                {
                    SyncId
                }


                // ----------------------------------------------------------------------------
                //
                private class SnapShot : ObjectSnapShot
                {
                    /// <summary>
                    /// Only TouchCount is captured, so dirty checking sees a change only when the
                    /// count differs.
                    /// </summary>
                    private int m_touchCount;
                    public SnapShot(BaseCorridorElement ent)
                    {
                        m_touchCount = ent.TouchCount;
                    }
                    public override bool IsDifferent(object obj)
                    {
                        BaseCorridorElement ent = (BaseCorridorElement)obj;
                        // Example: a snapshot taken at TouchCount 3 against an element now at 4
                        // returns true; back at 3 it returns false, whatever else changed.
                        return m_touchCount != ent.TouchCount;
                    }
                    public override void RestoreObjectFrom(object obj)
                    {
                        BaseCorridorElement ent = (BaseCorridorElement)obj;
                        // Restoring writes back only the captured count; no other field of the
                        // element is reverted.
                        ent.TouchCount = m_touchCount;
                    }

                }
                // ----------------------------------------------------------------------------
                //
                static private ObjectSnapShot GetSnapShot(object obj)
                {
                    return new SnapShot((BaseCorridorElement)obj);
                }

                /// <summary>
                /// Registered as the synchronize delegate; with the empty body, the call leaves
                /// both objects unchanged.
                /// </summary>
                static private void CopyContent(object targetObject, object sourceObject)
                {
                    // empty
                }

                // ----------------------------------------------------------------------------
                //
                static private void Dispose(object obj)
                {
                    // empty
                }


                /// <summary>
                /// Private, so the type is reached only through its static Class property.
                /// </summary>
                private ECBaseCorridorElementBinder()
                {
                }


                public static ModelLightweightClass Class
                {
                    get
                    {
                        if (null == m_class)
                        {
                            m_class = ModelLightweightClass.CreateAbstract<BaseCorridorElement>(CLASS_BaseCorridorElement, ECClassBinder<ECEntityBinder>.Class);
                            // Ties dirty checking to the SnapShot type above: GetSnapShot captures
                            // state, while CopyContent and Dispose do nothing here.
                            m_class.SetDirtyCheckingDelegates(new GetSnapshotDelegate(GetSnapShot), new SynchronizeInstanceDelegate(CopyContent), new DisposeDelegate(Dispose));


                            // SyncId
                            // SyncId is a binary property  which should not appear in ECSnapshot which ignore custom attributes and empty values!

                            LightweightBinaryType.ValueDelegate valueDelegate = new LightweightBinaryType.ValueDelegate(GetBinaryDelegate);
                            LightweightBinaryType.SetDelegate setDelegate = new LightweightBinaryType.SetDelegate(SetBinaryDelegate);
                            LightweightBinaryType lightweightType = new LightweightBinaryType(valueDelegate, setDelegate);

                            // The third argument is the index the binary delegates receive back as
                            // propertyData.
                            LightweightProperty lightweightProperty = new LightweightProperty(PROP_BaseCorridorElement_SyncId, lightweightType, (int)PropertyIndex.SyncId);
                            m_class.Add(lightweightProperty);
                            ECHelpers.SetPropertyIgnoreInSnapShot(lightweightProperty);

                            // Lets the EC layer read or replace an element's rule holders for the
                            // two relationship names handled below.
                            m_class.SetObjectHolderDelegates(new SetObjectHolderDelegate(SetObjectHolder), new GetObjectHolderDelegate(GetObjectHolder));

                        }

                        return m_class;
                    }
                }

        // ----------------------------------------------------------------------------
        //
        static private void GetBinaryDelegate(out byte[] byteArray, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.SyncId:
                    // The SyncId goes out as bytes here and is rebuilt from bytes in
                    // SetBinaryDelegate, so both directions rely on the same SyncId byte form.
                    byteArray = (instanceData as BaseCorridorElement).SyncId.ToByteArray();
                    return;
            }
            // Any other index yields a one-byte array rather than null.
            byteArray = new Byte[1];
        }

        // ----------------------------------------------------------------------------
        //
        static private void SetBinaryDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, ref Byte[] byteArray)
        {
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.SyncId:
                    (instanceData as BaseCorridorElement).SyncId = new SyncId(byteArray);
                    break;
            }
        }

        static private IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder retHolder = null;
            // Names are compared exactly; a relationship not listed falls through and gets null.
            switch (relation.RelationshipClass.Name)
            {
                case "BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial":
                    return ((BaseCorridorElement)instance).PartialHorizontalRuleHolder;
                case "BaseCorridorElement__BaseCorridorElementRule":
                    return ((BaseCorridorElement)instance).BaseCorridorElementRuleHolder;
            }

            return retHolder;
        }

        static private void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Unknown relationship names are ignored, leaving both holders unchanged.
            switch (relation.RelationshipClass.Name)
            {
                case "BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial":
                    ((BaseCorridorElement)instance).PartialHorizontalRuleHolder = holder;
                    break;
                case "BaseCorridorElement__BaseCorridorElementRule":
                    ((BaseCorridorElement)instance).BaseCorridorElementRuleHolder = holder;
                    break;
            }
        }
        }
}
