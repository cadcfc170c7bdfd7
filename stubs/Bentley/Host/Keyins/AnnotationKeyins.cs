// Stand-in host key-ins for drawing models, annotation scale and text styles: "model create drawing <name>" (a model of
// type Drawing, made active), "model set annotationscale <factor>" and "annotationscale change <factor>" (the active
// model's annotation scale), "textstyle active <name>" (the active text style, a style of the active file; the name
// may be given in parts, quoted or not), "fit view [extended] [<n>]" (view n, else the
// selected view, looks at the box of the active model's elements).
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
            ModelData model = HostRuntime.ActiveModel;
            if (model == null) { HostRuntime.Print("No design file open"); return; }
            int number;
            string last = KeyinDispatcher.SplitArguments(unparsed).LastOrDefault();
            ViewState view = last != null && int.TryParse(last, out number) && number >= 1 && number <= 8 ? ViewState.Of(model.Design, number) : ViewState.SelectedOf(model.Design);
            var points = model.Elements.SelectMany(e => e.Points).ToList();
            if (points.Count > 0)
            {
                double u = model.UorPerMaster;
                view.Origin = new Bentley.GeometryNET.DPoint3d(points.Min(p => p.X) / u, points.Min(p => p.Y) / u, 0);
                view.Extents = new Bentley.GeometryNET.DPoint3d(points.Max(p => p.X) / u - view.Origin.X, points.Max(p => p.Y) / u - view.Origin.Y, 0);
            }
            HostRuntime.Print("Fit view " + view.Index);
        }
    }
}
