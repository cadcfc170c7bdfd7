// Stand-in for the host's COM application object (Bentley.Interop.MicroStationDGN.Application). It carries the host's
// ProgId so that CreateObject/GetObject find it; every instance works on the one running stand-in host (HostRuntime).
using System.IO;
using System.Runtime.InteropServices;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    [ComVisible(true), ProgId("MicroStationDGN.Application")]
    public class Application : global::MicroStationDGN.Application
    {
        public Workspace ActiveWorkspace { get; } = new Workspace();

        public CadInputQueue CadInputQueue { get; } = new CadInputQueue();

        private string caption = "ustation";

        /// <summary>The host window's title (printed when set).</summary>
        public string Caption
        {
            get { return caption; }
            set
            {
                caption = value;
                HostRuntime.Print("[Caption] " + value);
            }
        }

        public _MessageCenter MessageCenter { get; } = new _MessageCenter();

        public SmartSolid SmartSolid { get; } = new Bentley.Host.Com.SmartSolidObject();

        /// <summary>A transform moving by the point (no rotation).</summary>
        public Transform3d Transform3dFromPoint3d(ref Point3d Translation)
        {
            return new Transform3d
            {
                RowX = new Point3d { X = 1 }, TranslationX = Translation.X,
                RowY = new Point3d { Y = 1 }, TranslationY = Translation.Y,
                RowZ = new Point3d { Z = 1 }, TranslationZ = Translation.Z,
            };
        }

        public ModelReference ActiveModelReference
        {
            get { return HostRuntime.ActiveModel == null ? null : new ModelReference(HostRuntime.ActiveModel); }
        }

        public CommandState CommandState { get; } = new Bentley.Host.Com.CommandStateObject();

        public DesignFile ActiveDesignFile
        {
            get { return HostRuntime.ActiveDesign == null ? null : new DesignFile(HostRuntime.ActiveDesign, false); }
        }

        /// <summary>
        /// Opens a design file as the active file (its first model active). The file that was active is written first,
        /// as the host writes changes to disk as they are made.
        /// </summary>
        public DesignFile OpenDesignFile(string DesignFileName, bool ReadOnly = false, MsdV7Action V7Action = MsdV7Action.AskUser)
        {
            if (HostRuntime.ActiveDesign != null && HostRuntime.ActiveDesign.Path != null)
                DesignFileFormat.Save(HostRuntime.ActiveDesign, HostRuntime.ActiveDesign.Path);
            HostRuntime.Activate(DesignFileFormat.Load(DesignFileName));
            HostRuntime.Print("Design file opened: " + HostRuntime.ActiveDesign.Path);
            return ActiveDesignFile;
        }

        /// <summary>
        /// Creates a design file from a seed (a copy of the seed written to the new name) and, unless Open is false, opens
        /// it as the active file; without a seed file the new file is a fresh one.
        /// </summary>
        public DesignFile CreateDesignFile(string SeedFile, string NewDesignFileName, bool Open = true)
        {
            DesignData design = File.Exists(SeedFile) ? DesignFileFormat.Load(SeedFile) : DesignData.CreateNew(NewDesignFileName);
            design.Path = Path.GetFullPath(NewDesignFileName);
            DesignFileFormat.Save(design, design.Path);
            return Open ? OpenDesignFile(design.Path, false) : new DesignFile(design, true);
        }

        /// <summary>The geographic coordinate system of this key name (a name in the host's coordinate system library).</summary>
        public GeographicCoordinateSystem CreateGCSFromKeyName(string KeyName)
        {
            return new GeographicCoordinateSystem(KeyName);
        }

        /// <summary>Opens a design file in the background (not as the active file); null when it cannot be read.</summary>
        public DesignFile OpenDesignFileForProgram(string DesignFileName, bool ReadOnly)
        {
            try
            {
                return new DesignFile(DesignFileFormat.Load(DesignFileName), true);
            }
            catch (IOException)
            {
                return null;
            }
            catch (InvalidDataException)
            {
                return null;
            }
            catch (System.UnauthorizedAccessException)
            {
                return null;
            }
        }

        global::MicroStationDGN.DesignFile global::MicroStationDGN.Application.OpenDesignFileForProgram(string DesignFileName, bool ReadOnly)
        {
            return OpenDesignFileForProgram(DesignFileName, ReadOnly);
        }

        public PropertyHandler CreatePropertyHandler(object Object)
        {
            return new PropertyHandler(Object);
        }
    }
}
