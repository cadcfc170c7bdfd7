// Stand-in for the host's view windows of a design file: eight views (1-8), each on or off, looking at an area given by
// its origin (lower left) and extents (width, height) in master units. The host keeps them with the file; the stand-in
// keeps them in memory while the file is open.
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using Bentley.GeometryNET;

namespace Bentley.Host
{
    public sealed class ViewState
    {
        private static readonly ConditionalWeakTable<DesignData, ViewState[]> views = new ConditionalWeakTable<DesignData, ViewState[]>();

        public int Index { get; private set; }
        public bool On { get; set; }
        public DPoint3d Origin { get; set; }
        public DPoint3d Extents { get; set; } = new DPoint3d(100, 100, 0);

        /// <summary>The view of this number (1-8) of the design file; view 1 is on in a new file.</summary>
        public static ViewState Of(DesignData design, int index)
        {
            ViewState[] all = views.GetValue(design ?? Empty, d =>
            {
                ViewState[] created = new ViewState[8];
                for (int i = 0; i < 8; i++)
                    created[i] = new ViewState { Index = i + 1, On = i == 0 };
                return created;
            });
            return all[index - 1];
        }

        /// <summary>Whether this is the file's selected view ("selview"; view 1 at first).</summary>
        public bool Selected { get; set; }

        /// <summary>The file's selected view.</summary>
        public static ViewState SelectedOf(DesignData design)
        {
            for (int i = 1; i <= 8; i++)
                if (Of(design, i).Selected) return Of(design, i);
            return Of(design, 1);
        }

        /// <summary>Makes the view the file's selected one.</summary>
        public static void Select(DesignData design, int index)
        {
            for (int i = 1; i <= 8; i++)
                Of(design, i).Selected = i == index;
        }

        private static readonly DesignData Empty = new DesignData();
    }
}
