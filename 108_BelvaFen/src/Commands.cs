using System.Collections.Generic;

using Autodesk.AECC.Interop.Pipe;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace BelvaFen
{
    /// <summary>
    /// The swap-parts command and the choices its dialog makes: part list, pipe family and size, structure family
    /// and size; the lists the dialog offers come from the chosen part list.
    /// </summary>
    public class Commands
    {
        public static string g_sPartListName;
        public static string g_sPipePartFamilyName;
        public static string g_sPipeName;
        public static string g_sStructurePartFamilyName;
        public static string g_sStructureName;

        [CommandMethod("SwapParts")]
        public void SwapParts()
        {
            using (SwapPartsForm form = new SwapPartsForm())
            {
                Application.ShowModalDialog(form);
            }
        }

        /// <summary>The pipe families of the chosen part list; null when the drawing has no part list of that name.</summary>
        public static List<string> GetListOfPipePartFamily() => FamilyNames(AeccDomainType.aeccDomPipe);

        /// <summary>The structure families of the chosen part list; null when there is no such part list.</summary>
        public static List<string> GetListOfStructurePartFamily() => FamilyNames(AeccDomainType.aeccDomStructure);

        /// <summary>The sizes of the chosen pipe family; null when it is not in the chosen part list.</summary>
        public static List<string> GetPipeSizes() => SizeNames(AeccDomainType.aeccDomPipe, g_sPipePartFamilyName);

        /// <summary>The sizes of the chosen structure family; null when it is not in the chosen part list.</summary>
        public static List<string> GetStructureSizes() => SizeNames(AeccDomainType.aeccDomStructure, g_sStructurePartFamilyName);

        private static AeccPartList GetPartList()
        {
            MyC3DUtilities util = new MyC3DUtilities();
            AeccPipeSettingsRoot pipeSettings = (AeccPipeSettingsRoot)util.AeccPipeDoc.Settings;
            foreach (AeccPartList partList in pipeSettings.PartLists)
            {
                if (partList.Name == g_sPartListName)
                    return partList;
            }
            return null;
        }

        private static List<string> FamilyNames(AeccDomainType domain)
        {
            AeccPartList partList = GetPartList();
            if (partList == null)
                return null;
            List<string> names = new List<string>();
            for (int i = 0; i < partList.Count; i++)
            {
                if (partList.Item(i).Domain == domain)
                    names.Add(partList.Item(i).Name);
            }
            return names;
        }

        private static List<string> SizeNames(AeccDomainType domain, string familyName)
        {
            AeccPartList partList = GetPartList();
            if (partList == null)
                return null;
            for (int i = 0; i < partList.Count; i++)
            {
                AeccPartFamily family = partList.Item(i);
                if (family.Domain == domain && family.Name == familyName)
                {
                    List<string> names = new List<string>();
                    for (int j = 0; j < family.SizeFilters.Count; j++)
                        names.Add(family.SizeFilters.Item(j).Name);
                    return names;
                }
            }
            return null;
        }
    }
}
