// Stand-in for the host's view group (Bentley.DgnPlatformNET.ViewGroup): the eight views (0-7) of a design file, whose
// areas the stand-in keeps per view (Host.ViewState, master units; a view group works in UORs of the active model).
using Bentley.GeometryNET;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ViewGroup
    {
        internal ViewGroup(DesignData design, string name)
        {
            Design = design;
            Name = name;
        }

        /// <summary>A new view group of the model's file.</summary>
        public ViewGroup(DgnModel model, bool useActiveFileSettings, string name, bool temporary)
            : this(model.Data.Design, name)
        {
        }

        internal DesignData Design { get; private set; }

        public string Name { get; private set; }

        private static double Uor
        {
            get { return HostRuntime.ActiveModel == null ? 1 : HostRuntime.ActiveModel.UorPerMaster; }
        }

        /// <summary>The first open view (its number, 0-7); Error when none is open.</summary>
        public StatusInt FindFirstOpenView(out int viewIndex)
        {
            for (viewIndex = 0; viewIndex < 8; viewIndex++)
                if (ViewState.Of(Design, viewIndex + 1).On)
                    return StatusInt.Success;
            viewIndex = -1;
            return StatusInt.Error;
        }

        public ViewInformation GetViewInformation(int viewIndex)
        {
            ViewState state = ViewState.Of(Design, viewIndex + 1);
            return new ViewInformation(new DPoint3d(state.Origin.X * Uor, state.Origin.Y * Uor, state.Origin.Z * Uor),
                new DPoint3d(state.Extents.X * Uor, state.Extents.Y * Uor, state.Extents.Z * Uor));
        }

        public StatusInt SetViewInformation(ViewInformation viewInformation, int viewIndex)
        {
            ViewState state = ViewState.Of(Design, viewIndex + 1);
            state.Origin = new DPoint3d(viewInformation.Origin.X / Uor, viewInformation.Origin.Y / Uor, viewInformation.Origin.Z / Uor);
            state.Extents = new DPoint3d(viewInformation.Extents.X / Uor, viewInformation.Extents.Y / Uor, viewInformation.Extents.Z / Uor);
            return StatusInt.Success;
        }

        /// <summary>Takes the other group's file and the options' name.</summary>
        public StatusInt From(ViewGroup source, ViewGroupCopyOptions options)
        {
            Design = source.Design;
            if (options != null && !string.IsNullOrEmpty(options.NewName))
                Name = options.NewName;
            return StatusInt.Success;
        }
    }
}
