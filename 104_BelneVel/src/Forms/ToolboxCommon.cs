/*
 * Plays a short color flash on one property of a WPF element to signal that a step succeeded or
 * failed. The success start color is chosen from the AutoCAD COLORTHEME system variable. Callers
 * pass the element and a property path such as "Foreground.Color", and any exception is logged
 * instead of thrown.
 */
using Common;
using System;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace BelneVel.Forms
{
    public class ToolboxCommon
    {
        public static void HighlightStep(FrameworkElement fe, string path, bool success)
        {
            try
            {
                //highlight
                Storyboard storyboard = new Storyboard();
                ColorAnimation animation = new ColorAnimation();
                if (success)
                {
                    //success color
                    if (int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    {
                        animation.To = Colors.GreenYellow;
                        animation.From = Colors.White;
                    }
                    else
                    {
                        animation.To = Colors.GreenYellow;
                        animation.From = Colors.Black;
                    }
                }
                else
                {
                    //error color
                    if (int.Parse(Application.GetSystemVariable("COLORTHEME").ToString()) == 0)
                    {
                        // Both theme branches use the same red-to-gold error colors.
                        animation.From = Colors.Red;
                        animation.To = Colors.Gold;
                    }
                    else
                    {
                        animation.From = Colors.Red;
                        animation.To = Colors.Gold;
                    }
                }

                // Half a second each way with AutoReverse, repeated three times, gives a
                // three-second flash.
                animation.Duration = TimeSpan.FromSeconds(.5);
                animation.AutoReverse = true;
                animation.RepeatBehavior = new RepeatBehavior(3);
                // Stop removes the animated value when the flash ends, so the property returns to
                // its own value.
                animation.FillBehavior = FillBehavior.Stop;
                Storyboard.SetTarget(animation, fe);
                Storyboard.SetTargetProperty(animation, new PropertyPath(path));
                storyboard.Children.Add(animation);
                storyboard.Begin();
            }
            catch (Exception e)
            {
                LogUtility.Log("ToolboxCommon - HighlightStep: " + e.Message);
            }
        }
    }
}
