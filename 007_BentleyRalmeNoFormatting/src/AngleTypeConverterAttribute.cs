using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Attribute that will trigger an IPropertyValueFormatter to use the Angle Editor
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Struct | AttributeTargets.Method | AttributeTargets.Property)]
    public sealed class AngleTypeConverterAttribute : Attribute
        {
        /// <summary>
        /// Creates a new <see cref="AngleTypeConverterAttribute" /> instance.
        /// </summary>
        public AngleTypeConverterAttribute()
            {
            }
        }
    }
