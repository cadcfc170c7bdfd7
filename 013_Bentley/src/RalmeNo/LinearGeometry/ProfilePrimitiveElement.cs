namespace Bentley.RalmeNo.LinearGeometry
    {
    using Bentley.GeometryNET;
    using Bentley.Cif.LinearGeometry;

    /// <summary>
    /// This is the base for single, non-complex profile pieces, and carries CurveSetInfo for
    /// packaging.
    /// </summary>
    public unsafe abstract partial class ProfilePrimitiveElement : ProfileElement, IPrimitive
        {
        /// <summary>
        /// Specific information for format and packaging of primitive curves.
        /// </summary>
        public virtual CurveSetInfo CurveSetInfo { get; set; }

        /// <summary>
        /// Creates an unmanged ProfileElement. 
        /// </summary>
        /// <param name="linearElP">Unmanaged linear elment pointer.</param>
        protected unsafe ProfilePrimitiveElement(IBcVLinearEl* linearElP) : base(linearElP)
            {
            }
        /// <summary>
        /// Protected constructor for use in derived clases where no initialization is to be performed.
        /// </summary>
        protected ProfilePrimitiveElement()
            {
            }
        }
    }
