/*
 * Attaches a SymbologyProxy to a tracked object as extended data in the IObjectTracker, wrapped in
 * a provider whose GetExtendedData simply returns it.
 */
using Bentley.EC.Persistence;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects
{
		public abstract class SymbologyProxyFactory
		{
				public abstract SymbologyProxy Create();
		}

		public sealed class SymbologyProxyProvider :IExtendedDataProvider<SymbologyProxy>
		{
				static SymbologyProxyFactory s_symbologyProxyFactory;

				SymbologyProxy m_symbology;

				private SymbologyProxyProvider(SymbologyProxy symbology)
				{
						m_symbology = symbology;
				}

				SymbologyProxy IExtendedDataProvider<SymbologyProxy>.GetExtendedData() { return m_symbology; }

				public static SymbologyProxy GetOrAttachObjectsSymbologyProxy(IObjectTracker objectTracker, object obj)
				{
						// The factory is looked up from ServiceManager on the first call and kept
						// in a static field for all later calls.
						if (s_symbologyProxyFactory == null)
						{
								s_symbologyProxyFactory = ServiceManager.Instance.GetService<SymbologyProxyFactory>();
						}
						SymbologyProxy symbology;
						// An existing proxy is reused. Otherwise a new one is created and stored,
						// so later calls for the same object find it here.
						if ( !objectTracker.TryGetExtendedData<SymbologyProxy>(obj, out symbology) )
						{
								symbology = s_symbologyProxyFactory.Create();
								objectTracker.SetExtendedData<SymbologyProxy>(obj, new SymbologyProxyProvider(symbology));
						}
						return symbology;
				}
		}
}
