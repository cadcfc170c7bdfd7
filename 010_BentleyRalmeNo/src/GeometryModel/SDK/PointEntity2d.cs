using Bentley.Cif.GeometryModel.SDK;
using Bentley.Cif.SDK;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Common;
using Bentley.GeometryNET.Structs;
using System.Runtime.InteropServices;


namespace Bentley.RalmeNo.GeometryModel.SDK
{
/// <summary>
///  Class Wrapper of PointEntity2d
///
///  See <see cref="Bentley.Cif.GeometryModel.SDK.PointEntity2d"/> in the unmanaged API.
/// </summary>
public abstract class PointEntity2d : FeaturizedModelEntity
    {
        /// <summary>   Constructor intended to be called by internal code who knows what they are doing to get this set up right. </summary>
        ///
        /// <param name="native">   Native pointer </param>
        ///
        protected internal unsafe PointEntity2d
        (
        Bentley.Cif.GeometryModel.SDK.PointEntity2d*     native
        ) : base( (Bentley.Cif.SDK.ConsensusItem*)native )
        {
        }

        /// <summary>
        /// U1 marshals the bool as a single byte, matching a one-byte native bool.
        /// </summary>
        [return:MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition (string featureDefinitionName)
        {
        // The base hooks report failure; a concrete subclass must override them for feature
        // assignment to succeed.
        return false;
        }

        [return:MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition (string featureDefinitionName, string featureName)
        {
        return false;
        }

        [return:MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetFeatureDefinition (FeatureDefinition featureDefinition)
        {
        return false;
        }

        [return:MarshalAs (UnmanagedType.U1)]
        protected virtual bool _SetDetails (string description, string name)
        {
        return false;
        }
        /// <summary>
        ///  Accessor (setter) for the _Coordinates property
        /// </summary>
        protected virtual Bentley.GeometryNET.DPoint3d _Coordinates
        {
        // The base getter gives the origin and the base setter discards the value, until a subclass
        // overrides them (as the other accessors).
        get
        {
        return new Bentley.GeometryNET.DPoint3d();
        }
        set
        {
        }
        }

        /// <summary>
        ///  Accessor for the _Description property
        /// </summary>
        protected virtual string _Description
        {
        get
        {
        // The base returns null for Description and 0.0 for Rotation, and the base setters ignore
        // their values, until a subclass overrides them.
        return null;
        }
        set
        {
        }
        }

        /// <summary>
        ///  Accessor for the _Rotation property
        /// </summary>
        protected virtual double _Rotation
        {
        get
        {
        return 0.0;
        }
        set
        {
        }
        }
        /// <summary>
        ///  The point location
        /// </summary>
        public Bentley.GeometryNET.DPoint3d Coordinates
        {
        get
        {
        return _Coordinates;
        }
        set
        {
        _Coordinates = value; 
        }
        }

        /// <summary>
        ///  Optional descriptive string
        /// </summary>
        public string Description
        {
        get
        {
        return _Description; 
        }
        set
        {
        _Description = value; 
        }
        }
        /// <summary>
        /// All three SetFeatureDefinition overloads return false unless the matching hook is
        /// overridden.
        /// </summary>
        [return:MarshalAs (UnmanagedType.U1)]
        public bool             SetFeatureDefinition(string featureDefinitionName)
        {
            return _SetFeatureDefinition(featureDefinitionName)
            ;
        }
        [return:MarshalAs (UnmanagedType.U1)]
        public bool             SetFeatureDefinition(string featureDefinitionName , string featureName)
        {
            return _SetFeatureDefinition(featureDefinitionName, featureName)
            ;
        }
        [return:MarshalAs (UnmanagedType.U1)]
        public bool             SetFeatureDefinition(FeatureDefinition featureDefinition)
        {
            return _SetFeatureDefinition(featureDefinition)
            ;
        }
        [return:MarshalAs (UnmanagedType.U1)]
        public bool             SetDetails(string description , string name)
        {
            // The arguments go in the order description then name, matching the hook's parameters.
            return _SetDetails(description, name)
            ;
        }

        /// <summary>
        ///  Rotation
        /// </summary>
        public double Rotation
        {
        get
        {
        return _Rotation; 
        }
        set
        {
        // With the base hooks, setting Rotation is discarded and reading it gives 0.0.
        _Rotation = value; 
        }
        }
    } // PointEntity2d
}
