/*
 * Builds annotation in the active model: a note cell whose text is a marking's width and color, a
 * three-point leader dimension, and a link from a leader's last point to a note. Text and
 * dimension styles are found by names taken from application settings. The active file is searched
 * first, then the element-style libraries. When a style is missing, an error box is shown and null
 * is returned. View-rotation helpers let note text be turned to suit the active view. Elements are
 * added to the model only when the caller passes addToModel.
 */
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.MstnPlatformNET;
using Common;
using PavementMarkingTool.Properties;
using Settings = PavementMarkingTool.Properties.Settings;
using System.Windows;
using System;

namespace PavementMarkingTool
{
    public static class LabelUtility
    {
        /// <summary>
        /// Hands fixed styles, symbology, level and direction formatter to DimensionElement
        /// construction. It reports view 0 and identity matrices for both the dimension and view
        /// rotation.
        /// </summary>
        private class CreateDimCallback : DimensionCreateData
        {
            DimensionStyle m_dimStyle;
            DgnTextStyle m_textStyle;
            Symbology m_symbology;
            LevelId m_levelId;
            DirectionFormatter m_directionFormatter;

            public CreateDimCallback(DimensionStyle dimStyle, DgnTextStyle textStyle, Symbology symb, LevelId levelId, DirectionFormatter formatter)
            {
                m_dimStyle      = dimStyle;
                m_textStyle     = textStyle;
                m_symbology     = symb;
                m_levelId       = levelId;
                m_directionFormatter = formatter;
            }

            public override DimensionStyle GetDimensionStyle()
            {
                return m_dimStyle;
            }

            public override DgnTextStyle GetTextStyle()
            {
                return m_textStyle;
            }

            public override Symbology GetSymbology()
            {
                return m_symbology;
            }

            public override LevelId GetLevelId()
            {
                return m_levelId;
            }

            public override DirectionFormatter GetDirectionFormatter()
            {
                return m_directionFormatter;
            }

            public override int GetViewNumber()
            {
                return 0;
            }

            public override DMatrix3d GetDimensionRotation()
            {
                return DMatrix3d.Identity;
            }

            public override DMatrix3d GetViewRotation()
            {
                return DMatrix3d.Identity;
            }
        }

        /// <summary>
        /// Attaches the leader to the note if the note point is specified
        /// </summary>
        /// <param name="leader"></param>
        /// <param name="note"></param>
        /// <param name="point"></param>
        public static void AttachLeaderToNote(DimensionElement leader, NoteCellHeaderElement note, DPoint3d point)
        {
            // PointsCount is a count, so the last point sits at index noteId - 1. A leader with no
            // points is left as it is.
            int noteId = leader.PointsCount;
            if (noteId == 0)
                return;

            DgnFile dgnFile     = Session.Instance.GetActiveDgnFile();
            DgnModel dgnModel   = Session.Instance.GetActiveDgnModel();
            DimensionStyle ds   = DimensionStyle.GetSettings(dgnFile);
            
            // The note becomes the root of an associative point at its origin, which ties the
            // leader's end to the note.
            DisplayPath dp = new DisplayPath();
            dp.PushPathElement(note);
            
            AssociativePoint ap = new AssociativePoint();
            ap.InitializeOrigin(0);
            ap.SetRoot(dp, dgnModel, true, 0);

            // The last plain point is swapped for one at the given position that carries the
            // association, at the same index. ReplaceInModel then writes the changed leader over
            // its stored copy.
            leader.DeletePoint(noteId - 1);
            leader.InsertPoint(point, ap, ds, noteId - 1);
            leader.ReplaceInModel(leader);
        }

        /// <summary>
        /// Builds a SizeArrow dimension from the active file's current dimension and text styles,
        /// on the level named "Default". It is seeded with three points along X at 0, 5,000,000 and
        /// 15,000,000 and a height of 5,000,000.
        /// </summary>
        static public DimensionElement CreateLeader(bool addToModel = false)
        {
            DgnFile dgnFile         = Session.Instance.GetActiveDgnFile();
            DgnModel dgnModel       = Session.Instance.GetActiveDgnModel();

            DimensionStyle ds       = DimensionStyle.GetSettings(dgnFile);
            DgnTextStyle ts         = DgnTextStyle.GetSettings(dgnFile);
            
            Symbology symb          = new Symbology();
            // The chained assignment sets weight to 0 and then color to 0.
            symb.Color              = symb.Weight = 0;
            symb.Style              = 0;

            LevelHandle levelH      = dgnFile.GetLevelCache().GetLevelByName("Default");
            DirectionFormatter df   = new DirectionFormatter(dgnModel);
            
            CreateDimCallback cb    = new CreateDimCallback(ds, ts, symb, levelH.LevelId, df);

            DimensionElement newLeader = new DimensionElement(dgnModel, cb, DimensionType.SizeArrow);

            newLeader.InsertPoint(new DPoint3d(0.0, 0.0, 0.0), null, ds, 0);
            newLeader.InsertPoint(new DPoint3d(5000000.0, 0.0, 0.0), null, ds, 1);
            newLeader.InsertPoint(new DPoint3d(15000000.0, 0.0, 0.0), null, ds, 2);
            newLeader.SetHeight(5000000.0);

            newLeader.ApplyDimensionStyle(ds, true);

            if (addToModel)
                newLeader.AddToModel();

            return newLeader;
        }

        /// <summary>
        /// The three points become the note cell's origins. The text is width then color separated
        /// by a space, so a width of 6 with color White gives "6 White". Null is returned if either
        /// configured style cannot be found.
        /// </summary>
        static public NoteCellHeaderElement CreateNote(DPoint3d firstPt, DPoint3d secondPt, DPoint3d thirdPt, PavementMarking pavementMarking, bool addToModel = false)
        {
            DgnTextStyle textStyle = GetDgnTextStyle(UserLabelTextStyle);
            if (textStyle == null)
            {
                MessageBox.Show(string.Format("Text Style {0} not defined", UserLabelTextStyle), "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }

            DimensionStyle dimStyle = GetDimensionStyle(UserLabelDimensionStyle);
            if (dimStyle == null)
            {
                MessageBox.Show(string.Format("Dimension Style {0} not defined", UserLabelDimensionStyle), "Error", MessageBoxButton.OK, MessageBoxImage.Error);
                return null;
            }

            // Set on the style object before the note is built, so the new note takes this
            // text-rotation setting.
            dimStyle.SetIntegerProp(2, DimStyleProp.MLNote_TextRotation_INTEGER);

            string cellText = String.Format("{0} {1}", pavementMarking.Width, pavementMarking.Color);

            DgnModel model  = Session.Instance.GetActiveDgnModel();
            TextBlock tb    = new TextBlock(textStyle, model);
            tb.AppendText(cellText);
            // The text is turned by the inverse of the view's in-plane rotation.
            tb.SetOrientation(ActiveViewPortalRotation());

            DPoint3d[] origins = new DPoint3d[3];
            origins[0] = firstPt;
            origins[1] = secondPt;
            origins[2] = thirdPt;

            NoteCellHeaderElement note = new NoteCellHeaderElement(out Element noteCell, tb, dimStyle, model, origins);
            // noteCell is the cell element produced by the constructor; its symbology follows the
            // level named in settings.
            ElementUtility.SetSymbologyByLevel(noteCell, UserLabelLevelName);

            if (addToModel)
                note.AddToModel(out Element noteCellElement, model);
            return note;
        }

        /// <summary>
        /// When the view is rotated only about Z, this returns a Z rotation by the negated angle,
        /// so a view at 30° gives a -30° matrix. Any other view rotation is returned unchanged,
        /// whereas the radian and degree variants return 0 in that case.
        /// </summary>
        static public DMatrix3d ActiveViewPortalRotation()
        {
            DMatrix3d rot = Session.GetActiveViewport().GetRotation();
            Angle angle;
            if (rot.IsXYRotation(out angle))
                return DMatrix3d.Rotation(2, Angle.FromRadians(-angle.Radians));
            return rot;
        }

        static public double ActiveViewPortalRotationRadians()
        {
            DMatrix3d rot = Session.GetActiveViewport().GetRotation();
            Angle angle;
            if (rot.IsXYRotation(out angle))
                return (-angle.Radians);
            return 0.0;
        }

        static public double ActiveViewPortalRotationDegrees()
        {
            DMatrix3d rot = Session.GetActiveViewport().GetRotation();
            Angle angle;
            if (rot.IsXYRotation(out angle))
                return (-angle.Degrees);
            return 0.0;
        }

        /// <summary>
        /// The first exact, case-sensitive name match wins, checking the active file first and then
        /// each element-style library in iteration order. Returns null when nothing matches.
        /// </summary>
        private static DimensionStyle GetDimensionStyle(string name)
        {
            DimensionStyle dimStyle = DimensionStyle.GetByName(name, Session.Instance.GetActiveDgnFile());
            if (dimStyle != null)
                return dimStyle;

            foreach (DgnFile file in new DgnLibIterator(DgnLibSelector.ElementStyles))
            {
                /* Iterate all dimension styles in the element library file. */
                foreach (DimensionStyle style in file.GetDimensionStyles())
                {
                    if (string.Equals(name, style.Name))
                        return style;
                }
            }

            return null;
        }

        /// <summary>
        /// Same search order and matching rule as the dimension-style lookup.
        /// </summary>
        private static DgnTextStyle GetDgnTextStyle(string name)
        {
            DgnTextStyle textStyle = DgnTextStyle.GetByName(name, Session.Instance.GetActiveDgnFile());
            if (textStyle != null)
                return textStyle;

            foreach (DgnFile file in new DgnLibIterator(DgnLibSelector.ElementStyles))
            {
                /* Iterate all text styles in the element library file. */
                foreach (DgnTextStyle style in file.GetTextStyles())
                {
                    if (string.Equals(name, style.Name))
                        return style;
                }
            }

            return null;
        }

        /// <summary>
        /// Read from application settings when the class is first used. Because the property is
        /// settable, a later assignment changes the style or level used by every note created
        /// afterwards.
        /// </summary>
        public static string UserLabelTextStyle { get; set; } = Settings.Default.userLabelTextStyle;
        public static string UserLabelDimensionStyle { get; set; } = Settings.Default.userLabelDimensionStyle;
        public static string UserLabelLevelName { get; set; } = Settings.Default.userLabelLevelName;
    }
}
