using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace DrainageCellBuilder
{
    /// <summary>
    /// The drainage cell builder: the structure's names and sizes, and for each wall its weirs ("width x depth", several
    /// split by ";"), its orifices ("round diameter height offset" or "square width height offset") and its skimmer.
    /// Create Cells draws the structure's 3D and 2D cell models in the active cell library with the symbology shown
    /// beside it, which can be changed only in admin mode.
    /// </summary>
    public partial class FormMain : Form
    {
        private readonly SymbologySettings symbology = new SymbologySettings();

        public FormMain(bool adminMode)
        {
            InitializeComponent();
            propertyGridSymbology.SelectedObject = symbology;
            propertyGridSymbology.Enabled = adminMode;
        }

        private void buttonCreate_Click(object sender, EventArgs e)
        {
            DrainageStructure structure;
            try
            {
                structure = ReadStructure();
            }
            catch (FormatException ex)
            {
                MessageBox.Show(ex.Message, "Drainage Cell Builder");
                return;
            }
            if (structure.structureCellName.Trim().Length == 0)
            {
                MessageBox.Show("Enter the cell name", "Drainage Cell Builder");
                return;
            }
            DrainageStructure.DrawDrainageStructure(structure, symbology);
        }

        private void buttonClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>The structure as entered.</summary>
        private DrainageStructure ReadStructure()
        {
            DrainageStructure s = new DrainageStructure
            {
                structureCellName = textBox_structureCellName.Text,
                baseStructureType = textBox_baseStructureType.Text,
                structureDescription = textBox_structureDescription.Text,
                finalCellNameBase = textBox_finalCellNameBase.Text,
                GrateCellName = textBox_GrateCellName.Text,
                StructureDepth = (double)numeric_StructureDepth.Value,
                StructureWidth = (double)numeric_StructureWidth.Value,
                StructureLength = (double)numeric_StructureLength.Value,
                FrontThickness = (double)numeric_FrontThickness.Value,
                BackThickness = (double)numeric_BackThickness.Value,
                LeftThickness = (double)numeric_LeftThickness.Value,
                RightThickness = (double)numeric_RightThickness.Value,
                GrateLength = (double)numeric_GrateLength.Value,
                GrateWidth = (double)numeric_GrateWidth.Value,
                GrateDepth = (double)numeric_GrateDepth.Value,
            };

            s.PlaceFrontWeir = checkFrontWeir.Checked; s.frontWiers = Weirs(textFrontWeirs.Text);
            s.PlaceBackWeir = checkBackWeir.Checked; s.backWiers = Weirs(textBackWeirs.Text);
            s.PlaceLeftWeir = checkLeftWeir.Checked; s.leftWeirs = Weirs(textLeftWeirs.Text);
            s.PlaceRightWeir = checkRightWeir.Checked; s.rightWiers = Weirs(textRightWeirs.Text);

            s.PlaceFrontOrifice = checkFrontOrifice.Checked; s.frontOrifices = Orifices(textFrontOrifices.Text);
            s.PlaceBackOrifice = checkBackOrifice.Checked; s.backOrifices = Orifices(textBackOrifices.Text);
            s.PlaceLeftOrifice = checkLeftOrifice.Checked; s.leftOrifices = Orifices(textLeftOrifices.Text);
            s.PlaceRightOrifice = checkRightOrifice.Checked; s.rightOrifices = Orifices(textRightOrifices.Text);

            s.PlaceFrontSkimmer = checkFrontSkimmer.Checked;
            s.FrontSkimmerLength = (double)numericFrontSkimmerLength.Value; s.FrontSkimmerDepth = (double)numericFrontSkimmerDepth.Value;
            s.FrontSkimmerThickness = (double)numericFrontSkimmerThickness.Value; s.FrontSkimmerOverlap = (double)numericFrontSkimmerOverlap.Value;
            s.PlaceBackSkimmer = checkBackSkimmer.Checked;
            s.BackSkimmerLength = (double)numericBackSkimmerLength.Value; s.BackSkimmerDepth = (double)numericBackSkimmerDepth.Value;
            s.BackSkimmerThickness = (double)numericBackSkimmerThickness.Value; s.BackSkimmerOverlap = (double)numericBackSkimmerOverlap.Value;
            s.PlaceLeftSkimmer = checkLeftSkimmer.Checked;
            s.LeftSkimmerLength = (double)numericLeftSkimmerLength.Value; s.LeftSkimmerDepth = (double)numericLeftSkimmerDepth.Value;
            s.LeftSkimmerThickness = (double)numericLeftSkimmerThickness.Value; s.LeftSkimmerOverlap = (double)numericLeftSkimmerOverlap.Value;
            s.PlaceRightSkimmer = checkRightSkimmer.Checked;
            s.RightSkimmerLength = (double)numericRightSkimmerLength.Value; s.RightSkimmerDepth = (double)numericRightSkimmerDepth.Value;
            s.RightSkimmerThickness = (double)numericRightSkimmerThickness.Value; s.RightSkimmerOverlap = (double)numericRightSkimmerOverlap.Value;
            return s;
        }

        private static IEnumerable<string[]> Entries(string text)
        {
            return text.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries).Select(e => e.Trim()).Where(e => e.Length > 0)
                .Select(e => e.Split(new[] { ' ', 'x', 'X' }, StringSplitOptions.RemoveEmptyEntries));
        }

        private static double Number(string text)
        {
            double value;
            if (!double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                throw new FormatException("Not a number: " + text);
            return value;
        }

        /// <summary>Weirs written "width x depth; width x depth".</summary>
        private static List<WeirData> Weirs(string text)
        {
            return Entries(text).Select(w =>
            {
                if (w.Length != 2) throw new FormatException("A weir is \"width x depth\": " + string.Join(" ", w));
                return new WeirData { width = Number(w[0]), depth = Number(w[1]) };
            }).ToList();
        }

        /// <summary>Orifices written "round diameter height offset" or "square width height offset", split by ";".</summary>
        private static List<OrificeData> Orifices(string text)
        {
            return Entries(text).Select(o =>
            {
                if (o.Length != 4 || (o[0] != "round" && o[0] != "square"))
                    throw new FormatException("An orifice is \"round|square size height offset\": " + string.Join(" ", o));
                return new OrificeData { isRound = o[0] == "round", diameter = Number(o[1]), height = Number(o[2]), offset = Number(o[3]) };
            }).ToList();
        }
    }
}
