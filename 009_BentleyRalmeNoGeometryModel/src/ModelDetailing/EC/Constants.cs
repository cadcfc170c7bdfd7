/*
 * Holds the string names of one EC class and several EC relationship classes used by the model
 * detailing code. PortalRule.HasImpact compares a changed relationship's class name with
 * REL_Portal_ParametricCell, so it is the string value, not the constant's name, that must match
 * the schema.
 */
#region Using directives

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.EC;
using Bentley.RalmeNo.LinearGeometry.Regression.EC;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions.EC;
using Bentley.RalmeNo.Model;

#endregion

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
	public class Constants
	{
		public const string CLASS_ModelDetailingModel = "ModelDetailingModel";

		public const string REL_ModelDetailingModel__GeometryModel = "ModelDetailingModel__GeometryModel";

		public const string REL_ModelDetailingModel__PortalEntityNameSet = "ModelDetailingModel__PortalEntityNameSet";

		public const string REL_ModelDetailingModel__ConicSlopeEntityNameSet = "ModelDetailingModel__ConicSlopeEntityNameSet";

		public const string REL_Portal__PortalRule = "PortalEntity__PortalRule";

		/// <summary>
		/// Changing this value changes which relationship edits on a portal PortalRule treats as
		/// having impact; other changes on its target portal are then ignored.
		/// </summary>
		public const string REL_Portal_ParametricCell = "PortalEntity__ParametricCellEntity";

		public const string REL_SlaveGraphic__Entity_Master = "SlaveGraphic__Entity_Master";
	}
}
