using System.Reflection;

namespace ZalraDex
{
    /// <summary>The add-in assembly's descriptive attributes the About window shows (empty where the assembly gives none;
    /// the title falls back to the assembly's name).</summary>
    public class AssemblyInfo
    {
        private readonly Assembly assembly = typeof(AssemblyInfo).Assembly;

        private T Attribute<T>() where T : System.Attribute
        {
            return (T)System.Attribute.GetCustomAttribute(assembly, typeof(T));
        }

        public string Title
        {
            get
            {
                string title = Attribute<AssemblyTitleAttribute>()?.Title;
                return string.IsNullOrEmpty(title) ? assembly.GetName().Name : title;
            }
        }

        public string AssemblyVersion
        {
            get { return assembly.GetName().Version.ToString(); }
        }

        public string Copyright
        {
            get { return Attribute<AssemblyCopyrightAttribute>()?.Copyright ?? string.Empty; }
        }

        public string Company
        {
            get { return Attribute<AssemblyCompanyAttribute>()?.Company ?? string.Empty; }
        }

        public string Description
        {
            get { return Attribute<AssemblyDescriptionAttribute>()?.Description ?? string.Empty; }
        }
    }
}
