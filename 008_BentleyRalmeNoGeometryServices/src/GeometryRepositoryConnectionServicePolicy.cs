using System;

using Bentley.ECSystem;

namespace Bentley.RalmeNo.Geometry.Services
{
    /// <summary>
    ///    This class represents a policy governing the creation and opening of of
    ///    geometrys.
    /// </summary>
    public class GeometryRepositoryConnectionServicePolicy : ECPolicy
    {
        private static GeometryRepositoryConnectionServicePolicy s_defaultPolicy;

        #region Constructors

        // Static Constructor
        // Class level instance of default policy
        static GeometryRepositoryConnectionServicePolicy()
        {
            // The default refuses both creating and opening; FillDefaultAssertionValues uses these
            // values for any assertion a provider leaves unset.
            s_defaultPolicy = new GeometryRepositoryConnectionServicePolicy();
            s_defaultPolicy.Creatable = new PolicyAssertion(false);
            s_defaultPolicy.Openable = new PolicyAssertion(false);

            // Set read-only last, after both assertions are assigned, because this one instance is
            // shared by every service.
            s_defaultPolicy.SetReadOnly();
        }

        /// <summary>
        ///    Constructs a policy instance with the default
        ///    enforcement flag
        /// </summary>
        public GeometryRepositoryConnectionServicePolicy() : base(ECPolicyEnforcement.Existence) { }

        #endregion

        #region Defaulted Policy

        /// <summary>
        /// Gets the service default policy
        /// </summary>
        internal static GeometryRepositoryConnectionServicePolicy DefaultPolicy
        {
            // Internal, so outside code reaches the default only through a service's
            // DefaultPolicy.
            get { return s_defaultPolicy; }
        }

        #endregion

        #region Policy Assertion Definitions

        /// <summary>
        ///    String definitions for the supported assertions.
        /// </summary>
        [ECPolicyAssertionNames]
        public static class PolicyAssertionNames
        {
            /// <summary>
            ///    This assertion specifies if geometrys may be created within the
            ///    context
            /// </summary>
            public static readonly String Creatable = "Creatable";

            /// <summary>
            ///    This assertion specifies if geometrys may be opened within the
            ///    context
            /// </summary>
            public static readonly String Openable = "Openable";

            static PolicyAssertionNames()
            {
                // Creating an instance forces the policy type's static initialisation when the
                // names class is first used.
                new GeometryRepositoryConnectionServicePolicy();
            }
        }


        /// <summary>
        /// Gets or sets the Creatable policy assertion
        /// </summary>
        [ECPolicyAssertion]
        public PolicyAssertion Creatable
        {
            // Keyed by the names in PolicyAssertionNames; renaming those strings changes which
            // stored assertion is read.
            get { return GetAssertionValue(PolicyAssertionNames.Creatable); }
            set { SetAssertionValue(PolicyAssertionNames.Creatable, value); }
        }

        /// <summary>
        /// Gets or sets the Openable policy assertion
        /// </summary>
        [ECPolicyAssertion]
        public PolicyAssertion Openable
        {
            get { return GetAssertionValue(PolicyAssertionNames.Openable); }
            set { SetAssertionValue(PolicyAssertionNames.Openable, value); }
        }

        #endregion
    }
}
