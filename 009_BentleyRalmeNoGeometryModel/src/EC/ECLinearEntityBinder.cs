using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Objects;
using System;
using System.Reflection;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Model;

namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Binder for the LinearEntity ECClass.
	/// </summary>
	public class ECLinearEntityBinder
	{
		#region Private constants

		private const string CLASS_LinearEntity = "LinearEntity";

		#endregion

		#region Private properties
		private static ModelLightweightClass m_class = null;

		/// <summary>
		/// Gets the class instantiated by this binder.
		/// </summary>
		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// create class
					m_class = ModelLightweightClass.CreateAbstract<LinearEntity>(CLASS_LinearEntity, ECClassBinder<ECGeometricEntityBinder>.Class);
				}
				// Runs on every access, not just on the first, so the persistence delegates are
				// set again each time the class is read.
				m_class.SetPersistenceDelegates(SetPersistentProxy, GetProxyForPersistence);

				return m_class;
			}
		}

		#endregion

		#region LinearEntityPersistenceBag

		/// <summary>
		/// Bag class for persisting a LinearEntity together with its geometry proxy.
		/// </summary>
		public class LinearEntityPersistenceBag : ECGeometricEntityBinder.GeometricEntityPersistenceBag
		{
			private LinearElementProxy m_proxy;

			/// <summary>
			/// Client-created bag with a proxy (write side).
			/// </summary>
			public LinearEntityPersistenceBag (
				bool requiresCivilHandler,
				SyncId id,
				CustomPropertiesProxy customProperties,
				double date,
				LinearElementProxy proxy
				) : base (requiresCivilHandler, id, customProperties)
			{
				m_proxy = proxy;
			}
			/// <summary>
			/// Create a bag with the proxy from the linear entity (write side).
			/// </summary>
			internal LinearEntityPersistenceBag (LinearEntity ent) : base (ent)
			{
				m_proxy = ent.LinearElementProxy;
			}

			/// <summary>
			/// Gets the linear element proxy - Write Side.
			/// </summary>
			public LinearElementProxy Proxy
			{
				get
				{
					return m_proxy;
				}
			}
		}

		#endregion

		#region Private members

		internal static void SetPersistentProxy (Object obj, PersistenceBag bag)
		{
			LinearEntityPersistenceBag proxy = bag as LinearEntityPersistenceBag;
			if (proxy != null)
			{
				LinearEntity ent = (LinearEntity)obj;
				ent.AssignGeometryProxy (proxy.Proxy);
				proxy.AssignTo (ent);
			}

			return;
		}

		private static PersistenceBag GetProxyForPersistence (Object obj)
		{
			return new LinearEntityPersistenceBag ((LinearEntity)obj);
		}

		#endregion
	}
}
