// Stand-in for the host's model settings (Bentley.DgnPlatformNET.ModelInfo): units and annotation scale.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public partial class ModelInfo
    {
        private readonly ModelData data;

        internal ModelInfo(ModelData data)
        {
            this.data = data;
        }

        public string Name
        {
            get { return data.Name; }
        }

        /// <summary>The logical name the model is given when attached (the stand-in's models keep none: empty).</summary>
        public string DefaultRefLogical
        {
            get { return string.Empty; }
        }

        /// <summary>The model's description.</summary>
        public string Description
        {
            get { return data.Description; }
            set { data.Description = value; }
        }

        /// <summary>The model's sheet definition (its sheet name and number).</summary>
        public SheetDefinition GetSheetDefinition()
        {
            return new SheetDefinition(data);
        }

        /// <summary>The model's annotation scale (host key-in "model set annotationscale").</summary>
        public double AnnotationScaleFactor
        {
            get { return data.AnnotationScale; }
        }

        /// <summary>The master unit (meters: the stand-in's master units).</summary>
        public UnitDefinition GetMasterUnit()
        {
            return new UnitDefinition(2, 1, 1, "m");
        }

        /// <summary>UORs in one master unit.</summary>
        public double UorPerMaster
        {
            get { return data.UorPerMaster; }
        }

        /// <summary>UORs in one meter (the stand-in's master unit is the meter).</summary>
        public double UorPerMeter
        {
            get { return data.UorPerMaster; }
        }
    }
}
