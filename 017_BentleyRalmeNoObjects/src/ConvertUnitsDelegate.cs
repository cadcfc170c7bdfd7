namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate which allows to attache it to an ECClass in the OM. It allows to handle the conversion of property values to different unit systems which are controlled via Iris preferences
	/// <see cref="ConversionResult"/>
	/// </summary>
	/// <returns></returns>
	public delegate ConversionResult ConvertUnitsDelegate(object instanceData, ConvertUnitsInfo conversionInfo);
}
