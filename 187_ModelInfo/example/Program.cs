// Example: ModelInfoExample <design file> <report.xlsx>: opens the design file through the host stand-in, writes one row
// a model of it to the report's sheet "Coordinates" and prints "success" (or the error text).
using System;
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET.InteropServices;
using Info = ModelInfo.ModelInfo;

static class Program
{
    static void Main(string[] args)
    {
        Ustation.Ustation.Run("file open \"" + args[0] + "\"");
        DesignFile file = Utilities.ComApp.ActiveDesignFile;
        List<Info> models = new List<Info>();
        foreach (ModelReference model in file.Models)
            models.Add(new Info { Filepath = file.Path, Filename = file.Name, Modelname = model.Name, Modeltype = model.Type.ToString(), CoordinateSystem = model.GetGCS()?.Name, IsReadonly = model.IsReadOnly });
        Console.WriteLine(Info.WriteModelInfoReport(models, args[1]));
    }
}
