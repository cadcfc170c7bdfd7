/*
 * Registers the Template ECClass on top of the XML fragment class and exposes two string
 * properties, Template_Library and Template_Path, backed by the Template's LibraryPath and Path.
 * Both properties share one string type. Its get, set and null delegates pick the member by the
 * property's name, so a null member reads as a null EC value rather than a string.
 */
using Bentley.ECObjects;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
	public class ECTemplateBinder
	{
        /// <summary>
        /// Stays null until Class first builds the lightweight class.
        /// </summary>
        private static ModelLightweightClass m_class = null;

        private const string CLASS_Template = "Template";

        private const string PROP_Template_Library = "Template_Library";
        private const string PROP_Template_Path = "Template_Path";

        private ECTemplateBinder() { }

        public static ModelLightweightClass Class
        {
            get
            {
                // Built once on first access and reused afterwards.
                if (m_class == null)
                {
                    #region Lightweight Class Construction
                    m_class = ModelLightweightClass.Create(
                        CLASS_Template,
                        ECXMLFragmentBinder.Class,
                        delegate { return Template.Create(); }
                        );

                    LightweightStringType xmlFragmentType =
                        new LightweightStringType(GetStringDelegate, SetStringDelegate);
                    // The null delegate lets a missing LibraryPath or Path be reported as null
                    // instead of going through the string getter.
                    xmlFragmentType.IsNullDelegate = PropertyNullDelegate;

                    m_class.Add(new LightweightProperty(PROP_Template_Library, xmlFragmentType, PropertyIndex.Library));
                    m_class.Add(new LightweightProperty(PROP_Template_Path, xmlFragmentType, PropertyIndex.Path));
                    #endregion
                }

                return m_class;
            }
        }

        /// <summary>
        /// Answers yes only when the named property's backing member is null; an empty string
        /// counts as not null, and unknown names answer no.
        /// </summary>
        private static LWIsNullReturnValue PropertyNullDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            Template template = (Template)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_Template_Library:
                    if (template.LibraryPath == null)
                        return LWIsNullReturnValue.yes;
                    break;
                case PROP_Template_Path:
                    if (template.Path == null)
                        return LWIsNullReturnValue.yes;
                    break;
                default:
                    return LWIsNullReturnValue.no;
            }

            return LWIsNullReturnValue.no;
        }

        /// <summary>
        /// Selects the member by property name, not by the PropertyIndex in propertyData; unknown
        /// names return an empty string.
        /// </summary>
        private static string GetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            Template template = (Template)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_Template_Library:
                    return template.LibraryPath;
                case PROP_Template_Path:
                    return template.Path;
                default:
                    return "";
            }
        }


        /// <summary>
        /// Writes the value to LibraryPath or Path by property name; unknown names change nothing.
        /// </summary>
        private static void SetStringDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, string value)
        {
            Template template = (Template)instanceData;

            switch (propVal.Property.Name)
            {
                case PROP_Template_Library:
                    template.LibraryPath = value;
                    break;
                case PROP_Template_Path:
                    template.Path = value;
                    break;
                default:
                    return;
            }

            return;
        }

        /// <summary>
        /// These values are passed as property data at registration, but the delegates here switch
        /// on the property name instead.
        /// </summary>
        private enum PropertyIndex
        {
            Library,
            Path,
        }
    }
}
