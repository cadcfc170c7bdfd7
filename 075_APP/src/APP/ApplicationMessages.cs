/*
 * Carries text-message traffic between this add-in and external windows. The constructor links one
 * message window to the given handle and sends a handshake carrying its own handle. It links a
 * second window to a handle read back as a configuration value, and both windows route every
 * received message into RunMessage. RunMessage splits "name:payload", acts on the Application
 * object and returns a string reply. Design-file, maximize, restore and tabulation events first
 * answer "" and are queued, then run again from a 50 ms timer under a "MessageTimer_" prefix that
 * marks them as deferred.
 */
using System;
using System.Xml;
using System.Windows.Forms;

namespace APP
{
	internal class ApplicationMessages
	{
		internal Application App;
		internal BRIVABEX.Messaging.MessageWindow Messenger;
		internal BRIVABEX.Messaging.MessageWindow XMessenger;
		internal System.Windows.Forms.Timer MessageTimer;
		/// <summary>
		/// Holds deferred messages, each already carrying the "MessageTimer_" prefix; the queue is
		/// created on the first deferral.
		/// </summary>
		System.Collections.Generic.Queue<string> PendingMessages;
    
		internal ApplicationMessages(Application app, IntPtr dll_window_handle)
		{
      App = app;
			Messenger = new BRIVABEX.Messaging.MessageWindow();
			Messenger.ExternalWindowHandle = dll_window_handle;
			Messenger.ReceivedMessageEvent += new BRIVABEX.Messaging.ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
			Messenger.SendMessage("");
			Messenger.SendMessage("FinishHandshake:" + Messenger.Handle.ToString());
			XMessenger = new BRIVABEX.Messaging.MessageWindow();
			XMessenger.ReceivedMessageEvent += new BRIVABEX.Messaging.ReceivedMessageDelegate(Messenger_ReceivedMessageEvent);
			string xMessagingHandle;
			try
			{
				// The second window stays unlinked when the reply is empty or not a number,
				// because the parse failure is swallowed.
				xMessagingHandle = Messenger.SendMessage("ExpandConfigValue:PELTELIN_SHEETINFO_XID");
				if (xMessagingHandle != "")
				{
					XMessenger.ExternalWindowHandle = (System.IntPtr)long.Parse(xMessagingHandle);
				}
			}
			catch { }
			MessageTimer = new System.Windows.Forms.Timer();
      MessageTimer.Interval = 50;
      MessageTimer.Tick += new EventHandler(MessageTimer_Tick);
		}

    private void MessageTimer_Tick(object sender, EventArgs e)
    {
      string pending = PendingMessages.Dequeue();
      // The timer stops as soon as the queue is drained, before the last message runs, so a
      // deferral made during that run starts a fresh queue and restarts the timer.
      if (PendingMessages.Count == 0) MessageTimer.Stop();
      RunMessage(pending);
    }

		private string Messenger_ReceivedMessageEvent(string message)
		{
			return RunMessage(message);
		}

		internal string SendMessage(string message)
		{
			if (Messenger == null) return "";
			return Messenger.SendMessage(message);
		}

		internal void PostMessage(string message)
		{
			if (Messenger == null) return;
			Messenger.PostMessage(message);
		}

    /// <summary>
    /// Defers a message to the next tick, about 50 ms later, outside the sender's call; the sender
    /// gets "" at once. A second deferral before the tick is queued and runs on a later tick.
    /// </summary>
    private string RunMessageTimer(string message_data)
    {
      MessageTimer.Tag = "MessageTimer_" + message_data;
      // The queue is replaced only while the timer is idle, so messages still waiting on a running
      // timer are kept.
      if (!MessageTimer.Enabled) PendingMessages = new System.Collections.Generic.Queue<string>();
      PendingMessages.Enqueue("MessageTimer_" + message_data);
      MessageTimer.Start();
      return "";
    }

		internal string RunMessage(string message_data)
		{
			string message = "";
			string payload = "";
			// Only the first colon splits: "ShowMessageBox:a:b" gives the name "ShowMessageBox"
			// and the payload "a:b". Without a colon the payload stays "".
			int pos = message_data.IndexOf(":");
			if (pos >= 0)
			{
				message = message_data.Substring(0, pos);
				payload = message_data.Substring(pos + 1);
			}
			else
			{
				message = message_data;
			}

      bool just_did_timer = false;
      // A deferred "MessageTimer_QUANTITY_TABULATION" loses its 13-character prefix here and is
      // flagged, so its branch below does the work instead of deferring again.
      if (message.StartsWith("MessageTimer_") && message.Length > 13)
      {
        message = message.Substring(13);
        just_did_timer = true;
      }

			// This branch has no return, so after ExitInstance the remaining checks still run and
			// the method ends with "".
			if (message == "ExitInstance")
			{
        App.ExitInstance();
			}
			if (message == "LockInterface")
			{
				App.MainForm.Enabled = false;
				App.MainForm.ToolSettings.Enabled = false;
				return "";
			}
			if (message == "UnlockInterface")
			{
				App.MainForm.Enabled = true;
				App.MainForm.ToolSettings.Enabled = true;
				return "";
			}
			if (message == "ShowMessageBox")
			{
				App.ShowMessageBox(payload);
				return "";
			}
			// This branch and the next reply with fixed XML that ignores the payload.
			if (message == "GetToolSettings")
			{
				string xml;
				xml = "<ToolSettings>";
				xml += "<CellLibrary>Trees</CellLibrary>";
				xml += "<CellName>Tree3d</CellName>";
				xml += "<CellScale>2.5</CellScale>";
				xml += "</ToolSettings>";
				return xml;
			}
			if (message == "GetCurrentItemAdHocs")
			{
				string xml; 
				xml = "<Adhocs>";
				xml += "<Adhoc name=\"refid\" value=\"113\" />";
				xml += "</Adhocs>";
				return xml;
			}
			if (message == "GetItemAdHocsList")
			{
				XmlDocument ad_hocs_doc = new XmlDocument();
				ad_hocs_doc.LoadXml("<Adhocs></Adhocs>");
				// The payload is an item ref_id, and the item's category is the name attribute of
				// its grandparent node.
				XmlNode item_node = App.GlobalDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + payload + "']");
				string category_title = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(item_node.ParentNode.ParentNode, "name");
				XmlNodeList field_nodes = App.BuildMethods.SelectFieldNodes(category_title);
				XmlNode ad_hocs_node = ad_hocs_doc.SelectSingleNode("/Adhocs");
				// The reply has empty element_id, is_reference and item_id attributes. It has one
				// placement Adhoc holding the project item's setting_name, then one empty-valued
				// Adhoc per category field, named by that field's adhoc_name.
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hocs_node, "element_id", "");
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hocs_node, "is_reference", "");
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hocs_node, "item_id", "");
				XmlNode project_item_node = App.ProjectDocument.SelectSingleNode("//Categories/Category/Items/Item[@ref_id='" + payload + "']");
				string setting_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(project_item_node, "setting_name");
				XmlNode ad_hoc_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(ad_hocs_doc, "Adhoc");
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hoc_node, "name", "PeltelinLandscape_Placement");
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hoc_node, "type", "String");
				BRIVABEX.Helpers.XmlHelper.AppendAttribute(ad_hoc_node, "value", setting_name);
				foreach (XmlNode field_node in field_nodes)
				{
					string field_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(field_node, "adhoc_name");
					XmlNode adhoc_node = BRIVABEX.Helpers.XmlHelper.CreateChildNode(ad_hocs_doc, "Adhoc");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "name", field_name);
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "type", "String");
					BRIVABEX.Helpers.XmlHelper.AppendAttribute(adhoc_node, "value", "");
				}
				return ad_hocs_doc.SelectSingleNode("/Adhocs").OuterXml;
			}
			if (message == "EditExistingAdhocs")
			{
				App.MainForm.RemoveCurrentCommand();
        App.MainForm.ExistingItemSettings.BuildItemFields(payload);
        App.MainForm.ShowExistingItemSettings();
				return "SUCCESS";
			}
			if (message == "MatchExistingItem")
			{
				App.MainForm.RemoveCurrentCommand();
				XmlDocument adhocs_doc = new XmlDocument();
				// With no resolver, parsing the payload cannot pull in external resources.
				adhocs_doc.XmlResolver = null;
				adhocs_doc.LoadXml(payload);
				XmlNode adhocs_node = adhocs_doc.SelectSingleNode("/Adhocs");
				string reference_item_id = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(adhocs_node, "item_id");
				string path = "//Item[@ref_id='" + reference_item_id + "']";
				XmlNode reference_item_node = App.GlobalDocument.SelectSingleNode(path);
				// An unknown item_id ends with "" after the current command has already been
				// removed.
				if (reference_item_node == null) return "";
				// The clone is the copy that gets filled in, so the item in GlobalDocument keeps
				// its own values.
				XmlNode item_node = reference_item_node.Clone();
				string category_title = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(reference_item_node.ParentNode.ParentNode, "name");
				XmlNodeList field_nodes = App.BuildMethods.SelectFieldNodes(category_title);
				path = "//Adhoc[@name='PeltelinLandscape_Placement']";
				XmlNode adhoc1_node = adhocs_doc.SelectSingleNode(path);
				string setting_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(adhoc1_node, "value");
				BRIVABEX.Helpers.XmlHelper.SetAttributeValue(item_node, "setting_name", setting_name);
				// Each category field takes the value of the Adhoc named by its adhoc_name and
				// writes it to the clone's Field with the field's name.
				foreach (XmlNode field_node in field_nodes)
				{
					string field_name = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(field_node, "name");
					string field_adhoc = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(field_node, "adhoc_name");
					path = "//Adhoc[@name='" + field_adhoc + "']";
					XmlNode adhoc2_node = adhocs_doc.SelectSingleNode(path);
					string field_value = BRIVABEX.Helpers.XmlHelper.GetAttributeValue(adhoc2_node, "value");
					path = "./Fields/Field[@name='" + field_name + "']";
					BRIVABEX.Helpers.XmlHelper.SetAttributeValue(item_node, path, "value", field_value);
				}
        App.MainForm.CurrentItemSettings.BuildItemEdit(item_node);
        App.MainForm.ShowCurrentItemSettings();
        // Toolbar buttons 0 and 3 are enabled only when the settings panel ended up holding an
        // item node.
        if (App.MainForm.CurrentItemSettings.CurrentItemNode == null)
				{
					App.MainForm.toolBar1.Buttons[0].Enabled = false;
					App.MainForm.toolBar1.Buttons[3].Enabled = false;
				}
				else
				{
					App.MainForm.toolBar1.Buttons[0].Enabled = true;
					App.MainForm.toolBar1.Buttons[3].Enabled = true;
				}
				return "SUCCESS";
			}

			if (message == "ClearCommandState")
			{
				App.ClearCommandState();
				return "SUCCESS";
			}

			if (message == "SetCommandState")
			{
				App.SetCommandState(payload);
				return "SUCCESS";
			}

      if (message == "SystemEvent_SYSTEM_NEW_DESIGN_FILE")
      {
        // This event and the next three use two passes: the first pass defers and answers "", and
        // the timer pass does the work.
        if (!just_did_timer) return RunMessageTimer(message_data);
        if (App.SuspendNewDesignFileEvents) return "";
				// If the component folder or the landscape documents cannot be set up for the new
				// file, the add-in unloads instead of rebuilding the interface.
				if (!App.SetComponentFolderPath(true))
				{
					App.UnloadMdlApp();
					return "";
				}
				if (!App.GetLandscapeDocuments())
				{
					App.UnloadMdlApp();
					return "";
				}
				App.MainForm.ProjectManager.RebuildInterface();
        return "";
      }

      if (message == "MAXIMIZE_EVENT")
      {
        if (!just_did_timer) return RunMessageTimer(message_data);
        App.MainForm.Focus();
        return "";
      }

      if (message == "RESTORE_EVENT")
      {
        if (!just_did_timer) return RunMessageTimer(message_data);
        App.MainForm.Focus();
        return "";
      }

			if (message == "QUANTITY_TABULATION")
			{
				if (!just_did_timer) return RunMessageTimer(message_data);
				// The tabulation document is created only when absent, then updated on every pass
				// before the batch key-in is posted.
				if (App.QuantityTabulationDocument == null)
				{
					App.QuantityTabulationMethods.CreateDocument();
				}
				App.QuantityTabulationMethods.UpdateDocument();
				App.PostMessage("SendKeyin:CADMANAGE BATCH NEXT");
				return "";
			}
			
			return "";
		}
	}
}
