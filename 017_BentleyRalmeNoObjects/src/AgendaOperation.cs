using System;

namespace Bentley.RalmeNo.Objects
{
  /// <summary>
  /// Valid values to record the type of operation applied to the ObjectSet.
  /// </summary>
  public enum AgendaOperation
  {
		/// <summary>
		/// Not specified by the CIF infrastructure.
		/// </summary>
	NotSpecified = 0,
	/// <summary>
	/// Translate applied.
	/// </summary>
	Translate = 1,
	/// <summary>
	/// Scale applied.
	/// </summary>
	Scale = 2,
	/// <summary>
	/// Rotate applied.
	/// </summary>
	Rotate = 3,
	/// <summary>
	/// Mirror applied.
	/// </summary>
	Mirror = 4,
	/// <summary>
	/// Array applied.
	/// </summary>
	Array = 5,
	/// <summary>
	/// Stretch applied.
	/// </summary>
	Stretch = 6,
	/// <summary>
	/// Deleted.
	/// </summary>
	Delete = 7,
	/// <summary>
	/// Copy to or Cut to Clipboard.
	/// </summary>
	Clipboard = 8,
	/// <summary>
	/// Copy to or Cut to Drag and Drop data Format.
	/// </summary>
	DragDrop = 9,
	/// <summary>
	/// Attribute(s) Changed.
	/// </summary>
	ChangeAttrib = 10
	}
}
