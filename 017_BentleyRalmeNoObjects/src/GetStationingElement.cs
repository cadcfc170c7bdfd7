using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
	/// <summary>
	/// A delegate that is used to provide the stationing element object corresponding to a station property value.
	/// </summary>
	/// <param name="instanceData"></param>
	/// <param name="propVal"></param>
	/// <returns></returns>
	public delegate object GetStationingElement(object instanceData, IECPropertyValue propVal);
}
