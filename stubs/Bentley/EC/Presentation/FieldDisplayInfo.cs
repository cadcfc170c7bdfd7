// Stand-in for the host's description of one column of a content view (Bentley.EC.Presentation.FieldDisplayInfo): its
// name, label, whether it is shown and read-only, its width, and how the value is read (the property name, or an
// expression with the syntax named by PresentationConstants) and its type.
using System;
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Presentation
{
    public class FieldDisplayInfo
    {
        public FieldDisplayInfo(IECProperty property)
            : this(property.Name, property.DisplayLabel, true, false, property.Name, null, null)
        {
            Property = property;
        }

        public FieldDisplayInfo(string name, string label, bool visible, bool readOnly, string accessor, string accessorSyntax, Type type)
        {
            Name = name;
            Label = label;
            Visible = visible;
            ReadOnly = readOnly;
            Accessor = accessor;
            AccessorSyntax = accessorSyntax;
            Type = type;
            Width = 100;
        }

        /// <summary>A column of an array property.</summary>
        public FieldDisplayInfo(IECProperty property, string name, string label, Type type)
            : this(name, label, true, false, name, null, type)
        {
            Property = property;
        }

        public IECProperty Property { get; }

        public string Name { get; set; }

        public string Label { get; set; }

        public bool Visible { get; set; }

        public bool ReadOnly { get; set; }

        public int Width { get; set; }

        public string Accessor { get; }

        public string AccessorSyntax { get; }

        public Type Type { get; }
    }
}
