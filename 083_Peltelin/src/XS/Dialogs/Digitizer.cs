using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;

namespace Peltelin.XS.Dialogs
{
	/// <summary>
	/// The XS Digitizer (declared nowhere; written from its callers: the main form's XS Digitizer menu, the host's
	/// DigitizerCMD and LOADXSDIGITIZER start, and the start without a host, which converts a LandXML file): a
	/// cross-section LandXML file (CrossSects/CrossSect[@sta]/CrossSectSurf[@name]/PntList2D, the layout
	/// LandXMLWrapper writes) is listed by station, and ConvertLandXMLtoGEN writes its cross sections as a text file
	/// beside it (extension .gen): for each cross section and surface a line "XS station surface", one line
	/// "offset elevation" a point, and "END".
	/// </summary>
	internal class Digitizer : Form
	{
		internal Application App;
		internal bool AllowClose = false;
		internal bool bLandXmlFile = false;
		internal string LandXmlFilename = "";
		internal string GenFilename = "";
		internal ListBox lstCrossSections;
		internal Button btnOpenLandXml;
		internal Button btnConvert;
		internal Button btnClose;

		internal Digitizer(Application app)
		{
			App = app;
			lstCrossSections = new ListBox();
			btnOpenLandXml = new Button();
			btnConvert = new Button();
			btnClose = new Button();
			SuspendLayout();
			lstCrossSections.Location = new Point(8, 8);
			lstCrossSections.Size = new Size(300, 200);
			lstCrossSections.Name = "lstCrossSections";
			btnOpenLandXml.Location = new Point(8, 214);
			btnOpenLandXml.Size = new Size(110, 26);
			btnOpenLandXml.Name = "btnOpenLandXml";
			btnOpenLandXml.Text = "&Open LandXML";
			btnOpenLandXml.Click += new EventHandler(btnOpenLandXml_Click);
			btnConvert.Location = new Point(124, 214);
			btnConvert.Size = new Size(110, 26);
			btnConvert.Name = "btnConvert";
			btnConvert.Text = "&Convert to GEN";
			btnConvert.Click += new EventHandler(btnConvert_Click);
			btnClose.Location = new Point(240, 214);
			btnClose.Size = new Size(68, 26);
			btnClose.Name = "btnClose";
			btnClose.Text = "C&lose";
			btnClose.Click += new EventHandler(btnClose_Click);
			ClientSize = new Size(316, 248);
			Controls.Add(lstCrossSections);
			Controls.Add(btnOpenLandXml);
			Controls.Add(btnConvert);
			Controls.Add(btnClose);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			Name = "Digitizer";
			Text = "XS Digitizer";
			StartPosition = FormStartPosition.Manual;
			Load += new EventHandler(Digitizer_Load);
			Closing += new System.ComponentModel.CancelEventHandler(Digitizer_Closing);
			ResumeLayout(false);
		}

		private void Digitizer_Load(object sender, EventArgs e)
		{
			App.SendMessage("SetAppWindowOwned:" + Handle.ToString());
		}

		private void Digitizer_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			if (App.MainForm != null && !App.MainForm.IsDisposed && App.PrimaryForm == this)
			{
				App.SetPrimaryForm(App.MainForm);
			}
		}

		private void btnOpenLandXml_Click(object sender, EventArgs e)
		{
			if (AskLandXmlFile()) ListCrossSections();
		}

		private void btnConvert_Click(object sender, EventArgs e)
		{
			bLandXmlFile = true;
			ConvertLandXMLtoGEN();
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			AllowClose = true;
			Close();
		}

		private bool AskLandXmlFile()
		{
			using (OpenFileDialog dialog = new OpenFileDialog())
			{
				dialog.Filter = "LandXML file (*.xml)|*.xml|All files (*.*)|*.*";
				dialog.Title = "Cross Section LandXML File";
				if (dialog.ShowDialog() != DialogResult.OK) return false;
				LandXmlFilename = dialog.FileName;
			}
			return true;
		}

		private XmlNodeList LoadCrossSections()
		{
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.Load(LandXmlFilename);
			// LandXML files carry a default namespace; the names are matched without it.
			return doc.SelectNodes("//*[local-name()='CrossSects']/*[local-name()='CrossSect']");
		}

		private void ListCrossSections()
		{
			lstCrossSections.Items.Clear();
			foreach (XmlNode cross_section in LoadCrossSections())
			{
				lstCrossSections.Items.Add(Peltelin.Helpers.XmlHelper.GetAttributeValue(cross_section, "sta"));
			}
		}

		/// <summary>
		/// Writes the LandXML file's cross sections as the GEN text file beside it (asking for the LandXML file when
		/// none is chosen yet). A file without cross sections, or a point list that is not pairs of numbers, is
		/// reported and nothing is written.
		/// </summary>
		internal void ConvertLandXMLtoGEN()
		{
			if (!bLandXmlFile) return;
			if (LandXmlFilename == "" && !AskLandXmlFile()) return;

			XmlNodeList cross_sections;
			try
			{
				cross_sections = LoadCrossSections();
			}
			catch (Exception ex)
			{
				App.ShowWarningBox("Unable to read the LandXML file: " + LandXmlFilename + "\n\n" + ex.Message);
				return;
			}
			if (cross_sections.Count == 0)
			{
				App.ShowWarningBox("No cross sections in the LandXML file: " + LandXmlFilename);
				return;
			}

			StringBuilder gen = new StringBuilder();
			foreach (XmlNode cross_section in cross_sections)
			{
				string station = Peltelin.Helpers.XmlHelper.GetAttributeValue(cross_section, "sta");
				foreach (XmlNode surface in cross_section.SelectNodes("./*[local-name()='CrossSectSurf']"))
				{
					string name = Peltelin.Helpers.XmlHelper.GetAttributeValue(surface, "name");
					XmlNode points = surface.SelectSingleNode("./*[local-name()='PntList2D']");
					string[] values = (points == null ? "" : points.InnerText)
						.Split(new char[] { ' ', '\t', '\r', '\n', ',' }, StringSplitOptions.RemoveEmptyEntries);
					double number;
					if (values.Length % 2 != 0 || Array.Exists(values, v => !double.TryParse(v, NumberStyles.Float, CultureInfo.InvariantCulture, out number)))
					{
						App.ShowWarningBox("Invalid point list at station " + station + ", surface " + name + ".");
						return;
					}
					gen.Append("XS ").Append(station).Append(' ').Append(name).Append("\r\n");
					for (int i = 0; i < values.Length; i += 2)
					{
						gen.Append(values[i]).Append(' ').Append(values[i + 1]).Append("\r\n");
					}
					gen.Append("END\r\n");
				}
			}
			GenFilename = Path.ChangeExtension(LandXmlFilename, ".gen");
			File.WriteAllText(GenFilename, gen.ToString());
		}

		/// <summary>
		/// The host's messages for this dialog ("command:arguments"): CloseApplication closes it. The reply is empty.
		/// </summary>
		internal string Messenger_MessageReceivedEvent(string message_data)
		{
			string command = message_data;
			int index = message_data.IndexOf(":");
			if (index >= 0) command = message_data.Substring(0, index);
			if (command == "CloseApplication")
			{
				AllowClose = true;
				Close();
			}
			return "";
		}
	}
}
