/*
 * Defines the abstract contract that RDManager forwards to and that plug-in implementations fill
 * in: RoadwayDesigner itself, plus the abstract CrossSection, ActiveCorridor, OverlayVertAdj and
 * TemplatePointData objects that its members hand out. ActiveCorridor.Evaluate takes an
 * IRoadwayDesignerCallbacks, whose SendFeature and SendSurfaceFeature carry the concrete
 * TemplatePropertiesLinear3D and TemplatePropertiesMesh flag holders. The two delegate wrappers
 * let a caller supply plain delegates instead of implementing the callback interfaces.
 * RDLoaderAttribute is the type that RDManager.Instance passes to the plug-in manager.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;

using Bentley.RalmeNo;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;


namespace Bentley.Civil.RoadwayDesigner
{
	#region CrossSectionDisplay Enum

	/// <summary>
	/// Values run Open = 0, First = 1, Next = 2, Previous = 3, Last = 4 and ResetView = 5.
	/// DisplayCrossectioninView takes one of them, so inserting a member shifts every later number.
	/// </summary>
	public enum CrossSectionDisplay
	{
		Open = 0,
		First,
		Next,
		Previous,
		Last,
		ResetView
	}

	#endregion CrossSectionDisplay Enum

	#region CrossSection Class

	/// <summary>
	/// Returned by RoadwayDesigner.CurrentCrossSection, which RDManager yields as null when no
	/// implementation is registered.
	/// </summary>
	public abstract class CrossSection
	{
		#region Properties

		public abstract double BackboneWidth { get; set; }
		public abstract int FixedBackboneSize { get; set; }
		public abstract int DisplayNullPoints { get; set; }
		public abstract int DisplayCutFillGraphics { get; set; }
		public abstract int DisplayCutFillValues { get; set; }
		public abstract int DisplayNetVolumes { get; set; }
		public abstract double Station { get; set; }

		public abstract string CorridorObjectKey { get; set; }

		#endregion Properties

		#region Public Methods

		public abstract void DisplayInView ( int viewIndex );

		public abstract void GetViewParametersFromCorridorCrossSectionView ( int viewID );

		#endregion Public Methods
	}

	#endregion CrossSection Class

	#region OverlayVertAdj Class

	/// <summary>
	/// Reached through ActiveCorridor.OverlayVertAdj. Every property is abstract with get and set,
	/// so the implementation decides storage and any validation.
	/// </summary>
	public abstract class OverlayVertAdj
	{
		#region Properties

		public abstract double StartStation { get; set; }
		public abstract double StopStation { get; set; }
		public abstract double BackboneThickness { get; set; }
		public abstract string ThicknessLabel { get; set; }
		public abstract int OverlayOption { get; set; }
		public abstract double MinimumOverlay { get; set; }
		public abstract string OverlayLabel { get; set; }
		public abstract bool UseMaximumMilling { get; set; }
		public abstract double MaximumMilling { get; set; }
		public abstract string MillingLabel { get; set; }
		public abstract string LeftRangeName { get; set; }
		public abstract string RightRangeName { get; set; }
		public abstract int ExistingGroundRangeType { get; set; }
		public abstract string LeftLinearGeometry { get; set; }
		public abstract string RightLinearGeometry { get; set; }
		public abstract string LeftGeometryAspect { get; set; }
		public abstract string RightGeometryAspect { get; set; }
		public abstract double LeftOffset { get; set; }
		public abstract double RightOffset { get; set; }
		public abstract int SolutionOption { get; set; }
		public abstract double MaxVertDiff { get; set; }

		#endregion Properties
	}

	#endregion OverlayVertAdj Class

	#region ActiveCorridor Class

	/// <summary>
	/// Obtained from RoadwayDesigner.GetActiveCorridor. It holds no state of its own, so every
	/// property and method depends entirely on the implementation.
	/// </summary>
	public abstract class ActiveCorridor
	{
		#region Properties

		public abstract OverlayVertAdj OverlayVertAdj { get; }

		public abstract String Xml { get; }

		public abstract String Results { get; }

		public abstract String Name { get; }

		public abstract bool HasResults { get; }

		#endregion Properties

		#region Public Methods

		public abstract LinearElement GetOverlayAdjustedVertical ( ref double dTolerance );

		/// <summary>
		/// Besides the callbacks argument, its outputs come back through the four ref doubles, and
		/// C# requires each of those to be assigned before the call.
		/// </summary>
		public abstract void Evaluate ( double dStartStn, double dStopStn, IRoadwayDesignerCallbacks callbacks, bool bRebuildAll, bool bDiscontinuous, bool bBuildOutput, ref double dLeftOffset, ref double dRightOffset, ref double templateHeight, ref double lowestProfile );

		public abstract void LoadTemplateDropResults ( bool bForceReprocess );

		public abstract void Release ();

		public abstract void GetComponentQuantitiesMaterials ( StringCollection materials );

		/// <summary>
		/// The inner dictionaries are keyed by QuantityUnitType, so each one holds at most one Area
		/// value and one Volume value.
		/// </summary>
		public abstract string ShowComponentQuantitiesReport ( Dictionary<string, Dictionary<QuantityUnitType, double>> unitCosts );

		/// <summary>
		/// Returns everything through ref parameters, each of which must be assigned before the
		/// call.
		/// </summary>
		public abstract void GetComponentQuantitiesMaterialValues ( string material, ref bool bIsRemoval, ref double dArea, ref double dVolume, ref double dXSArea, ref double dXSLength, ref string strAreaUnits, ref string strVolumeUnits );

		public abstract int MapConstraints ();

		public abstract int GetOverlayLabels ();

		public abstract void GetMappedConstraint ( int index, ref string label, ref double value, ref string surface, ref int type );

		public abstract void GetOverlayParametricLabelByIndex ( int index, ref string label );

		public abstract void FreeConstraintsMap ();

		public abstract string EditEndConditionException ( string strXmlFragmentIn, string startDistance, string stopDistance );

		public abstract string ShowMillingReport ();

		public abstract void SetOverlayInfo ();

		public abstract void GetTopOfBackbonePointNames ( System.Collections.Generic.IList<string> pointNames );

		public abstract void SetActiveLinearPointCollection ( LinearPointCollection points );

		#endregion Public Methods
	}

	#endregion ActiveCorridor Class

	#region TemplatePointData Class

	/// <summary>
	/// Obtained from RoadwayDesigner.GetTemplatePointData. Name, xValue and yValue are read-only,
	/// and the two methods take the lookup inputs.
	/// </summary>
	public abstract class TemplatePointData
	{
		#region Properties

		public abstract string Name { get; }

		public abstract double xValue { get; }

		public abstract double yValue { get; }

		#endregion Properties

		#region Public Methods

		public abstract void GetTemplatePointDataFromCorridorCrossSectionView ( int viewID, double pointX, double pointY, bool bSuperPointsOnly );

		public abstract bool GetTemplatePointCoordinatesAtStation ( string corridorID, string pointName, double station );

		#endregion Public Methods
	}

	#endregion TemplatePointData Class

	#region OverheadLineStructureDelegateWrapper

	/// <summary>
	/// Matches IOverheadLineStructureCallbacks.SendStructureComponent argument for argument, so the
	/// wrapper below can pass each value straight through.
	/// </summary>
	public delegate void SendStructureComponentDelegate ( String name, String style, LinearElement linearElement, double thickness );

	/// <summary>
	/// Adapts one delegate to the callback interface, for callers that would rather pass a method
	/// than implement IOverheadLineStructureCallbacks.
	/// </summary>
	public class OverheadLineStructureDelegateWrapper : IOverheadLineStructureCallbacks
	{
		private SendStructureComponentDelegate m_sendStructureComponentDelegate;

		public OverheadLineStructureDelegateWrapper ( SendStructureComponentDelegate sendStructureComponent )
		{
			// Stored as given with no null check. A null delegate causes a NullReferenceException
			// on the first SendStructureComponent call, not here.
			m_sendStructureComponentDelegate = sendStructureComponent;
		}

		public void SendStructureComponent ( String name, String style, LinearElement linearElement, double radius )
		{
			// The delegate runs synchronously on the caller's thread, and any exception it throws
			// propagates to whoever invoked the callback.
			m_sendStructureComponentDelegate ( name, style, linearElement, radius );
		}
	}

	#endregion OverheadLineStructureDelegateWrapper

	#region RoadwayDesignerDelegateWrapper

	/// <summary>
	/// These two delegates mirror IRoadwayDesignerCallbacks member for member. Int32 and int are
	/// the same type.
	/// </summary>
	public delegate void SendFeatureDelegate ( String name, String style, LinearElement linearElement, Int32 type, TemplatePropertiesLinear3D templateProperties );
	public delegate void SendSurfaceFeatureDelegate ( String name, String style, String description, String startStation, String endStation, TemplatePropertiesMesh templateProperties, MeshElement surfaceDataHolder, Int32 type );

	/// <summary>
	/// Same adapter pattern for IRoadwayDesignerCallbacks: each interface method invokes its own
	/// stored delegate.
	/// </summary>
	public class RoadwayDesignerDelegateWrapper : IRoadwayDesignerCallbacks
	{
		private SendFeatureDelegate m_sendFeatureDelegate;
		private SendSurfaceFeatureDelegate m_sendSurfaceFeatureDelegate;

		public RoadwayDesignerDelegateWrapper ( SendFeatureDelegate sendFeature, SendSurfaceFeatureDelegate sendSurfaceFeature )
		{
			// Neither delegate is checked for null. A null one throws NullReferenceException only
			// when its own interface method is called, so the other method still works.
			m_sendFeatureDelegate = sendFeature;
			m_sendSurfaceFeatureDelegate = sendSurfaceFeature;
		}

		public void SendFeature ( String name, String style, LinearElement linearElement, Int32 type, TemplatePropertiesLinear3D templateProperties )
		{
			m_sendFeatureDelegate ( name, style, linearElement, type, templateProperties );
		}

		public void SendSurfaceFeature ( String name, String style, String description, String startStation, String endStation, TemplatePropertiesMesh templateProperties, MeshElement surfaceDataHolder, Int32 type )
		{
			m_sendSurfaceFeatureDelegate ( name, style, description, startStation, endStation, templateProperties, surfaceDataHolder, type );
		}
	}

	#endregion RoadwayDesignerDelegateWrapper

	#region Template Properties

	/// <summary>
	/// Flag set passed with each SendFeature call. The Booleans start false and AlternateSurface
	/// starts as an empty string.
	/// </summary>
	public class TemplatePropertiesLinear3D
	{
		#region Members

		private Boolean				m_TopMesh;
		private Boolean				m_BottomMesh;
		private Boolean				m_Superelevation;
		private Boolean				m_NullFeature;
		private Boolean				m_NameOverride;
		private String				m_AlternateSurface = String.Empty;
		/// <summary>
		/// Created in the constructor and never replaced. The Classifications setter and Copy
		/// refill this same list, so a reference obtained from the getter stays current.
		/// </summary>
		private List<String>		m_classifications;

		#endregion Members

		#region Constructors

		public TemplatePropertiesLinear3D ()
		{
			m_classifications = new List<String> ();
		}

		#endregion Constructors

		#region Public Functions

		/// <summary>
		/// Copies every value field and the classification strings, but not the source's list
		/// object, so later edits to either instance's list do not affect the other. A null source
		/// throws NullReferenceException at the first property read.
		/// </summary>
		public void Copy ( TemplatePropertiesLinear3D properties )
		{
			TopMesh = properties.TopMesh;
			BottomMesh = properties.BottomMesh;
			Superelevation = properties.Superelevation;
			NullFeature = properties.NullFeature;
			NameOverride = properties.NameOverride;
			AlternateSurface = properties.AlternateSurface;

			// Clearing first makes the result an exact copy rather than an append: a target
			// holding [A] copied from a source holding [B, C] ends with [B, C].
			Classifications.Clear ();
			foreach ( String s in properties.Classifications )
				Classifications.Add ( s );
		}

		#endregion Public Functions

		#region Public Properties

		public Boolean TopMesh
		{
			get { return m_TopMesh; }
			set { m_TopMesh = value; }
		}

		public Boolean BottomMesh
		{
			get { return m_BottomMesh; }
			set { m_BottomMesh = value; }
		}

		public Boolean Superelevation
		{
			get { return m_Superelevation; }
			set { m_Superelevation = value; }
		}

		public Boolean NullFeature
		{
			get { return m_NullFeature; }
			set { m_NullFeature = value; }
		}

		public Boolean NameOverride
		{
			get { return m_NameOverride; }
			set { m_NameOverride = value; }
		}

		public String AlternateSurface
		{
			get { return m_AlternateSurface; }
			set { m_AlternateSurface = value; }
		}

		/// <summary>
		/// The getter exposes the live list, so callers can add to it directly. The setter copies
		/// elements instead of storing value. A null value throws NullReferenceException from the
		/// foreach, after the list has already been cleared.
		/// </summary>
		public List<String> Classifications
		{
			get { return m_classifications; }
			set
			{
				m_classifications.Clear ();
				foreach ( String s in value )
					m_classifications.Add ( s );
			}
		}

		#endregion Public Properties
	}

	/// <summary>
	/// Mesh counterpart passed with each SendSurfaceFeature call. It shares TopMesh, BottomMesh,
	/// NameOverride and the classification handling with TemplatePropertiesLinear3D. It has Closed,
	/// Overlay and EndCondition in place of Superelevation, NullFeature and AlternateSurface.
	/// </summary>
	public class TemplatePropertiesMesh
	{
		#region Members

		private Boolean		m_TopMesh;
		private Boolean		m_BottomMesh;
		private Boolean		m_Closed;
		private Boolean		m_Overlay;
		private Boolean		m_EndCondition;
		private Boolean		m_NameOverride;
		private List<String> m_classifications;

		#endregion Members

		#region Constructors

		public TemplatePropertiesMesh ()
		{
			m_classifications = new List<String> ();
		}

		#endregion Constructors

		#region Public Functions

		/// <summary>
		/// Same copy rules as TemplatePropertiesLinear3D.Copy: six flags by value, and the
		/// classification strings into this instance's own list after clearing it.
		/// </summary>
		public void Copy ( TemplatePropertiesMesh properties )
		{
			TopMesh = properties.TopMesh;
			BottomMesh = properties.BottomMesh;
			Closed = properties.Closed;
			Overlay = properties.Overlay;
			EndCondition = properties.EndCondition;
			NameOverride = properties.NameOverride;

			Classifications.Clear ();
			foreach ( String s in properties.Classifications )
				Classifications.Add ( s );
		}

		#endregion Public Functions

		#region Public Properties

		public Boolean TopMesh
		{
			get { return m_TopMesh; }
			set { m_TopMesh = value; }
		}

		public Boolean BottomMesh
		{
			get { return m_BottomMesh; }
			set { m_BottomMesh = value; }
		}

		public Boolean Closed
		{
			get { return m_Closed; }
			set { m_Closed = value; }
		}

		public Boolean Overlay
		{
			get { return m_Overlay; }
			set { m_Overlay = value; }
		}

		public Boolean EndCondition
		{
			get { return m_EndCondition; }
			set { m_EndCondition = value; }
		}

		public Boolean NameOverride
		{
			get { return m_NameOverride; }
			set { m_NameOverride = value; }
		}
		/// <summary>
		/// As in the linear class, the setter replaces the contents, not the list object.
		/// </summary>
		public List<String> Classifications
		{
			get { return m_classifications; }
			set
			{
				m_classifications.Clear ();
				foreach ( String s in value )
					m_classifications.Add ( s );
			}
		}

		#endregion Public Properties
	}

	#endregion Template Properties

	#region RDLoaderAttribute

	/// <summary>
	/// RDManager.Instance passes typeof(RDLoaderAttribute) to the plug-in manager. Inherited =
	/// false means a subclass of a tagged class does not carry the tag through inheritance.
	/// AllowMultiple = false permits one tag per class.
	/// </summary>
	[AttributeUsage ( AttributeTargets.Class, Inherited = false, AllowMultiple = false )]
	public class RDLoaderAttribute : CivilPlugInAttribute
	{
		public RDLoaderAttribute ()
		{
		}
	}

	#endregion RDLoaderAttribute

	#region RoadwayDesigner

	/// <summary>
	/// Keys of the inner dictionaries passed to ActiveCorridor.ShowComponentQuantitiesReport, where
	/// Area = 0 and Volume = 1.
	/// </summary>
	public enum QuantityUnitType { Area, Volume };

	/// <summary>
	/// RDManager and any registered implementation both derive from this class. RDManager overrides
	/// every abstract member by forwarding, so a member added here needs a forwarding override
	/// there too, or the sealed RDManager no longer compiles.
	/// </summary>
	public abstract class RoadwayDesigner
    {
        #region Public Methods

        public abstract void DisplayTemplatePreview(IntPtr hWnd, String templateXmlFragment, Boolean isImperialUnits);

        public abstract void ShowSuperElevationDiagram(IntPtr hWnd, String templateXmlFragment, Boolean displayMaxSpeed, Double maxSpeed);

        public abstract String InitializeTransition(String transitionXmlFragment);

        public abstract String EditTransition(String transitionXmlFragment, String startStn, String stopStn);

        public abstract void PopulateCrossSectionViews();

        public abstract String GetActiveTemplate(String templateLibrary);

        public abstract String ShowEditTemplate(String templateXmlFragmentstring, String templateLibrary);

        public abstract String ShowOHLEditStructure(String templateXmlFragmentstring, String templateLibrary);

        /// <summary>
        /// Unlike RDManager's override, no default for bOHLStructure is declared here.
        /// </summary>
        public abstract String UpgradeTemplate(String templateXmlFragment, Boolean isImperialUnits, Boolean bUseDisplayPoints, Boolean bOHLStructure);

        public abstract Boolean CalculateTemplateSolutions(String templateXmlFragmentIn, ref String templateXmlFragmentOut, Bentley.GeometryNET.DSegment3d lineSeg, Boolean isImperialUnits, Boolean bUseDisplayPoints);

        public abstract String ConvertTemplate(String templateXmlFragment, Boolean isImperialUnits);

        public abstract Boolean GetActiveStation(Int32 index, String entityID, ref Double station);

        public abstract Boolean SetActiveStation(Int32 index, Double station);

        /// <summary>
        /// Overload with neither an index nor a result. RDManager forwards it separately from the
        /// indexed version.
        /// </summary>
        public abstract void SetActiveStation(Double station);

        public abstract ActiveCorridor GetActiveCorridor(IObjectSpace objectSpace, ObjectKey planSpace, String xml);

        public abstract Double DisplayCrossectioninView(CrossSectionDisplay crossSectionDisplay, Int32 viewIndex);

        public abstract void UpdateCrossSectionView(Int32 viewIndex);

        public abstract CrossSection CurrentCrossSection { get; }

        public abstract void LocateDXSstationViaDatapoint(Int32 viewIndex, Double station);
        
        public abstract void SetGlobalCorridorSettings(Int32 intervalMultiplier, Boolean includeHorizontalCardinalPoints, 
                                                       Boolean includeVerticalCardinalPoints, Boolean includeExternalControlPoints,
                                                       Boolean densifyHorizontalCurves, Boolean densifyVerticalCurves,
                                                       Double dHorizontalChordHeightTol, Double dVerticalChordHeightTol,
                                                       Boolean bStationLock, Boolean displayMeshes, Boolean includeNullPoints, 
                                                       Double dDegreeOfCurveLength, Boolean enablePerpendicularTemplateDrops);

        public abstract TemplatePointData GetTemplatePointData {get;}

        public abstract Double ComputeCantByIndex(String alignmentName,
                                                  Int32 index);

        public abstract void Clear();

        public abstract String GetDmsPath(String fileName);
        public abstract void ActivateDescartes();
        public abstract void ActivateSue();

        public abstract void InitializeCorridorClassifications(String inputClassificationFile);
        public abstract void ProcessTemplateLibraryClassifications(String inputClassificationFile, String templateLibraryFile);
        public abstract void GetSurfaceEntityClassifications(String surfaceEntityName, ref List<string>  outClassifications);

        #endregion Public Methods
    }

    #endregion RoadwayDesigner
}
