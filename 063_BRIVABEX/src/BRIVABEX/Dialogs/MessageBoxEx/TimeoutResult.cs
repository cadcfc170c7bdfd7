using System.Threading;
using System.Resources;
using System.ComponentModel.Design;
using System.Windows.Forms;

namespace BRIVABEX.Dialogs.MessageBoxEx
{
	/// <summary>
	/// Specifies the return value of the message box when it was closed due to timeout.
	/// </summary>
	public enum TimeoutResult
	{
		/// <summary>
		/// A Dialog Result default value is returned when timeout occurs.
		/// </summary>
		Default = 0,
		/// <summary>
		/// A DialogResult.Cancel is returned when timeout occurs.
		/// </summary>
		Cancel = 1,
		/// <summary>
		/// A DialogResult.OK is returned when timeout occurs.
		/// </summary>
		Timeout = 2
	}
}
