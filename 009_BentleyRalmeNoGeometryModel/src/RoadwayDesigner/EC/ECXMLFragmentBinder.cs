using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
	/// <summary>
	/// This class is used by RalmeNo code to create a lightweight class to provide runtime metadata for
	/// ECXMLFragmentBinder, which is used to construct and read instances of the ECSchema class as they 
	/// are stored in DgnElements.
	/// </summary>
	public class ECXMLFragmentBinder
	{
        /// <summary>
        /// Built once on first access to Class; Template uses it as its base class.
        /// </summary>
        private static ModelLightweightClass m_class = null;

        //  This is the name of the ECClass described by this binder class.  The string must match that 
        //  of the ECClass in the ECSchema.
        private const string CLASS_XMLFragment = "XMLFragment";

        private const string PROP_XMLFragment_Value = "XMLFragment_Value";

        private ECXMLFragmentBinder() { }

        public static ModelLightweightClass Class
        {
            get
            {
                if(m_class == null)
                {
                    #region Lightweight Class Construction
                    m_class = ModelLightweightClass.Create(
                        CLASS_XMLFragment,
                        ECClassBinder<Bentley.RalmeNo.Model.EC.ECEntityBinder>.Class,
                        delegate { return XMLFragment.Create(); }
                        );

                    // The one string property is looked up by its property name in the delegates;
                    // the PropertyIndex passed here is not read by them.
                    LightweightStringType xmlFragmentType =
                        new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    m_class.Add(new LightweightProperty(PROP_XMLFragment_Value, xmlFragmentType, PropertyIndex.Value));
                    #endregion
                }

                return m_class;
            }
        }

        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            XMLFragment fragment = (XMLFragment)instanceData;

            switch(propVal.Property.Name)
            {
                case PROP_XMLFragment_Value:
                    return fragment.Value;
                default:
                    // An unknown property reads as an empty string.
                    return "";
            }
        }


        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            XMLFragment fragment = (XMLFragment)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_XMLFragment_Value:
                    fragment.Value = value;
                    break;
                default:
                    // Writes to any other property are ignored.
                    return;
            }

            return;
        }

        private enum PropertyIndex
        {
            Value,
        }
    }
}
