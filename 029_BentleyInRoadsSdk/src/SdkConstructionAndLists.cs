// The other halves of the SDK's alignment, element, collection, surface and section classes: their construction over
// native records, the lists they read again from the engine, and the error check. The engine's work is native
// (Module1, InRoadsSDKPort, CsMcdSSSDK, all bodiless but the SDK's initialisation).
using System;
using System.Collections.Generic;
using Bentley.InRoads.Sdk.Cogo;
using Bentley.InRoads.Sdk.Dtm;

namespace Bentley.InRoads.Sdk.Common
{
    public abstract partial class Error
    {
        /// <summary>Raises the engine's failure: status 0 is success, any other code an error of that number.</summary>
        internal static void Throw(int status)
        {
            // Any nonzero status, negative or positive, throws a plain Exception carrying the
            // number. For example, Throw(-3) raises "The InRoads engine reported error -3.", while
            // Throw(0) returns and the caller goes on.
            if (status != 0)
                throw new Exception("The InRoads engine reported error " + status + ".");
        }
    }
}

namespace Bentley.InRoads.Sdk.Cogo
{
    public unsafe partial class HorizontalAlignment
    {
        /// <summary>
        /// Both pointers go to the base. HorizontalAlignmentCollection.UpdateAlignments supplies
        /// its ProjectPointer and each result of scadSDK_cogoHorizontalByIndex.
        /// </summary>
        internal HorizontalAlignment(ALGproject* project, ALGalign* alignment) : base(project, alignment)
        {
        }
    }

    public unsafe partial class VerticalAlignment
    {
        /// <summary>
        /// VerticalAlignmentCollection passes its Project with each alignment fetched under the
        /// parent horizontal. This constructor therefore receives the project and the vertical's
        /// own pointer, not the parent horizontal.
        /// </summary>
        internal VerticalAlignment(ALGproject* project, ALGalign* alignment) : base(project, alignment)
        {
        }
    }

    public partial class Turnouts
    {
        /// <summary>
        /// Built by TurnoutsCollection from its ProjectPointer and each pointer from
        /// scadSDK_cogoTurnoutByIndex.
        /// </summary>
        internal unsafe Turnouts(ALGproject* project, ALGalign* alignment) : base(project, alignment)
        {
        }
    }

    /// <summary>A straight element of a horizontal alignment.</summary>
    public class HorizontalLine : HorizontalElement
    {
        /// <summary>
        /// A line needs only its element pointer; HorizontalCircle also takes the alignment so it
        /// can read its chord definition.
        /// </summary>
        internal unsafe HorizontalLine(ALGele* pointer) : base(pointer)
        {
        }
    }

    public partial class HorizontalCircle
    {
        internal unsafe HorizontalCircle(ALGele* pointer, ALGalign* alignment) : base(pointer)
        {
            // Read once here, so ChordDefinition keeps the value the engine reported when this
            // wrapper was built.
            ChordDefinition = Module1.scadSDK_cogoCircleChordDefinition(pointer, alignment);
        }
    }

    public partial class HorizontalSpiral
    {
        internal unsafe HorizontalSpiral(ALGele* pointer) : base(pointer)
        {
        }
    }

    /// <summary>A straight (constant grade) element of a vertical alignment.</summary>
    public class VerticalLine : VerticalElement
    {
        internal unsafe VerticalLine(ALGele* pointer) : base(pointer)
        {
        }
    }

    /// <summary>A spiral element of a vertical alignment.</summary>
    public class VerticalSpiral : VerticalElement
    {
        internal unsafe VerticalSpiral(ALGele* pointer) : base(pointer)
        {
        }
    }

    public partial class VerticalCircle
    {
        internal unsafe VerticalCircle(ALGele* pointer) : base(pointer)
        {
        }
    }

    public partial class VerticalParabola
    {
        internal unsafe VerticalParabola(ALGele* pointer) : base(pointer)
        {
        }
    }

    public unsafe partial class CurveSet
    {
        /// <summary>The first element of the curve set.</summary>
        public AlignmentElement First
        {
            // Each read calls native code and builds a new wrapper through
            // AlignmentElement.Create, so two reads of First give two distinct objects. Here false
            // picks the first element; Last passes true.
            get { return AlignmentElement.Create(Module1.scadSDK_cogoCurveSetElement(_Horizontal, _Index, false), _Horizontal); }
        }

        /// <summary>The last element of the curve set.</summary>
        public AlignmentElement Last
        {
            get { return AlignmentElement.Create(Module1.scadSDK_cogoCurveSetElement(_Horizontal, _Index, true), _Horizontal); }
        }
    }

    public unsafe partial class StationEquationCollection
    {
        internal StationEquationCollection(ALGalign* horizontalAlignment)
        {
            HorizontalAlignment = horizontalAlignment;
            // The same alignment pointer serves as both the horizontal alignment and the equation
            // buffer.
            EquationBuffer = horizontalAlignment;
        }
    }

    public partial class CogoPointBuffer
    {
        internal unsafe CogoPointBuffer(ALGproject* project)
        {
            ProjectPointer = project;
            // Fetched once from the project; the buffer keeps this pointer rather than asking the
            // engine again.
            Alignment = Module1.scadSDK_cogoPointBufferAlignment(project);
        }
    }

    public partial class CantAlignmentCollection
    {
        private unsafe void UpdateCollection()
        {
            // Clearing first drops the wrappers from any earlier scan, so the list mirrors the
            // engine as it is now. The count is read once; with a count of 0 or below the loop
            // never runs and the list stays empty.
            Alignments.Clear();
            int count = CsMcdSSSDK.scadSDK_cogoCountNumberOfCantAlignments(Alignment);
            for (int i = 0; i < count; i++)
                Alignments.Add(new CantAlignment(Alignment, Module1.scadSDK_cogoCantAlignmentByIndex(Alignment, i)));
        }
    }

    public partial class HorizontalAlignmentCollection
    {
        private unsafe void UpdateAlignments()
        {
            Alignments.Clear();
            // The count comes from InRoadsSDKPort, while each alignment comes from Module1; both
            // are keyed by the same ProjectPointer.
            int count = InRoadsSDKPort.scadSDK_cogoCountNumberOfHorizontals(ProjectPointer);
            for (int i = 0; i < count; i++)
                Alignments.Add(new HorizontalAlignment(ProjectPointer, Module1.scadSDK_cogoHorizontalByIndex(ProjectPointer, i)));
        }
    }

    public unsafe partial class VerticalAlignmentCollection
    {
        private void UpdateAlignments()
        {
            Alignments.Clear();
            // Verticals are counted and fetched under ParentHorizontalAlignment but wrapped with
            // Project.
            int count = Module1.scadSDK_cogoCountNumberOfVerticals(ParentHorizontalAlignment);
            for (int i = 0; i < count; i++)
                Alignments.Add(new VerticalAlignment(Project, Module1.scadSDK_cogoVerticalByIndex(ParentHorizontalAlignment, i)));
        }
    }

    public partial class TurnoutsCollection
    {
        private unsafe void UpdateTurnouts()
        {
            Alignments.Clear();
            // The same clear-and-refill as the other collections, with InRoadsSDKPort giving the
            // count.
            int count = InRoadsSDKPort.scadSDK_cogoCountNumberOfTurnouts(ProjectPointer);
            for (int i = 0; i < count; i++)
                Alignments.Add(new Turnouts(ProjectPointer, Module1.scadSDK_cogoTurnoutByIndex(ProjectPointer, i)));
        }
    }
}

namespace Bentley.InRoads.Sdk.Dtm
{
    public partial class SurfaceCollection
    {
        private unsafe void UpdateSurfaces()
        {
            Surfaces.Clear();
            // Surfaces are indexed engine-wide, with no project or alignment argument.
            int count = Module1.scadSDK_dtmCountNumberOfSurfaces();
            for (int i = 0; i < count; i++)
                Surfaces.Add(new Surface(Module1.scadSDK_dtmSurfaceByIndex(i)));
        }
    }

    public unsafe partial class FeatureCollection
    {
        private void Update()
        {
            Features.Clear();
            // Each feature is wrapped with the surface pointer it came from.
            int count = Module1.scadSDK_ftrCountFeatures(SurfacePointer);
            for (int i = 0; i < count; i++)
                Features.Add(new Feature(Module1.scadSDK_ftrFeatureByIndex(SurfacePointer, i), SurfacePointer));
        }
    }

    public partial class SurfaceTotals
    {
        private unsafe int GetValue(int which)
        {
            // The which value is passed through unchanged, so its meaning rests entirely on the
            // native side.
            return Module1.scadSDK_dtmSurfaceTotal(SurfacePointer, which);
        }
    }

    public partial class TriangleCollection
    {
        private unsafe void Update()
        {
            // A new list replaces the old one instead of clearing it, so a list a caller already
            // holds keeps its earlier triangles.
            Triangles = new List<Triangle>();
            int count = Module1.scadSDK_dtmCountTriangles(SurfacePointer);
            for (int i = 0; i < count; i++)
                Triangles.Add(new Triangle(SurfacePointer, Module1.scadSDK_dtmTriangleByIndex(SurfacePointer, i)));
        }
    }

    public unsafe partial class Surface
    {
        /// <summary>The vertices of the triangle holding the point in plan (none when it lies off the surface).</summary>
        public List<Common.Point3d> FindTriangle(Common.Point3d location)
        {
            var vertices = new List<Common.Point3d>();
            var points = new DPoint3d[3];
            int count;
            // fixed pins the array, so its address stays put while native code writes the vertices
            // into it.
            fixed (DPoint3d* pointsP = points)
                count = Module1.scadSDK_dtmFindTriangle(SurfacePointer, location.X, location.Y, pointsP);
            // Bounding by both the returned count and 3 keeps reads inside the array. A count of 3
            // copies all three points, 5 still copies three, and 0 or a negative value copies
            // none, giving an empty list.
            for (int i = 0; i < count && i < 3; i++)
                vertices.Add(new Common.Point3d(points[i].x, points[i].y, points[i].z));
            return vertices;
        }
    }
}

namespace Bentley.InRoads.Sdk.CrossSection
{
    public partial class CrossSectionSetCollection
    {
        private void RescanCrossSectionSets()
        {
            // Only the count is refreshed; no set objects are built here.
            Count = Module1.scadSDK_xsectionCountSets();
        }
    }

    public partial class CrossSectionSet
    {
        internal CrossSectionSet(int setIndex)
        {
            SetIndex = setIndex;
            Count = Module1.scadSDK_xsectionCountSections(setIndex);
            // Count is read once here, so sections the engine adds or removes later are not
            // reflected. The index -1 sits one before index 0, so no section is current yet.
            CurrentSectionIndex = -1;
        }
    }

    public partial class CrossSectionSurfaceCollection
    {
        internal CrossSectionSurfaceCollection(int setIndex, int sectionIndex)
        {
            SetIndex = setIndex;
            SectionIndex = sectionIndex;
            Count = Module1.scadSDK_xsectionCountSurfaces(setIndex, sectionIndex);
            // As with sets, Count is fixed at construction and the surface index starts one before
            // 0.
            CurrentSurfaceIndex = -1;
        }
    }

    public partial class CrossSectionSurface
    {
        internal CrossSectionSurface(int setIndex, int sectionIndex, int surfaceIndex)
        {
            SetIndex = setIndex;
            SectionIndex = sectionIndex;
            SurfaceIndex = surfaceIndex;
            Count = Module1.scadSDK_xsectionCountCoordinates(setIndex, sectionIndex, surfaceIndex);
            // The three indexes are stored in set, section, surface order, the same order the
            // native count takes them.
            CurrentCoordinateIndex = -1;
        }
    }
}

namespace Bentley.InRoads.Sdk.Profile
{
    public partial class ProfileSetCollection
    {
        private void RescanProfileSets()
        {
            // Only the count is refreshed, as for cross-section sets.
            Count = Module1.scadSDK_profileCountSets();
        }
    }

    public partial class ProfileSet
    {
        internal ProfileSet(int setIndex)
        {
            SetIndex = setIndex;
            Count = Module1.scadSDK_profileCountProfiles(setIndex);
            // Count is fixed at construction, and the profile index starts at -1, one before the
            // first profile.
            CurrentProfileIndex = -1;
        }
    }

    public partial class ProfileSurface
    {
        internal ProfileSurface(int setIndex, int profileIndex, int surfaceIndex)
        {
            SetIndex = setIndex;
            ProfileIndex = profileIndex;
            SurfaceIndex = surfaceIndex;
            Count = Module1.scadSDK_profileCountCoordinates(setIndex, profileIndex, surfaceIndex);
            // The coordinate count is read once for this set, profile and surface, and the cursor
            // starts at -1.
            CurrentCoordinateIndex = -1;
        }
    }
}

namespace Bentley.InRoads.Sdk.Profile
{
    public partial class ProfileSurfaceCollection
    {
        internal ProfileSurfaceCollection(int setIndex, int profileIndex)
        {
            SetIndex = setIndex;
            ProfileIndex = profileIndex;
            Count = Module1.scadSDK_profileCountSurfaces(setIndex, profileIndex);
            // Surfaces are counted per set and profile, and the surface index starts one before 0.
            CurrentSurfaceIndex = -1;
        }
    }
}
