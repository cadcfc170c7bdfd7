// Part of the Bentley host stand-in: fills a new model from a seed model (of this file or another), as the host does
// when a model is made from a seed: the seed's units, description and a copy of each of its elements.
using System.Collections.Generic;

namespace Bentley.Host
{
    internal static class ModelCopy
    {
        public static void CopyFrom(this ModelData target, ModelData seed)
        {
            target.UorPerMaster = seed.UorPerMaster;
            target.Is3D = seed.Is3D;
            foreach (ElementData element in seed.Elements)
            {
                ElementData copy = new ElementData { Type = element.Type, Level = element.Level };
                copy.Points.AddRange(element.Points);
                foreach (KeyValuePair<string, string> value in element.Values)
                    copy.Values[value.Key] = value.Value;
                target.Add(copy);
                if (target.Design != seed.Design && target.Design.FindLevel(element.Level) == null && seed.Design.FindLevel(element.Level) != null)
                    target.Design.AddLevel(element.Level);
            }
        }
    }
}
