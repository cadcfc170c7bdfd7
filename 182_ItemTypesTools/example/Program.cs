// Example: ItemTypesToolsExample <item type> <property>=<value> ...: an element's data holding those item-type
// properties, and what its clone holds.
using System;
using System.Linq;
using ItemTypesTools;

static class Program
{
    static void Main(string[] args)
    {
        ElementData data = new ElementData { ItemProperties = new ItemPropertyCollection(args[0]) };
        foreach (string pair in args.Skip(1))
            data.ItemProperties[pair.Split('=')[0]] = pair.Split('=')[1];
        ElementData copy = data.Clone();
        Console.WriteLine(copy.ItemProperties.Name + ": " + string.Join(", ", copy.ItemProperties.Select(p => p.Key + " = " + p.Value))
            + " (geometry " + copy.GeometryType + ", " + copy.PointList.Count + " points)");
    }
}
