/*
 * Caches cell elements by block name, so each cell is created from its library once and callers
 * receive clones. Post cells come from the post block library. Panel cells come from the custom
 * guide for "spec" classes, or otherwise from the panel block folder plus the panel's library.
 * Failures are logged and return null.
 */
using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using Dralelin.Properties;
using Settings = Dralelin.Properties.Settings;
using Common;
using SignsCommon;

namespace BraviLia
{
    internal static class CellCache
    {
        private static Dictionary<string, CellElement> ElementCache { get; set; } = new Dictionary<string, CellElement>();

        public static void Clear()
        {
            ElementCache.Clear();
        }

        public static CellElement GetCellElement(SignPost post)
        {
            try
            {
                var blockName = post.BlockName;

                if (ElementCache.ContainsKey(blockName))
                {
                    // A clone is returned so callers can change it without altering the cached
                    // template.
                    return ElementCache[blockName].Clone().AsCellElement();
                }

                var fullPath = OrganizationUtility.PELTELINOrganization() + Settings.Default.userPostBlockLib;
                // The library is attached before the cell named blockName is created at the
                // origin.
                SignsApp.microstation.AttachCellLibrary(fullPath);

                var origin = SignsApp.microstation.Point3dZero();
                var ce = SignsApp.microstation.CreateCellElement3(blockName, ref origin, true);
                ElementCache.Add(blockName, ce);
                return ce.Clone().AsCellElement();
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }

            return null;
        }

        public static CellElement GetCellElement(SignPanel panel)
        {
            string blockName = "";

            try
            {
                blockName = panel.BlockName;
                bool blockElementCreated = false;

                // If cloning the cached cell fails, the cell is rebuilt from its library. It is
                // not added again, because the key already exists and Add would throw.
                if (ElementCache.ContainsKey(blockName))
                {
                    try
                    {
                        return ElementCache[blockName].Clone().AsCellElement();
                    }
                    catch (Exception ex)
                    {
                        blockElementCreated = true;
                        LogUtility.LogError($"CellCache.GetCellElement() Exception: {ex.Message}");
                        LogUtility.LogEx(ex);
                    }
                }

                string fullPath = "";

                // Any panel class containing "spec", in any case, uses the custom guide path.
                if (panel.PanelClass.ToLower().Contains("spec"))
                {
                    fullPath = Settings.Default.userCustomGuide;
                }
                else
                {
                    // With no panel folder configured, no library path can be built, so null is
                    // returned.
                    if (string.IsNullOrWhiteSpace(Settings.Default.userPanelBlockFolder)) { return null; }
                    fullPath = OrganizationUtility.PELTELINOrganization() + Settings.Default.userPanelBlockFolder + panel.BlockLibrary;
                }

                SignsApp.microstation.AttachCellLibrary(fullPath);

                Point3d origin = SignsApp.microstation.Point3dZero();
                CellElement ce = SignsApp.microstation.CreateCellElement3(blockName, ref origin, true);

                if (!blockElementCreated) { ElementCache.Add(blockName, ce); }

                return ce.Clone().AsCellElement();
            }
            catch (Exception ex)
            {
                LogUtility.LogError("CellCache.GetCellElement():  " + ex.Message);
                LogUtility.LogEx(ex);

                return null;
            }
        }
    }
}
