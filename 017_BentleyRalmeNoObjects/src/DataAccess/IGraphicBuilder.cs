using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Objects.DataAccess
{
	/// <summary>
	/// Allows to build graphics from object
	/// </summary>
	public interface IGraphicBuilder
	{
		/// <summary>
		/// Draws the graphic from a given objects graphic and/or physical extensions.
		/// This is the high fidelity drawing function.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <param name="viewContext">The View context.</param>
		void DrawFromObject(object obj, IViewContext viewContext);

		/// <summary>
		/// Draws the cut from object against cutting planes.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <param name="cutPlane">The cut plane.</param>
		/// <param name="viewContext">The View context.</param>
		/// <returns>True if the object was drawn.</returns>
		bool DrawCutFromObject(object obj, ICutPlane cutPlane, IViewContext viewContext);

		/// <summary>
		/// Determines whether the specified object has PresentationSettings.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <returns></returns>
		bool HasDisplayInfo(object obj);

		/// <summary>
		/// Gets the PresentationSettings info from an object.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <param name="displayInfo">The display info.</param>
		/// <returns></returns>
		bool GetDisplayInfoFromObject(object obj, IDisplayInfo displayInfo);

		/// <summary>
		/// Gets the description string from an object.
		/// </summary>
		/// <param name="obj">The object.</param>
		/// <param name="desiredLength">Desired length of the description generated.</param>
		/// <returns></returns>
		string GetDescriptionFromObject(object obj, int desiredLength);
	}
}
