// Stand-in for the host's service policy (Bentley.ECSystem.ECPolicy): assertion values by name; a policy can be made
// read-only; the names a policy type declares are the public static string fields of its nested class marked
// [ECPolicyAssertionNames].
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.ECSystem
{
    public abstract class ECPolicy
    {
        private readonly Dictionary<string, PolicyAssertion> assertions = new Dictionary<string, PolicyAssertion>();
        private bool readOnly;

        protected ECPolicy(ECPolicyEnforcement enforcement)
        {
            Enforcement = enforcement;
        }

        public ECPolicyEnforcement Enforcement { get; }

        public bool IsReadOnly
        {
            get { return readOnly; }
        }

        public void SetReadOnly()
        {
            readOnly = true;
        }

        public bool ContainsAssertionValue(string assertionName)
        {
            return assertions.ContainsKey(assertionName);
        }

        /// <summary>The assertion's value; null when it has none.</summary>
        public PolicyAssertion GetAssertionValue(string assertionName)
        {
            PolicyAssertion value;
            assertions.TryGetValue(assertionName, out value);
            return value;
        }

        public void SetAssertionValue(string assertionName, PolicyAssertion value)
        {
            if (readOnly)
                throw new InvalidOperationException("The policy is read-only");
            if (value == null)
                assertions.Remove(assertionName);
            else
                assertions[assertionName] = value;
        }

        public static ICollection<string> GetAllPolicyAssertionNames<TPolicy>() where TPolicy : ECPolicy
        {
            List<string> names = new List<string>();
            for (Type type = typeof(TPolicy); type != null && type != typeof(ECPolicy); type = type.BaseType)
            {
                foreach (Type nested in type.GetNestedTypes(BindingFlags.Public | BindingFlags.NonPublic))
                {
                    if (!nested.IsDefined(typeof(ECPolicyAssertionNamesAttribute), false))
                        continue;
                    foreach (FieldInfo field in nested.GetFields(BindingFlags.Public | BindingFlags.Static))
                    {
                        string name = field.FieldType == typeof(string) ? (string)field.GetValue(null) : null;
                        if (name != null && !names.Contains(name))
                            names.Add(name);
                    }
                }
            }
            return names;
        }
    }
}
