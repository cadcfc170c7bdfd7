// The panel's step highlight (declared nowhere in 099; the AutoCAD plug-in's ToolboxCommon holds the same flash and reads
// the other host's colour theme): flashes a colour property of a WPF element (the path points at a Color, such as
// "Foreground.Color"): green-yellow from white for a step done, red to gold for one that failed; three half-second
// cycles, then the element's own colour again.
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace BraviLia
{
    public class ToolboxCommon
    {
        public static void HighlightStep(FrameworkElement fe, string path, bool success)
        {
            try
            {
                var ca = new ColorAnimation
                {
                    From = success ? Colors.White : Colors.Red,
                    To = success ? Colors.GreenYellow : Colors.Gold,
                    Duration = new Duration(TimeSpan.FromSeconds(.5)),
                    AutoReverse = true,
                    RepeatBehavior = new RepeatBehavior(3),
                    FillBehavior = FillBehavior.Stop,
                };
                var sb = new Storyboard();
                Storyboard.SetTarget(ca, fe);
                Storyboard.SetTargetProperty(ca, new PropertyPath(path));
                sb.Children.Add(ca);
                sb.Begin();
            }
            catch (Exception ex)
            {
                Common.LogUtility.LogEx(ex);
            }
        }
    }
}
