// BuildSignCells: the assembly cell a sign placement draws (declared nowhere in 099; written from
// PeltelinSigns.UpdateSignAssemblyLayout, which attaches the panels' cell libraries through it, and the placement
// commands, which place PlacementGuide.AssemblyCell). The panels' cells, with their enter-data fields filled, are set
// at the placement points the layout gives them and put in one cell named after the assembly.
using System.Collections.Generic;
using System.IO;
using Bentley.Interop.MicroStationDGN;
using Common;
using Settings = Dralelin.Properties.Settings;

namespace BraviLia
{
    internal class BuildSignCells
    {
        /// <summary>The cell library a panel's cell comes from (as CellCache reads it).</summary>
        public static string CellLibraryPath(SignPanel panel)
        {
            if (panel.PanelClass != null && panel.PanelClass.ToLower().Contains("spec"))
                return Settings.Default.userCustomGuide;
            if (string.IsNullOrWhiteSpace(Settings.Default.userPanelBlockFolder))
                return string.Empty;
            return OrganizationUtility.PELTELINOrganization() + Settings.Default.userPanelBlockFolder + panel.BlockLibrary;
        }

        public void AttachCellLibraries(SignAssembly assembly)
        {
            var attached = new HashSet<string>();
            foreach (SignPanel panel in assembly.Panels)
            {
                string path = CellLibraryPath(panel);
                if (File.Exists(path) && attached.Add(path))
                    SignsApp.microstation.AttachCellLibrary(path);
            }
        }

        /// <summary>The assembly's cell at the origin, or null when it has no panel whose cell is found.</summary>
        public CellElement BuildAssemblyCell(SignAssembly assembly)
        {
            if (assembly == null || assembly.Panels.Count == 0)
                return null;
            PeltelinSigns.UpdateSignAssemblyLayout(assembly);
            var elements = new List<Element>();
            foreach (SignPanel panel in assembly.Panels)
            {
                CellElement panelCell = CellCache.GetCellElement(panel);
                if (panelCell == null)
                    continue;
                for (int i = 0; i < panel.Fields.Count; i++)
                {
                    if (panel.FieldsUsed[i] && !string.IsNullOrEmpty(panel.Fields[i]))
                        FieldSetters.InsertFieldData(panelCell, i + 1, panel.Fields[i]);
                }
                var zero = SignsApp.microstation.Point3dZero();
                if (panel.PanelRotation != 0)
                    panelCell.RotateAboutZ(ref zero, panel.PanelRotation * System.Math.PI / 180);
                var placement = panel.BlockPlacementPoint;
                panelCell.Move(ref placement);
                string layer = SignsApp.appSettings.GetPanelLayer(panel.State);
                if (!string.IsNullOrEmpty(layer))
                    panelCell.Level = DrawingLevels.LevelFromName(layer);
                elements.Add(panelCell);
            }
            if (elements.Count == 0)
                return null;
            var origin = SignsApp.microstation.Point3dZero();
            Element[] children = elements.ToArray();
            return SignsApp.microstation.CreateCellElement1(assembly.Name, ref children, ref origin, false);
        }
    }
}
