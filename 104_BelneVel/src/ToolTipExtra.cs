/*
 * Replaces the content of the application's tooltips with a custom WPF panel describing a sign
 * panel or post under the cursor. The editor's Rollover event runs HoverEvent, which records the
 * hovered object's details in static fields. The ComponentManager's ToolTipOpened event then runs
 * OpenEvent, which reads those fields and swaps in a ToolTipPanel or ToolTipPost. Because the
 * fields are static, all instances share the same hover data and enabled flag. Constructing an
 * instance subscribes both handlers, and the Enabled setter subscribes or unsubscribes them.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Autodesk.AutoCAD.Runtime;
using System.Windows;
using System.Windows.Controls;
using BelneVel.Forms;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Windows.ToolPalette;
using System.Windows.Media;
using Autodesk.Windows;
using Autodesk.Internal.Windows;
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
using Point = Autodesk.AutoCAD.Geometry.Point;
using ObjectId = Autodesk.AutoCAD.DatabaseServices.ObjectId;
using Exception = System.Exception;
using BelneVel;
using static Autodesk.AutoCAD.DatabaseServices.FilerType;
using Autodesk.Aec.DatabaseServices;

namespace BelneVel
{
    internal class ToolTipExtra
    {
        internal static List<ObjectId>? _ids = null;
        /// <summary>
        /// Holds empty, panel or post. HoverEvent resets it on every rollover, and OpenEvent
        /// changes a tooltip only when it is non-empty.
        /// </summary>
        internal static string _type = string.Empty;
        internal static string assemblyName = string.Empty;
        internal static string panelName = string.Empty;
        internal static string panelSize = string.Empty;
        internal static string postPayItem = string.Empty;
        internal static string postStation = string.Empty;
        internal static string _alignment = string.Empty;

        /// <summary>
        /// Shared by all instances. AddEvent and RemoveEvent set it only after their subscription
        /// changes complete without an exception.
        /// </summary>
        internal static bool enabled = false;

        public bool Enabled
        {
            get
            {
                return enabled;
            }
            // Setting true calls AddEvent even when already enabled. This does not stack handlers,
            // because AddEvent removes before adding.
            set
            {
                if (value)
                    AddEvent();
                else
                    RemoveEvent();
            }
        }



        #region Constructors
        internal ToolTipExtra()
        {
            try
            {
                AddEvent();
            }
            catch (Exception ex)
            {
                 Common.LogUtility.Log("ToolTipExtra - ToolTipExtra: " + ex.Message);
            }
        }
        #endregion

        #region Event Handlers
        internal void AddEvent()
        {
            try
            {
                Autodesk.Windows.ComponentManager.ToolTipOpened += PeltelinSigns.DoNothing;
                // Removing first keeps a single OpenEvent subscription for this instance across
                // repeated calls, since removal matches a delegate with the same target and
                // method.
                Autodesk.Windows.ComponentManager.ToolTipOpened -= new EventHandler(OpenEvent);
                Autodesk.Windows.ComponentManager.ToolTipOpened += new EventHandler(OpenEvent);
                Autodesk.Windows.ComponentManager.ToolTipOpened -= PeltelinSigns.DoNothing;

                // Attached to the editor of the document active at call time. Other open documents
                // do not raise HoverEvent through this subscription.
                Active.Document.Editor.Rollover += PeltelinSigns.DoNothing;
                Active.Document.Editor.Rollover -= new Autodesk.AutoCAD.EditorInput.RolloverEventHandler(HoverEvent);
                Active.Document.Editor.Rollover += new Autodesk.AutoCAD.EditorInput.RolloverEventHandler(HoverEvent);
                Active.Document.Editor.Rollover -= PeltelinSigns.DoNothing;
                enabled = true;
            }
            catch (Exception ex)
            {
                 Common.LogUtility.Log("ToolTipExtra - AddEvent: " + ex.Message);
            }
        }

        internal  void RemoveEvent()
        {
            try
            {
                Autodesk.Windows.ComponentManager.ToolTipOpened += PeltelinSigns.DoNothing;
                Autodesk.Windows.ComponentManager.ToolTipOpened -= new EventHandler(OpenEvent);
                Autodesk.Windows.ComponentManager.ToolTipOpened -= PeltelinSigns.DoNothing;

                Active.Document.Editor.Rollover += PeltelinSigns.DoNothing;
                // Removal matches by target and method, so only handlers added by this same
                // instance are detached.
                Active.Document.Editor.Rollover -= new Autodesk.AutoCAD.EditorInput.RolloverEventHandler(HoverEvent);
                Active.Document.Editor.Rollover -= PeltelinSigns.DoNothing;
                enabled = false;

            }
            catch (Exception ex)
            {
                 Common.LogUtility.Log("ToolTipExtra - RemoveEvent: " + ex.Message);
            }
        }

        /// <summary>
        /// Records the first highlighted object that is a block reference carrying a Panel or Post
        /// xrecord, then stops. The other fields are not cleared, but they are read only when _type
        /// is set, and each branch sets _type together with them.
        /// </summary>
        internal  void HoverEvent(object sender, RolloverEventArgs e)
        {
            try
            {
                // reset all the variables
                _type = string.Empty;
                _alignment = "N/A";

                ObjectId[] objectIds = e.Highlighted.GetObjectIds();

                foreach (ObjectId objectId in objectIds)
                {
                    // handle erased objects
                    if(objectId.IsNull || !objectId.IsValid || objectId.IsErased || objectId.IsEffectivelyErased)
                    {
                        continue;
                    }

                    // get the object information
                    if (objectId.ObjectClass.DxfName != "INSERT")
                    {
                        continue;
                    }

                    // Checked before Post, so an object carrying both xrecords is shown as a
                    // panel.
                    if (PeltelinSigns.ContainsXrecord(objectId, "Panel"))
                    {
                        _type = "panel";
                        TypedValue[] objectInfo = PeltelinSigns.GetXrecordValues(objectId, "Panel");
                        // Values are read by position: index 0 is the assembly name, 3 the panel
                        // name and 5 its size. A shorter xrecord throws, and the exception is
                        // logged.
                        assemblyName = objectInfo[0].Value.ToString();
                        panelName = objectInfo[3].Value.ToString();
                        panelSize = objectInfo[5].Value.ToString();

                        //try get the alignment
                        _alignment = PlacementGuide.GetAlignNameFromSign(objectId);
                        return;
                    }

                    if (PeltelinSigns.ContainsXrecord(objectId, "Post"))
                    {
                        _type = "post";
                        TypedValue[] objectInfo = PeltelinSigns.GetXrecordValues(objectId, "Post");
                        assemblyName = objectInfo[0].Value.ToString();
                        postPayItem = objectInfo[1].Value.ToString();
                        // The post's station comes from a separate lookup rather than from its
                        // xrecord.
                        postStation = PeltelinSigns.GetStation(objectId);

                        //try get the alignment
                        _alignment = PlacementGuide.GetAlignNameFromSign(objectId);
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
                // With no recognised object under the cursor, the tooltip keeps the content the
                // application built.
                if (string.IsNullOrWhiteSpace(_type)) return;

                // A sender of another type makes this cast throw, which is logged, and the tooltip
                // keeps its content.
                Autodesk.Internal.Windows.ToolTip? toolTip = (Autodesk.Internal.Windows.ToolTip)sender;

                if (toolTip == null) return;

                if (_type == "panel")      
                {
                    ToolTipPanel panel = new ToolTipPanel();
                    panel.PanelName.Content = panelName;
                    panel.PanelSize.Content = panelSize;
                    // Panels have no pay item, so the label is blanked instead of keeping the
                    // control's default.
                    panel.PanelPayItem.Content = string.Empty;
                    panel.PanelAssembly.Content = assemblyName;
                    panel.PanelAlignment.Content = _alignment;
                    toolTip.Content = panel;
                    return;
                }

                if (_type == "post")
                {
                    ToolTipPost post = new ToolTipPost();
                    post.PostPayItem.Content = postPayItem;
                    post.PostStation.Content = postStation;
                    post.PostAssembly.Content = assemblyName;
                    post.PostAlignment.Content = _alignment;
                    toolTip.Content = post;
                    return;
                }
            }
            catch (Exception ex)
            {
                 Common.LogUtility.Log("ToolTipExtra - OpenEvent: " + ex.Message);
            }
        }
    }
    #endregion
}
