// Stand-in host key-ins for drawing models, annotation scale and text styles: "model create drawing <name>" (a model of
// type Drawing, made active), "model set annotationscale <factor>" and "annotationscale change <factor>" (the active
// model's annotation scale), "textstyle active <name>" (the active text style, a style of the active file; the name
// may be given in parts, quoted or not), "fit view [extended]" (the stand-in has no views: reported).
using System.Globalization;
using System.Linq;

namespace Bentley.Host.Keyins
{
    internal static class AnnotationKeyins
    {
        [HostKeyin("model create drawing")]
        private static void CreateDrawing(string unparsed)
        {
            if (HostRuntime.ActiveDesign == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveModel = HostRuntime.ActiveDesign.AddModel(FileKeyins.Unquote(unparsed));
            HostRuntime.ActiveModel.Type = "Drawing";
            HostRuntime.Print("Drawing model created: " + HostRuntime.ActiveModel.Name);
        }

        [HostKeyin("model set annotationscale")]
        private static void SetAnnotationScale(string unparsed)
        {
            SetScale(unparsed);
        }

        [HostKeyin("annotationscale change")]
        private static void ChangeAnnotationScale(string unparsed)
        {
            SetScale(unparsed);
        }

        private static void SetScale(string unparsed)
        {
            if (HostRuntime.ActiveModel == null) { HostRuntime.Print("No design file open"); return; }
            HostRuntime.ActiveModel.AnnotationScale = double.Parse(unparsed.Trim(), CultureInfo.InvariantCulture);
            HostRuntime.Print("Annotation scale of " + HostRuntime.ActiveModel.Name + ": " + unparsed.Trim());
        }

        [HostKeyin("textstyle active")]
        private static void ActiveTextStyle(string unparsed)
        {
            string name = string.Join(" ", KeyinDispatcher.SplitArguments(unparsed));
            if (HostRuntime.ActiveDesign == null || !HostRuntime.ActiveDesign.Properties.ContainsKey(Com.TextStyleObject.Prefix + name))
            {
                HostRuntime.Print("Text style not found: " + name);
                return;
            }
            ActiveSettings.TextStyleName = name;
            HostRuntime.Print("Active text style: " + name);
        }

        [HostKeyin("fit view")]
        private static void FitView(string unparsed)
        {
            HostRuntime.Print("Fit view: the stand-in host has no views");
        }
    }
}
