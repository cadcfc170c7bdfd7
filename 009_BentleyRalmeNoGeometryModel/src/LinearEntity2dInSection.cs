using Bentley.RalmeNo.LinearGeometry;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Derived class of LinearEntity2d for use in cross section objects.
    /// </summary>
    public sealed class LinearEntity2dInSection : LinearEntity2d
        {
        # region constructors
        /// <summary>
        /// The constructor.
        /// </summary>
        LinearEntity2dInSection() : base (false) {}

        /// <summary>
        /// Creates a new instance of this class.
        /// </summary>
        LinearEntity2dInSection (bool assignNewSyncId) : base (assignNewSyncId) { }

        /// <summary>
        /// Creates a new instance of the object.
        /// </summary>
        internal static new LinearEntity2dInSection Create()
            {
            // Equivalent to passing false for assignNewSyncId, so no new sync id is assigned.
            return new LinearEntity2dInSection();
            }

        /// <summary>
        /// The geometry based constructor.
        /// </summary>
        LinearEntity2dInSection (LinearElement element) : base (element, false) { }

        /// <summary>
        /// Creates a new instance of this class assigned the specified underlying geometry.
        /// </summary>
        public static new LinearEntity2dInSection Create (LinearElement geometry)
            {
            return new LinearEntity2dInSection (geometry);
            }
        # endregion constructors

        /// <summary>
        /// Creates a shallow copy of this instance.
        /// </summary>
        /// <returns>a shallow copy of this instance.</returns>
        public override LinearEntity2d ShallowCopy()
            {
            // The copy shares this instance's BaseGeometry rather than copying it, and carries
            // over only GeometryClass, State and GeometricSpace.
            return new LinearEntity2dInSection (this.BaseGeometry)
                { GeometryClass = this.GeometryClass, State = this.State, GeometricSpace = this.GeometricSpace };
            }
        /// <summary>
        /// These empty internal overrides satisfy the base classes' guards, which outside
        /// assemblies cannot override, so only this library can derive linear entities.
        /// </summary>
        internal override void DoNotInheritFromLinearEntityInAnOutsideAssembly()
            {
            }
        internal override void DoNotInheritFromLinearEntity2dInAnOutsideAssembly()
            {
            }
        }
    }
