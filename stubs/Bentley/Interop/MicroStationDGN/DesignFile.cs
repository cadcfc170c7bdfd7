// Stand-in for the host's COM design file object (Bentley.Interop.MicroStationDGN.DesignFile), a view of the stand-in's
// DesignData: the file's name and properties. Close drops a file opened for a program (the active file stays open).
using System;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    public class DesignFile : global::MicroStationDGN.DesignFile
    {
        private readonly bool openedForProgram;

        internal DesignFile(DesignData data, bool openedForProgram)
        {
            Data = data;
            this.openedForProgram = openedForProgram;
        }

        internal DesignData Data { get; }

        public string FullName
        {
            get { return Data.Path ?? string.Empty; }
        }

        public Levels Levels
        {
            get { return new Bentley.Host.Com.LevelsObject(Data); }
        }

        /// <summary>The file's text styles (made with the host key-in "textstyle create").</summary>
        public TextStyles TextStyles
        {
            get { return new Bentley.Host.Com.TextStylesObject(Data); }
        }

        /// <summary>The file's dimension styles (made with the host key-in "dimstyle create").</summary>
        internal DimensionStyles DimensionStyles
        {
            get { return new Bentley.Host.Com.DimensionStylesObject(Data); }
        }

        /// <summary>The fonts text in the file can use.</summary>
        public Fonts Fonts
        {
            get { return new Bentley.Host.Com.FontsObject(); }
        }

        public LineStyles LineStyles
        {
            get { return new Bentley.Host.Com.LineStylesObject(); }
        }

        /// <summary>The file's first (default) model.</summary>
        /// <summary>The file's eight views.</summary>
        public Views Views
        {
            get { return new Bentley.Host.Com.ViewsObject(Data); }
        }

        public ModelReference DefaultModelReference
        {
            get { return new ModelReference(Data.Models[0]); }
        }

        /// <summary>The fence of the active file (defined through FenceManager).</summary>
        internal Fence Fence
        {
            get { return new Bentley.Host.Com.FenceObject(); }
        }

        /// <summary>The folder of the file.</summary>
        public string Path
        {
            get { return System.IO.Path.GetDirectoryName(FullName); }
        }

        public string Name
        {
            get { return System.IO.Path.GetFileName(FullName); }
        }

        public string Author
        {
            get { return Data.Author; }
            set { Data.Author = value; }
        }

        public string Title
        {
            get { return Property("Title"); }
            set { Data.Properties["Title"] = value ?? string.Empty; }
        }

        public string Company
        {
            get { return Property("Company"); }
            set { Data.Properties["Company"] = value ?? string.Empty; }
        }

        private string Property(string name)
        {
            string value;
            return Data.Properties.TryGetValue(name, out value) ? value : string.Empty;
        }

        public string RevisionNumber
        {
            get { return Data.RevisionNumber; }
        }

        public string Editor
        {
            get { return Data.Editor; }
        }

        public string LastSavedBy
        {
            get { return Data.LastSavedBy; }
        }

        public DateTime DateLastSaved
        {
            get { return Data.DateLastSaved; }
        }

        public DateTime DateCreated
        {
            get { return Data.DateCreated; }
        }

        public DateTime DateLastPlotted
        {
            get { return Data.DateLastPlotted; }
        }

        public MsdDesignFileFormat Format
        {
            get { return FormatOf(Data.Format); }
        }

        public TimeSpan TotalEditingTime
        {
            get { return Data.TotalEditingTime; }
        }

        /// <summary>The file's models, in file order.</summary>
        public ModelReferences Models
        {
            get { return new ModelReferences(Data); }
        }

        global::MicroStationDGN.ModelReferences global::MicroStationDGN.DesignFile.Models
        {
            get { return Models; }
        }

        /// <summary>A new level of that name; an ArgumentException when the file has one.</summary>
        public Level AddNewLevel(string LevelName)
        {
            if (Data.FindLevel(LevelName) != null)
                throw new ArgumentException("Level " + LevelName + " already exists");
            return new Bentley.Host.Com.LevelObject(Data.AddLevel(LevelName), Data);
        }

        /// <summary>Removes the level; an InvalidOperationException when an element is on it.</summary>
        public void DeleteLevel(Level Level)
        {
            LevelData level = Data.FindLevel(Level.Name);
            if (level == null)
                return;
            if (System.Linq.Enumerable.Contains(Data.UsedLevels(), level))
                throw new InvalidOperationException("Level " + level.Name + " is in use");
            Data.Levels.Remove(level);
        }

        /// <summary>Writes the file to its path in the stand-in's format.</summary>
        public void Save()
        {
            DesignFileFormat.Save(Data, Data.Path);
        }

        public void Close()
        {
            if (!openedForProgram && HostRuntime.ActiveDesign == Data)
                HostRuntime.Activate(null);
        }

        internal static MsdDesignFileFormat FormatOf(string format)
        {
            MsdDesignFileFormat value;
            return Enum.TryParse("msdDesignFileFormat" + format, true, out value) ? value : MsdDesignFileFormat.msdDesignFileFormatUnknown;
        }
    }
}
