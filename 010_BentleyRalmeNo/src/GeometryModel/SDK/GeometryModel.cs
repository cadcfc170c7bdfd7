/*
 * Defines the managed side of a geometry model. It has plain data holders used as input when
 * building alignments from PI points and when describing curve widening. It has an abstract
 * GeometricModel whose public Create methods each forward to a protected virtual hook. It also has
 * a set of abstract wrappers over native model entities, each built by casting a native pointer
 * and passing it to its base constructor. Native collections are walked by internal enumerator
 * classes that hold a collection pointer, advance it with Module1.aus, rewind it with Module1.aur,
 * and run their own cleanup call in Dispose, while each Adaptor subclass only passes its
 * collection pointer to such an enumerator.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Windows;
using System.Xml.Serialization;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn.DataAccessNET;
using Bentley.RalmeNo.SDK;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.Objects;
using Bentley.Civil.RoadwayDesigner.Interface;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model.DataAccess;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Annotation;
namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// Describes how a transition is defined on one side of a horizontal PI, with Method, Value and
	/// Radius as public mutable fields. Every constructor first sets all three to None, 0 and 0,
	/// then copies in whichever arguments it takes. The two-argument form therefore leaves Radius
	/// at 0, and the parameterless form leaves all three at those starting values. Example: new
	/// TransitionDefinitionInfo(m, 60) gives Method m, Value 60 and Radius 0.
	/// </summary>
	public class TransitionDefinitionInfo{public TransitionDefinitionMethod Method;
		public Double Value;
		public Double Radius;
		public TransitionDefinitionInfo(TransitionDefinitionMethod method,Double value,Double radius){Method=TransitionDefinitionMethod.None;Value=0;Radius=0;Method=method;Value=value;Radius=radius;}
		public TransitionDefinitionInfo(TransitionDefinitionMethod method,Double value){Method=TransitionDefinitionMethod.None;Value=0;Radius=0;Method=method;Value=value;}
		public TransitionDefinitionInfo(){Method=TransitionDefinitionMethod.None;Value=0;Radius=0;}
		};
	/// <summary>
	/// One point of intersection as consumed by CreateByPIs: a location, a curve radius, and the
	/// transition definitions on the back and ahead sides. All fields are public and can be
	/// reassigned after construction.
	/// </summary>
	public class HorizontalPIPoint{public DPoint3d Point;
		public Double Radius;
		public TransitionDefinitionInfo BackTransitionDefinition;
		public TransitionDefinitionInfo AheadTransitionDefinition;
		/// <summary>
		/// Both transition definitions must be non-null; if either is null, no field is assigned
		/// and a plain Exception with the message HorizontalPIPoint is thrown. Point and radius are
		/// stored without any check, so a zero or negative radius passes through unchanged.
		/// Example: a new TransitionDefinitionInfo() for back and null for ahead throws before
		/// anything is stored.
		/// </summary>
		public HorizontalPIPoint(DPoint3d point,Double radius,TransitionDefinitionInfo backTD,TransitionDefinitionInfo aheadTD){if(((backTD!=null)&&(aheadTD!=null))){Point=point;Radius=radius;BackTransitionDefinition=backTD;AheadTransitionDefinition=aheadTD;}else{throw new Exception("HorizontalPIPoint");}}};
	/// <summary>
	/// Settings for widening along a curve between two distances for one named point. The name and
	/// both distances are fixed by the constructor and exposed read-only. The remaining settings
	/// start at their type defaults (false, null, 0 and the enum's zero value) until a setter
	/// assigns them.
	/// </summary>
	public class CurveWideningParameter{
		Double mStartDistanceAlong;
		Double mEndDistanceAlong;
		System.Boolean mEnabled;
		String mDescription;
		String mPointName;
		System.Boolean mUseSpiralLengthForTransition;
		CurveWideningOverlap mOverlap;
		int mPriority;
		String mWideningTableFileName;
		/// <summary>
		/// Distances are stored exactly as passed, with no ordering or range check, so
		/// StartDistance ends up greater than EndDistance if the caller supplies them that way
		/// round.
		/// </summary>
		public CurveWideningParameter(String pointName,Double startDistance,Double endDistance){mPointName=pointName;mStartDistanceAlong=startDistance;mEndDistanceAlong=endDistance;}
		public System.Double StartDistance{get{return mStartDistanceAlong;}}
		public System.Double EndDistance{get{return mEndDistanceAlong;}}
		/// <summary>
		/// Defaults to false, so a parameter built by the constructor alone starts out disabled.
		/// </summary>
		public System.Boolean Enabled{get{return mEnabled;}set{mEnabled=value;}}
		public System.String Description{get{return mDescription;}set{mDescription=value;}}
		public System.String PointName{get{return mPointName;}}
		public System.Boolean UseSpiralLengthForTransition{get{return mUseSpiralLengthForTransition;}set{mUseSpiralLengthForTransition=value;}}
		public CurveWideningOverlap Overlap{get{return mOverlap;}set{mOverlap=value;}}
		public System.Int32 Priority{get{return mPriority;}set{mPriority=value;}}
		/// <summary>
		/// Only the file name string is kept; nothing in this class opens or reads the named file.
		/// </summary>
		public System.String WideningTableFileName{get{return mWideningTableFileName;}set{mWideningTableFileName=value;}}};
	public abstract partial class GeometricModel:ModelEntity
	{protected unsafe GeometricModel(Bentley.Cif.GeometryModel.SDK.GeometricModel* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		/// <summary>
		/// Each get builds a new AlignmentCollection around a Generator delegate bound to this
		/// model's _GetAlignments, so the collection holds a reference to this model. Two reads
		/// return two distinct collection objects.
		/// </summary>
		public unsafe System.Collections.Generic.IEnumerable<Alignment> Alignments
			{
				get
					{
						return new AlignmentCollection(new AlignmentCollection.Generator(this._GetAlignments));
					}
				}
		/// <summary>
		/// Built the same way as Alignments but with the delegate bound to _GetNamedAlignments; the
		/// two properties differ only in the member the delegate targets.
		/// </summary>
		public unsafe System.Collections.Generic.IEnumerable<Alignment> NamedAlignments
			{
				get
					{
						return new AlignmentCollection(new AlignmentCollection.Generator(this._GetNamedAlignments));
					}
				}
		/// <summary>
		/// Builds a CantCollection in the same pattern, with its Generator bound to _GetCants.
		/// </summary>
		public unsafe System.Collections.Generic.IEnumerable<Cant> Cants
			{
				get
					{
						return new CantCollection(new CantCollection.Generator(this._GetCants));
					}
				}
		/// <summary>
		/// Every base implementation of these protected hooks returns null, so the matching public
		/// Create method returns null unless a subclass overrides the hook. Any validation, and any
		/// handling of null or empty input, belongs to the override.
		/// </summary>
		protected virtual Alignment _CreateAlignmentByCurveVector(CurveVector curves)
			{
				return null;
			}
		protected virtual Alignment _CreateAlignmentByLinearElements(IEnumerable<LinearElement> elements)
			{
				return null;
			}
		protected virtual Alignment _CreateAlignmentByLinearElement(LinearElement element,bool createRuledAlignment)
			{
				return null;
			}
		protected virtual Alignment _CreateAlignmentByAlignments(IEnumerable<Alignment> elements)
			{
				return null;
			}
		protected virtual CorridorSurface _CreateCorridorSurface(MeshElement mesh)
			{
				return null;
			}
		protected virtual LinearEntity2dInSection _CreateLinearEntity2dInSection(LinearElement geometry)
			{
				return null;
			}
		protected virtual TerrainSurface _CreateTerrainSurface(DTM dtm)
			{
				return null;
			}
		/// <summary>
		/// The three _CreateCivilCellElement overloads differ only in how the external alignments
		/// arrive. One takes alignments each paired with a bool plus optional alignments and
		/// corridors, one takes the pairs alone, and one takes a bare alignment list.
		/// </summary>
		protected virtual CivilCell _CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<KeyValuePair<Alignment,bool> > externalElementsAndReverse,IEnumerable<Alignment> optionalExternalElements,IEnumerable<Corridor> corridors)
			{
				return null;
			}
		protected virtual CivilCell _CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<KeyValuePair<Alignment,bool> > externalElementsAndReverse)
			{
				return null;
			}
		protected virtual CivilCell _CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<Alignment> externalElements)
			{
				return null;
			}
		/// <summary>
		/// Returns a single section, whereas the two hooks further down with a similar name return
		/// sequences. Each hook is separate, so overriding one leaves the others returning null.
		/// </summary>
		protected virtual SuperElevationSection _CreateSingleSuperElevationSection(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return null;
			}
		protected virtual SuperElevationTransition _CreateSuperElevationTransition(Double distance,Double slope,PivotEdgeType startPivotType,SuperElevationTransitionType startTransitionType,RDSuperPointType rDSuperPointType,Double nonLinearCurveLength,SuperElevation superElevation)
			{
				return null;
			}
		protected virtual SuperElevation _CreateSuperElevation(SuperElevationType superElevationType,String name,Side side,Double insideEdgeOffset,Double width,Double slope,Double startDistance,Double endDistance,SuperElevationSection superElevationSection)
			{
				return null;
			}
		protected virtual IEnumerable<SuperElevationSection> _CreateSuperElevationSection(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return null;
			}
		protected virtual IEnumerable<SuperElevationSection> _CreateSuperElevationSections(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return null;
			}
		/// <summary>
		/// Receives HorizontalPIPoint values, whose constructor has already rejected null
		/// transition definitions at construction time.
		/// </summary>
		protected virtual Alignment _CreateByPIs(IEnumerable<HorizontalPIPoint> hPiPoints)
			{
				return null;
			}
		protected virtual Profile _CreateProfileByProfileElement(Element element)
			{
				return null;
			}
		protected virtual LinearEntity3d _CreateLinearEntity3dByLinearElement(LinearElement element)
			{
				return null;
			}
		protected virtual PointEntity2d _CreatePointEntity2dByDPoint3d(DPoint3d dpoint3d)
			{
				return null;
			}
		protected virtual PointEntity2dInPlan _CreatePointEntity2dInPlanByDPoint3d(DPoint3d dpoint3d)
			{
				return null;
			}
		/// <summary>
		/// Returns the pointer held in the base class's m_native, cast to the geometric model type.
		/// Only the pointer is reinterpreted, so the result refers to the same native object this
		/// wrapper wraps.
		/// </summary>
		public unsafe Bentley.Cif.GeometryModel.SDK.GeometricModel* GetNativeP(){Bentley.Cif.GeometryModel.SDK.GeometricModel* p=(Bentley.Cif.GeometryModel.SDK.GeometricModel*)m_native;return p;}
		/// <summary>
		/// Each public entry point from here down forwards its arguments unchanged to the hook
		/// whose name adds a leading underscore. It adds no checks, so results, nulls and
		/// exceptions come entirely from whatever override is in place.
		/// </summary>
		public unsafe Alignment CreateAlignmentByCurveVector(CurveVector curves)
			{
				return this._CreateAlignmentByCurveVector(curves);
			}
		public unsafe Alignment CreateAlignmentByLinearElements(IEnumerable<LinearElement> elements)
			{
				return this._CreateAlignmentByLinearElements(elements);
			}
		public unsafe Alignment CreateAlignmentByLinearElement(LinearElement element,bool createRuledAlignment)
			{
				return this._CreateAlignmentByLinearElement(element,createRuledAlignment);
			}
		public unsafe Alignment CreateAlignmentByAlignments(IEnumerable<Alignment> elements)
			{
				return this._CreateAlignmentByAlignments(elements);
			}
		public unsafe Alignment CreateByPIs(IEnumerable<HorizontalPIPoint> hPiPoints)
			{
				return this._CreateByPIs(hPiPoints);
			}
		public unsafe Profile CreateProfileByProfileElement(Element element)
			{
				return this._CreateProfileByProfileElement(element);
			}
		public unsafe LinearEntity3d CreateLinearEntity3dByLinearElement(LinearElement element)
			{
				return this._CreateLinearEntity3dByLinearElement(element);
			}
		public unsafe PointEntity2d CreatePointEntity2dByDPoint3d(DPoint3d dpoint3d)
			{
				return this._CreatePointEntity2dByDPoint3d(dpoint3d);
			}
		public unsafe PointEntity2dInPlan CreatePointEntity2dInPlanByDPoint3d(DPoint3d dpoint3d)
			{
				return this._CreatePointEntity2dInPlanByDPoint3d(dpoint3d);
			}
		/// <summary>
		/// Overload resolution chooses among the three CreateCivilCellElement forms by argument
		/// types. A sequence of KeyValuePair of Alignment and bool selects one of the first two,
		/// and a plain Alignment sequence selects the third.
		/// </summary>
		public unsafe CivilCell CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<KeyValuePair<Alignment,bool> > externalElementsAndReverse,IEnumerable<Alignment> optionalExternalElements,IEnumerable<Corridor> corridors)
			{
				return this._CreateCivilCellElement(sourceStr,externalElementsAndReverse,optionalExternalElements,corridors);
			}
		public unsafe CivilCell CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<KeyValuePair<Alignment,bool> > externalElementsAndReverse)
			{
				return this._CreateCivilCellElement(sourceStr,externalElementsAndReverse);
			}
		public unsafe CivilCell CreateCivilCellElement(CivilCellInfo sourceStr,IEnumerable<Alignment> externalElements)
			{
				return this._CreateCivilCellElement(sourceStr,externalElements);
			}
		public unsafe SuperElevationSection CreateSingleSuperElevationSection(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return this._CreateSingleSuperElevationSection(Name,startDistance,endDistance,alignment);
			}
		/// <summary>
		/// CreateSuperElevationSection and CreateSuperElevationSections share a signature but map
		/// to different hooks, so a subclass must override the one its callers actually use.
		/// </summary>
		public unsafe IEnumerable<SuperElevationSection> CreateSuperElevationSection(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return this._CreateSuperElevationSection(Name,startDistance,endDistance,alignment);
			}
		public unsafe IEnumerable<SuperElevationSection> CreateSuperElevationSections(String Name,Double startDistance,Double endDistance,Alignment alignment)
			{
				return this._CreateSuperElevationSections(Name,startDistance,endDistance,alignment);
			}
		/// <summary>
		/// Arguments are passed positionally in the hook's parameter order. Several are Double
		/// (distance, slope, nonLinearCurveLength), so reordering one signature without the other
		/// would compile but silently swap values.
		/// </summary>
		public unsafe SuperElevationTransition CreateSuperElevationTransition(Double distance,Double slope,PivotEdgeType startPivotType,SuperElevationTransitionType startTransitionType,RDSuperPointType rDSuperPointType,Double nonLinearCurveLength,SuperElevation superElevation)
			{
				return this._CreateSuperElevationTransition(distance,slope,startPivotType,startTransitionType,rDSuperPointType,nonLinearCurveLength,superElevation);
			}
		/// <summary>
		/// As with the transition, five Double parameters sit side by side here, and the order must
		/// match the hook exactly for each value to land in the right place.
		/// </summary>
		public unsafe SuperElevation CreateSuperElevation(SuperElevationType superElevationType,String name,Side side,Double insideEdgeOffset,Double width,Double slope,Double startDistance,Double endDistance,SuperElevationSection superElevationSection)
			{
				return this._CreateSuperElevation(superElevationType,name,side,insideEdgeOffset,width,slope,startDistance,endDistance,superElevationSection);
			}
		public unsafe CorridorSurface CreateCorridorSurface(MeshElement mesh)
			{
				return this._CreateCorridorSurface(mesh);
			}
		public unsafe LinearEntity2dInSection CreateLinearEntity2dInSection(LinearElement geometry)
			{
				return this._CreateLinearEntity2dInSection(geometry);
			}
		public unsafe TerrainSurface CreateTerrainSurface(DTM dtm)
			{
				return this._CreateTerrainSurface(dtm);
			}
		};
	/// <summary>
	/// Abstract wrapper over a native cross-section named boundary. Its internal constructor
	/// upcasts the native pointer to the named-boundary base type, so only code in this assembly
	/// can create one.
	/// </summary>
	public abstract class XSectionNamedBoundary:CifNamedBoundary
	{internal unsafe XSectionNamedBoundary(Bentley.Cif.GeometryModel.SDK.XSectionNamedBoundary* native):base((Bentley.Cif.GeometryModel.SDK.CifNamedBoundary*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class XSectionNamedBoundaryEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cr* m_col;
		/// <summary>
		/// Rewinds the native collection through Module1.aur when a collection pointer is held, and
		/// does nothing when the pointer is null. GC.KeepAlive(this) keeps this enumerator
		/// reachable until the native call has returned.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cr* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Advances the native collection with Module1.aus and returns its answer, marshalled as a
		/// one-byte boolean. With a null collection pointer it returns false at once, so
		/// enumerating yields no items.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cr* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmp only when disposing is true; a call with false does nothing in this class.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmp();}}
		/// <summary>
		/// Runs cleanup with disposing set to true, then tells the runtime not to call this
		/// object's finalizer.
		/// </summary>
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{public abstract class ProfileNamedBoundary:CifNamedBoundary
	{internal unsafe ProfileNamedBoundary(Bentley.Cif.GeometryModel.SDK.ProfileNamedBoundary* native):base((Bentley.Cif.GeometryModel.SDK.CifNamedBoundary*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class ProfileNamedBoundaryEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cs* m_col;
		/// <summary>
		/// Same rewind rule for the profile boundary collection: a null pointer makes this a no-op.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cs* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Returns false straight away on a null pointer; otherwise the result of Module1.aus
		/// decides whether another profile boundary is available.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cs* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// The disposing path calls cmq; the non-disposing path has no work.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmq();}}
		/// <summary>
		/// Disposes with true and suppresses finalization, so the cleanup call runs at most through
		/// this route for explicit disposal.
		/// </summary>
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{public abstract class PlanNamedBoundary:CifNamedBoundary
	{internal unsafe PlanNamedBoundary(Bentley.Cif.GeometryModel.SDK.PlanNamedBoundary* native):base((Bentley.Cif.GeometryModel.SDK.CifNamedBoundary*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class PlanNamedBoundaryEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.ct* m_col;
		/// <summary>
		/// Rewinds the plan boundary collection through the same Module1.aur call used by the other
		/// enumerators.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.ct* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Yields nothing when no collection pointer is held; otherwise it advances through
		/// Module1.aus.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.ct* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Cleanup here goes through beltalor when disposing is true.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){beltalor();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{public abstract class AnnotationDefinition:ModelEntity
	{internal unsafe AnnotationDefinition(Bentley.Cif.GeometryModel.SDK.AnnotationDefinition* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class AnnotationDefinitionEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cu* m_col;
		/// <summary>
		/// Rewinds the annotation definition collection when one is attached.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cu* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Advances the annotation definition collection; GC.KeepAlive(this) follows the native
		/// call on both paths.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cu* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cms only on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cms();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{internal class AnnotationDefinitionAdaptor:Bentley.RalmeNo.SDK.AnnotationDefinitionEnumerator
	{public unsafe AnnotationDefinitionAdaptor(Bentley.Cif.SDK.cu* col):base(col)
			{
				}
		};
	/// <summary>
	/// Named base for presentations. The linear and point presentation wrappers below derive from
	/// it and pass their native pointers up as GeometryPresentation pointers.
	/// </summary>
	public abstract class GeometryPresentation:NamedModelEntity
	{internal unsafe GeometryPresentation(Bentley.Cif.GeometryModel.SDK.GeometryPresentation* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class GeometryPresentationEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cv* m_col;
		/// <summary>
		/// Null pointer means no rewind; otherwise Module1.aur is called on the presentation
		/// collection.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cv* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Returns the native advance result for presentations, or false when the pointer is null.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cv* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmt on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmt();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{internal class GeometryPresentationAdaptor:Bentley.RalmeNo.SDK.GeometryPresentationEnumerator
	{public unsafe GeometryPresentationAdaptor(Bentley.Cif.SDK.cv* col):base(col)
			{
				}
		};
	/// <summary>
	/// Adds no members of its own; it exists so linear presentations have their own type while
	/// sharing the GeometryPresentation base.
	/// </summary>
	public abstract class LinearGeometryPresentation:GeometryPresentation
	{internal unsafe LinearGeometryPresentation(Bentley.Cif.GeometryModel.SDK.LinearGeometryPresentation* native):base((Bentley.Cif.GeometryModel.SDK.GeometryPresentation*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class PointGeometryPresentationEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cw* m_col;
		/// <summary>
		/// Rewinds the point presentation collection when present.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cw* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// False on a null pointer; otherwise the result comes from Module1.aus.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cw* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmu on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmu();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{public abstract class PointGeometryPresentation:GeometryPresentation
	{internal unsafe PointGeometryPresentation(Bentley.Cif.GeometryModel.SDK.PointGeometryPresentation* native):base((Bentley.Cif.GeometryModel.SDK.GeometryPresentation*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class ApplicationObjectSettingsEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cx* m_col;
		/// <summary>
		/// Rewinds the application object settings collection when a pointer is held.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cx* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Advances the settings collection; a null pointer ends enumeration immediately.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cx* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmv on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmv();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{public abstract class ApplicationObjectSettings:ModelEntity
	{internal unsafe ApplicationObjectSettings(Bentley.Cif.GeometryModel.SDK.ApplicationObjectSettings* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class ApplicationObjectSettingsAdaptorEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cy* m_col;
		/// <summary>
		/// Same null-guarded rewind for the collection used by ApplicationObjectSettingsAdaptor.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cy* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Returns false without a native call when no collection is attached.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cy* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmw on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmw();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{internal class ApplicationObjectSettingsAdaptor:Bentley.RalmeNo.SDK.ApplicationObjectSettingsAdaptorEnumerator
	{public unsafe ApplicationObjectSettingsAdaptor(Bentley.Cif.SDK.cy* col):base(col)
			{
				}
		};
	/// <summary>
	/// Wrapper over a native feature definition. Its checked state is read from the native object
	/// on every access and is not cached here.
	/// </summary>
	public abstract class FeatureDefinition:NamedModelEntity
	{internal unsafe FeatureDefinition(Bentley.Cif.GeometryModel.SDK.FeatureDefinition* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		/// <summary>
		/// Kept only as an obsolete alias that returns IsCheckedOn, so the two always report the
		/// same value.
		/// </summary>
		[System.Obsolete("Replaced by IsCheckedOn, which has increased transparency with Unmanaged SDK")]
		public System.Boolean IsVisible
			{
				[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]get
					{
						return IsCheckedOn;
					}
				}
		/// <summary>
		/// Each read calls Module1.bjv on the native pointer, so the value reflects the native
		/// state at that moment. GC.KeepAlive(this) keeps the wrapper reachable until the call
		/// returns.
		/// </summary>
		public unsafe System.Boolean IsCheckedOn
			{
				[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]get
					{System.Boolean r=Module1.bjv((Bentley.Cif.GeometryModel.SDK.FeatureDefinition*)m_native);GC.KeepAlive(this);return r;}
				}
		/// <summary>
		/// Public static fields shared by every FeatureDefinition. Any code can reassign them,
		/// which changes the value seen by all readers.
		/// </summary>
		public static string SCHEMANAME;
		public static string CLASSNAME;
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class FeatureDefinitionEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.cz* m_col;
		/// <summary>
		/// Rewinds the feature definition collection when a pointer is held.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.cz* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Advances the feature definition collection, or returns false when none is attached.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.cz* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmx on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmx();}}
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{internal class FeatureDefinitionAdaptor:Bentley.RalmeNo.SDK.FeatureDefinitionEnumerator
	{public unsafe FeatureDefinitionAdaptor(Bentley.Cif.SDK.cz* col):base(col)
			{
				}
		};
	/// <summary>
	/// Wrapper over a native annotation group; its only property is read through the native
	/// pointer.
	/// </summary>
	public abstract class AnnotationGroup:NamedModelEntity
	{internal unsafe AnnotationGroup(Bentley.Cif.GeometryModel.SDK.AnnotationGroup* native):base((Bentley.Cif.SDK.ConsensusItem*)native)
			{
				}
		/// <summary>
		/// Read from the native object through Module1.ayc on every get, with GC.KeepAlive(this)
		/// after the call; nothing is cached.
		/// </summary>
		public unsafe Bentley.RalmeNo.Dgn.CifNamedBoundaryType NamedBoundaryTargetType
			{
				get
					{Bentley.RalmeNo.Dgn.CifNamedBoundaryType r=Module1.ayc((Bentley.Cif.GeometryModel.SDK.AnnotationGroup*)m_native);GC.KeepAlive(this);return r;}
				}
		};
}namespace Bentley.RalmeNo.SDK
{internal abstract partial class AnnotationGroupEnumerator:System.IDisposable
	{private unsafe Bentley.Cif.SDK.da* m_col;
		/// <summary>
		/// Rewinds the annotation group collection when one is attached.
		/// </summary>
		internal unsafe void Reset(){Bentley.Cif.SDK.da* p=m_col;if(p!=null){Module1.aur((Bentley.Cif.SDK.ObjectCollectionBase*)p);}GC.KeepAlive(this);}
		/// <summary>
		/// Advances the annotation group collection; without a pointer it reports no further items.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]internal unsafe System.Boolean MoveNext(){Bentley.Cif.SDK.da* p=m_col;if(p!=null){System.Boolean r=Module1.aus((Bentley.Cif.SDK.ObjectCollectionBase*)p);GC.KeepAlive(this);return r;}GC.KeepAlive(this);return false;}
		/// <summary>
		/// Calls cmy on the disposing path.
		/// </summary>
		protected virtual void Dispose([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]System.Boolean disposing){if(disposing){cmy();}}
		/// <summary>
		/// Disposes with true and suppresses finalization, matching every other enumerator here.
		/// </summary>
		public void Dispose(){Dispose(true);System.GC.SuppressFinalize(this);}}}
namespace Bentley.RalmeNo.GeometryModel.SDK
{internal class AnnotationGroupAdaptor:Bentley.RalmeNo.SDK.AnnotationGroupEnumerator
	{public unsafe AnnotationGroupAdaptor(Bentley.Cif.SDK.da* col):base(col)
			{
				}
		};
}
