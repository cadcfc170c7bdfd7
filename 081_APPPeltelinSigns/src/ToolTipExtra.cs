/*
 * Replaces AutoCAD's hover tooltip with a sign panel or sign post summary when the cursor is over
 * a tagged block reference. HoverEvent handles the editor's Rollover event, reads the hovered
 * block's Panel or Post xrecord, and stores the values in static fields. OpenEvent handles
 * ComponentManager.ToolTipOpened and builds the matching WPF content from those fields. So the
 * tooltip shows data from the most recent rollover. Because the fields are static, every instance
 * shares the same cached values and the same enabled flag.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Internal.Windows;
using System;
using System.Collections.Generic;
using System.Windows.Controls;
using APP.PeltelinSigns.Forms;
using Autodesk.Windows;

namespace APP.PeltelinSigns
{
    internal class ToolTipExtra
    {
        internal static List<ObjectId> _ids = null;
        internal static string _type = string.Empty;
        internal static string assemblyName = string.Empty;
        internal static string panelName = string.Empty;
        internal static string panelSize = string.Empty;
        internal static string postPayItem = string.Empty;
        internal static string postStation = string.Empty;
        internal static string _alignment = string.Empty;
        internal static bool enabled = false;

        /// <summary>
        /// Setting this only subscribes or unsubscribes the handlers. The enabled field is updated
        /// inside AddEvent and RemoveEvent, and stays unchanged if they fail.
        /// </summary>
        public bool Enabled
        {
            get { return enabled; }

            set
            {
                if (value) { AddEvent(); }
                else { RemoveEvent(); }
            }
        }

        internal ToolTipExtra()
        {
            try
            {
                AddEvent();
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolTipExtra - ToolTipExtra: " + ex.Message);
            }
        }

        internal void AddEvent()
        {
            try
            {
                Autodesk.Windows.ComponentManager.ToolTipOpened += PeltelinSigns.DoNothing;
                // Removing OpenEvent before adding it means repeated calls leave exactly one
                // subscription rather than several.
                Autodesk.Windows.ComponentManager.ToolTipOpened -= OpenEvent;
                Autodesk.Windows.ComponentManager.ToolTipOpened += OpenEvent;
                Autodesk.Windows.ComponentManager.ToolTipOpened -= PeltelinSigns.DoNothing;
                
                Active.Document.Editor.Rollover += PeltelinSigns.DoNothing;
                // The same remove-then-add pattern keeps HoverEvent subscribed once on the active
                // document's editor.
                Active.Document.Editor.Rollover -= HoverEvent;
                Active.Document.Editor.Rollover += HoverEvent;
                Active.Document.Editor.Rollover -= PeltelinSigns.DoNothing;

                enabled = true;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolTipExtra - AddEvent: " + ex.Message);
            }
        }

        internal void RemoveEvent()
        {
            try
            {
                Autodesk.Windows.ComponentManager.ToolTipOpened += PeltelinSigns.DoNothing;
                Autodesk.Windows.ComponentManager.ToolTipOpened -= OpenEvent;
                Autodesk.Windows.ComponentManager.ToolTipOpened -= PeltelinSigns.DoNothing;

                Active.Document.Editor.Rollover += PeltelinSigns.DoNothing;
                Active.Document.Editor.Rollover -= HoverEvent;
                Active.Document.Editor.Rollover -= PeltelinSigns.DoNothing;

                enabled = false;
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolTipExtra - RemoveEvent: " + ex.Message);
            }
        }

        /// <summary>
        /// Caches the details of the first panel or post block found in the highlighted path. Later
        /// entries in the path are not examined.
        /// </summary>
        internal void HoverEvent(object sender, RolloverEventArgs e)
        {
            try
            {
                // These values are reset on every rollover, so hovering over anything other than a
                // sign leaves _type empty, and OpenEvent then leaves the default tooltip alone.
                _type = string.Empty;

                _alignment = "N/A";

                FullSubentityPath sp = e.Highlighted;

                ObjectId[] ids = sp.GetObjectIds();

                foreach (ObjectId id in ids)
                {
                    if (id.IsNull || !id.IsValid || id.IsErased || id.IsEffectivelyErased) { continue; }

                    // Only block references (INSERT) can be signs. Ids that are null, invalid or
                    // erased are skipped before their class is read.
                    if (id.ObjectClass.DxfName != "INSERT") { continue; }

                    if (PeltelinSigns.ContainsXrecord(id, "Panel"))
                    {
                        _type = "panel";
                        TypedValue[] returnValues = PeltelinSigns.GetXrecordValues(id, "Panel");
                        // Panel xrecord values are read by position: index 0 is the assembly,
                        // index 3 the panel name, and index 5 the size. Changing how the xrecord
                        // is written would change these.
                        assemblyName = returnValues[0].Value.ToString();
                        panelName = returnValues[3].Value.ToString();
                        panelSize = returnValues[5].Value.ToString();
                        _alignment = PlacementGuide.GetAlignNameFromSign(id);
                        return;
                    }
                    else if (PeltelinSigns.ContainsXrecord(id, "Post"))
                    {
                        _type = "post";
                        TypedValue[] returnValues = PeltelinSigns.GetXrecordValues(id, "Post");
                        // Post xrecord values are also read by position: index 0 is the assembly
                        // and index 1 the pay item. The station is computed separately from the
                        // block.
                        assemblyName = returnValues[0].Value.ToString();
                        postPayItem = returnValues[1].Value.ToString();
                        postStation = PeltelinSigns.GetStation(id);
                        _alignment = PlacementGuide.GetAlignNameFromSign(id);
                        return;
                    }
                }
            }
            catch (Exception ex)
            {
                Common.LogUtility.Log("ToolTipExtra - HoverEvent: " + ex.Message);
            }
        }


        internal void OpenEvent(object sender, EventArgs e)
        {
            try
            {
                // An empty _type means the last rollover found no sign, so the tooltip keeps its
                // normal content.
                if (string.IsNullOrWhiteSpace(_type)) { return; }

                Autodesk.Internal.Windows.ToolTip tt = (Autodesk.Internal.Windows.ToolTip)sender;

                if (tt == null) { return; }

                if (_type == "panel")
                {
                    ToolTipPanel ttp = new ToolTipPanel();
                    ttp.PanelName.Content = panelName;
                    ttp.PanelSize.Content = panelSize;
                    // The panel view always shows a blank pay item, because the panel xrecord
                    // values are not read for one.
                    ttp.PanelPayItem.Content = string.Empty;
                    ttp.PanelAssembly.Content = assemblyName;
                    ttp.PanelAlignment.Content = _alignment;
                    tt.Content = ttp;
                }
                else if (_type == "post")
                {
                    ToolTipPost ttp = new ToolTipPost();
                    ttp.PostPayItem.Content = postPayItem;
                    ttp.PostStation.Content = postStation;
                    ttp.PostAssembly.Content = assemblyName;
                    ttp.PostAlignment.Content = _alignment;
                    tt.Content = ttp;
                }
            }
            catch (System.Exception ex)
            {
                Common.LogUtility.Log("ToolTipExtra - OpenEvent: " + ex.Message);
            }
        }
    }
}
