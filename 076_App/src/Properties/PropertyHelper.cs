/*
 * Provides a resource accessor that creates its ResourceManager on first use and keeps an optional
 * culture override. It also provides a string-concatenation extension placed in the
 * System.Collections.Generic namespace, so it is in scope wherever that namespace is imported.
 */
using System;
using System.Collections.Generic;

using System.Reflection;

namespace Properties
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Resources
    {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Resources()
        {
        }

        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    // Created on first access and then reused; the base name
                    // "Properties.Resources" is looked up in the assembly that contains this
                    // class.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Properties.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                // Stays null until a value is set.
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

    }
}


namespace System.Collections.Generic
{
    public static class ExtensionMethods
    {
        /// <summary>
        /// Joins the selector's result for each element in order, e.g. {1, 2, 3} with x =&gt;
        /// x.ToString() gives "123".
        /// </summary>
        public static string Sum<T>(this IEnumerable<T> input,
            Func<T, string> selector)
        {
            // A null sequence gives an empty string instead of throwing.
            if (input == null) return "";
            var result = "";
            foreach (var value in input)
            {
                result += selector.Invoke(value);
            }
            return result;
        }
    }
}
