// The other halves of the SDK classes: what their interfaces require and their callers read, over the native SDK
// (declared, bodiless, in this assembly's Module1).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Cogo;

namespace Bentley.InRoads.Sdk.Cogo
{
    public partial class ProjectCollection
    {
        /// <summary>The projects the engine has open, read again at each walk.</summary>
        public IEnumerator<Project> GetEnumerator()
        {
            unsafe
            {
                Projects.Clear();
                int count = Module1.scadSDK_cogoCountNumberOfProjects();
                for (int i = 0; i < count; i++)
                    Projects.Add(new Project(Module1.scadSDK_cogoProjectByIndex(i)));
            }
            return Projects.GetEnumerator();
        }
    }

    public unsafe partial class HorizontalEventBuffer
    {
        /// <summary>The event and regression points of the alignment.</summary>
        public IEnumerator GetEnumerator()
        {
            return Module1.EventPoints(HorizontalAlignmentPointer).GetEnumerator();
        }
    }

    public unsafe partial class VerticalEventBuffer
    {
        /// <summary>The event and regression points of the alignment.</summary>
        public IEnumerator GetEnumerator()
        {
            return Module1.EventPoints(VerticalAlignmentPointer).GetEnumerator();
        }
    }
}

namespace Bentley.InRoads.Sdk.Dtm
{
    public partial class FeatureStyleCollection
    {
        /// <summary>The name of the style at the current index.</summary>
        public virtual unsafe object Current
        {
            get
            {
                char* name = Module1.scadSDK_ftrGetStyle(UnmanagedPointer, Index);
                return name == null ? null : new string(name);
            }
        }
    }
}

namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSection
    {
        /// <summary>The section's station along its alignment (internal, before station equations).</summary>
        public unsafe double InternalStation
        {
            get { return Module1.scadSDK_xsectionGetInternalStation(SetIndex, SectionIndex); }
        }
    }
}
