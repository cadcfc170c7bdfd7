/*
 * Defines the abstract EC class "PointEntity" through the generic class binder, derived from the
 * point featurized entity class. UnknownSubstitute is the concrete type used to create instances.
 * SetupClass wires dirty checking, persistence and extended data. The snapshot extends the
 * geometric entity snapshot with coordinates, rotation and two touch counters. Persistence packs
 * the coordinates and rotation into a point proxy together with a custom provider id. The
 * extended-data provider exposes the coordinates as a DPoint3dReference.
 */
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.EC
	{
	public class ECPointEntityBinder : ECClassBinder<ECPointEntityBinder>
		{
		#region --- Schema info ---

		private const string CLASS_PointEntity = "PointEntity";

		/// <summary>
		/// Supplies the EC class name to the base binder.
		/// </summary>
		protected override string ClassName
			{
			get { return CLASS_PointEntity; }
			}

		protected override void DoCreateClass()
			{
			// PointEntity is the registered type, and UnknownSubstitute.Create gives the class a
			// concrete PointEntity whenever an instance must be made.
			base.CreateAbstractClass<PointEntity, UnknownSubstitute>(ECPointFeaturizedEntityBinder.Class, UnknownSubstitute.Create);
			}

		protected override void SetupClass(ModelLightweightClass lwClass)
			{
			// dirty checking
			lwClass.SetDirtyCheckingDelegates(GetSnapShot, CopyContent, null);
			// persistence
			lwClass.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);

			// extended data
			lwClass.SetExtendedData(new CoordinateProxy());
			}
		#endregion

		#region support methods

		private static void SetCoordinates(object instanceData, DPoint3d coordinates)
			{
			(instanceData as PointEntity).Coordinates = coordinates;
			}
		private static DPoint3d GetCoordinates(object instanceData)
			{
			return (instanceData as PointEntity).Coordinates;
			}

		#endregion

		#region snapshot support

		/// <summary>
		/// Chains to the geometric entity snapshot, so base state is captured, compared and
		/// restored before the point-specific fields.
		/// </summary>
		internal class SnapShot : ECGeometricEntityBinder.SnapShot
			{
			private DPoint3d m_coord;
			private double m_rotation;
			private int m_touchCount;
			/// <summary>
			/// Compared only by IsDifferentForPresentationSynchronization, not by IsDifferent.
			/// </summary>
			private int m_touchForPersistenceOnlyCount;
			public SnapShot(PointEntity ent)
				: base(ent)
				{
				m_coord = ent.Coordinates;
				m_rotation = ent.Rotation;
				m_touchCount = ent.TouchCount;
				m_touchForPersistenceOnlyCount = ent.TouchForPersistenceOnlyCount;
				}

			/// <summary>
			/// Plain == treats NaN as unequal to itself. Example: a=NaN, b=NaN returns true here;
			/// a=NaN, b=0 returns false; a=1.5, b=1.5 returns true on the first test.
			/// </summary>
			private static bool NanDoubleEquals(double a, double b)
				{
				if(a == b)
					return true;

				if(double.IsNaN(a) && double.IsNaN(b))
					// all NaN are equal!
					return true;

				return false;
				}

			/// <summary>
			/// Checks base state first, then each coordinate with NaN-aware equality, then rotation
			/// and TouchCount; the first mismatch returns true.
			/// </summary>
			public override bool IsDifferent(object obj)
				{
				if(base.IsDifferent(obj))
					return true;

				DPoint3d prevCoord = m_coord;
				DPoint3d coord = (obj as PointEntity).Coordinates;
				if(!NanDoubleEquals(coord.X, prevCoord.X) || !NanDoubleEquals(coord.Y, prevCoord.Y) || !NanDoubleEquals(coord.Z, prevCoord.Z))
					return true;

				double newRotation = (obj as PointEntity).Rotation;
				if(m_rotation != newRotation)
					return true;

				if(m_touchCount != (obj as PointEntity).TouchCount)
					return true;

				return false;
				}
			/// <summary>
			/// Adds the persistence-only touch counter on top of the base check.
			/// </summary>
			public override bool IsDifferentForPresentationSynchronization(object obj)
				{
				if(base.IsDifferentForPresentationSynchronization(obj))
					return true;
				PointEntity pe = obj as PointEntity;
				return !(m_touchForPersistenceOnlyCount == pe.TouchForPersistenceOnlyCount);
				}

			/// <summary>
			/// Base state is restored first, then all four captured point values.
			/// </summary>
			public override void RestoreObjectFrom(object obj)
				{
				base.RestoreObjectFrom(obj);

				(obj as PointEntity).Coordinates = m_coord;
				(obj as PointEntity).Rotation = m_rotation;
				(obj as PointEntity).TouchCount = m_touchCount;
				(obj as PointEntity).TouchForPersistenceOnlyCount = m_touchForPersistenceOnlyCount;
				}
			}
		private static ObjectSnapShot GetSnapShot(object obj)
			{
			return new SnapShot((PointEntity)obj);
			}
		/// <summary>
		/// Only the coordinates are copied; rotation and the touch counters keep their target
		/// values.
		/// </summary>
		private static void CopyContent(object targetObject, object sourceObject)
			{
			DPoint3d coord = (sourceObject as PointEntity).Coordinates;
			(targetObject as PointEntity).Coordinates = coord;
			}

		#endregion

		#region substitute support

		private sealed class UnknownSubstitute : PointEntity
			{
			internal UnknownSubstitute()
				: base(false)
				{
				}

			internal static UnknownSubstitute Create()
				{
				return new UnknownSubstitute();
				}
			}
		#endregion

		#region CoordinateProxy
		/// <summary>
		/// Reading wraps the current coordinates in a new DPoint3dReference, or returns null when
		/// the object is not a PointEntity.
		/// </summary>
		private class CoordinateProxy : ObjectExtendedDataProvider<DPoint3dReference>
			{
			protected override DPoint3dReference _GetExtendedData(object obj)
				{
				PointEntity pt = obj as PointEntity;
				return null != pt ? new DPoint3dReference(pt.Coordinates) : null;
				}

			protected override void _SetExtendedData(object obj, DPoint3dReference pt)
				{
				// not supported by this class
				}
			}
		#endregion
		#region persistence
		/// <summary>
		/// Extends the geometric entity bag with the point geometry proxy and the custom point
		/// provider id.
		/// </summary>
		public class PointEntityPersistentBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
			{
			private readonly PointProxy m_proxy;
			private readonly uint m_customPointProviderId;

			public PointEntityPersistentBag(bool requiresCivilHandler,
										   SyncId id,
										   CustomPropertiesProxy customProperties,
										   double date,
										   PointProxy proxy,
										   uint customPointProviderId)
				: base(requiresCivilHandler, id, customProperties)
				{
				m_proxy = proxy;
				m_customPointProviderId = customPointProviderId;
				}
			/// <summary>
			/// Captures a live entity: its coordinates and rotation are wrapped in a
			/// LightPointHolder to serve as the proxy.
			/// </summary>
			internal PointEntityPersistentBag(PointEntity ent)
				: base(ent)
				{
				System.Diagnostics.Debug.Assert(null != ent);
				m_customPointProviderId = ent.CustomPointProviderId;
				m_proxy = new LightPointHolder(ent.Coordinates, ent.Rotation);
				}

			public PointProxy Proxy
				{
				get { return m_proxy; }
				}

			public uint CustomPointProviderId
				{
				get { return m_customPointProviderId; }
				}

			}

		/// <summary>
		/// The as-cast means a null bag, or a bag of another type, leaves the point untouched.
		/// Otherwise the geometry is assigned before the provider id and the base bag data.
		/// </summary>
		private static void SetPersistentProxy(object obj, PersistenceBag proxy)
			{
			PointEntityPersistentBag pt = proxy as PointEntityPersistentBag;
			if(null != pt)
				{
				PointEntity point = obj as PointEntity;
				point.AssignGeometryProxy(pt.Proxy);
				point.CustomPointProviderId = pt.CustomPointProviderId;
				// Init modifiers, etc.
				pt.AssignTo(point);
				}
			}
		/// <summary>
		/// A direct cast, so an object that is not a PointEntity throws here.
		/// </summary>
		private static PersistenceBag GetProxyForPersistence(object obj)
			{
			return new PointEntityPersistentBag((PointEntity)obj);
			}
		#endregion
		}
	}
