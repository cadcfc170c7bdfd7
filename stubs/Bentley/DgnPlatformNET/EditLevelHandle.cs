// Stand-in for the host's level edit handle (Bentley.DgnPlatformNET.EditLevelHandle): sets a level's definition.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class EditLevelHandle : LevelHandle
    {
        private readonly LevelDefinition definition;

        internal EditLevelHandle(LevelData data) : base(data)
        {
            definition = LevelDefinition.Of(data);
        }

        public void SetByLevelColor(LevelDefinitionColor color)
        {
            definition.Color = color.Color;
        }

        public void SetByLevelLineStyle(LevelDefinitionLineStyle style)
        {
            definition.LineStyle = style.Style;
        }

        public new LevelCode LevelCode
        {
            get { return (LevelCode)definition.Code; }
            set { definition.Code = (int)value; }
        }

        public new uint ByLevelWeight
        {
            get { return definition.Weight; }
            set { definition.Weight = value; }
        }

        public new string Description
        {
            get { return definition.Description; }
            set { definition.Description = value ?? string.Empty; }
        }

        public new bool Plot
        {
            get { return definition.Plot; }
            set { definition.Plot = value; }
        }

        public bool OverrideColorOn { get { return definition.OverrideColorOn; } set { definition.OverrideColorOn = value; } }
        public bool OverrideLineStyleOn { get { return definition.OverrideLineStyleOn; } set { definition.OverrideLineStyleOn = value; } }
        public bool OverrideWeightOn { get { return definition.OverrideWeightOn; } set { definition.OverrideWeightOn = value; } }
        public bool OverrideMaterialOn { get { return definition.OverrideMaterialOn; } set { definition.OverrideMaterialOn = value; } }
    }
}
