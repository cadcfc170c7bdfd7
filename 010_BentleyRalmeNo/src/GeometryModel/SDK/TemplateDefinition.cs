using System.Runtime.InteropServices; 
using System; 
using Bentley.GeometryNET;
using System.Collections.Generic;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
	/// <summary>
	/// Abstract cross-section template whose points and components are looked up by name or index;
	/// concrete behaviour comes from the factory-made subclass.
	/// </summary>
	public abstract class TemplateDefinition : TemplateTreeItem
	{
        #region Public methods
        public abstract string GetXml();
        public abstract string GetXml([MarshalAs(UnmanagedType.U1)] bool isImperialUnits);
        public abstract TemplatePoint GetPointAt(int index);
        public abstract TemplatePoint GetPointByName(string Name);
        public abstract List<TemplatePoint> GetPointsByFeatureName(string FeatureName);  
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsPointNameIn(string Name);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool AddPoint(TemplatePoint point);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemovePoint(string Name);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemovePoint(TemplatePoint point);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemovePointAt(int index);
        public abstract int FindPoint(string Name);

        public abstract TemplateComponent GetComponentAt(int index);
        public abstract TemplateComponent GetComponentByName(string Name);
        public abstract List<TemplateComponent> GetComponentsByFeatureName(string FeatureName);     
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool IsComponentNameIn(string Name);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool AddComponent(TemplateComponent com);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemoveComponent(string Name);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemoveComponent(TemplateComponent com);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool RemoveComponentAt(int index);
        public abstract int FindComponent(string Name);

        public abstract List<TemplatePoint> GetChildPoints(string parentName);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool HasChildren(string Name);
        /// <summary>
        /// Returns a template definition solved against the given segment, with units chosen by the
        /// flag.
        /// </summary>
        public abstract TemplateDefinition CalculateSolutions(DSegment3d lineSeg, [MarshalAs(UnmanagedType.U1)] bool isImperialUnits);

        /// <summary>
        /// Get constraints by label
        /// </summary>
        /// <param name="strLabel"> the label </param>
        /// <returns> an array to store constraints with the same label </returns>
        public abstract IList<TemplatePointConstraint> GetConstraintsByLabel(string strLabel);

        /// <summary>
        /// Get the point id
        /// </summary>
        /// <param name="strLabel"> the point's label </param>
        /// <returns> an array </returns>
        public abstract IList<TemplatePoint> GetPointsByConstraintLabel(string strLabel);

        /// <summary>
        /// Set the value for constraints matching label strLabel
        /// </summary>
        /// <param name="strLabel"> the constraint's label </param>
        /// <param name="dValue"> the distance has the above constraint </param>
        public abstract void SetConstraintValueByLabel(string strLabel, double dValue);
        #endregion

        #region Add component

        /** ---------------------------------------
         * Add Component using API 
         * 1. BeginAddConstrainedComponent
         *    for most components, this is the one to add (i.e.eWALColumn, eGHTColumn)
         *    this component is separated, its two end points are child points
         * 2. BeginAddUnConstrainedComponent
         *    for exceptional components, this is rarely-used component (i.e.eWALColumnUnderDitch)
         *    this component is not separated, i.e.it has 2 beginning points and 2 end points, 
         *    the 1st end point is a constrained point
         * 3. BeginEndConditionComponent
         *    for End Conditions, set open or closed   
         * 4. AddComponentVertexPoint
         *    for closed component, points must be updated one by one in order, this is to set one point
         * *  ------------------- **/
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool BeginAddConstrainedComponent(string strName, string strMaterial);
        /// <summary>
        /// Read the component API block above: every Begin call should be closed by
        /// FinishAddComponent after its vertices are added.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool BeginAddUnConstrainedComponent(string strName, string strMaterial);
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool BeginEndConditionComponent(string strName, string strMaterial);
        /// <summary>
        /// For closed components, vertices must be added one by one in order.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool AddComponentVertexPoint(string strName, double dx, double dy);
        public abstract TemplatePoint AddNullPoint(string strName, double dx, double dy);

        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool FinishAddComponent();
        #endregion



        /// <summary>
        /// Get the Parent/Child point with the specified ParentPoint and Type
        /// </summary>
        /// <param name="pointName">The parent point name </param>
        /// <param name="type">The type of constraint relationship</param>
        /// <returns>The child/parent point. return null if this point doesn't exist </returns>
        public abstract TemplatePoint GetParentPointByConstraintType(string pointName, ConstraintType type);
        /// <summary>
        /// Get the Parent/Child point with the specified ParentPoint and Type
        /// </summary>
        /// <param name="pointName">The parent point name </param>
        /// <param name="type">The type of constraint relationship</param>
        /// <returns>The child/parent point. return null if this point doesn't exist </returns>
        public abstract TemplatePoint GetChildPointByConstraintType(string pointName, ConstraintType type);

        /// <summary>
        /// Recomputes the template, using the flag to choose units.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public abstract bool Compute([MarshalAs(UnmanagedType.U1)] bool isImperialUnits);
        public abstract IEnumerable<TemplatePoint> Points { get; }
        public abstract IEnumerable<TemplateComponent> Components { get; }
        /// <summary>
        /// The count of points
        /// </summary>
        public abstract int PointCount { get; }
        /// <summary>
        /// The count of components
        /// </summary>
        public abstract int ComponentCount { get; }
        /// <summary>
        /// True, if BaseLine Origin Point has Template Origin point as a child, false otherwise.
        /// </summary>
        public abstract bool IsBaseLineOriginPntFeature
		{ [return: MarshalAs(UnmanagedType.U1)] get; }
        public abstract TemplatePoint BaseLinePoint{get;}

        /// <summary>
        /// The origin point
        /// </summary>
        public abstract List<TemplatePoint> OriginPoints { get; }

        /// <summary>
        /// Determine if the template has a valid Depth [current vertex method]
        /// Valid depth = origin point is a child of DepthAnchorPoint which is a child of baseline origin
        /// </summary>
        /// <returns>True or False if it has a valid template depth. Uses the template Origin. Does not check true baseline origin.</returns>
        public abstract bool IsValidDepthTemplate
        { [return: MarshalAs(UnmanagedType.U1)] get; }

        /// <summary>
        /// Gets or sets the LastRevisedBy for this TemplateDefinition
        /// </summary>
        public abstract string LastRevisedBy
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets IsTunnelTemplte for this TemplateDefinition
        /// </summary>
        public abstract bool IsTunnelTemplate
        {
            [return: MarshalAs(UnmanagedType.U1)] get;
            [param: MarshalAs(UnmanagedType.U1)] set;
        }

        /// <summary>
        /// Gets or sets the PropertiesLink for this TemplateDefinition. Hyperlink property
        /// </summary>
        public abstract string PropertiesLink
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Y Translation amount for this TemplateDefinition
        /// </summary>
        public abstract double TranslationY
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the X Translation amount for this TemplateDefinition
        /// </summary>
        public abstract double TranslationX
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the description for this TemplateDefinition
        /// </summary>
        public abstract string Description
        {
            get;
            set;
        }

        public abstract string DragPoint
        {
            get;
            set;
        }

        /// <summary>
        /// Creates a template definition. This is designed for creating a new empty template definition. 
        /// </summary>
        /// <param name="name">Name for new [or existing] template definition</param>
        public static TemplateDefinition Create(string name)
        {
            // The name may match an existing definition, as the summary notes; how that is
            // resolved is up to the factory.
            return TemplateDefinitionFactory.GetInstance().CreateTemplateDefinition(name);
        }

        /// <summary>
        /// Creates a template definition from xml string. This method assumes those units are in "English"
        /// </summary>
        /// <param name="xmlFragment">The xml fragment</param>
        public static TemplateDefinition LoadXml(string xmlFragment)
        {
            // This overload always assumes English units; use the two-argument overload for metric
            // fragments.
            return TemplateDefinitionFactory.GetInstance().CreateTemplateDefinitionFromXml(xmlFragment);
        }

        /// <summary>
        /// Creates a template definition from xml string
        /// </summary>
        /// <param name="xmlFragment">The xml fragment</param>
        /// <param name="isImperialUnits">The xml's units</param>
        public static TemplateDefinition LoadXml(string xmlFragment, [MarshalAs(UnmanagedType.U1)] bool isImperialUnits)
        {
            return TemplateDefinitionFactory.GetInstance().CreateTemplateDefinitionFromXml(xmlFragment, isImperialUnits);
        }
    }
}
