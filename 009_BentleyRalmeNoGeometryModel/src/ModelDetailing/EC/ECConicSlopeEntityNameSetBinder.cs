using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;

namespace Bentley.RalmeNo.GeometryModel.ModelDetailing.EC
{
  /// <summary>
  /// Binder for the 'ConicSlopeEntityNameSet' EC class.
  /// </summary>
  public class ECConicSlopeEntityNameSetBinder
  {
		#region Public Interface

		/// <summary>
		/// The class bound to the 'ConicSlopeEntityNameSet' EC class.
		/// </summary>
		public static ModelLightweightClass Class
		{
			get
			{
				if (m_class == null)
				{
					// The class is built once and cached. It derives from the named entity set
					// binder so that conic slopes can be looked up by name.
					m_class = ModelLightweightClass.Create(CLASS_CSlopeEntityNameSet, ECClassBinder<ECNamedEntitySetReferencingBinder>.Class,
								new System.Func<ConicSlopeEntityNameSet>(ConicSlopeEntityNameSet.Create));
				}
				return (m_class);
			}
		}
		#endregion

		private static ModelLightweightClass m_class;
		private const string CLASS_CSlopeEntityNameSet = "ConicSlopeEntityNameSet";
	}
}
