using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Abstract class to handle Implementiation of the filtering of the ECProperties by category.
    /// </summary>
    public abstract class PropertiesProvider
    {
        /// <summary>
        /// Format and return list of properties by obj in objectSpace and return in instances.
        /// </summary>
        /// <param name="objectSpace">The pane's objectSpace.</param>
        /// <param name="obj">The object (ComponentHandle, Horizontal Alignment etc.).</param>
        /// <param name="instances">The ObjectSpace Set.</param>
        public abstract void GetProperties(IObjectSpace objectSpace, object obj, ECInstanceList instances);

        /// <summary>
        /// Get list of ECClasses by given object.
        /// </summary>
        /// <param name="obj">The object (ComponentHandle, Horizontal Alignment etc.).</param>
        /// <param name="classes">The list of classes to be added.</param>
        public abstract void GetClasses(object obj, ICollection<LightweightClass> classes);

        /// <summary>
        /// Gets the property categories.
        /// </summary>
        /// <value>The property categories.</value>
        public virtual IEnumerable<string> PropertyCategories { get { yield break; } }

        /// <summary>
        /// Gets a value indicating whether to handle geometry category.
        /// </summary>
        /// <value>
        /// <c>true</c> if to handle geometry category; otherwise, <c>false</c>.
        /// </value>
        public virtual bool HandleGeometryCategory { get { return false; } }

        /// <summary>
        /// Gets a value indicating whether to show the extended category.
        /// </summary>
        /// <value>
        /// <c>true</c> if to show the extended category; otherwise, <c>false</c>.
        /// </value>
        public virtual bool ShowExtendedCategory { get { return true; } }

        /// <summary>
        /// A check for handling filtering of Native properties.
        /// </summary>
        /// <param name="obj">Native properties from Geometry, Extended etc.</param>
        /// <returns>true if to filter native properties to Civil property pane; otherwise, false</returns>
        public virtual bool AllowFilterOfNativeProperties(object obj)
        {
            return true;
        }

        /// <summary>
        /// Editing Symbology Properties
        /// </summary>
        /// <param name="obj">The obj.</param>
        /// <param name="propertyValue">The property value.</param>
        /// <returns></returns>
        public virtual PresentationFilterReturnValue DisplaySymbologyProperties(object obj, IECPropertyValue propertyValue)
        {
            return PresentationFilterReturnValue.NotHandled;
        }

        /// <summary>
        /// Internal method to determine what property should be filtered based upon the provider's filtering float.
        /// </summary>
        /// <param name="returnValue">The returnValue.</param>
        /// <param name="obj">The obj.</param>
        /// <param name="requestor">The requestor.</param>
        /// <param name="controlType">The controlType.</param>
        /// <param name="propertyEnabler">The propertyEnabler.</param>
        /// <param name="category">The category.</param>
        /// <param name="stateFileName">The stateFileName.</param>
        /// <param name="propertyValue">The propertyValue.</param>
        /// <param name="instanceListSet">The instanceListSet.</param>
        internal void InternalFilterProperty(ref PresentationFilterReturnValue returnValue, object obj, string requestor,
                                             string controlType, string propertyEnabler, string category, string stateFileName,
                                             IECPropertyValue propertyValue, ECInstanceListSet instanceListSet)
        {
            // Runs for every property the pane considers, so the logger receives one line per
            // property, before any branch below returns.
            ObjectHandlerManager.Instance.Logger.Log("Property: {0}, Enabler: {1}, Category {2}",
                                                     propertyValue.Property.Name, propertyEnabler, category);

            // Native Properties
            if ((propertyEnabler == "ElementECProvider" && category == "Geometry") || propertyEnabler == "Bentley.RalmeNo.Geometry.PropertyEnabler")
            {

                // A provider that leaves HandleGeometryCategory false lets geometry properties
                // fall through to the checks below; the fourth check skips them because category
                // is "Geometry", leaving returnValue as passed in.
                if (HandleGeometryCategory)
                {
                    // Do not show Native properties
                    returnValue = PresentationFilterReturnValue.NotDisplayed;
                    return;
                }
            }

            // The Geometry.PropertyEnabler source is tested in both blocks, so when
            // HandleGeometryCategory is false it reaches this branch and is treated as an extended
            // property.
            if ((propertyEnabler == "ElementECProvider" && category == "Extended") || propertyEnabler == "Bentley.RalmeNo.Geometry.PropertyEnabler")
            {
                // ShowExtendedCategory defaults to true, so by default extended properties are
                // hidden only in the popup requestor and otherwise handed back as NotHandled; a
                // provider that returns false sends them on to the CIF check below.
                if (ShowExtendedCategory)
                {
                    // Do not show MS geometry category
                    if (requestor == "CivilPopupProperties")
                    {
                        returnValue = PresentationFilterReturnValue.NotDisplayed;
                    }
                    else
                    {
                        returnValue = PresentationFilterReturnValue.NotHandled;
                    }
                    return;
                }
            }

            // Check if it is CIF property
            if (propertyEnabler != "Bentley.RalmeNo.Objects.PropertyEnabler" &&
                propertyEnabler != "Bentley.RalmeNo.Objects.NavPropertyEnabler" &&
                category != "Geometry")
            {             
                // Everything from here down applies only to properties that come from neither
                // Objects enabler and are not in the Geometry category.
                if (propertyEnabler == "ElementECProvider" && propertyValue.Property.ClassDefinition.Schema.Name == "TerrainModel")
                {
                    // Terrain Model's elements are shown
                    returnValue = PresentationFilterReturnValue.NotHandled;
                    return;
                }

                // For Rail Items show only relationships, as the technical support ECClasses are shown separately
                if (propertyEnabler == "ECXAProvider")
                {
                    // The order of these two tests matters: a model-level class is hidden even
                    // when its category contains a colon.
                    if (propertyValue.Instance.ClassDefinition is ModelLightweightClass)
                    {
                        // show relationships
                        returnValue = PresentationFilterReturnValue.NotDisplayed;
                        return;
                    }
                    else if (category.Contains(":"))
                    {
                        // supporting ECClasses are shown separately
                        returnValue = PresentationFilterReturnValue.NotHandled;
                        return;
                    }
                }

                // General-category element properties leave this method here, so they never reach
                // the ShowMSProperties rule below.
                if (propertyEnabler == "ElementECProvider" && category == "General")
                {
                    if (requestor == "CivilPopupProperties")
                    {
                        returnValue = PresentationFilterReturnValue.NotDisplayed;
                    }
                    else
                    {
                        var displaySymbology = DisplaySymbologyProperties(obj, propertyValue);
                        // The enum is compared by value, so the override can only raise
                        // returnValue and never lower what an earlier stage set; for example,
                        // NotHandled coming back from the default override leaves returnValue
                        // unchanged unless it ranks higher.
                        if (displaySymbology > returnValue)
                            returnValue = displaySymbology; // symbology properties are displayed 
                    }
                    return;
                }

                // MS Properties should not be handled if UseMSProperties is set
                if (!ObjectHandlerManager.Instance.HandlerProvider.ShowMSProperties || AllowFilterOfNativeProperties(obj))
                {
                    // Reached when ShowMSProperties is false, or when the provider allows
                    // filtering for this object, which the default override always does; only when
                    // both reverse is the incoming returnValue kept.
                    returnValue = PresentationFilterReturnValue.NotDisplayed;
                }
            }
        }
    }
}
