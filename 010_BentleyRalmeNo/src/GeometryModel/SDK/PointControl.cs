using System;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.Geometry.SDK;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.GeometryModel.SDK
    {
    #region Parameter Classes

    /// <summary>
    /// Using Param to hold Point Control parameters.
    /// </summary>
    public class PointControlParameter
        {
        /// <summary>
        /// The constructor with parameters.
        /// </summary>
        /// <param name="planAlignment"></param>
        /// <param name="profileEntity"></param>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        /// <param name="controlMode"></param>
        /// <param name="controlType"></param>
        public PointControlParameter(Alignment planAlignment, Profile profileEntity, double startDistance, double endDistance, PointControlMode controlMode, PointControlType controlType)
            {
            // Only the reference level starts unset; the name, description, feature definition,
            // priority and the four offsets keep their type defaults until a setter is called.
            mSuperElevation = null;
            mPlanAlignment = planAlignment;
            mProfileEntity = profileEntity;
            mStartDistance = startDistance;
            mEndDistance = endDistance;
            mControlMode = controlMode;
            mControlType = controlType;
            }

        /// <summary>
        /// The Plan Alignment Entity.
        /// </summary>
        public Alignment PlanAlignment
            {
            get { return mPlanAlignment; }
            }
        /// <summary>
        /// The Profile Entity.
        /// </summary>
        public Profile ProfileEntity
            {
            get { return mProfileEntity; }
            }
        /// <summary>
        /// The start distance.
        /// </summary>
        public double StartDistance
            {
            get { return mStartDistance; }
            }
        /// <summary>
        /// The end distance.
        /// </summary>
        public double EndDistance
            {
            get { return mEndDistance; }
            }
        /// <summary>
        /// The Point Control Mode.
        /// </summary>
        public PointControlMode ControlMode
            {
            get { return mControlMode; }
            }
        /// <summary>
        /// The Point Control Type.
        /// </summary>
        public PointControlType ControlType
            {
            get { return mControlType; }
            }
        /// <summary>
        /// The description of created point control.
        /// </summary>
        public string Description
            {
            get { return mDescription; }
            set { mDescription = value; }
            }
        /// <summary>
        /// The point name of created point control.
        /// </summary>
        public string PointName
            {
            get { return mPointName; }
            set { mPointName = value; }
            }
        /// <summary>
        /// The attachment definition.
        /// </summary>
        public string FeatureDefinition
            {
            get { return mFeatureDefinition; }
            set { mFeatureDefinition = value; }
            }
        /// <summary>
        /// The SuperElevation name used as reference level.
        /// </summary>
        public SuperElevation SuperElevation // NOTE: This is used as reference level
            {
            get { return mSuperElevation; }
            set { mSuperElevation = value; }
            }
        /// <summary>
        /// If this point is used as secondary alignment anchor.
        /// </summary>
        public bool UseAsSecondaryAlignment
            {
            // Marshalled as a one-byte value so the flag crosses the native boundary as a single
            // byte, not a four-byte Win32 BOOL.
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get { return mUseAsSecondaryAlignment; }
            [param: MarshalAsAttribute(UnmanagedType.U1)]
            set { mUseAsSecondaryAlignment = value; }
            }
        /// <summary>
        /// The priority of this point control.
        /// </summary>
        public int Priority
            {
            get { return mPriority; }
            set { mPriority = value; }
            }
        /// <summary>
        /// start horizontal offset
        /// </summary>
        public double StartOffsetHorizontal
            {
            get { return mStartOffsetHorizontal; }
            set { mStartOffsetHorizontal = value; }
            }
        /// <summary>
        /// stop horizontal offset
        /// </summary>
        public double StopOffsetHorizontal
            {
            get { return mStopOffsetHorizontal; }
            set { mStopOffsetHorizontal = value; }
            }
        /// <summary>
        /// start vertical offset
        /// </summary>
        public double StartOffsetVertical
            {
            get { return mStartOffsetVertical; }
            set { mStartOffsetVertical = value; }
            }
        /// <summary>
        /// stop vertical offset
        /// </summary>
        public double StopOffsetVertical
            {
            get { return mStopOffsetVertical; }
            set { mStopOffsetVertical = value; }
            }

        /// <summary>
        /// The plan alignment, profile, distances, mode and type are fixed at construction; only
        /// the optional fields below have setters.
        /// </summary>
        private Alignment mPlanAlignment;
        private Profile mProfileEntity;
        private double mStartDistance;
        private double mEndDistance;
        private PointControlMode mControlMode;
        private PointControlType mControlType;
        private string mDescription;
        private string mPointName;
        private string mFeatureDefinition;
        /// <summary>
        /// Null means no superelevation is used as the reference level.
        /// </summary>
        private SuperElevation mSuperElevation;
        private bool mUseAsSecondaryAlignment;
        private int mPriority;
        private double mStartOffsetHorizontal;
        private double mStopOffsetHorizontal;
        private double mStartOffsetVertical;
        private double mStopOffsetVertical;
        }
    #endregion

    /// <summary>
    /// Represents a PointControl in a corridor.
    /// </summary>
    /// <doc_internal/>
    public abstract class PointControl : NamedModelEntity
        {
        /// <summary>
        /// Method new Point Control .
        /// Pointer should not cross managed and unmanaged boundary
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe PointControl
            (
            Bentley.Cif.GeometryModel.SDK.PointControl* native
            ) : base((Bentley.Cif.SDK.ConsensusItem*)native)
            {
            }

        /// <doc_exclude/>
        public unsafe Bentley.Cif.GeometryModel.SDK.PointControl* GetNativeP()
            {
            // Reinterprets the base class's native pointer; this holds because the constructor
            // passed a native point control into the base.
            return (Bentley.Cif.GeometryModel.SDK.PointControl*)m_native;
            }

        /// <summary>
        /// Virtual method distance define.
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        protected virtual void _SetDistanceDefine(double startDistance, double endDistance)
            {
            }
        /// <summary>
        /// Method to set distance define to this point control.
        /// Use this method to change <B> StartDistance </B> and <B> EndDistance </B> properties together with a single transaction.
        /// </summary>
        /// <param name="startDistance"></param>
        /// <param name="endDistance"></param>
        public void SetDistanceDefine(double startDistance, double endDistance)
            {
            // Both distances go through one virtual call, so an override can apply them as a
            // single change instead of two separate property writes.
            _SetDistanceDefine(startDistance, endDistance);
            }
        /// <summary>
        /// Method to get/set active state of this point control.
        /// </summary>
        public unsafe bool Enabled
            {
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                // The native pointer is read from this object, so it must not be collected while
                // the native call runs.
                bool tmp = Module1.bva(GetNativeP());
                // Keeps this wrapper reachable until the native read returns; without it the
                // collector could finalize the object mid-call and release the native item.
                GC.KeepAlive(this);
                return tmp;
                }
            // The setter body is empty, so assigning Enabled changes nothing on this class.
            [param: MarshalAsAttribute(UnmanagedType.U1)]
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set using as secondary alignment state in this point control.
        /// </summary>
        public unsafe bool UseAsSecondaryAlignment
            {
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                bool tmp = Module1.buy(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            [param: MarshalAsAttribute(UnmanagedType.U1)]
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set priority in this point control.
        /// </summary>
        public unsafe int Priority
            {
            get
                {
                int tmp = Module1.bux(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set point control type in this point control.
        /// </summary>
        public unsafe PointControlType ControlType
            {
            get
                {
                // The native value arrives as an int and is cast without range checking; an
                // unknown value becomes an undefined PointControlType.
                int tmp = Module1.buw(GetNativeP());
                GC.KeepAlive(this);
                return (PointControlType)tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set horiz start offset of this point control.
        /// </summary>
        public unsafe double HorizontalStartOffset
            {
            get
                {
                double tmp = Module1.buv(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to get or set horiz end offset of this point control.
        /// </summary>
        public unsafe double HorizontalStopOffset
            {
            get
                {
                double tmp = Module1.buu(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to get/set vert start offset of this point control .
        /// </summary>
        public unsafe double VerticalStartOffset
            {
            get
                {
                double tmp = Module1.but(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <doc_exclude/>
        public unsafe double VerticalStopOffset
            {
            get
                {
                double tmp = Module1.bus(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to set point name in this point control.
        /// </summary>
        public string PointName
            {
            set
                {
                }
            }
        /// <summary>
        /// Method to set description in this point control
        /// </summary>
        public string Description
            {
            set
                {
                }
            }
        /// <summary>
        /// Method to get point control mode in this point control.
        /// </summary>
        public unsafe PointControlMode Mode
            {
            get
                {
                // Cast without validation, as for ControlType.
                int tmp = Module1.bul(GetNativeP());
                GC.KeepAlive(this);
                return (PointControlMode)tmp;
                }
            set
                {
                }
            }
        /// <summary>
        /// Method to set Alignment in this point control.
        /// </summary>
        public Alignment PlanAlignment
            {
            set
                {
                }
            }
        /// <summary>
        /// Method to set profile alignment in this point control.
        /// </summary>
        public Profile ProfileEntity
            {
            set
                {
                }
            }
        /// <summary>
        /// Determine if this control point has been inactive.
        /// </summary>
        public unsafe bool ChangedToDisabled
            {
            // A one-byte boolean return, matching the native bool.
            [return: MarshalAsAttribute(UnmanagedType.U1)]
            get
                {
                bool tmp = Module1.buz(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <doc_exclude/>
        public unsafe double FeatureDefinitionRange
            {
            get
                {
                double tmp = Module1.buk(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <summary>
        /// Method to get elevation in this point control.
        /// </summary>
        public unsafe double Elevation
            {
            get
                {
                double tmp = Module1.buj(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <summary>
        /// Method to get grade in this point control.
        /// </summary>
        public unsafe double Grade
            {
            get
                {
                double tmp = Module1.bui(GetNativeP());
                GC.KeepAlive(this);
                return tmp;
                }
            }
        /// <doc_exclude/>
        public string SuperelevationReferencePoint
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public string CenterCantName
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public string LeftCantName
            {
            set
                {
                }
            }
        /// <doc_exclude/>
        public string RightCantName
            {
            set
                {
                }
            }
        }
    }
