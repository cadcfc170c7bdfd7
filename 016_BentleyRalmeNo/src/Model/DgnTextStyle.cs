 /*
  * Represents a DGN text style as an entity that holds its root file in an object holder. It
  * delegates name, element id and value copying to a replaceable proxy. Styles built from a name,
  * or from a source style, get a NewDgnTextStyleProxy, which forwards to the source's proxy when a
  * source exists. AssignDgnTextStyleProxy swaps the proxy later. SyncFrom runs the OnSyncFrom hook
  * and persists this entity, but only for a DgnTextStyle source.
  */
 namespace Bentley.RalmeNo.Model
{
	using Bentley.RalmeNo.Objects;
	using Bentley.DgnPlatformNET;

	public class DgnTextStyle: Entity, ISyncronizable
	{

	#region Constructors
		public interface IDgnTextStyleProxy
		{
			Bentley.DgnPlatformNET.ElementId GetElementId();
			string GetName();
			void CopyValues(DgnTextStyle style);
		}

		/// <summary>
		/// Proxy for a style with no element of its own; given an original, it forwards element id
		/// and value copying to the original's proxy.
		/// </summary>
		internal class NewDgnTextStyleProxy : IDgnTextStyleProxy
		{
			private string m_name = null;
			private DgnTextStyle m_originalDgnTextStyle;
			public NewDgnTextStyleProxy(string name)
			{
				m_name = name;
			}

			public NewDgnTextStyleProxy(string name, DgnTextStyle original)
			{
				m_name = name;
				m_originalDgnTextStyle = original;
			}


			public Bentley.DgnPlatformNET.ElementId GetElementId()
			{
				if( m_originalDgnTextStyle != null )
				{
					return m_originalDgnTextStyle.Proxy.GetElementId();
				}

				// With no original there is no element, reported as id -1.
				return (Bentley.DgnPlatformNET.ElementId) (-1L);
			}

			public string GetName()
			{
				return m_name;
			}

			public void CopyValues(DgnTextStyle style)
			{
				if (m_originalDgnTextStyle != null)
				{
					m_originalDgnTextStyle.Proxy.CopyValues(style);
				}
			}
		}




		private IDgnTextStyleProxy m_dgnTextStyleProxy;
		internal IObjectHolder RootFileHolder
		{
			get 
			{ 
				return m_rootFileHolder; 
			}
			set
			{
				m_rootFileHolder = value;
			}
		}

		internal void SetRootFile( RootFile rootFile)
		{
			m_rootFileHolder.ObjectReference = rootFile;
		}

		/// <summary>
		/// Initialized with the field, so the holder exists before the constructors call
		/// SetRootFile.
		/// </summary>
		private IObjectHolder m_rootFileHolder = new ObjectHolder();

		protected DgnTextStyle()
		{
		}

        /// <summary>
        /// Leaves the proxy unset, so Name and GetElementId need AssignDgnTextStyleProxy first.
        /// </summary>
        internal static DgnTextStyle Create()
		{
            return new DgnTextStyle();
		}

        internal DgnTextStyle(string name, RootFile rootFile)
		{
			m_dgnTextStyleProxy = new NewDgnTextStyleProxy(name);
			SetRootFile(rootFile);
		}

        internal DgnTextStyle(DgnTextStyle source, RootFile rootFile)
		{
            // Takes the source's name now but keeps the source, so element id and values are read
            // from its proxy when asked.
            m_dgnTextStyleProxy = new NewDgnTextStyleProxy(source.Name, source);
			SetRootFile(rootFile);
		}

		internal void AssignDgnTextStyleProxy(IDgnTextStyleProxy proxy)
		{
			m_dgnTextStyleProxy = proxy;
		}

		#endregion Constructors

		#region Accessors


		/// <summary>
		/// Gets the ID of the corresponding element.
		/// </summary>
		public Bentley.DgnPlatformNET.ElementId GetElementId()
		{
			return m_dgnTextStyleProxy.GetElementId();
		}


		/// <summary>
		///     Gets the name of the DGN text style.
		/// </summary>
		public string Name
		{
			get
			{
				return m_dgnTextStyleProxy.GetName();
			}
		}

		internal IDgnTextStyleProxy Proxy
		{
			get
			{
				return m_dgnTextStyleProxy;
			}
		}


		/// <summary>
		///     Copies this DGN text style's values into the given style.
		/// </summary>
		public void CopyValues(DgnTextStyle style)
		{
			// The null check lets a style made by Create copy nothing instead of failing.
			if (Proxy != null)
			{
				Proxy.CopyValues(style);
			}
		}

		#endregion Accessors

        #region ISyncronizable Generated Extensions
        /// <summary>
        /// Empty hook for subclasses, run before this entity is persisted.
        /// </summary>
        public virtual void OnSyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, System.Action<INamedEntity> presentationSync)
        {
        }
        public void SyncFrom(IObjectTracker targetObjectSpace, DataSetModel targetDatasetModel, IObjectTracker libraryObjectSpace, Entity sourceEntity, System.Action<INamedEntity> presentationSync)
        {
            // Sources that are not DgnTextStyle are ignored, so neither the hook runs nor anything
            // is persisted.
            DgnTextStyle dgnTextStyle = sourceEntity as DgnTextStyle;
            if (dgnTextStyle == null)
                return;

            OnSyncFrom(targetObjectSpace, targetDatasetModel, libraryObjectSpace, sourceEntity, presentationSync);
 
            #region CODEGEN    
	        targetObjectSpace.PersistChanges(this);
            #endregion CODEGEN
        }

        #endregion ISyncronizable Generated Extensions



	}
}
