/*
 * Loads an XDocument and reads its root so that failures give null instead of exceptions,
 * optionally with an error message box. The result of LoadXDocument can go straight into
 * SetSettingsXE, which passes a null document through as null.
 */
using System.Xml.Linq;

namespace APP.PeltelinSigns
{
	public static class XDocHelpers
	{
		public static XDocument LoadXDocument(string path, bool showMessageBox = false)
		{
			XDocument xd = null;

			try
			{
				xd = XDocument.Load(path);
			}
			catch
			{
				if (showMessageBox)
				{
					System.Windows.MessageBox.Show($"Failed to load \"{path}\".",
						"Error", System.Windows.MessageBoxButton.OK,
						System.Windows.MessageBoxImage.Error);
				}

				// Any load failure, such as a missing file or malformed XML, gives null.
				return null;
			}

			return xd;
		}

		public static XElement SetSettingsXE(XDocument xdocument, bool showMessageBox = false)
		{
			if (xdocument == null)
			{
				return null;
			}

			XElement xe = xdocument.Root;

			if (xe == null)
			{
				if (showMessageBox)
				{
					System.Windows.MessageBox.Show("Failed to load \".xml file\".",
						"Error", System.Windows.MessageBoxButton.OK,
						System.Windows.MessageBoxImage.Error);
				}

				return null;
			}

			return xe;
		}
	}
}
