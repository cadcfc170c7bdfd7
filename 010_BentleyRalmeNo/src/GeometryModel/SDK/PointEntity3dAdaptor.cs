#region

using System.Runtime.ExceptionServices;
using CompilerServices = System.Runtime.CompilerServices;
using InteropServices = System.Runtime.InteropServices;

#endregion

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// [ PointEntity3dEnumeratorBase subclass ]
    /// Adapts native collection class Bentley.Cif.SDK.NativePointEntity3dCollection for enumeration.
    /// </summary>
    internal unsafe class PointEntity3dAdaptor : Bentley.RalmeNo.SDK.PointEntity3dEnumeratorBase
    {
        #region Constructors and Destructors
        
        /// <summary>
        /// The native collection pointer goes to the enumerator base, which walks it with Reset and
        /// MoveNext. A null pointer gives an empty walk.
        /// </summary>
        public PointEntity3dAdaptor(Bentley.Cif.SDK.NativePointEntity3dCollection* col) : base(col)
        {
        }
        
        #endregion
    } // end of PointEntity3dAdaptor
} // end of Bentley.RalmeNo.GeometryModel.SDK namespace
