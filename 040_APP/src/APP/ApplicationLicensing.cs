using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.ComponentModel;
using System.IO;
using System.Xml;
using BRIVABEX.Helpers;
using BRIVABEX.Dialogs;
using BRIVABEX.Messaging;
using DevComponents.DotNetBar2.Controls;

namespace APP
{
	internal class ApplicationLicensing
	{
		internal Application App;
		internal bool DistributedVersion;
		internal bool DistributedVersionUnlocked;
		internal string LicenseFilePath = "";
		internal string LicenseText = "";
		internal string LicenseInformation = "";
		internal string LicenseNumber = "";
		internal string LicenseCode = "";
		internal string LicenseSignature = "";

		internal ApplicationLicensing(Application app)
		{
			App = app;
		}

		#region Lock and Unlock XML or HTML Control Files

		/// <summary>
		/// Signs and locks one control file in place. Only root tags Menu, Button, List or html are
		/// handled; any other root returns false without saving. Load or save errors ask the user
		/// whether to go on, and Cancel throws to stop the whole batch.
		/// </summary>
		internal bool SignAndLockXmlDocument(string filepath)
		{
			// XML File Protection:
			//
			// Adding Control Attributes to Xml Document Nodes
			// (menu, button, list, etc...)
			// Example:
			// <MenuItem Label="Test Menu" signature="abcdabcd" file_lock="abcdabcd">
			//
			// Where:
			//   Signature: Will be empty unless the system is an unlocked Distribution.
			//
			//   FileLock: - Uses hash code to match entire Xml document.  To validate, 
			//   the file_lock attribute of the top-level document tag must be erased 
			//   before rebuilding and comparing the hash code.

			try
			{
				System.Xml.XmlDocument xmldoc = new XmlDocument();
				xmldoc.Load(filepath);

				if (xmldoc.SelectSingleNode("/Menu") != null)
				{
					SignAndLockXmlDocument(xmldoc, "/Menu");
					xmldoc.Save(filepath);
					return true;
				}
				else if (xmldoc.SelectSingleNode("/Button") != null)
				{
					SignAndLockXmlDocument(xmldoc, "/Button");
					xmldoc.Save(filepath);
					return true;
				}
				else if (xmldoc.SelectSingleNode("/List") != null)
				{
					SignAndLockXmlDocument(xmldoc, "/List");
					xmldoc.Save(filepath);
					return true;
				}
				else if (xmldoc.SelectSingleNode("/html") != null)
				{
					SignAndLockXmlDocument(xmldoc, "/html");
					xmldoc.Save(filepath);
					return true;
				}
			}
			catch (System.Exception e)
			{
				// OK swallows the error so the caller moves on to the next file with a false
				// result.
				if (MessageBox.Show(
					e.Message + "\n\n" +
					"Unable to modify file: \n" + filepath + "\n\n" +
					"Continue processing the remaining files?\n",
					"Bradelio UI", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
				{
					throw new System.Exception("Processing cancelled.");
				}
			}
			return false;

		}

		/// <summary>
		/// Order matters: the signature is written and file_lock is blanked before hashing, so the
		/// hash covers the signature and matches what ValidateXmlDocument rebuilds after blanking
		/// file_lock. Setting the lock before hashing would make every file fail validation.
		/// </summary>
		internal void SignAndLockXmlDocument(XmlDocument xmldoc, string xpath)
		{
			// This clears LicenseSignature on the instance itself, not just for this file, so
			// later calls also sign with an empty value.
			if (!DistributedVersion || !DistributedVersionUnlocked)
			{
				LicenseSignature = "";
			}

			XmlHelper.ForceAttributeValue(xmldoc, xpath, "signature", LicenseSignature);
			XmlHelper.ForceAttributeValue(xmldoc, xpath, "file_lock", "");

			LicenseValidator validator = new LicenseValidator();
			string hashcode = validator.CreateHashCode(xmldoc.OuterXml);
			// The hash is written last, so the file_lock value is never part of its own hash.
			XmlHelper.ForceAttributeValue(xmldoc, xpath, "file_lock", hashcode);
		}

		/// <summary>
		/// Returns false for text with no html tag, because fragments are left unsigned. Only the
		/// html tag is searched for, with no case check, because the text is upper-cased first.
		/// </summary>
		internal bool SignAndLockHtmlDocument(string filepath)
		{
			// HTML File Protection:
			//
			// Adding Html comments to top of Html Document
			// <!--[bradelio_signature:abcdabcd]-->
			// <!--[bradelio_file_lock:abcdabcd]-->
			//
			// Where:
			//   Signature: Will be empty unless the system is an unlocked Distribution.
			//
			//   FileLock: - Uses hash code to match entire html document, excluding the
			//   file_lock comment.  To validate, the file_lock must be 
			//   removed before rebuilding and comparing the hash code.


			try
			{
				// Everything above the html tag is dropped, including lock and signature comments
				// from an earlier run. Locking a file twice therefore replaces the comments
				// instead of stacking them.
				string text = StringHelper.ReadFromFile(filepath);
				int max = text.ToUpper().IndexOf("<HTML");
				if (max < 0)
				{
					// --Appears to be a fragment, not a complete Html document.
					return false;
				}
				else
				{
					// --Strip off all text above html tag.
					text = text.Substring(max);
				}

				if (!DistributedVersion || !DistributedVersionUnlocked)
				{
					LicenseSignature = "";
				}

				// --Add signature comments at top of file.
				text = "<!--[bradelio_signature:" + LicenseSignature + "]-->\r\n" + text;


				LicenseValidator validator = new LicenseValidator();
				string filelock = validator.CreateHashCode(text);
				filelock = "<!--[bradelio_file_lock:" + filelock + "]-->\r\n";

				// --Add lock comment above signature comment.
				text = filelock + text;

				StringHelper.SaveToFile(text, filepath);
				return true;
			}
			catch (System.Exception e)
			{
				if (MessageBox.Show(
					e.Message + "\n\n" +
					"Unable to modify file: \n" + filepath + "\n\n" +
					"Continue processing the remaining files?\n",
					"Bradelio UI", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
				{
					throw new System.Exception("Processing cancelled.");
				}
			}
			return false;
		}

		/// <summary>
		/// Makes two passes over every file in all subfolders. The first pass only counts files so
		/// the user can confirm, and the second signs them. Extensions are compared in upper case,
		/// so .xml, .Htm and the like all match.
		/// </summary>
		internal void SignAndLockFolder(string folderpath)
		{
			int total_modified = 0;
			int xml_modified = 0;
			int html_modified = 0;
			try
			{

				DirectoryInfo fileinfo = new DirectoryInfo(folderpath);
				FileInfo[] files = fileinfo.GetFiles("*.*", SearchOption.AllDirectories);
				int xml_count = 0;
				int html_count = 0;
				int total_count = 0;
				foreach (FileInfo file in files)
				{
					string ext = file.Extension.ToUpper();
					if (ext == ".XML")
					{
						xml_count++;
						total_count++;
					}
					else if (ext == ".HTM" || ext == ".HTML")
					{
						html_count++;
						total_count++;
					}
				}

				if (total_count <= 0)
				{
					MessageBox.Show(
						"No XML, HTM, or HTML files found to modify.",
						"Bradelio UI");
					return;
				}

				if (MessageBox.Show(
					"This will process (" + xml_count.ToString().Trim() + ") " +
					"XML files and (" + html_count.ToString().Trim() + ") HTML files.      " +
					"\n\nContinue?\n",
					"Lock Files for Distribution", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
				{
					return;
				}

				// --Resume processing the files.
				foreach (FileInfo file in files)
				{
					string ext = file.Extension.ToUpper();
					if (ext == ".XML")
					{
						if (SignAndLockXmlDocument(file.FullName))
						{
							xml_modified++;
							total_modified++;
						}
					}
					else if (ext == ".HTM" || ext == ".HTML")
					{
						if (SignAndLockHtmlDocument(file.FullName))
						{
							html_modified++;
							total_modified++;
						}
					}
				}

			}
			catch
			{
				// --Do nothing.
			}

			MessageBox.Show(
				"Finished.\n\n" + 
				"Modified (" + xml_modified.ToString().Trim() + ") " +
				"XML files and (" + html_modified.ToString().Trim() + ") HTML files.      " +
				"\n", "Finished", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		/// <summary>
		/// Blanks file_lock, rehashes and restores it, so the document ends unchanged. The
		/// signature attribute is read but not compared; it only affects the result through the
		/// hash.
		/// </summary>
		internal bool ValidateXmlDocument(XmlDocument xmldoc, string xpath)
		{
			// XML File Protection:
			//
			// Adding Control Attributes to Xml Document Nodes
			// (menu, button, list, etc...)
			// Example:
			// <MenuItem Label="Test Menu" signature="abcdabcd" file_lock="abcdabcd">
			//
			// Where:
			//   FileLock: - Uses hash code to match entire Xml document.  To validate, 
			//   the file_lock attribute of the top-level document tag must be erased 
			//   before rebuilding and comparing the hash code.

			if (!App.Licensing.DistributedVersion)
			{
				// --Evaluation, Demo, or Subscription -> ignore file locking because these
				// --are not signed.
				return true;
			}

			if (App.Licensing.DistributedVersionUnlocked)
			{
				// --File locking is disabled.
				return true;
			}

			
			// --Get actual code.
			string signature = XmlHelper.GetAttributeValue(xmldoc, xpath, "signature");
			string file_lock = XmlHelper.GetAttributeValue(xmldoc, xpath, "file_lock");
			XmlHelper.SetAttributeValue(xmldoc, xpath, "file_lock", "");

			// --Build test code.
			LicenseValidator validator = new LicenseValidator();
			string hashcode = validator.CreateHashCode(xmldoc.OuterXml);
			XmlHelper.SetAttributeValue(xmldoc, xpath, "file_lock", file_lock);

			if (hashcode != file_lock)
			{
				// --Xml File has been tampered with.
				return false;
			}

			return true;
		}

		/// <summary>
		/// Expects the lock comment and the signature comment as written by
		/// SignAndLockHtmlDocument. A missing comment or a missing closing bracket counts as
		/// tampered. The signature must equal this system's LicenseSignature.
		/// </summary>
		internal bool ValidateHtmlDocument(string html)
		{
			// HTML File Protection:
			//
			// Adding Html comments to top of Html Document
			// <!--[bradelio_signature:abcdabcd]-->
			// <!--[bradelio_file_lock:abcdabcd]-->
			//
			// Where:
			//   Signature: Must match the signature of this system.
			//
			//   FileLock: - Uses hash code to match entire html document, excluding the
			//   file_lock comment.  To validate, the file_lock must be 
			//   removed before rebuilding and comparing the hash code.

			if (!App.Licensing.DistributedVersion)
			{
				// --Evaluation, Demo, or Subscription -> ignore file locking because these
				// --are not signed.
				return true;
			}

			if (App.Licensing.DistributedVersionUnlocked)
			{
				// --File locking is disabled.
				return true;
			}

			string comment;

			// --Get the actual file locking code (i.e., hash code).
			comment = "<!--[bradelio_file_lock:";
			int idStart = html.IndexOf(comment);
			if (idStart < 0)
			{
				// --File lock code not found.
				return false;
			}

			idStart = idStart + comment.Length;
			// The shorter ']>' ending is tried first, and ']-->' is the fallback. The comments as
			// written end with ']-->'.
			int idEnd = html.IndexOf("]>", idStart);
			if (idEnd <= idStart) idEnd = html.IndexOf("]-->", idStart);
			if (idEnd <= idStart)
			{
				// --Appears to have file lock but not in ending bracking []>
				return false;
			}

			string file_lock = html.Substring(idStart, idEnd - idStart);

			// --Get the actual signature.
			comment = "<!--[bradelio_signature:";
			idStart = html.IndexOf(comment);
			if (idStart < 0)
			{
				// --Signature not found.
				return false;
			}

			// The hash starts at the signature comment. This drops the lock comment above it,
			// matching the text that was hashed when the file was signed.
			int htmlBegin = idStart;


			idStart = idStart + comment.Length;
			idEnd = html.IndexOf("]>", idStart);
			if (idEnd <= idStart) idEnd = html.IndexOf("]-->", idStart);
			if (idEnd <= idStart)
			{
				// --Appears to have signature but not in ending bracking []>
				return false;
			}

			string signature = html.Substring(idStart, idEnd - idStart);


			if (signature != App.Licensing.LicenseSignature)
			{
				// --Not signed for this system.
				return false;
			}

			// --Strip off the lock comment and text above the signature comment.
			html = html.Substring(htmlBegin);
			LicenseValidator validator = new LicenseValidator();
			string hashcode = validator.CreateHashCode(html);

			if (file_lock != hashcode)
			{
				// --Html Document has been tampered with.
				return false;
			}

			return true;
		}

		#endregion Lock and Unlock XML or HTML Control Files


		#region Validate License

		/// <summary>
		/// Builds a Demonstration licence from the embedded template that expires 30 days from now.
		/// The hash covers the trimmed text before the last '::', and it fills the [[HASH]]
		/// placeholder, which must sit after that '::'.
		/// </summary>
		private bool CreateEvaluationLicense(string filepath)
		{
			try
			{
				DateTime today = DateTime.Now;
				// Despite its name, this is the expiry date 30 days ahead, not the next day.
				DateTime tomorrow = DateTime.Now.AddDays(30);
				string evalLicense =
					AssemblyHelper.GetEmbeddedResource("bradelio.ui.APP.Licensing.ProductLicense.txt");
				evalLicense = evalLicense.Replace("[[PRODUCT]]", "BRADELIO.UI, v.1");
				evalLicense = evalLicense.Replace("[[ORGANIZATION]]", "30-Day Evaluation Installed " + today.ToString("yyyy.MM.dd"));
				evalLicense = evalLicense.Replace("[[LICENSE_NUMBER]]", "90-1077");
				evalLicense = evalLicense.Replace("[[LICENSE_CLASS]]", "Demonstration");
				evalLicense = evalLicense.Replace("[[EXPIRATION]]", tomorrow.ToString("yyyy.MM.dd"));


				// If the template has no '::', LastIndexOf gives -1 and Substring throws. The
				// catch then leaves no file, unless one already exists.
				int max = evalLicense.LastIndexOf("::");
				string licenseContent = evalLicense.Substring(0, max).Trim();
				LicenseValidator validator = new LicenseValidator();
				string licenseCode = validator.CreateHashCode(licenseContent);
				string fileContent = evalLicense.Replace("[[HASH]]", licenseCode);

				FileInfo fileinfo = new FileInfo(filepath);
				fileinfo.Directory.Create();

				BRIVABEX.Helpers.StringHelper.SaveToFile(fileContent, filepath);
			}
			catch
			{
				// --Do nothing.
			}
			// Success is judged by whether the file exists, so an older file at this path also
			// counts as success even if writing failed.
			if (File.Exists(filepath)) return true;
			return false;
		}

		/// <summary>
		/// Searches Licensing, then License under the root, then the assembly folder. Only when all
		/// three are missing is an evaluation licence created, under Licensing. Returns true only
		/// for a known licence type that passes the checks below. It also sets the license fields
		/// and the distribution flags.
		/// </summary>
		internal bool ValidLicenseFileExists()
		{
			try
			{
				BRIVABEX.Helpers.LicenseValidator validator = new BRIVABEX.Helpers.LicenseValidator();
				int max = 0;
				int end;

				LicenseFilePath = App.RootFolderPath + 
					@"\Licensing\bradelio.ui.lic";

				if (!File.Exists(LicenseFilePath))
				{
					LicenseFilePath = App.RootFolderPath +
						@"\License\bradelio.ui.lic";

					if (!File.Exists(LicenseFilePath))
					{
						LicenseFilePath = App.AssemblyFolderPath + "\\"
							+ "bradelio.ui.lic";

						if (!File.Exists(LicenseFilePath))
						{
							// --Attempt to make default Demo License File.
							LicenseFilePath = App.RootFolderPath +
								@"\Licensing\bradelio.ui.lic";

							if (!CreateEvaluationLicense(LicenseFilePath))
							{
								MessageDialog box = new MessageDialog(
									"bradelio.ui.CM.Dialogs.MessageDialogRTF.NoLicense.rtf");
								box.ShowDialog();
								return false;
							}
						}
					}
				}

				bool validLicense = false;
				try
				{
					// Read all text from file.
					LicenseText = BRIVABEX.Helpers.StringHelper.ReadFromFile(LicenseFilePath);
					// With no '::' the index is -1 and Substring throws. The inner catch turns
					// that into an invalid licence.
					max = LicenseText.LastIndexOf("::");

					string file_appraisal = LicenseText.Substring(0, max);
					string file_license = LicenseText.Substring(max + 2).Trim();

					if (validator.IsLicenseValid(file_appraisal, file_license))
					{
						validLicense = true;
					}
					else
					{
						// --Remove whitespaces and test again.
						file_appraisal = file_appraisal.Trim();

						if (validator.IsLicenseValid(file_appraisal, file_license))
						{
							validLicense = true;
						}
					}
				}
				catch
				{
					// --Do nothing.
				}

				if (!validLicense)
				{
					MessageDialog box = new MessageDialog(
						"bradelio.ui.CM.Dialogs.MessageDialogRTF.InvalidLicense.rtf");
					box.ShowDialog();

					return false;
				}

				// --Locate the product name.
				max = LicenseText.IndexOf("BRADELIO.UI, v.1");
				if (max < 0)
				{
					max = LicenseText.IndexOf(@"BRADELIO.UI,v.1");
					if (max < 0)
					{
						MessageDialog box = new MessageDialog(
							"bradelio.ui.CM.Dialogs.MessageDialogRTF.InvalidLicense.rtf");
						box.ShowDialog();
						return false;
					}
				}
				LicenseInformation = LicenseText.Substring(max);

				end = LicenseInformation.LastIndexOf("::");
				// The end - 1 also drops the character just before the last '::'.
				LicenseInformation = LicenseInformation.Substring(0, end - 1);

				LicenseInformation = LicenseInformation.Trim();
				LicenseInformation = LicenseInformation.Trim(new char[] { '-' });
				LicenseInformation = LicenseInformation.Trim();

				// --Get license number.
				string key = "License Number:    ";
				max = LicenseText.IndexOf(key);
				if (max >= 0)
				{
					LicenseInformation = LicenseText.Substring(max);

					end = LicenseInformation.LastIndexOf("::");
					LicenseInformation = LicenseInformation.Substring(0, end - 1);

					LicenseInformation = LicenseInformation.Trim();
					LicenseInformation = LicenseInformation.Trim(new char[] { '-' });
					LicenseInformation = LicenseInformation.Trim();

					LicenseNumber = LicenseText.Substring(max + key.Length);
					max = LicenseNumber.IndexOf('\n');
					// The max - 1 drops the character before the line feed, which is taken to be
					// the CR of a CRLF line ending. If the line feed is missing, max is -1 and
					// Substring throws, which the outer catch reports.
					LicenseNumber = LicenseNumber.Substring(0, max - 1);

					LicenseCode = validator.GetLicenseCode(this.App.Licensing.LicenseNumber);
					LicenseSignature = validator.CreateHashCode(LicenseCode);
				}
				else
				{
					LicenseNumber = "";
					LicenseCode = "";
					LicenseSignature = "";
				}

				// Check if valid license (i.e. standard)
				max = LicenseText.IndexOf("License Type:      Standard");
				// The checks below use > 0, so a type label at the very start of the text is not
				// matched.
				if (max > 0)
				{
					// Valid Standard License.
					return true;
				}
				else if (LicenseText.IndexOf("License Type:      Subscription-Extended") > 0)
				{
					// -Valid Subscription+ License.
					return true;
				}
				else if ((max = LicenseText.IndexOf("License Type:      Subscription")) > 0)
				{
					// Valid Subscription License but must renew after
					// after specified time.

					int max2 = LicenseText.IndexOf("Expiration Date:   ");
					if (max2 < 0) return false;

					// The offset 19 is the length of "Expiration Date:   ", 16 characters plus 3
					// spaces. The next 10 characters are the date, as in the yyyy.MM.dd format
					// written for the evaluation licence. A date that can't be parsed throws and
					// is reported by the outer catch.
					DateTime exp =
						DateTime.Parse(LicenseText.Substring(max2 + 19, 10));

					if (DateTime.Now > exp)
					{
						MessageDialog box = new MessageDialog(
							"bradelio.ui.CM.Dialogs.MessageDialogRTF.SubscriptionExpired.rtf");
						box.ShowDialog();
						return false;
					}

					return true;
				}
				else if ((max = LicenseText.IndexOf("License Type:      Demonstration")) > 0)
				{
					// Valid Demostration License but must renew after
					// after specified time.

					int max2 = LicenseText.IndexOf("Expiration Date:   ");
					if (max2 < 0) return false;

					DateTime exp =
						DateTime.Parse(LicenseText.Substring(max2 + 19, 10));

					if (DateTime.Now > exp)
					{
						MessageDialog box = new MessageDialog(
							"bradelio.ui.CM.Dialogs.MessageDialogRTF.DemoExpired.rtf");
						box.ShowDialog();
						return false;
					}

					return true;
				}

				// Standard, Subscription and Demonstration licences return above without reaching
				// this reset, so the distribution flags are only changed for the remaining types.
				this.DistributedVersion = false;
				this.DistributedVersionUnlocked = false;

				if ((max = LicenseText.IndexOf("License Type:      Distribution")) > 0)
				{
					// Valid for distribution to end clients.
					this.DistributedVersion = true;

					// Obtain unlocking code from registry.
					try
					{
						// A missing key or value throws inside this try and just leaves the
						// licence locked. It is unlocked only when the registry value equals the
						// hash of the licence code.
						string code = ((string)Microsoft.Win32.Registry.LocalMachine.OpenSubKey(
							@"SOFTWARE\Dralelin\Bradelio\UI").GetValue("Licensing")).Trim();
						string license_code = validator.GetLicenseCode(this.App.Licensing.LicenseNumber);
						string signature = validator.CreateHashCode(license_code);

						if (code == signature)
						{
							this.DistributedVersionUnlocked = true;
						}
					}
					catch
					{
						// --Do nothing.
					}


					if (this.DistributedVersionUnlocked)
					{
						this.App.EditMode = false;
						this.App.AllowUserEdit = false;
					}

					return true;
				}
			}
			catch (System.Exception e)
			{
				MessageBox.Show("Error validating license file: \n\n" + e.Message);
			}
			return false;
		}

		#endregion
	}
}
