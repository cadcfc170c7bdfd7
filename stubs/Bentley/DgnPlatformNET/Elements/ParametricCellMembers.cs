// Stand-in for the host's parametric cell members (216_Signals places its mast arms so): a file's cell definition
// (ParametricCellDefinitionElement.FindByName, kept as the file property "ParametricCellDefinition:<cell>" =
// "<label>=<default>;...", its name and parameter definitions), and a placed cell (ParametricCellElement.Create, an
// element of kind "ParametricCell" holding its definition's name, its angle in degrees and each parameter's value as
// "param:<access string>"; CellDefinition, Parameters, Rotation). Invalidate lets go of the element: the stand-in's
// elements hold nothing to free.
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET.Elements
{
    public static class ParametricCellMembers
    {
        internal const string DefinitionPrefix = "ParametricCellDefinition:";
        internal const string ParameterPrefix = "param:";

        extension(ParametricCellDefinitionElement)
        {
            /// <summary>The file's definition of the cell of that name; null when the file has none.</summary>
            public static ParametricCellDefinitionElement FindByName(string name, DgnFile file)
            {
                string parameters;
                if (file == null || file.Data == null || !file.Data.Properties.TryGetValue(DefinitionPrefix + name, out parameters))
                    return null;
                ElementData data = new ElementData { Type = "ParametricCellDefinition" };
                data.Values["name"] = name;
                data.Values["parameters"] = parameters;
                return new ParametricCellDefinitionElement(data);
            }
        }

        extension(ParametricCellDefinitionElement definition)
        {
            public string CellName
            {
                get { return definition.Data.Values["name"]; }
            }

            public IList<ParameterDefinition> ParameterDefinitions
            {
                get
                {
                    return definition.Data.Values["parameters"].Split(new[] { ';' }, System.StringSplitOptions.RemoveEmptyEntries).Select(p =>
                    {
                        string[] pair = p.Split('=');
                        double value;
                        double.TryParse(pair.Length > 1 ? pair[1] : "0", NumberStyles.Float, CultureInfo.InvariantCulture, out value);
                        return new ParameterDefinition(pair[0].Trim(), value);
                    }).ToList();
                }
            }

            public void Invalidate()
            {
            }
        }

        extension(ParametricCellElement)
        {
            /// <summary>A cell of the definition (its parameters at their defaults) at the model's origin, not yet in the model.</summary>
            public static ParametricCellElement Create(ParametricCellDefinitionElement definition, Element templateElement, DgnModel model)
            {
                ElementData data = new ElementData { Type = "ParametricCell", Level = templateElement == null ? HostRuntime.ActiveLevel : templateElement.Data.Level };
                data.Points.Add(new DPoint3d(0, 0, 0));
                data.Values["definition"] = definition.CellName;
                data.Values["parameters"] = definition.Data.Values["parameters"];
                data.SetNumber("angle", 0);
                foreach (ParameterDefinition parameter in definition.ParameterDefinitions)
                    data.SetNumber(ParameterPrefix + parameter.AccessString, parameter.DefaultValue);
                ParametricCellElement cell = new ParametricCellElement(data);
                cell.TargetModel = model.Data;
                return cell;
            }
        }

        extension(ParametricCellElement cell)
        {
            public ParametricCellDefinitionElement CellDefinition
            {
                get
                {
                    ElementData data = new ElementData { Type = "ParametricCellDefinition" };
                    data.Values["name"] = cell.Data.Values["definition"];
                    data.Values["parameters"] = cell.Data.Values["parameters"];
                    return new ParametricCellDefinitionElement(data);
                }
            }

            /// <summary>The cell's parameter values (an EC instance; ScheduleChanges puts changed values on the cell).</summary>
            public IDgnECInstance Parameters
            {
                get { return new ParametricCellParameters(cell, cell.CellDefinition.ParameterDefinitions); }
            }

            /// <summary>The cell's rotation (about Z, kept as its angle).</summary>
            public DMatrix3d Rotation
            {
                get { return DMatrix3d.XYRotation(Angle.FromDegrees(cell.Data.Number("angle"))); }
                set
                {
                    Angle angle;
                    cell.Data.SetNumber("angle", value.IsXYRotation(out angle) ? angle.Degrees : 0);
                }
            }

            public void Invalidate()
            {
            }
        }
    }
}
