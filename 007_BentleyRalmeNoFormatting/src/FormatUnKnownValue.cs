/*
 * Supplies the localized text shown in place of a NaN value, fetched on each access.
 */
namespace Bentley.RalmeNo.Formatting
  {
  public  sealed  class FormatUnKnownValue
	{
    #region Controls
    /// <summary>Gets unknown value for NaN.</summary>
	public static string UnKnownNaN { get { return StringLocalizer.Instance.GetLocalizedString("NaN"); } }	
	#endregion

  }
  }
