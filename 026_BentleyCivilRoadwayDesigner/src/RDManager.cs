/*
 * Routes every RoadwayDesigner call through one shared RDManager object, which forwards each call
 * to a single registered implementation. The first read of Instance creates that object and then
 * asks the plug-in manager to instantiate classes tagged with RDLoaderAttribute.
 * RegisterRDImplementation stores the first implementation passed to it. Until one is stored, each
 * member falls back to a neutral result: input XML or a file name comes back unchanged, Booleans
 * are false, numbers are 0.0, objects are null, GetActiveTemplate yields an empty string, and void
 * calls do nothing.
 */
using System;

using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry.Regression;
using Bentley.RalmeNo.Objects;
using System.Collections.Generic;


namespace Bentley.Civil.RoadwayDesigner
{
    /// <summary>
    /// Sealed and derived from RoadwayDesigner, so it can stand wherever the abstract type is
    /// expected while holding another RoadwayDesigner that it delegates to. The private constructor
    /// leaves Instance as the only way to obtain it.
    /// </summary>
    public sealed class RDManager : RoadwayDesigner
    {
        #region Members

        /// <summary>
        /// Target of every forwarded call. It stays null until RegisterRDImplementation receives a
        /// non-null value, and it is never replaced after that.
        /// </summary>
        private RoadwayDesigner m_implementation = null;
        /// <summary>
        /// Kept in a static field, so every read of Instance after the first returns this same
        /// object.
        /// </summary>
        private static RDManager s_rdManager;

        #endregion

        #region Constructors

        private RDManager()
        {
        }

        #endregion

        #region Public Properties

        public static RDManager Instance
        {
            get 
            {
                if (s_rdManager == null)
                {
                    // The field is assigned before plug-ins load, so code run during
                    // InstantiatePlugIns that reads Instance gets this same object. It does not
                    // re-enter this branch and create a second manager and a second plug-in load.
                    s_rdManager = new RDManager();

                    // Runs on the first read only. If nothing calls RegisterRDImplementation
                    // during or after it, every member returns its fallback result.
                    Bentley.RalmeNo.PlugInManager.Instance.InstantiatePlugIns(typeof(RDLoaderAttribute));
                }

                return s_rdManager;
            }
        }

        #endregion

        /// <summary>
        /// The first registration wins: a later call is ignored without error once m_implementation
        /// is set. Passing null leaves the field null, so a later call can still register.
        /// </summary>
        public void RegisterRDImplementation(RoadwayDesigner implementation)
        {
            if(m_implementation == null)
            {
				m_implementation = implementation;
            }
        }

        #region Public Methods

        /// <summary>
        /// Void members like this one do nothing when no implementation is registered, and the
        /// caller gets no sign that the call was skipped.
        /// </summary>
        public override void DisplayTemplatePreview(IntPtr hWnd, String templateXmlFragment, Boolean isImperialUnits)
        {
            if (null != m_implementation)
            {
                m_implementation.DisplayTemplatePreview(hWnd, templateXmlFragment, isImperialUnits);
            }
        }

        public override void ShowSuperElevationDiagram(IntPtr hWnd, String templateXmlFragment, Boolean displayMaxSpeed, Double maxSpeed)
        {
            if (null != m_implementation)
            {
                m_implementation.ShowSuperElevationDiagram(hWnd, templateXmlFragment, displayMaxSpeed, maxSpeed);
            }
        }

        /// <summary>
        /// With no implementation the fragment is returned as passed, so a caller that stores the
        /// result keeps its existing XML rather than losing it.
        /// </summary>
        public override String InitializeTransition(String transitionXmlFragment)
        {
            if (null != m_implementation)
            {
                return m_implementation.InitializeTransition(transitionXmlFragment);
            }

            return transitionXmlFragment;
        }

        public override String EditTransition(String transitionXmlFragment, String startStn, String stopStn)
        {
            if (null != m_implementation)
            {
                return m_implementation.EditTransition(transitionXmlFragment, startStn, stopStn);
            }

            return transitionXmlFragment;
        }

        public override void PopulateCrossSectionViews ()
        {
            if (null != m_implementation)
            {
                m_implementation.PopulateCrossSectionViews ();
            }
        }

		/// <summary>
		/// Returns "" rather than null when no implementation is registered. This is the only
		/// string member whose fallback is not one of its own arguments.
		/// </summary>
		public override String GetActiveTemplate(String templateLibrary)
        {
			if (null != m_implementation)
				return m_implementation.GetActiveTemplate(templateLibrary);

            return "";
        }

		public override String ShowEditTemplate(String templateXmlFragment, String templateLibrary)
        {
			if (null != m_implementation)
			{
				return m_implementation.ShowEditTemplate(templateXmlFragment, templateLibrary);
			}

            return templateXmlFragment;
        }

		public override String ShowOHLEditStructure(String templateXmlFragment, String templateLibrary)
		{
			if (null != m_implementation)
			{
				return m_implementation.ShowOHLEditStructure(templateXmlFragment, templateLibrary);
			}

			return templateXmlFragment;
		}

		/// <summary>
		/// The default for bOHLStructure applies only to calls made through an RDManager-typed
		/// reference. The abstract base declares no default, so calls through a RoadwayDesigner
		/// reference must pass all four arguments. The flag is forwarded as given.
		/// </summary>
		public override String UpgradeTemplate(String templateXmlFragment, Boolean isImperialUnits, Boolean bUseDisplayPoints, Boolean bOHLStructure = false)
        {
            if (null != m_implementation)
            {
				return m_implementation.UpgradeTemplate(templateXmlFragment, isImperialUnits, bUseDisplayPoints, bOHLStructure);
            }

            return templateXmlFragment;
        }

        /// <summary>
        /// With no implementation this returns false and leaves templateXmlFragmentOut exactly as
        /// the caller passed it, so callers should check the result before reading the output
        /// fragment.
        /// </summary>
        public override Boolean CalculateTemplateSolutions(String templateXmlFragmentIn, ref String templateXmlFragmentOut, DSegment3d lineSeg, Boolean isImperialUnits, Boolean bUseDisplayPoints)
        {
            if (null != m_implementation)
            {
                return m_implementation.CalculateTemplateSolutions(templateXmlFragmentIn, ref templateXmlFragmentOut, lineSeg, isImperialUnits, bUseDisplayPoints);
            }

            return false;
        }

        public override String ConvertTemplate(String templateXmlFragment, Boolean isImperialUnits)
        {
            if (null != m_implementation)
            {
                return m_implementation.ConvertTemplate(templateXmlFragment, isImperialUnits);
            }

            return templateXmlFragment;
        }

        /// <summary>
        /// Only the implementation writes station. With no implementation the method returns false
        /// and station keeps the caller's value, so a station of 100.0 stays 100.0.
        /// </summary>
        public override Boolean GetActiveStation(Int32 index, String entityID, ref Double station)
        {
            if (null != m_implementation)
            {
                return m_implementation.GetActiveStation(index, entityID, ref station);
            }

            return false;
        }

		/// <summary>
		/// Indexed overload that reports success. The overload below sets a station with no index
		/// and no result. Each forwards to the matching overload on the implementation.
		/// </summary>
		public override Boolean SetActiveStation(Int32 index, Double station)
        {
            if (null != m_implementation)
            {
                return m_implementation.SetActiveStation(index, station);
            }

            return false;
        }

        public override void SetActiveStation(Double station)
        {
            if (null != m_implementation)
            {
                m_implementation.SetActiveStation(station);
            }
        }

        /// <summary>
        /// Null when no implementation is registered, so callers must check before using the
        /// corridor.
        /// </summary>
        public override ActiveCorridor GetActiveCorridor(IObjectSpace objectSpace, ObjectKey planSpace, String xml)
        {
            if (null != m_implementation)
            {
                return m_implementation.GetActiveCorridor(objectSpace, planSpace, xml);
            }

            return null;
        }

        /// <summary>
        /// The 0.0 fallback cannot be told apart from an implementation that itself returned 0.0.
        /// </summary>
        public override double DisplayCrossectioninView(CrossSectionDisplay crossSectionDisplay, Int32 viewIndex)
        {
            if (null != m_implementation)
            {
				return m_implementation.DisplayCrossectioninView(crossSectionDisplay, viewIndex);
            }

            return 0.0;
        }

        public override void UpdateCrossSectionView(Int32 viewIndex)
        {
            if (null != m_implementation)
            {
                m_implementation.UpdateCrossSectionView(viewIndex);
            }
        }

        /// <summary>
        /// Forwards on each read instead of caching, so it yields whatever cross section the
        /// implementation holds at that moment.
        /// </summary>
        public override CrossSection CurrentCrossSection
        {
            get
            {
                if (null != m_implementation)
                {
                    return m_implementation.CurrentCrossSection;
                }

                return null;
            }
        }

        public override void LocateDXSstationViaDatapoint(Int32 viewIndex, Double station)
        {
            if (null != m_implementation)
            {
                m_implementation.LocateDXSstationViaDatapoint(viewIndex, station);
            }
        }
        
        /// <summary>
        /// Forwards all thirteen settings in the same order. Many are adjacent Booleans or Doubles,
        /// so a reordering here would still compile but would pass values to the wrong settings.
        /// </summary>
        public override void SetGlobalCorridorSettings(Int32 intervalMultiplier, Boolean includeHorizontalCardinalPoints, 
                                                       Boolean includeVerticalCardinalPoints, Boolean includeExternalControlPoints,
                                                       Boolean densifyHorizontalCurves, Boolean densifyVerticalCurves,
                                                       Double dHorizontalChordHeightTol, Double dVerticalChordHeightTol,
                                                       Boolean bStationLock, Boolean displayMeshes, Boolean includeNullPoints, 
                                                       Double dDegreeOfCurveLength, Boolean enablePerpendicularTemplateDrops)
        {
            if (null != m_implementation)
            {
                m_implementation.SetGlobalCorridorSettings(intervalMultiplier, includeHorizontalCardinalPoints, 
                                                           includeVerticalCardinalPoints, includeExternalControlPoints,
                                                           densifyHorizontalCurves, densifyVerticalCurves,
                                                           dHorizontalChordHeightTol, dVerticalChordHeightTol,
                                                           bStationLock, displayMeshes, includeNullPoints, 
                                                           dDegreeOfCurveLength, enablePerpendicularTemplateDrops);
            }            
        }

        /// <summary>
        /// Despite its method-like name this is a property. It forwards each read and yields null
        /// when no implementation is registered.
        /// </summary>
        public override TemplatePointData GetTemplatePointData
        {
            get
            {
                if (null != m_implementation)
                {
                    return m_implementation.GetTemplatePointData;
                }

                return null;
            }
        }

        public override Double ComputeCantByIndex(String alignmentName,
                                                  Int32 index)
        {
            if (null != m_implementation)
            {
                return m_implementation.ComputeCantByIndex(alignmentName, index);
            }

            return 0.0;
        }

        public override void Clear()
        {
            if (null != m_implementation)
            {
                m_implementation.Clear();
            }
        }

        /// <summary>
        /// Returns fileName unchanged when no implementation is registered, so the caller still has
        /// the path it started with.
        /// </summary>
        public override String GetDmsPath(String fileName)
        {
            if (null != m_implementation)
            {
                return m_implementation.GetDmsPath(fileName);
            }

            return fileName;
        }

        public override void ActivateDescartes()
        {
            if (null != m_implementation)
            {
                m_implementation.ActivateDescartes();
            }
        }

        public override void ActivateSue()
        {
            if (null != m_implementation)
            {
                m_implementation.ActivateSue();
            }
        }

        public override void InitializeCorridorClassifications(String inputClassificationFile)
        {
            if (null != m_implementation)
            {
                m_implementation.InitializeCorridorClassifications(inputClassificationFile);
            }
        }

        public override void ProcessTemplateLibraryClassifications(String inputClassificationFile, String templateLibraryFile)
        {
            if (null != m_implementation)
            {
                m_implementation.ProcessTemplateLibraryClassifications(inputClassificationFile, templateLibraryFile);
            }
        }

        /// <summary>
        /// outClassifications is passed by ref. With no implementation both the caller's list
        /// reference and its contents are left as they were, so a caller that expects results
        /// should start from an empty list.
        /// </summary>
        public override void GetSurfaceEntityClassifications(String surfaceEntityName, ref List<string> outClassifications)
        {
            if (null != m_implementation)
            {
                m_implementation.GetSurfaceEntityClassifications(surfaceEntityName, ref outClassifications);
            }
        }
        #endregion
    }
}
