// Stand-in for the host's design file in memory: its file properties, levels and models. Saved to and loaded from a
// plain text file of the stand-in's own format by DesignFileFormat.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.Host
{
    public sealed class DesignData
    {
        public string Path { get; set; }
        public string Author { get; set; } = string.Empty;
        public string Editor { get; set; } = string.Empty;
        public string LastSavedBy { get; set; } = string.Empty;
        public string RevisionNumber { get; set; } = string.Empty;
        public DateTime DateCreated { get; set; } = DateTime.Now;
        public DateTime DateLastSaved { get; set; } = DateTime.Now;
        public DateTime DateLastPlotted { get; set; }
        /// <summary>The format the file is in now, and the one it was first made in (V8, V7, DWG, DXF).</summary>
        public string Format { get; set; } = "V8";
        public string OriginalFormat { get; set; } = "V8";
        /// <summary>Times the file was saved.</summary>
        public int RevisionCount { get; set; }
        public TimeSpan TotalEditingTime { get; set; }
        public long NextElementId { get; set; } = 1;
        /// <summary>The model that was active when the file was last saved (the host reopens it), or null.</summary>
        public string ActiveModelName { get; set; }
        /// <summary>Further file properties by name (title, company, work set, geographic coordinate system).</summary>
        public Dictionary<string, string> Properties { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public List<LevelData> Levels { get; } = new List<LevelData>();
        public List<ModelData> Models { get; } = new List<ModelData>();

        /// <summary>A new design file with the default level and one default model.</summary>
        public static DesignData CreateNew(string path)
        {
            DesignData design = new DesignData { Path = path };
            design.Levels.Add(new LevelData { Id = 64, Name = "Default" });
            design.AddModel("Default");
            return design;
        }

        public ModelData AddModel(string name)
        {
            ModelData model = new ModelData { Name = name, Design = this };
            Models.Add(model);
            return model;
        }

        public ModelData FindModel(string name)
        {
            return Models.FirstOrDefault(m => string.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public LevelData FindLevel(string name)
        {
            return Levels.FirstOrDefault(l => string.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public LevelData AddLevel(string name)
        {
            LevelData level = new LevelData { Id = Levels.Count == 0 ? 1 : Levels.Max(l => l.Id) + 1, Name = name };
            Levels.Add(level);
            return level;
        }

        /// <summary>Levels that at least one element of any model is on.</summary>
        public IEnumerable<LevelData> UsedLevels()
        {
            HashSet<string> used = new HashSet<string>(Models.SelectMany(m => m.Elements).Select(e => e.Level), StringComparer.OrdinalIgnoreCase);
            return Levels.Where(l => used.Contains(l.Name));
        }
    }
}
