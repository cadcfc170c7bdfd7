using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.GeometryNET;



namespace Bentley.RalmeNo.GeometryModel.EC
{
	/// <summary>
	/// Class to manage the ECDTMEntityEditorSourceBinder process.
	/// </summary>
	public class ECDTMEntityEditorSourceBinder
    {
        #region Framework

        #region Core functions

        /// <summary>
        /// Internal data
        /// </summary>
        private enum PropertyIndex
        {
            EditXML = 1,
        }

        /// <summary>
        /// Name of the EC class.
        /// </summary>
        private const string m_name = "DTMEntityEditorSource";

        /// <summary>
        /// PROP_EditXML
        /// </summary>
        private const string PROP_EditXML = "EditXML";

        /// <summary>
        /// The EC class.
        /// </summary>
        private static ModelLightweightClass m_class;

		/// <summary>
		/// Gets the class.
		/// </summary>
		/// <value>The class.</value>
		public static ModelLightweightClass Class
		{
			get
			{
                if (m_class == null)
                {
                    // Created once and cached. It derives from the terrain entity source class and
                    // adds the EditXML string property.
                    m_class = ModelLightweightClass.Create<DTMEntityEditorSource>(m_name, ECDTMEntitySourceBinder.Class, DTMEntityEditorSource.Create);

                    //	Set handlers
                    var set = new Bentley.RalmeNo.Objects.SetObjectHolderDelegate(SetObjectHolderHandler);
                    var get = new Bentley.RalmeNo.Objects.GetObjectHolderDelegate(GetObjectHolderHandler);
                    // Handlers are registered even though this class keeps no holders. The getter
                    // always returns null and the setter stores nothing.
                    m_class.SetObjectHolderDelegates(set, get);
                    var getDelegate = new Bentley.ECObjects.Lightweight.LightweightStringType.ValueDelegate(GetStringDelegate);
                    var setDelegate = new Bentley.ECObjects.Lightweight.LightweightStringType.SetDelegate(SetStringDelegate);
                    // One string type serves the property. PropertyIndex.EditXML is passed back to
                    // the delegates as propertyData.
                    var stringType = new Bentley.ECObjects.Lightweight.LightweightStringType(getDelegate,setDelegate);
                    var editXML = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_EditXML, stringType, PropertyIndex.EditXML);
                    m_class.Add(editXML);
                }
                return m_class;
			}
		}	//	Class


        /// <summary>
        /// Sets the IObjectHolder, if applicable, in the CifEntity.
        /// </summary>
        /// <param name="instance">The instance of the class whose objects list has to be set.</param>
        /// <param name="relation">Identifies the objects list to be set.</param>
        /// <param name="objectHolder">The objects list to be set.</param>
        /// <remarks>
        /// This class holds no object holders, so nothing is stored.
        /// </remarks>
        private static void SetObjectHolderHandler(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder objectHolder)
        {
        }


        /// <summary>
        /// Gets the IObjectHolder, if applicable, in the CifEntity.
        /// </summary>
        /// <param name="instance">The instance of the class whose object list is needed.</param>
        /// <param name="relation">Identifies the object list to get.</param>
        /// <returns>Always null, as this class holds no object holders.</returns>
        private static IObjectHolder GetObjectHolderHandler(object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            return null;
        }


        #region Generic functions.

        /// <summary>
        /// Gets the string delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propVal">The prop val.</param>
        /// <returns></returns>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal)
        {
            //get
            var dTMEntityEditorParameters = instanceData as DTMEntityEditorSource;
            // propertyData carries the PropertyIndex given at registration.
            switch ((int)propertyData)
            {
            case (int)PropertyIndex.EditXML: return dTMEntityEditorParameters.EditXML;
            }
            // An index with no matching case yields an empty string, not null.
            return "";
        }	//	GetStringDelegate

        /// <summary>
        /// Sets the string delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="arrayIndex">The array index.</param>
        /// <param name="propVal">The prop val.</param>
        /// <param name="value">The value.</param>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, Bentley.ECObjects.Instance.IECPropertyValue propVal, string value)
        {
            //set
            var dTMEntityEditorParameters = instanceData as DTMEntityEditorSource;
            // Indexes other than EditXML are ignored.
            switch ((int)propertyData)
            {
                case (int)PropertyIndex.EditXML: dTMEntityEditorParameters.EditXML = value; break;
            }
        }	//	SetStringDelegate

        #endregion	//	Generic functions.

        #endregion Core functions

        #endregion Framework

    }   //  ECDTMEntityEditorSourceBinder
}
