using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.Model
{
	/// <summary>
	/// Class for DimensionStyle
	/// </summary>
	public class DimensionStyle : Entity, ISyncronizable
	{
		/// <summary>
		/// Interface for DimensionStyle proxy
		/// </summary>
		public interface IDimensionStyleProxy
		{
			string GetName();
		}
		/// <summary>
		/// Class for new dimension style proxy
		/// </summary>
		internal class NewDimensionStyleProxy : IDimensionStyleProxy
		{
			/// <summary>
			/// The proxy supplies the style's name, so Name depends on whichever proxy was last
			/// assigned.
			/// </summary>
			private string m_name;
			private DimensionStyle m_originalDimensionStyle;

			/// <summary>
			/// Constructor for NewDimensionStyleProxy
			/// </summary>
			public NewDimensionStyleProxy(string name)
			{
				m_name = name;
			}

			/// <summary>
			/// Constructor for NewDimensionStyleProxy copy constructor
			/// </summary>
			public NewDimensionStyleProxy(string name, DimensionStyle original)
			{
				m_name = name;
				// The source style is kept only inside the proxy; the copy's Name is taken from
				// the source when it is built and does not follow later renames of the source.
				m_originalDimensionStyle = original;
			}
			/// <summary>
			/// Gets the name
			/// </summary>
			public string GetName()
			{
				return m_name;
			}
		}

		private IObjectHolder m_rootFileHolder = new ObjectHolder();
		/// <summary>
		/// Gets or sets the root file holder.
		/// </summary>
		internal IObjectHolder RootFileHolder
		{
			get { return this.m_rootFileHolder; }
			set { this.m_rootFileHolder = value; }
		}

		internal void SetRootFile(RootFile rootFile)
		{
			this.m_rootFileHolder.ObjectReference = rootFile;
		}

		/// <summary>
		/// ECClass DimensionStyle
		/// </summary>
		protected DimensionStyle()
			: base()
		{
		}

		internal static DimensionStyle Create()
		{
			return new DimensionStyle();
		}
		/// <summary>
		/// Constructor for new dimesion style objects
		/// </summary>
		internal DimensionStyle(string name, RootFile rootFile)
		{
			// Name reads through the proxy, so a style built without one throws on Name until
			// AssignDimensionStyleProxy is called.
			m_dimensionStyleProxy = new NewDimensionStyleProxy(name);
			this.SetRootFile(rootFile);
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		internal DimensionStyle(DimensionStyle source, RootFile rootFile)
		{
			m_dimensionStyleProxy = new NewDimensionStyleProxy(source.Name, source);
			this.SetRootFile(rootFile);
		}

		/// <summary>
		/// Replaces the name source; after this, Name comes from the given proxy rather than from
		/// the one set up by the constructor.
		/// </summary>
		internal void AssignDimensionStyleProxy(IDimensionStyleProxy proxy)
		{
			m_dimensionStyleProxy = proxy;
		}

		/// <summary>
		/// The name of the dimention style object
		/// </summary>
		public string Name
		{
			get { return this.m_dimensionStyleProxy.GetName(); }
		}

		internal IDimensionStyleProxy Proxy
		{
			get { return this.m_dimensionStyleProxy; }
		}

		private IDimensionStyleProxy m_dimensionStyleProxy;

		#region ISyncronizable Members

		/// <summary>
		/// Virtual method for synchronizing
		/// </summary>
		public virtual void OnSyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
		{
            // Noop
		}

		/// <summary>
		/// method for synchronizing
		/// </summary>
		public void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetDatasetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, Action<INamedEntity> presentationSync)
		{
			// Only another DimensionStyle can be a sync source; any other entity type leaves this
			// object unchanged and nothing is persisted.
			DimensionStyle source = sourceEntity as DimensionStyle;
			if (source == null)
				return;

			// The override hook runs before persisting, so changes made in OnSyncFrom are what
			// PersistChanges saves.
			OnSyncFrom(targetObjectSpace, targetDatasetModel, libraryObjectSpace, sourceEntity, presentationSync);
			targetObjectSpace.PersistChanges(this);
		}

		#endregion
	}
}
