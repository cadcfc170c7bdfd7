// Stand-in for the host's EC property pane (Bentley.ECObjects.UI.ECPropertyPane): a grid of the first instance's
// properties, highest priority first, each row its display label and value; a value typed into a row is written to
// every instance of the set (a read-only lightweight property's row takes none). Integer properties with standard values and booleans with display strings show and take
// those strings; a property marked to require a reload makes the pane read every value again after its edit. The
// static helpers make and set the custom attributes the pane reads (category, priority, boolean display strings,
// standard values, extended type, reload).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.UI
{
    public class ECPropertyPane : UserControl
    {
        /// <summary>The standard extended types a property pane knows (the value of an extended type's "Standard").</summary>
        public enum PropertyExtendedType
        {
            NotSpecial = 0,
            Distance = 1,
            Area = 2,
            VolumeEN = 3,
            Angle = 4,
            Direction = 5,
            Coordinate = 6,
        }

        private static readonly ECPrimitiveType ListType = new ECPrimitiveType("object");
        private readonly DataGridView grid = new DataGridView();
        private ECInstanceListSet instances;

        public ECPropertyPane(object host, object context, object settings, string name, bool showToolbar, bool showDescription, bool readOnly, object filter, int minimumHeight)
        {
            Name = name;
            grid.Dock = DockStyle.Fill;
            grid.AllowUserToAddRows = false;
            grid.AllowUserToDeleteRows = false;
            grid.RowHeadersVisible = false;
            grid.Columns.Add("Label", "Property");
            grid.Columns.Add("Value", "Value");
            grid.Columns[0].ReadOnly = true;
            grid.Columns[1].ReadOnly = readOnly;
            grid.CellEndEdit += (s, e) => WriteRow(e.RowIndex);
            grid.CurrentCellChanged += (s, e) => OnRowSelected();
            Controls.Add(grid);
        }

        /// <summary>The grid's rows: each property's display label and shown value.</summary>
        public DataGridView Grid
        {
            get { return grid; }
        }

        /// <summary>Raised when a row is selected: the selected property's value in the first instance.</summary>
        public event PropertySelectedChangedHandler PropertySelectedChanged;

        /// <summary>Whether the pane merges its saved state (kept, not read here).</summary>
        public bool MergeState { get; set; }

        /// <summary>The height that shows every row.</summary>
        public int NaturalHeight
        {
            get { return grid.ColumnHeadersHeight + grid.Rows.GetRowsHeight(DataGridViewElementStates.Visible) + 2; }
        }

        /// <summary>Reads the rows again from the instances.</summary>
        protected virtual void ReloadInstanceLists()
        {
            SetInstanceListSet(instances);
        }

        public void ReloadProperties()
        {
            ReloadInstanceLists();
        }

        /// <summary>Shows every row's value again.</summary>
        public void RefreshProperties()
        {
            IECInstance first = Instances().FirstOrDefault();
            if (first == null)
                return;
            foreach (DataGridViewRow row in grid.Rows)
            {
                IECProperty property = (IECProperty)row.Tag;
                row.Cells[1].Value = ToDisplay(property, first.GetPropertyValue(property.Name));
            }
        }

        /// <summary>The converter type named by the property's extended type; null when it names none.</summary>
        public static Type GetTypeConverter(IECProperty property)
        {
            IECInstance extendedType = property.GetCustomAttributes("ExtendedType");
            if (extendedType == null || extendedType.GetPropertyValue("TypeConverter") == null || extendedType["TypeConverter"].IsNull)
                return null;
            return Type.GetType(extendedType["TypeConverter"].StringValue);
        }

        /// <summary>A converter of the type GetTypeConverter names; null when it names none.</summary>
        public static System.ComponentModel.TypeConverter GetTypeConverterInstance(IECProperty property)
        {
            Type type = GetTypeConverter(property);
            return type == null ? null : (System.ComponentModel.TypeConverter)Activator.CreateInstance(type);
        }

        /// <summary>Whether the property is marked as one the pane does not show.</summary>
        public static bool IsHidden(IECProperty property)
        {
            return property.GetCustomAttributes("HideProperty") != null;
        }

        public void SetInstanceListSet(ECInstanceListSet listSet)
        {
            instances = listSet;
            grid.Rows.Clear();
            IECInstance first = Instances().FirstOrDefault();
            if (first == null)
                return;
            foreach (IECProperty property in first.ClassDefinition.OrderByDescending(GetPriority))
            {
                int row = grid.Rows.Add(property.DisplayLabel, ToDisplay(property, first.GetPropertyValue(property.Name)));
                grid.Rows[row].Tag = property;
                Bentley.ECObjects.Lightweight.LightweightProperty lightweight = property as Bentley.ECObjects.Lightweight.LightweightProperty;
                if (lightweight != null && lightweight.IsReadOnly)
                    grid.Rows[row].ReadOnly = true;
            }
        }

        private void OnRowSelected()
        {
            IECInstance first = Instances().FirstOrDefault();
            if (grid.CurrentRow == null || grid.CurrentRow.Tag == null || first == null || PropertySelectedChanged == null)
                return;
            PropertySelectedChanged(this, new PropertySelectedChangedEventArgs(first.GetPropertyValue(((IECProperty)grid.CurrentRow.Tag).Name)));
        }

        private IEnumerable<IECInstance> Instances()
        {
            return instances == null ? Enumerable.Empty<IECInstance>() : instances.SelectMany(list => list);
        }

        private void WriteRow(int row)
        {
            IECProperty property = (IECProperty)grid.Rows[row].Tag;
            object text = grid.Rows[row].Cells[1].Value;
            object value = FromDisplay(property, text == null ? string.Empty : text.ToString());
            foreach (IECInstance instance in Instances())
                instance[property.Name].NativeValue = value;
            if (property.GetCustomAttributes("RequiresReload") != null)
                SetInstanceListSet(instances);
        }

        private static int GetPriority(IECProperty property)
        {
            IECInstance attribute = property.GetCustomAttributes("PropertyPriority");
            return attribute == null ? 0 : attribute["Priority"].IntValue;
        }

        private static string ToDisplay(IECProperty property, IECPropertyValue value)
        {
            if (value == null || value.IsNull)
                return string.Empty;
            IECInstance standard = property.GetCustomAttributes("StandardValues");
            if (standard != null)
            {
                int index = Array.IndexOf((int[])standard["Values"].NativeValue, value.IntValue);
                if (index >= 0)
                    return ((string[])standard["DisplayStrings"].NativeValue)[index];
            }
            IECInstance booleans = property.GetCustomAttributes("BooleanDisplay");
            if (booleans != null)
                return value.IntValue != 0 ? booleans["TrueString"].StringValue : booleans["FalseString"].StringValue;
            return value.StringValue;
        }

        private static object FromDisplay(IECProperty property, string text)
        {
            IECInstance standard = property.GetCustomAttributes("StandardValues");
            if (standard != null)
            {
                int index = Array.IndexOf((string[])standard["DisplayStrings"].NativeValue, text);
                if (index >= 0)
                    return ((int[])standard["Values"].NativeValue)[index];
            }
            IECInstance booleans = property.GetCustomAttributes("BooleanDisplay");
            if (booleans != null)
                return text == booleans["TrueString"].StringValue;
            return text;
        }

        private static IECInstance CreateAttribute(string className, params KeyValuePair<string, object>[] values)
        {
            ECClass attributeClass = new ECClass(className);
            foreach (KeyValuePair<string, object> value in values)
            {
                IECType type = value.Value is int ? ECObjects.IntegerType : value.Value is bool ? ECObjects.BooleanType
                    : value.Value is string || value.Value == null ? ECObjects.StringType : (IECType)ListType;
                attributeClass.Add(new ECProperty(value.Key, type));
            }
            IECInstance attribute = attributeClass.CreateInstance();
            foreach (KeyValuePair<string, object> value in values)
                attribute[value.Key].NativeValue = value.Value;
            return attribute;
        }

        private static KeyValuePair<string, object> Pair(string name, object value)
        {
            return new KeyValuePair<string, object>(name, value);
        }

        public static IECInstance CreateCategory(string name, string displayLabel, string description, int priority, bool expand)
        {
            return CreateAttribute("Category", Pair("Name", name), Pair("DisplayLabel", displayLabel), Pair("Description", description),
                Pair("Priority", priority), Pair("Expand", expand));
        }

        public static IECInstance CreateBooleanDisplayStringsAttribute(string trueString, string falseString)
        {
            return CreateAttribute("BooleanDisplay", Pair("TrueString", trueString), Pair("FalseString", falseString));
        }

        public static IECInstance CreateStandardIntValuesAttribute(bool mustBeFromList, string[] displayStrings, int[] values)
        {
            return CreateAttribute("StandardValues", Pair("MustBeFromList", mustBeFromList), Pair("DisplayStrings", displayStrings), Pair("Values", values));
        }

        public static void SetPriority(IECProperty property, int priority)
        {
            property.SetCustomAttribute(CreateAttribute("PropertyPriority", Pair("Priority", priority)));
        }

        public static void SetCategory(IECClass ecClass, IECInstance category)
        {
            ecClass.SetCustomAttribute(category);
        }

        public static void SetCategory(IECProperty property, IECInstance category)
        {
            property.SetCustomAttribute(category);
        }

        /// <summary>A named editor kind for a property (the pane shows every kind as text).</summary>
        public static IECInstance CreateExtendedType(string name)
        {
            return CreateAttribute("ExtendedType", Pair("Name", name), Pair("TypeConverter", null), Pair("WinFormUIEditor", null));
        }

        /// <summary>Names the type converter of an extended type (kept on its attribute).</summary>
        public static void SetExtendedTypeTypeConverter(IECInstance extendedType, Type converterType)
        {
            extendedType.GetPropertyValue("TypeConverter").StringValue = converterType.AssemblyQualifiedName;
            ECObjects.ExtendedTypeHelper.RegisterTypeConverter(extendedType["Name"].StringValue, converterType);
        }

        /// <summary>Names the WinForms editor of an extended type (kept on its attribute).</summary>
        public static void SetExtendedTypeWinFormUIEditor(IECInstance extendedType, Type editorType)
        {
            extendedType.GetPropertyValue("WinFormUIEditor").StringValue = editorType.AssemblyQualifiedName;
        }

        public static void SetExtendedType(IECProperty property, IECInstance extendedType)
        {
            property.SetCustomAttribute(extendedType);
        }

        /// <summary>Marks a property the pane does not show.</summary>
        public static void HideProperty(IECProperty property)
        {
            property.SetCustomAttribute(CreateAttribute("HideProperty"));
        }

        /// <summary>Marks a property neither the pane nor the table shows (when either flag is set).</summary>
        public static void HideProperty(IECProperty property, bool hideInPane, bool hideInTable)
        {
            if (hideInPane || hideInTable)
                HideProperty(property);
        }

        /// <summary>Marks a property whose change makes the pane read every value again.</summary>
        public static void SetRequiresReload(IECProperty property)
        {
            property.SetCustomAttribute(CreateAttribute("RequiresReload"));
        }

        public static void SetStandardIntValues(IECProperty property, bool mustBeFromList, string[] displayStrings, int[] values)
        {
            property.SetCustomAttribute(CreateStandardIntValuesAttribute(mustBeFromList, displayStrings, values));
        }
    }
}
