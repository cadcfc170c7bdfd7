using System;
using System.Collections.Generic;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.LinearGeometry.Services;
using Bentley.RalmeNo.LinearGeometry.ComplexConstructions;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Rule defining a tangent line, with optional transitions, between two arcs.
    /// </summary>
    public class LineBetweenElementsRule : TransitionRule, IGeometryTagProvider
        {
        #region EntryWatcher Members      

        /// <summary>         
        /// Gets the type of the target linear element.  < br/>
        /// This method need to be overridden by derived classes. < br/>
        /// </summary>
        /// <returns>Derived instance.</returns>                
        internal override Type MainElementType
            {
            get
                {               
                return typeof (Line);
                }
            }

        #endregion EntryWatcher Members 

        #region Data     
        Bentley.Logging.ILogger m_logger;

        private OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> m_floatingElement = new OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement>(LTLFromCurveToCurveConstructor.FloatingElement.backElement);
        private OptionEntry<ArcArcTransitionSolution> m_solutionSelection = new OptionEntry<ArcArcTransitionSolution>(ArcArcTransitionSolution.RightRight);
        
        #endregion Data

        #region Constructors and Destructor

        /// <summary>
        /// Prevent public construction.
        /// </summary>
        protected LineBetweenElementsRule ()
            {   
            }

        /// <summary>
        /// Creates an instance of this class.
        /// This method and all of its arguments are for internal RalmeNo use only (for deserialization).
        /// </summary>
        internal static LineBetweenElementsRule Create ()
            {                        
            return new LineBetweenElementsRule ();
            }

        /// <summary>
        /// Constructs a new instance.
        /// This takes existing objects (members of resulting rule) and create it.
        /// At end it calls a method ( <see cref="CreateGeometry"/>) whose default implementation which calls a <see cref="ConstructTarget"/> method 
        /// that represents a model object which is constructed by this rule.
        /// However, derived classes can redefine that method and create a different representation chain.
        /// </summary>
        /// <param name="civilModel">Current model.</param>
        /// <param name="backArcReference">A reference element of the back portion of the composite assembly - typically an arc.</param>
        /// <param name="backOffset">Back reference element offset.</param>
        /// <param name="backTransitionDefinition">Back transition definition.</param>
        /// <param name="aheadArcReference">A reference element of the ahead portion of the composite assembly - typically an arc.</param>
        /// <param name="aheadOffset">Ahead reference element offset.</param>
        /// <param name="aheadTransitionDefinition">Ahead transition definition.</param>             
        /// <param name="transitionSolution">Solution that defines which two arcs are going to be connected by a composite.</param>
        /// <param name="backSnapPoint">Snap point to specify a back-hand composite portion which is closest to a given point</param>
        /// <param name="aheadSnapPoint">Snap point to specify a back-ahead composite portion which is closest to a given point</param>
        /// <param name="factory">Factory used to create the target linear entity.</param>
        /// <param name="constrainedPointEntity2dFactory">Factory used to create the constrained points.</param>
        public LineBetweenElementsRule ( CivilModel civilModel,
                                         LinearEntity2d backArcReference,
                                         OffsetEntry backOffset,
                                         TransitionDefinition backTransitionDefinition,
                                         LinearEntity2d aheadArcReference,
                                         OffsetEntry aheadOffset,
                                         TransitionDefinition aheadTransitionDefinition,
                                         OptionEntry<ArcArcTransitionSolution> transitionSolution,
                                         PointEntry backSnapPoint,
                                         PointEntry aheadSnapPoint,
                                         ILinearEntity2dFactory factory,
                                         IConstrainedPointEntity2dFactory constrainedPointEntity2dFactory
                                         )
            :
            base ( civilModel,
                   backArcReference,
                   backOffset,
                   backTransitionDefinition,
                   aheadArcReference,
                   aheadOffset,
                   aheadTransitionDefinition,
                    null,                   
                   constrainedPointEntity2dFactory )
            {
            if (backSnapPoint != null)
                {
                this.SetBackComponentSnapPoint(backSnapPoint);
                }
            if (aheadSnapPoint != null)
                {
                this.SetAheadComponentSnapPoint(aheadSnapPoint);
                }
            // The caller's option object replaces the default RightRight entry; it is stored
            // before CreateGeometry so ConstructTarget picks the solution passed in.
            m_solutionSelection = transitionSolution;                             
           
            // Following shold always be last step since it creates target element (linear entity).
            // Using a default implementation (which calls ConstructTarget), 
            // that element will represent a model object constructed by this rule.
            this.CreateGeometry( factory, false);
            }
        #endregion Constructors and Destructor

        #region Properties
        /// <summary>
        /// Gets or sets the floating element option.
        /// </summary>
        internal OptionEntry<LTLFromCurveToCurveConstructor.FloatingElement> FloatingElement
            {
            get { return m_floatingElement; }
            set { m_floatingElement = value; }
            }

        
        /// <summary>
        /// Gets or sets the selected arc-arc transition solution.
        /// </summary>
        public OptionEntry<ArcArcTransitionSolution> SolutionSelection
            {
            get { return m_solutionSelection; }
            set { m_solutionSelection = value; }
            }
        #endregion Properties

        private Bentley.Logging.ILogger Log
            {
            get
                {
                if (m_logger == null)
                    {
                    // The logger is created on first use and named after the runtime type, so
                    // derived rules log under their own name.
                    this.m_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger(this.GetType ().ToString ());
                    }
                return this.m_logger;
                }
            }

        #region Public methods
        /// <summary>
        /// Returns the LinearElement of the arc transition from the start tangent.
        /// </summary>
        public override LinearElement GetBackTransitionGeometry ()
            {
            // Element 0 is the back spiral only when it is not a Line; with no back spiral the
            // complex starts with the tangent itself.
            if (this.GetBackTransitionDefinition ().IsDefined && this.TargetLinearEntity.State == State.Valid)
                {
                LinearComplex linearComplex = this.TargetLinearEntity.BaseGeometry as LinearComplex;
                if (linearComplex != null)
                    {
                    LinearElement[] linElements = linearComplex.GetSubLinearElements ();
                    if (!( linElements[0] is Line ))
                        return linElements[0];
                    }
                }
            return null;
            }
        /// <summary>
        /// Returns the LinearElement of the Spiral after the tangent.
        /// </summary>
        public override LinearElement GetAheadTransitionGeometry ()
            {
            // Unlike the back side, the last element is returned without a Line check, so it
            // relies on the ahead transition being defined whenever a spiral is expected there.
            if (this.GetAheadTransitionDefinition ().IsDefined && this.TargetLinearEntity.State == State.Valid)
                {
                LinearComplex linearComplex = this.TargetLinearEntity.BaseGeometry as LinearComplex;
                if (linearComplex != null)
                    {
                    LinearElement[] linElements = linearComplex.GetSubLinearElements ();
                    return linElements[linElements.Length - 1];
                    }
                }
            return null;
            }

        private LinearElement GetBackSpiral ( LinearElement tgtElement )
            {
            if (tgtElement != null)
                {
                // Callers pass only the LinearComplex from ConstructTarget; any other element type
                // makes the cast null and the call below throw.
                LinearElement[] linElements = (tgtElement as LinearComplex).GetSubLinearElements ();
                if (!( linElements[0] is Line ))
                    return linElements[0];
                else
                    return null;
                }
            else
                {
                return null;
                }
            }

        private LinearElement GetAheadSpiral ( LinearElement tgtElement )
            {
            if (tgtElement != null)
                {
                LinearElement[] linElements = (tgtElement as LinearComplex).GetSubLinearElements ();

                // GetUpperBound(0) is the last index, e.g. 2 for a back spiral, line and ahead
                // spiral.
                Int32 aheadIndex = linElements.GetUpperBound (0);
                if (!( linElements[aheadIndex] is Line ))
                    return linElements[aheadIndex];
                else
                    return null;
                }
            else
                {
                return null;
                }
            }

        /// <summary>
        /// Returns the LinearElement of the Tangent.
        /// </summary>
        public Line GetTangentGeometry ()
            {
            return this.GetTargetMainElementGeometry () as Line;
            }

        /// <summary>
        /// Create a complex transition based on the selected solution (to populate subelements with their bentleyElements prior constructing target geometry).
        /// </summary>
        /// <param name="backElement">Base/Swing element.</param>
        /// <param name="aheadElement">Base/Swing element.</param>
        /// <returns>Selected complex transitions.</returns>
        public LTLFromCurveToCurveConstructor GetLTL ( LinearElement backElement, LinearElement aheadElement )
            {

            // The arcs are taken at their offsets, so the line joins the offset curves, not the
            // reference elements themselves.
            CircularArc backArc = backElement.GetOffsetElement(this.BackOffset.Value) as CircularArc;
            if (backArc == null)
                {
                return null;
                }

            CircularArc aheadArc = aheadElement.GetOffsetElement(this.AheadOffset.Value) as CircularArc;
            if (aheadArc == null)
                {
                return null;
                }

            // Both links may be null when the transition is not a TransitionLink; the constructor
            // receives them as they are.
            TransitionLink backTransition = this.GetBackTransition () as TransitionLink;
            TransitionLink aheadTransition = this.GetAheadTransition () as TransitionLink;

            LTLFromCurveToCurveConstructor ltl =
                new LTLFromCurveToCurveConstructor ( backArc, aheadArc )
                    {
                    BackTransitionLink = backTransition,
                    AheadTransitionLink = aheadTransition
                    };
            return ltl;
            }

#endregion Public methods

        #region Protected virtual method overrides
        /// <summary>
        ///  A new object will be created based on the current back and ahead transition definitions.
        /// </summary>
        protected override LinearElement ConstructTarget ()
            {
            LinearElement targetLE = null;

            LinearElement backElement = this.BackLinearElement;
            LinearElement aheadElement = this.AheadLinearElement;

            LTLFromCurveToCurveConstructor ltl = GetLTL ( backElement, aheadElement );

            // Either offset reference is not a circular arc, so no line can be built; both
            // constrained points are flagged as errors rather than left at stale coordinates.
            if (ltl == null)
                {
                this.AheadElementConstrainedPoint.SetError ();
                this.BackElementConstrainedPoint.SetError ();
                return null;
                }
            // The floating element option must be set on the constructor before GetSolution, since
            // it is read when the solution is computed.
            ltl.FloatingElem = this.FloatingElement.Value;           
            // A solution that is not a LinearComplex becomes null here and falls through to the
            // error branch below, the same as no solution at all.
            targetLE = ltl.GetSolution ( (SolutionSelection)m_solutionSelection.Value ) as LinearComplex;

            #region Update transitions definitions
            if (targetLE != null)
                {
                // A spiral found on the result is written back to the back transition setting in
                // the unit that setting uses, so the stored definition matches the geometry
                // actually built.
                LinearElement b = GetBackSpiral ( targetLE );
                if (b != null)
                    {
                    // Each branch casts the entry to the type that method uses; a method not
                    // listed here leaves the entry unchanged.
                    if (this.BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralLength)
                        {
                        ( this.BackTransitionEntry as DistanceEntry ).Value = ( b as Spiral ).Length;
                        }
                    else if (this.BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralDeflection)
                        {
                        ( this.BackTransitionEntry as AngleEntry ).Value = ( b as Spiral ).Deflection;
                        }
                    else if (this.BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralParameter)
                        {
                        ( this.BackTransitionEntry as DoubleEntry ).Value = Math.Abs (( b as Spiral ).Constant);
                        }
                    else if (this.BackTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralRL)
                        {
                        ( this.BackTransitionEntry as DoubleEntry ).Value = Math.Abs (( b as Spiral ).Constant * ( b as Spiral ).Constant);
                        }
                    }

                // The ahead spiral is the last sub-element, found the same way as the back spiral
                // but at the upper end.
                LinearElement a = GetAheadSpiral ( targetLE );
                if (a != null)
                    {
                    if (this.AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralLength)
                        {
                        ( this.AheadTransitionEntry as DistanceEntry ).Value = ( a as Spiral ).Length;
                        }
                    else if (this.AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralDeflection)
                        {
                        ( this.AheadTransitionEntry as AngleEntry ).Value = ( a as Spiral ).Deflection;
                        }
                    else if (this.AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralParameter)
                        {
                        ( this.AheadTransitionEntry as DoubleEntry ).Value = Math.Abs (( a as Spiral ).Constant);
                        }
                    else if (this.AheadTransitionDefinitionMethod.Value == TransitionDefinitionMethod.SpiralRL)
                        {
                        ( this.AheadTransitionEntry as DoubleEntry ).Value = Math.Abs (( a as Spiral ).Constant * ( a as Spiral ).Constant);
                        }
                    }
                }
            #endregion

            #region Update constrained points
            // The back point takes the start and the ahead point takes the end of the whole
            // complex, including any spirals, not only the tangent.
            if (targetLE != null)
                {
                this.AheadElementConstrainedPoint.SetCoordinates ( targetLE.EndPoint.Coordinates);
                this.BackElementConstrainedPoint.SetCoordinates ( targetLE.StartPoint.Coordinates);
                }
            else
                {
                this.AheadElementConstrainedPoint.SetError ();
                this.BackElementConstrainedPoint.SetError ();
                }
            #endregion

            return targetLE;
            }      

        #endregion Protected overrides

        #region Public Geometry

        /// <summary>
        /// Tags for the geometry constructed by this rule
        /// </summary>
        public static class Tags
            {
            /// <summary>
            /// These strings identify the tags; changing one changes which stored tag matches.
            /// </summary>
            const string TAG_BackTransition = "LBE_BackTransition";          
            const string TAG_Primary = "LBE_Primary";
            const string TAG_AheadTransition = "LBE_AheadTransition";

            static GeometryTag s_backTransition;
            static GeometryTag s_primary;
            static GeometryTag s_aheadTransition;

            /// <summary>
            /// Geometry tag that uniquely identifies geometry that is retrieved by
            /// method GetBackTransitionGeometry 
            /// </summary>
            public static GeometryTag BackTransition
                {
                get
                    {
                    // InitializeTag fills the static field by ref, so each tag object is shared by
                    // every rule instance.
                    return GeometryTag.InitializeTag ( ref s_backTransition, TAG_BackTransition, CurveSetComponent.TransitionsCurveVectors );
                    }
                }

            /// <summary>
            /// Geometry tag that uniquely identifies geometry that is retrieved by
            /// method GetTangentGeometry 
            /// </summary>
            public static GeometryTag Primary
                {
                get
                    {
                    return GeometryTag.InitializeTag ( ref s_primary, TAG_Primary, CurveSetComponent.BodyCurveVectors );
                    }
                }          

            /// <summary>
            /// Geometry tag that uniquely identifies geometry that is retrieved by
            /// method GetAheadTransitionGeometry 
            /// </summary>
            public static GeometryTag AheadTransition
                {
                get
                    {
                    // The ahead spiral is grouped with prolonging curves and the back spiral with
                    // transition curves.
                    return GeometryTag.InitializeTag ( ref s_aheadTransition, TAG_AheadTransition, CurveSetComponent.ProlongingCurveVectors );
                    }
                }
            }

        /// <summary>
        /// Numbers run from 1 in back, tangent, ahead order and skip pieces that are missing, e.g.
        /// with no back spiral the tangent is 1 and the ahead spiral 2.
        /// </summary>
        List<GeometryTagBucket> GetValidGeometryTags ()
            {
            List<GeometryTagBucket> validGeomTags = new List<GeometryTagBucket> ( 3 );
            Int32 geometryTagValue = 0;

            if (this.GetBackTransitionGeometry () != null)
                {
                validGeomTags.Add ( new GeometryTagBucket (++geometryTagValue, Tags.BackTransition ) );
                }

            if (this.GetTangentGeometry () != null)
                {
                validGeomTags.Add ( new GeometryTagBucket ( ++geometryTagValue, Tags.Primary ) );
                }

            if (this.GetAheadTransitionGeometry () != null)
                {
                validGeomTags.Add ( new GeometryTagBucket ( ++geometryTagValue, Tags.AheadTransition  ) );
                }

            return validGeomTags;
            }

        List<GeometryTagBucket> IGeometryTagProvider.GetValidGeometryTags ()
            {
            return this.GetValidGeometryTags ();
            }


        LinearElement IGeometryTagProvider.GetGeometryFromTag ( GeometryTag tag )
            {
            // The lookup uses the tags valid now, so a tag for a piece that is missing finds no
            // geometry.
            return GeometryTag.GetGeometryFromTag ( tag, GetValidGeometryTags (), this.TargetLinearEntity.BaseGeometry as LinearComplex );
            }
        #endregion Public Geometry
        }
    }
