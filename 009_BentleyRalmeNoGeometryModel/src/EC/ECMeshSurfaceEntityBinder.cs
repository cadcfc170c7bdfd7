/*
 * Lazily builds and caches the lightweight class for mesh surface entities, derived from the
 * surface entity class, and registers on it the relationship, dirty-checking, unit-conversion and
 * persistence delegates plus eight typed properties. Property reads and writes pass through four
 * typed handler pairs that cast the instance to MeshSurfaceEntity and switch on the PropertyIndex
 * given as property data. The nested SnapShot records the mesh geometry, its persistence flag and
 * two touch counters, so the entity can be compared against them or restored from them. The
 * persistence bag carries the entity's MeshElementProxy; SetPersistentProxy puts it back on the
 * entity before the bag's shared data.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the MeshSurfaceEntity ECClass.
	/// </summary>
	public class ECMeshSurfaceEntityBinder
	{
		#region Private constants

		private const string CLASS_MeshSurfaceEntity = "MeshSurfaceEntity";
		private const string PROP_MeshSurfaceEntity_Volume = "MeshSurfaceEntity_Volume";
		private const string PROP_MeshSurfaceEntity_Depth = "MeshSurfaceEntity_Depth";
		private const string PROP_MeshSurfaceEntity_IsSubSurface = "MeshSurfaceEntity_IsSubSurface";
		private const string PROP_MeshSurfaceEntity_Description = "MeshSurfaceEntity_Description";
		private const string PROP_MeshSurfaceEntity_StartStation = "MeshSurfaceEntity_StartStation";
		private const string PROP_MeshSurfaceEntity_EndStation = "MeshSurfaceEntity_EndStation";
		private const string PROP_MeshSurfaceEntity_MaterialSubtype = "MeshSurfaceEntity_MaterialSubtype";
		private const string PROP_MeshSurfaceEntity_IsTopMesh = "MeshSurfaceEntity_IsTopMesh";
		private const string PROP_MeshSurfaceEntity_IsBottomMesh = "MeshSurfaceEntity_IsBottomMesh";
		private const string PROP_MeshSurfaceEntity_IsClosed = "MeshSurfaceEntity_IsClosed";
		private const string PROP_MeshSurfaceEntity_IsOverlay = "MeshSurfaceEntity_IsOverlay";
		private const string PROP_MeshSurfaceEntity_IsEndCondition = "MeshSurfaceEntity_IsEndCondition";
		private const string PROP_MeshSurfaceEntity_IsNameOverride = "MeshSurfaceEntity_IsNameOverride";

		#endregion

		#region Private data

		/// <summary>
		/// Numbering starts at 1, so Volume is 1, Depth 2 and so on up to IsClosed at 8; each value
		/// is stored as the property data of one registered property and is the key the handlers
		/// switch on.
		/// </summary>
		private enum PropertyIndex
		{
			Volume = 1,
			Depth,
			IsSubSurface,
			Description,
			StartStation,
			EndStation,
			MaterialSubtype,
			IsClosed
		}

		#region Static data

		private static ModelLightweightClass m_class = null;

		#endregion

		#endregion

		#region Public properties

		/// <summary>
		/// Gets the class instantiated by this binder.
		/// </summary>
		public static ModelLightweightClass Class
		{
			get
			{
				// Everything below runs only on the first access, so each delegate and property is
				// registered once and later calls return the cached class.
				if (m_class == null)
				{
					// create class
					m_class = ModelLightweightClass.Create(CLASS_MeshSurfaceEntity, ECClassBinder<ECSurfaceEntityBinder>.Class, MeshSurfaceEntity.Create);
					ECHelpers.SetClassCanBeNative(m_class);
					m_class.SetObjectListDelegates(SetObjectList, GetObjectList);
					m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
					// Dirty checking is wired as a trio: GetSnapShot captures state, CopyContent
					// synchronizes geometry proxies, and Dispose releases the entity.
					m_class.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, Dispose);

					// One instance of each value type is shared by all properties of that type;
					// the handlers tell the properties apart only by the PropertyIndex passed as
					// property data.
					LightweightDoubleType doubleValue = new LightweightDoubleType(new LightweightDoubleType.ValueDelegate(GetDoubleDelegateHandler), new LightweightDoubleType.SetDelegate(SetDoubleDelegateHandler));
					LightweightBooleanType boolValue = new LightweightBooleanType(new LightweightBooleanType.ValueDelegate(GetBoolDelegateHandler), new LightweightBooleanType.SetDelegate(SetBoolDelegateHandler));
					LightweightStringType stringValue = new LightweightStringType(new LightweightStringType.ValueDelegate(GetStringDelegateHandler), new LightweightStringType.SetDelegate(SetStringDelegateHandler));
					LightweightInt32Type intValue = new LightweightInt32Type(new LightweightInt32Type.ValueDelegate(GetIntDelegateHandler), new LightweightInt32Type.SetDelegate(SetIntDelegateHandler));

					IECProperty property;
					// Volume is read from the mesh (0.0 without one); writes are ignored, since the
					// mesh sets it.
					property = new LightweightProperty(PROP_MeshSurfaceEntity_Volume, doubleValue, PropertyIndex.Volume);
					m_class.Add(property);
					// Depth is both readable and writable, and is also rescaled by ConvertUnits.
					property = new LightweightProperty(PROP_MeshSurfaceEntity_Depth, doubleValue, PropertyIndex.Depth);
					m_class.Add(property);

					property = new LightweightProperty(PROP_MeshSurfaceEntity_IsSubSurface, boolValue, PropertyIndex.IsSubSurface);
					m_class.Add(property);
					property = new LightweightProperty(PROP_MeshSurfaceEntity_Description, stringValue, PropertyIndex.Description);
					m_class.Add(property);
					property = new LightweightProperty(PROP_MeshSurfaceEntity_StartStation, stringValue, PropertyIndex.StartStation);
					m_class.Add(property);
					property = new LightweightProperty(PROP_MeshSurfaceEntity_EndStation, stringValue, PropertyIndex.EndStation);
					m_class.Add(property);

					// MaterialSubtype crosses the EC layer as an int and is cast to and from the
					// entity's MaterialSubtype enum.
					property = new LightweightProperty(PROP_MeshSurfaceEntity_MaterialSubtype, intValue, PropertyIndex.MaterialSubtype);
					m_class.Add(property);
					property = new LightweightProperty(PROP_MeshSurfaceEntity_IsClosed, boolValue, PropertyIndex.IsClosed);
					m_class.Add(property);
					// ConvertUnits and the persistence pair are registered after all properties
					// are added.
					m_class.SetConvertUnitsDelegate(ConvertUnits);
					m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);
				}

				return m_class;
			}
		}
		#endregion

		#region Class callbacks

		/// <summary>
		/// Only Depth is rescaled, by multiplying it with the coordinate scale factor: a depth of
		/// 0.5 with a factor of 1000 becomes 500. The result is reported as Changed
		/// unconditionally.
		/// </summary>
		private static ConversionResult ConvertUnits (object instanceData, ConvertUnitsInfo conversionInfo)
		{
			((MeshSurfaceEntity)instanceData).Depth = ((MeshSurfaceEntity)instanceData).Depth * conversionInfo.CoordinateScaleFactor;
			return ConversionResult.Changed;
		}

		#endregion

		#region IECLightweightType handlers

		/// <summary>
		/// Writes reaching a non-mesh instance are dropped because the as-cast gives null; among
		/// the doubles only Depth is stored.
		/// </summary>
		private static void SetDoubleDelegateHandler(object instanceData, object propertyData, int arrayIndex,
													 IECPropertyValue propVal, double value)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				switch (propertyIndex)
				{
					case PropertyIndex.Depth:
						ent.Depth = value;
						break;
				}
			}
		}

		private static double GetDoubleDelegateHandler(object instanceData, object propertyData, int arrayIndex,
													   IECPropertyValue propVal)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				switch (propertyIndex)
				{
					case PropertyIndex.Volume:
						return ent.Surface != null ? ent.Surface.PolyfaceVolume : 0.0;
					case PropertyIndex.Depth:
						return ent.Depth;
				}
			}

			// Fallback for a non-mesh instance or an index without a double value.
			return 0.0;
		}

		private static void SetIntDelegateHandler (object instanceData, object propertyData, int arrayIndex,
													IECPropertyValue propVal, int value)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				if (propertyIndex == PropertyIndex.MaterialSubtype)
				{
					// C# permits casting any int to the enum, so a value with no named member is
					// stored as it is.
					ent.MaterialPartSubtype = (MeshSurfaceEntity.MaterialSubtype)value;
				}
			}
		}

		private static int GetIntDelegateHandler (object instanceData, object propertyData, int arrayIndex,
												   IECPropertyValue propVal)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				if (propertyIndex == PropertyIndex.MaterialSubtype)
				{
					return (int)ent.MaterialPartSubtype;
				}
			}

			// Zero is returned for a non-mesh instance or any index other than MaterialSubtype.
			return 0;
		}

		private static void SetBoolDelegateHandler( object instanceData, object propertyData, int arrayIndex,
													IECPropertyValue propVal, bool value)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				// Only IsSubSurface and IsClosed are writable here; any other boolean index is
				// ignored.
				switch (propertyIndex)
				{
					case PropertyIndex.IsSubSurface:
						ent.IsSubSurface = value;
						break;
					case PropertyIndex.IsClosed:
						ent.IsClosed = value;
						break;
				}
			}
		}

		private static bool GetBoolDelegateHandler(object instanceData, object propertyData, int arrayIndex,
													   IECPropertyValue propVal)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				switch (propertyIndex)
				{
					case PropertyIndex.IsSubSurface:
						return ent.IsSubSurface;
					case PropertyIndex.IsClosed:
						return ent.IsClosed;
				}
			}

			// Non-mesh instances and unmatched indices read as false.
			return false;
		}

		private static void SetStringDelegateHandler(object instanceData, object propertyData, int arrayIndex,
													 IECPropertyValue propVal, string value)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				// Description, StartStation and EndStation are stored as plain strings with no
				// parsing of station values.
				switch (propertyIndex)
				{
					case PropertyIndex.Description:
						ent.Description = value;
						break;
					case PropertyIndex.StartStation:
						ent.StartStation = value;
						break;
					case PropertyIndex.EndStation:
						ent.EndStation = value;
						break;
				}
			}
		}

		private static string GetStringDelegateHandler(object instanceData, object propertyData, int arrayIndex,
													   IECPropertyValue propVal)
		{
			MeshSurfaceEntity ent = instanceData as MeshSurfaceEntity;

			if (ent != null)
			{
				PropertyIndex propertyIndex = (PropertyIndex)propertyData;

				switch (propertyIndex)
				{
					case PropertyIndex.Description:
						return ent.Description;
					case PropertyIndex.StartStation:
						return ent.StartStation;
					case PropertyIndex.EndStation:
						return ent.EndStation;
				}
			}

			// An empty string is the fallback only for non-mesh instances or unmatched indices; a
			// null held by the entity is returned unchanged.
			return "";
		}

		#endregion

		#region SnapShot

		/// <summary>
		/// Extends the base geometric snapshot with the mesh geometry taken through the proxy, the
		/// proxy's persistence flag at capture time, and the two touch counters.
		/// </summary>
		private class SnapShot : ECGeometricEntityBinder.SnapShot
		{
			#region Private data

			private MeshElement m_surface;
			private int m_touchCount;
			private bool m_isPersistent;
			private int m_touchForPersistenceOnlyCount;

			#endregion

			#region Constructors

			public SnapShot(MeshSurfaceEntity ent) : base(ent)
			{
				// The geometry is obtained through the proxy's snapshot accessor so it can later
				// be handed back to RestoreFromSnapshot together with the persistence flag.
				m_surface = ent.MeshElementProxy.GetForSnapshot();
				m_isPersistent = ent.MeshElementProxy.IsPersistent;
				m_touchCount = ent.TouchCount;
				m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
			}

			#endregion

			#region Public methods

			/// <summary>
			/// The base comparison runs first. For a snapshot taken while persistent, the entity
			/// counts as different only if its proxy is no longer persistent; otherwise the stored
			/// mesh is compared with the current Surface by Equals, a comparison skipped when
			/// Surface is null. If nothing differs so far, a changed touch count still marks the
			/// entity dirty: a snapshot count of 3 against a current count of 4 returns true.
			/// </summary>
			public override bool IsDifferent(object obj)
			{
				if (base.IsDifferent(obj))
					return true;

				bool result = false;
				MeshSurfaceEntity mesh = obj as MeshSurfaceEntity;
				if (m_isPersistent)
				{
					// persistent state should not change
					if (!mesh.MeshElementProxy.IsPersistent)
						result = true;
				}
				else
				{
					MeshElement newMesh = mesh.Surface;
					if (newMesh != null && !result)
						result = !m_surface.Equals(newMesh);
				}

				if(!result&&!result)
					result = m_touchCount != mesh.TouchCount;

				return result;
			}
			/// <summary>
			/// Beyond the base check, presentation synchronization looks only at the
			/// persistence-only touch counter and ignores geometry and the other counter.
			/// </summary>
			public override bool IsDifferentForPresentationSynchronization(object obj)
			{
				if (base.IsDifferentForPresentationSynchronization(obj))
					return true;

				MeshSurfaceEntity ent = (MeshSurfaceEntity)obj;
				if (m_touchForPersistenceOnlyCount != ent.TouchForPersistenceOnlyCount)
					return true;

				return false;
			}
			/// <summary>
			/// The base state is restored first, then the proxy receives the stored geometry and
			/// persistence flag, and both counters are written back so the counter checks in
			/// IsDifferent match this snapshot again.
			/// </summary>
			public override void RestoreObjectFrom(object obj)
			{
				base.RestoreObjectFrom (obj);
				MeshSurfaceEntity ent = obj as MeshSurfaceEntity;
				ent.MeshElementProxy.RestoreFromSnapshot(m_surface, m_isPersistent);
				ent.TouchCount = m_touchCount;
				ent.TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
			}

			#endregion

			#region Public properties

			public MeshElement Surface
			{
				get
				{
					return m_surface;
				}
				set
				{
					m_surface = value;
				}
			}

			#endregion
		}

		#endregion

		#region MeshSurfaceEntityPersistenceBag

		/// <summary>
		/// Adds the MeshElementProxy to the base bag data; the public constructor takes every part
		/// from the caller, while the internal one takes the proxy from an existing entity.
		/// </summary>
		public class MeshSurfaceEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
		{
			private MeshElementProxy m_proxy;

			public MeshSurfaceEntityPersistenceBag (
				bool requiresCivilHandler,
				SyncId id,
				CustomPropertiesProxy customProperties,
				MeshElementProxy proxy
				)
				: base (requiresCivilHandler, id, customProperties)
			{
				m_proxy = proxy;
		}
			// created on the Write Side
			internal MeshSurfaceEntityPersistenceBag (MeshSurfaceEntity ent) : base (ent)
			{
				m_proxy = ent.MeshElementProxy;
			}

			// get mesh element proxy - Write Side 
			public MeshElementProxy MeshElementProxy
			{
				get
				{
					return m_proxy;
				}
			}

		}
		#endregion

		#region Set/Get delegates
		/// <summary>
		/// Only the Forward direction of the DTMEntityByElementsRule__MeshSurfaceEntity
		/// relationship is stored, in DTMPropertiesLink; any other relationship or direction is
		/// ignored.
		/// </summary>
		static void SetObjectList (Object instance, DirectedRelationship relation, IList holder)
		{
			if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__MeshSurfaceEntity"
			 && relation.RelatedDirection == RelatedInstanceDirection.Forward)
			{
				((MeshSurfaceEntity)instance).DTMPropertiesLink = holder;
			}
		}
		/// <summary>
		/// Returns DTMPropertiesLink for the same relationship and direction that SetObjectList
		/// accepts, and null for everything else.
		/// </summary>
		static IList GetObjectList (Object instance, DirectedRelationship relation)
		{
			if (relation.RelationshipClass.Name == "DTMEntityByElementsRule__MeshSurfaceEntity"
			 && relation.RelatedDirection == RelatedInstanceDirection.Forward)
			{
				IList dtmPropertiesList = ((MeshSurfaceEntity)instance).DTMPropertiesLink;
				return dtmPropertiesList;
			}
			return null;
		}
		/// <summary>
		/// The ThreeDSpace relationship is matched by name alone, with no direction check.
		/// </summary>
		static void SetObjectHolder (Object instance, DirectedRelationship relation, IObjectHolder holder)
		{
			if (relation.RelationshipClass.Name == "ThreeDSpace__MeshSurfaceEntity")
			{
				((MeshSurfaceEntity)instance).ThreeDSpaceHolder = holder;
			}
		}

		static IObjectHolder GetObjectHolder (Object instance, DirectedRelationship relation)
		{
			if (relation.RelationshipClass.Name == "ThreeDSpace__MeshSurfaceEntity")
			{
				return ((MeshSurfaceEntity)instance).ThreeDSpaceHolder;
			}
			return null;
		}
		#endregion

		#region Dirty checking

		/// <summary>
		/// Called by the dirty-checking machinery to capture the state that IsDifferent and
		/// RestoreObjectFrom later use.
		/// </summary>
		static ObjectSnapShot GetSnapShot (Object obj)
		{
			return new SnapShot (obj as MeshSurfaceEntity);
		}

		/// <summary>
		/// Only the geometry proxies are synchronized, target from source; nothing happens when the
		/// target has no proxy.
		/// </summary>
		static void CopyContent (Object targetObject, Object sourceObject)
		{
			MeshSurfaceEntity targetMeshSurfaceEntity = targetObject as MeshSurfaceEntity;
			MeshSurfaceEntity sourceMeshSurfaceEntity = sourceObject as MeshSurfaceEntity;
			MeshElementProxy sourceElementProxy = sourceMeshSurfaceEntity.MeshElementProxy;
			MeshElementProxy targetElementProxy = targetMeshSurfaceEntity.MeshElementProxy;
			if (targetElementProxy != null)
				targetElementProxy.Synchronize (sourceElementProxy);
		}

		/// <summary>
		/// Hands disposal straight to the entity's own Dispose.
		/// </summary>
		static void Dispose(Object obj)
		{
			MeshSurfaceEntity meshSurfaceEntity = obj as MeshSurfaceEntity;
			meshSurfaceEntity.Dispose();
		}

		#endregion

		#region Private members

		/// <summary>
		/// Bags of any other type are ignored; for a mesh bag the geometry proxy is assigned before
		/// AssignTo applies the shared bag data.
		/// </summary>
		static void SetPersistentProxy (Object obj, PersistenceBag bag)
		{
			MeshSurfaceEntityPersistenceBag proxy = bag as MeshSurfaceEntityPersistenceBag;
			if (proxy != null)
			{
				MeshSurfaceEntity ent = (MeshSurfaceEntity)obj;
				ent.AssignGeometryProxy(proxy.MeshElementProxy);
				proxy.AssignTo(ent);
			}

			return;
		}

		/// <summary>
		/// The write side builds the bag from the entity's current MeshElementProxy.
		/// </summary>
		static PersistenceBag GetProxyForPersistence (Object obj)
		{
			return new MeshSurfaceEntityPersistenceBag ((MeshSurfaceEntity)obj);
		}

		#endregion

	}
}
