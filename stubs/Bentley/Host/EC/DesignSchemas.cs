// Stand-in for the EC schemas and instances a design file holds: schemas are added with the host key-in
// "ecschema create <Name.MM.mm> <class> [<class> ...]"; the stand-in has no way yet to attach instances to elements,
// so a file's instance list stays empty.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Schema;

namespace Bentley.Host
{
    public static class DesignSchemas
    {
        private static readonly ConditionalWeakTable<DesignData, List<IECSchema>> schemas = new ConditionalWeakTable<DesignData, List<IECSchema>>();
        private static readonly ConditionalWeakTable<DesignData, List<IDgnECInstance>> instances = new ConditionalWeakTable<DesignData, List<IDgnECInstance>>();

        public static List<IECSchema> Of(DesignData design)
        {
            return schemas.GetOrCreateValue(design);
        }

        public static List<IDgnECInstance> InstancesOf(DesignData design)
        {
            return instances.GetOrCreateValue(design);
        }

        /// <summary>The schema's full name as the host reports it: Name.MM.mm.</summary>
        public static string FullName(IECSchema schema)
        {
            return schema.Name + "." + schema.VersionMajor.ToString("00") + "." + schema.VersionMinor.ToString("00");
        }
    }
}
