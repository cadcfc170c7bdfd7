// Stand-in for Microsoft.Reporting.WinForms.LocalReport: a report definition (.rdlc) embedded in the assembly that
// names it, its data sources and parameter values. Load reads the definition and checks the parts' wiring as the
// real processor does: every data set of the definition needs a data source of its name, and only parameters the
// definition declares may be set. Rendering (layout, expressions, export) is not rebuilt: Rows gives each data
// set's rows as the viewer lists them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace Microsoft.Reporting.WinForms
{
    public sealed class LocalReport
    {
        private string embeddedResource;
        private Assembly resourceAssembly;
        private readonly Dictionary<string, ReportParameter> parameters = new Dictionary<string, ReportParameter>();

        public ReportDataSourceCollection DataSources { get; } = new ReportDataSourceCollection();
        public string DisplayName { get; set; } = "";

        /// <summary>The definition's resource name in the assembly that sets it.</summary>
        public string ReportEmbeddedResource
        {
            get => embeddedResource;
            set { embeddedResource = value; resourceAssembly = Assembly.GetCallingAssembly(); parameters.Clear(); }
        }

        public string ReportPath { get; set; }

        /// <summary>The parameter values set so far, by name.</summary>
        public IDictionary<string, ReportParameter> ParameterValues => parameters;

        public void SetParameters(ReportParameter parameter) => SetParameters(new[] { parameter });

        public void SetParameters(IEnumerable<ReportParameter> parameters)
        {
            var declared = Definition().Descendants().Where(e => e.Name.LocalName == "ReportParameter")
                .Select(e => (string)e.Attribute("Name")).ToList();
            foreach (var p in parameters)
            {
                if (!declared.Contains(p.Name))
                    throw new InvalidOperationException("An attempt was made to set a report parameter '" + p.Name + "' that is not defined in this report.");
                this.parameters[p.Name] = p;
            }
        }

        public void Refresh() { }

        /// <summary>The rows of each of the definition's data sets (the fields it names, from the data source's items).</summary>
        public IDictionary<string, List<Dictionary<string, object>>> Rows()
        {
            var result = new Dictionary<string, List<Dictionary<string, object>>>();
            foreach (var dataSet in Definition().Descendants().Where(e => e.Name.LocalName == "DataSet"))
            {
                string name = (string)dataSet.Attribute("Name");
                var source = DataSources.FirstOrDefault(d => d.Name == name)
                             ?? throw new InvalidOperationException("A data source instance has not been supplied for the data source '" + name + "'.");
                var fields = dataSet.Descendants().Where(e => e.Name.LocalName == "Field")
                    .Select(f => f.Descendants().FirstOrDefault(d => d.Name.LocalName == "DataField")?.Value ?? (string)f.Attribute("Name")).ToList();
                var rows = new List<Dictionary<string, object>>();
                foreach (var item in Items(source.Value))
                {
                    var row = new Dictionary<string, object>();
                    foreach (var field in fields) row[field] = Member(item, field);
                    rows.Add(row);
                }
                result[name] = rows;
            }
            return result;
        }

        private static IEnumerable Items(object value)
        {
            if (value is System.Windows.Forms.BindingSource binding) return binding.List;
            if (value is IEnumerable items) return items;
            return value == null ? new object[0] : new[] { value };
        }

        private static object Member(object item, string name)
        {
            var type = item.GetType();
            var property = type.GetProperty(name);
            if (property != null) return property.GetValue(item);
            return type.GetField(name)?.GetValue(item);
        }

        private XDocument Definition()
        {
            if (string.IsNullOrEmpty(embeddedResource))
            {
                if (string.IsNullOrEmpty(ReportPath)) throw new InvalidOperationException("The report definition for report '' has not been specified.");
                return XDocument.Load(ReportPath);
            }
            using (var stream = resourceAssembly?.GetManifestResourceStream(embeddedResource))
            {
                if (stream == null) throw new FileNotFoundException("The report definition for report '" + embeddedResource + "' has not been specified.");
                return XDocument.Load(stream);
            }
        }
    }
}
