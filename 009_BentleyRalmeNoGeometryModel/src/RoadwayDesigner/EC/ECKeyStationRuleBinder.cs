/*
 * Registers the KeyStationRule ECClass, derived from the base constrained point owner rule class,
 * and exposes its single KeyStation link. The Class getter builds and caches the class on first
 * use. It creates instances through KeyStationRule.Create and binds the KeyStation__KeyStationRule
 * relationship to the rule's KeyStationHolder.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects.ECDataBinder;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ModelSpaceData;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Geometry.ParametricCell.Handles;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
	/// <summary>
	/// This class is used by RalmeNo code to create a lightweight class to provide runtime metadata for
	/// ECKeyStationRuleBinder, which is used to construct and read instances of the ECSchema class as they
	/// are stored in DgnElements.
	/// </summary>
	public class ECKeyStationRuleBinder
	{
        /// <summary>
        /// Stays null until Class first builds the lightweight class.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        private const string CLASS_KeyStationRule = "KeyStationRule";

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    #region Lightweight Class Construction

                    // The parent class is read from ECBaseConstrainedPointOwnerRuleBinder.Class at
                    // this point.
                    m_class = ModelLightweightClass.Create(
                        CLASS_KeyStationRule,
                        ECBaseConstrainedPointOwnerRuleBinder.Class,
                        true,
                        delegate { return KeyStationRule.Create(); }
                        );

                    m_class.SetObjectHolderDelegates(
                        SetObjectHolder,
                        GetObjectHolder);

                    #endregion
                }

                return m_class;
            }
        }


        /// <summary>
        /// Returns KeyStationHolder for KeyStation__KeyStationRule in either direction, and null
        /// for any other relationship.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder value = null;

            switch (relation.RelationshipClass.Name)
            {
                case "KeyStation__KeyStationRule":
                    return ((KeyStationRule)instance).KeyStationHolder;
                default:
                    break;
            }

            return value;
        }

        /// <summary>
        /// Stores the holder only for KeyStation__KeyStationRule; other names are ignored.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            switch (relation.RelationshipClass.Name)
            {
                case "KeyStation__KeyStationRule":
                    ((KeyStationRule)instance).KeyStationHolder = holder;
                    break;
                default:
                    break;
            }
        }

    }
}
