// Stand-in for the host session (Bentley.MstnPlatformNET.Session): the active design file and model.
using Bentley.DgnPlatformNET;
using Bentley.Host;

namespace Bentley.MstnPlatformNET
{
    public sealed partial class Session
    {
        public static Session Instance { get; } = new Session();

        private Session() { }

        /// <summary>The view the host works in (the stand-in has one).</summary>
        public static Viewport GetActiveViewport()
        {
            return new Viewport();
        }

        /// <summary>Runs a key-in through the host's dispatch.</summary>
        public void Keyin(string keyin)
        {
            HostRuntime.Keyin(keyin);
        }

        public DgnModel GetActiveDgnModel()
        {
            return HostRuntime.ActiveModel == null ? null : new DgnModel(HostRuntime.ActiveModel);
        }

        public DgnModelRef GetActiveDgnModelRef()
        {
            return GetActiveDgnModel();
        }

        /// <summary>Opens the design file of this name as the active file, a new one when no file has that name.</summary>
        public void NewDesignFile(string fileName)
        {
            if (HostRuntime.ActiveDesign != null && HostRuntime.ActiveDesign.Path != null)
                DesignFileFormat.Save(HostRuntime.ActiveDesign, HostRuntime.ActiveDesign.Path);
            DesignData design = System.IO.File.Exists(fileName) ? DesignFileFormat.Load(fileName) : DesignData.CreateNew(System.IO.Path.GetFullPath(fileName));
            if (!System.IO.File.Exists(fileName))
                DesignFileFormat.Save(design, design.Path);
            HostRuntime.Activate(design);
            HostRuntime.Print("Design file opened: " + design.Path);
        }

        public DgnFile GetActiveDgnFile()
        {
            return HostRuntime.ActiveDesign == null ? null : new DgnFile(HostRuntime.ActiveDesign);
        }
    }
}
