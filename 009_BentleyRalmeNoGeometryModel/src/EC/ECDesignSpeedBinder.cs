using System;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Geometry.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    /// <summary>
    /// Maps the Start and End doubles of a DesignSpeed to the persisted DesignSpeed_Start and
    /// DesignSpeed_End properties.
    /// </summary>
    internal class ECDesignSpeedBinder
        {
        #region Fields

        // The binding
        private static ModelLightweightClass m_class;

        // Class name
        private const string CLASS_DesignSpeed = "DesignSpeed";

        // Property names
        private const string PROP_Start = "DesignSpeed_Start";
        private const string PROP_End = "DesignSpeed_End";

        /// <summary>
        /// Start is 0 and End is 1; these values are the property data the double delegates switch
        /// on, so they must stay distinct.
        /// </summary>
        enum PropertyIndex
            {
            Start,
            End
            }

        #endregion

        #region Construction

        private ECDesignSpeedBinder()
            {
            }

        #endregion

        #region Public

        /// <summary>
        /// Return the class and create it if it doesn't exist.
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<DesignSpeed>(CLASS_DesignSpeed, ECEntityBinder.Class, DesignSpeed.Create);

                    // A single type instance is shared by both properties; the two are told apart
                    // only by their PropertyIndex.
                    LightweightDoubleType type = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_Start, type, PropertyIndex.Start));
                    m_class.Add(new LightweightProperty(PROP_End, type, PropertyIndex.End));
                    }

                return m_class;
                }
            }

        #region Delegate Support

        #region StandardType delegates

        #region Double

        /// <summary>
        /// Delegate ValueGetter support function for DesignSpeed objects
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <returns>double value
        /// </returns>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            switch ((PropertyIndex)propertyData)
                {
                case PropertyIndex.Start:
                    // Assumes instanceData is a DesignSpeed; anything else gives a null reference
                    // here.
                    return (instanceData as DesignSpeed).Start;

                case PropertyIndex.End:
                    return (instanceData as DesignSpeed).End;

                default:
                    break;
                }
            // An unknown index reads as 0 and writes are ignored, so a new property also needs a
            // case added in both delegates.
            return 0;
            }

        /// <summary>
        /// Delegate ValueSetter support function for DesignSpeed objects
        /// </summary>
        /// <param name="instanceData">instance data requested.
        /// </param>
        /// <param name="propertyData">propertyData requested.
        /// </param>
        /// <param name="arrayIndex">Index into the ECArray the property represents.
        /// </param>
        /// <param name="propVal">propVal requested.
        /// </param>
        /// <param name="value">value to set.
        /// </param>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.Start:
                        (instanceData as DesignSpeed).Start = value;
                        break;

                    case PropertyIndex.End:
                        (instanceData as DesignSpeed).End = value;
                        break;

                    default:
                        break;
                    }
                }
                #endregion
                #endregion
        #endregion
        #endregion
        }
    }
