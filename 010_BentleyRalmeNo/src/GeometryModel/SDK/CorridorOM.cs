using System.Collections.Generic;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Defines the start and end of a template drop along an alignment; create it through the
    /// factory.
    /// </summary>
    public abstract class DistanceDefinition
    {
        public enum DistanceDefinitionMethod
        {
            /// <summary>
            /// The numeric values are explicit and may be stored elsewhere, so keep them stable.
            /// </summary>
            EntireElement = 0,
            GivenDistance = 1,
            GivenLength = 2,
            Calculated = 3
        };

        /// <summary>
        /// Create drop range distance definition using distances
        /// </summary>
        /// <param name="startMethod">The distance define method for start distance definition</param>
        /// <param name="startDistance">The distance along from beginning of alignment to point where a template drop begins</param>
        /// <param name="endMethod">The distance define method for end distance definition</param>
        /// <param name="endDistance">The distance along from beginning of alignment to point where a template drop stops</param>
        public static DistanceDefinition Create(DistanceDefinitionMethod startMethod, double startDistance, DistanceDefinitionMethod endMethod, double endDistance)
        {
            return ParameterDefinitionFactory.GetInstance().CreateDistanceDefinition(startMethod, startDistance, endMethod, endDistance);
        }

        /// <summary>
        /// Create drop range distance definition using distances
        /// </summary>
        /// <param name="startDistance">The distance along from beginning of alignment to point where a template drop begins.
        /// This distance gets ignored when start distance definition method is not GivenDistance.</param>
        /// <param name="endDistance">The distance along from beginning of alignment to point where a template drop stops.
        /// This distance gets ignored when end distance definition method is not GivenDistance.</param>
        /// <remarks>The default definition method is GivenDistance.</remarks>
        public static DistanceDefinition Create(double startDistance, double endDistance)
        {
            // Both ends use GivenDistance, so both distances are used as given.
            return ParameterDefinitionFactory.GetInstance().CreateDistanceDefinition(startDistance, endDistance);
        }
    }

    /////////////////////////////////////////////////////////////////////////
    public abstract class TemplateDrop : NamedModelEntity
    {
        #region Constructor
        // This needs to be an internal ctor, as we are the only class that is allowed to create such an
        // object to pass on to the customer.
        protected internal unsafe TemplateDrop(Bentley.Cif.GeometryModel.SDK.TemplateDrop* native) : base((Bentley.Cif.SDK.ConsensusItem*)native)
		{ }
        #endregion

        #region native
        /// <summary>
        /// The pointer is the same native item the base holds, cast to the drop type; other native
        /// types are reached by pointer casts below.
        /// </summary>
        public unsafe Bentley.Cif.GeometryModel.SDK.TemplateDrop* GetNativeP()
        {
            return (Bentley.Cif.GeometryModel.SDK.TemplateDrop*)m_native;
        }
        #endregion

        /// <summary>
        /// The base returns null or defaults; subclasses override these hooks, and the public
        /// methods below forward to them.
        /// </summary>
        protected virtual TemplateDefinition _GetTemplate()
        {
            return null;
        }

        protected virtual void _SetTemplate(TemplateDefinition templateDef)
        { }

        protected virtual void _SetDistanceDefinition(double startStation, double stopStation)
        { }

        protected virtual IList<TemplateDrop> _Split(IList<double> splitDistanceAlongs)
        {
            return null;
        }

        protected virtual void _SetTemplateValue(string xmlFragment)
        { }

        /// <summary>
        /// The setter ignores its value; only reads reach native code.
        /// </summary>
        public unsafe double Interval
        {
            set { }
            get
            {
                // Reads the value through the corridor drop view of the same native pointer.
                double ret = Module1.cbq((Bentley.Cif.GeometryModel.SDK.CorridorDrop*)GetNativeP());
                System.GC.KeepAlive(this);
                return ret;
            }
        }
		
        /// <summary>
        /// Write-only, and the value is ignored.
        /// </summary>
        public string Description
        {
            set { }
        }

        public Template Template
        {
            set { }
        }

        public unsafe double StartDistance
        {
            get 
            {
                // Reads the start distance from the base corridor element; it is not the same as
                // StartStation, which is 0.0 in the base.
                double ret = Module1.bji((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP());
                System.GC.KeepAlive(this);
                return ret;
            }
        }

        public unsafe double EndDistance
        {
            get 
            {
                double ret = Module1.bjh((Bentley.Cif.GeometryModel.SDK.BaseCorridorElement*)GetNativeP());
                System.GC.KeepAlive(this);
                return ret;
            }
        }

        /// <summary>
        /// The station properties default to 0.0 unless overridden.
        /// </summary>
        public virtual double StartStation
        {
          
            get
             { return 0.0; }
        }
        
        public virtual double StopStation
        {
           
            get 
            { return 0.0; }
        }

        public virtual double AdjustedStartStation
        {
          
            get
             { return 0.0; }
        }
        
        public virtual double AdjustedStopStation
        {
           
            get 
            { return 0.0; }
        }

        /// <summary>
        /// Both ends default to EntireElement in the base.
        /// </summary>
        public virtual DistanceDefinition.DistanceDefinitionMethod StartDistanceDefinitionMethod
        {
            get { return DistanceDefinition.DistanceDefinitionMethod.EntireElement; }
        }

        public virtual DistanceDefinition.DistanceDefinitionMethod EndDistanceDefinitionMethod
        {
            get { return DistanceDefinition.DistanceDefinitionMethod.EntireElement; }
            set { }
        }

        public virtual bool Has2dHorizontal
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
             { return false; }
        }

        public virtual double MinimumStartTransition
        {
            get { return 0.0; }
            set { }
        }

        public virtual double MinimumStopTransition
        {
            get { return 0.0; }
            set { }
        }

        public virtual bool TemplateEdited
         {
            [return: MarshalAs(UnmanagedType.U1)]
            get
             { return false; }
        }
        public TemplateDefinition GetTemplate()
        {
            return _GetTemplate();
        }

        public void SetTemplate(TemplateDefinition templateDef)
        {
            _SetTemplate(templateDef);
        }

        public void SetDistanceDefinition(double startStation, double stopStation)
        {
            _SetDistanceDefinition(startStation, stopStation);
        }

        /// <summary>
        /// The base returns null, not an empty list, so callers must check for null.
        /// </summary>
        public IList<TemplateDrop> Split(IList<double> splitDistanceAlongs)
        {
            return _Split(splitDistanceAlongs);
        }

        public void SetTemplateValue(string xmlFragment)
        {
            _SetTemplateValue(xmlFragment);
        }
    }
}
