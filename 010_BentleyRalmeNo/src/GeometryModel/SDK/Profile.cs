using System;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeProfile = Bentley.Cif.GeometryModel.SDK.Profile;
    using Bentley.RalmeNo.SDK;
    using Bentley.RalmeNo.LinearGeometry;

    /// <summary>
    /// Strongly typed base class for all Profiles.
    /// </summary>
    public abstract class Profile : FeaturizedModelEntity
    {
        /// <summary>
        /// Constructor for internal use only.
        /// </summary>
        /// <param name="native"></param>
        protected internal unsafe Profile(NativeProfile* native)
        : base((Cif.SDK.ConsensusItem*)native)
        {
        }

        /// <summary>
        /// Returns the native handle held by the base as a profile pointer; the cast does no type
        /// check, so it assumes the object was built through the profile constructor.
        /// </summary>
        internal unsafe NativeProfile* GetNativeP()
        {
            return (NativeProfile*)this.m_native;
        }

        /// <summary>
        /// This function is a child-wrapper entry point for SetFeatureDefinition
        /// </summary>
        /// <param name="featureDefinitionName">System Table name</param>
        /// <param name="featureName">Feature Definition name</param>
        /// <returns>
        /// False if operation failed
        /// </returns>
        protected virtual bool _SetFeatureDefinition(string featureDefinitionName, string featureName)
        {
            // Base behaviour reports failure; only a subclass that overrides this entry point can
            // actually set a feature definition.
            return false;
        }

        /// <summary>
        /// This function is a child-wrapper entry point for SetFeatureDefinition
        /// </summary>
        /// <param name="featureName">Feature Definition name</param>
        /// <returns>
        /// False if operation failed
        /// </returns>
        protected virtual bool _SetFeatureDefinition(string featureName)
        {
            // Base behaviour reports failure, so calling the one-argument overload on a plain
            // profile always returns false.
            return false;
        }

        /// <summary>
        /// Assigns geometry to this profile using the given consensus item.
        /// </summary>
        /// <param name="profileGeometry">The consensus item indicating the geometry</param>
        protected virtual void _AssignGeometry(ProfileElement profileGeometry)
        {
        }
        
        /// <summary>
        /// Sets the FeatureDefinition Item of this Profile 
        /// </summary>
        /// <param name="featureDefinitionName">System Table name</param>
        /// <param name="featureName">Feature Definition name</param>
        /// <returns>
        /// False if the given settings are invalid
        /// </returns>
        public bool SetFeatureDefinition(string featureDefinitionName, string featureName)
        {
            // Public entry forwards to the virtual hook so subclasses decide the result; the
            // return value is whatever the override gives.
            return _SetFeatureDefinition(featureDefinitionName, featureName);
        }

        /// <summary>
        /// Sets the FeatureDefinition Item of this Profile to Linear's Feaure Definitions.
        /// </summary>
        /// <param name="featureName">Feature Definition name</param>
        /// <returns>
        /// False if the given settings are invalid
        /// </returns>
        public bool SetFeatureDefinition(string featureName)
        {
            return _SetFeatureDefinition(featureName);
        }

        /// <summary>
        /// Assigns geometry to this profile using the given consensus item.
        /// </summary>
        /// <param name="profileGeometry">The consensus item indicating the geometry</param>
        public void AssignGeometry(ProfileElement profileGeometry)
        {
            // The base hook does nothing, so geometry is assigned only when a subclass overrides
            // it.
            _AssignGeometry(profileGeometry);
        }
    }
}

namespace Bentley.RalmeNo.SDK
{
    using unsafe NativeCollectionBase = Bentley.Cif.SDK.ObjectCollectionBase;
    using System;
    using Bentley;

    internal abstract partial class ProfileCollectionBase : IDisposable
    {
        private unsafe Bentley.Cif.SDK.NativeProfileCollection* m_col;
        /// <summary>
        /// Rewinds the native cursor so enumeration can start again; a null collection pointer
        /// makes this a no-op.
        /// </summary>
        internal unsafe void Reset()
        {
            Bentley.Cif.SDK.NativeProfileCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                Module1.aur((NativeCollectionBase*)thisPtr);
            }
            // Keeps this wrapper reachable until the native call returns, so a finalizer cannot
            // release the collection mid-call.
            GC.KeepAlive(this);
        }
        /// <summary>
        /// Advances the native cursor; with no native collection there is nothing to walk, so it
        /// reports the end at once.
        /// </summary>
        internal unsafe bool MoveNext()
        {
            Bentley.Cif.SDK.NativeProfileCollection* thisPtr = m_col;
            if (thisPtr != null)
            {
                bool resultTmp = Module1.aus((NativeCollectionBase*)thisPtr);
                GC.KeepAlive(this);
                return resultTmp;
            }
            GC.KeepAlive(this);
            return false;
        }

        /// <summary>
        /// Native release runs only on explicit disposal; a finalizer pass with disposing false
        /// leaves the collection untouched.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                Release();
            }
        }
        
        public void Dispose()
        {
            Dispose(true);
            // Release has already run, so finalization is skipped to avoid a second release.
            GC.SuppressFinalize(this);
        }
    }
}
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    using unsafe NativeProfiles = Bentley.Cif.SDK.NativeProfileCollection;
    using System;
    using Bentley.RalmeNo.SDK;

    // Adaptor class that will wrap a native collection
    internal class ProfileAdaptor : ProfileCollectionBase
    {
        public unsafe ProfileAdaptor(NativeProfiles* col) : base(col)
        {
        }
    }
}
