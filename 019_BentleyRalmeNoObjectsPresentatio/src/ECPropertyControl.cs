namespace Bentley.RalmeNo.Objects.Presentation
{
    #region Using

    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using Bentley.RalmeNo.ResourceManager;
    using Bentley.RalmeNo.Formatting;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.Presentation;
    using Bentley.RalmeNo.Objects.Presentation.Impl;
    using Bentley.RalmeNo.Graphics;
    using Bentley.RalmeNo.CadSystem;
    using Bentley.GeometryNET;
    using Bentley.EC.Controls;
    using Bentley.ECObjects;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;

    #endregion

    /// <summary>
    /// Displays an EC Property as a stacked property.
    /// </summary>
    public class ECPropertyControl : ManipulatorControl, IECPropertyManipulator, IDisposable
    {
        #region Constants

        /// <summary>
        /// Public constants that callers may depend on; changing them affects any code using them.
        /// </summary>
        public const double ViewRatio = 14.0;
        public const double MinimumLengthToDrawLine = 1E-7;

        #endregion

        // Fields
        private ECFloatEditor m_form;
        /// <summary>
        /// Cached display text; null means the text must be read from the editor again, and Restart
        /// sets it to null.
        /// </summary>
        private string m_stringValue;

        private ManipulatorOrientationEnum m_manipulatorOrientation;
        private double m_textAngle;

        #region Event

        /// <see cref="IECPropertyManipulator.BeforeChange"/> 
        public event EventHandler<ValueChangeEventArgs> BeforeChange;

        /// <see cref="IECPropertyManipulator.AfterChange"/> 
        public event EventHandler<ValueChangeEventArgs> AfterChange;

        #endregion

        // Static fields
        private static Point s_pt;

        /// <summary>
        /// Default distance between stacked lines, in multiples of the manipulator font size, since
        /// the traverse shift is multiplied by that size in OnDraw.
        /// </summary>
        const double s_stackDistance = 1.2;

        /// <summary>
        /// 1-based position in the stack; the traverse shift grows in proportion to it.
        /// </summary>
        private int m_stackLocation = 1;

        private bool m_offsetBelowLine;
        /// <summary>
        /// Starts at the default so StackDistance returns a sensible value before anyone sets it.
        /// </summary>
        private double m_overrideStackDistance = s_stackDistance;
        private bool m_isOverrideStackDistance;
        private double m_StandardStackDistance = s_stackDistance;
        private TextJustification m_textJustification = TextJustification.CenterBaseline;

        /// <summary>
        /// Initializes a new instance of the <see cref="ECPropertyControl"/> class.
        /// </summary>
        /// <param name="propValue">(Required) The ECPropertyValue.</param>
        /// <exception cref="System.ArgumentNullException">
        /// 	<paramref name="propValue"/> is <see langword="null"/>.
        /// </exception>
        protected ECPropertyControl(IECPropertyValue propValue)
        {
            if (propValue == null)
                throw new ArgumentNullException("propValue");

            // Create the form
            m_form = new ECFloatEditor(propValue);
            // Editor events are passed on with this control as the sender, so subscribers see the
            // manipulator and not the hidden form.
            m_form.AfterChange += FormAfterChange;
            m_form.BeforeChange += FormBeforeChange;
            // The editor stays hidden until a drag begins; its visibility also decides
            // HideDescription.
            m_form.Visible = false;

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ECPropertyControl"/> class.
        /// </summary>
        /// <param name="propDesc">(Required) The PropertyDescriptor for propValue.</param>
        /// <param name="propValue">The ECPropertyValue.</param>
        /// <exception cref="System.ArgumentNullException">
        /// 	<paramref name="propDesc"/> is <see langword="null"/>.
        /// </exception>
        protected ECPropertyControl(PropertyDescriptor propDesc, IECPropertyValue propValue)
        {
            if (propDesc == null)
                throw new ArgumentNullException("propDesc");

            // Create the form
            m_form = new ECFloatEditor(propDesc, propValue);
            m_form.AfterChange += FormAfterChange;
            m_form.BeforeChange += FormBeforeChange;
            m_form.Visible = false;

        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ECPropertyControl"/> class.
        /// for stacking properties
        /// </summary>
        /// <param name="propValue">(Required) The ECPropertyValue.</param>
        /// <param name="stackLocation">1-based ordinal value for position in the stack of the property.</param>
        /// <exception cref="System.ArgumentNullException">
        /// 	<paramref name="propValue"/> is <see langword="null"/>.
        /// </exception>
        protected ECPropertyControl(IECPropertyValue propValue, int stackLocation)
            : this(propValue)
        {
            // Runs after the base constructor has created the editor.
            m_stackLocation = stackLocation;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ECPropertyControl"/> class.
        /// </summary>
        /// <param name="propDesc">(Required) The PropertyDescriptor for propValue.</param>
        /// <param name="propValue">The ECPropertyValue.</param>
        /// <param name="stackLocation">1-based ordinal value for position in the stack of the property.</param>
        /// <exception cref="System.ArgumentNullException">
        /// 	<paramref name="propDesc"/> is <see langword="null"/>.
        /// </exception>
        protected ECPropertyControl(PropertyDescriptor propDesc, IECPropertyValue propValue, int stackLocation)
            : this(propDesc, propValue)
        {
            m_stackLocation = stackLocation;
        }

        /// <summary>
        /// true if the control is to hide its description, otherwise false
        /// </summary>
        protected override bool HideDescription
        {
            // The description is hidden while the editor is showing, so the two never appear
            // together.
            get { return m_form.Visible; }
        }

        /// <summary>
        /// Gets or sets the textAngle
        /// </summary>
        public double TextAngle
        {
            get { return m_textAngle; }
            set { m_textAngle = value; }
        }

        public ManipulatorOrientationEnum ManipulatorOrientation
        {
            get { return m_manipulatorOrientation; }
            set { m_manipulatorOrientation = value; }
        }

        public enum ManipulatorOrientationEnum
        {
            Horizontal,
            Vertical
        }

        /// <see cref="IECPropertyManipulator.PropertyValue"/>
        public IECPropertyValue PropertyValue
        {
            get { return m_form.PropertyValue; }
        }

        /// <see cref="IECPropertyManipulator.Restart"/>
        public bool Restart()
        {
            // Reopens the editor where the last drag opened it, since s_pt is shared by all
            // instances, and clears the cached text so the new value is drawn.
            if (m_form.NeedToRestart)
            {
                m_form.StartForm(s_pt);
                m_stringValue = null;
                return true;
            }

            return false;
        }

        /// <summary>
        ///  Set to true if the control is to appear on a line line left justified, if false
        ///  the text is below and right justified on that line.
        /// </summary>
        public bool OffsetBelowLine
        {
            set
            {
                m_offsetBelowLine = value;
            }
        }
        /// <summary>
        /// Used only when OverrideStackDistance is true; otherwise the standard distance applies.
        /// </summary>
        public double StackDistance
        {
            get
            {
                return m_overrideStackDistance;;
            }
            set
            {
                m_overrideStackDistance = value;
            }
        }

        public bool  OverrideStackDistance
        {
            get
            {
                return m_isOverrideStackDistance;
            }
            set
            {
                m_isOverrideStackDistance = value;
            }
        }
        public TextJustification OverrideTextJustification
        {
            get { return m_textJustification;}
            set {m_textJustification = value;}
        }

        public void CloseForm()
        {
            if (m_form != null)
            {
                m_form.Close();
            }
        }

        /// <summary>
        /// Dispose the form and its resources.
        /// </summary>
        public void Dispose()
        {
            if (m_form != null)
            {
                m_form.Dispose();
                // Set to null so that a later Dispose or CloseForm call does nothing.
                m_form = null;
            }
        }

        /// <summary>
        /// Called when the manipulator draws.
        /// </summary>
        /// <param name="context">Context containing the DrawGeom, Viewport and Utils for drawing</param>
        /// <param name="state">Current state of the manipulator to affect colors and/or fonts</param>
        public override void OnDraw(IManipulatorContext context, ManipulatorDrawState state)
        {
            IViewport vp = context.Viewport;

            IManipulatorUtils utils = context.Utils;
            // Colors are set only for prompt drawing; checks run in priority order, so a selected
            // manipulator shows the selection color even when it is read-only.
            if (context.DrawPurpose == ManipulatorDrawPurpose.Prompt)
            {
                //  Set colors and fonts to notify user if manipulator is selected or passive.
                if (this.IsSelected || this.IsSelectedLocked) // Currently selected via button1 or was dynamically selected via overDown
                    vp.ViewDraw.SetSymbology(utils.SelectedManipulatorColor, utils.SelectedManipulatorColor, 2, 0);
                else if (this.SelectedInPropertyPane)
                    vp.ViewDraw.SetSymbology(utils.SelectedInPropertyPaneManipulatorColor, utils.SelectedInPropertyPaneManipulatorColor, 2, 0);
                else if (this.IsReadOnly)
                    vp.ViewDraw.SetSymbology(utils.ReadOnlyManipulatorColor, utils.ReadOnlyManipulatorColor, 2, 0);
                else if (this.IsPassive)
                    vp.ViewDraw.SetSymbology(utils.PassiveManipulatorColor, utils.PassiveManipulatorColor, 2, 0);
                else
                    vp.ViewDraw.SetSymbology(utils.NormalManipulatorColor, utils.NormalManipulatorColor, 2, 0);
            }
            // 3D top views use the 3D text path, which takes no text angle; every other view draws
            // rotated 2D text.
            if (this.IsThreeD && ViewRotationType.TopView == vp.ViewRotation)
            {
                ExagerationDrawHelper.DrawText3d(context.DrawGeom, context.Viewport,
                    () =>
                        {
                            // The text is read from the editor only when the cache is empty; the
                            // cache is reset by Restart.
                            if (m_stringValue == null)
                            {
                                // Just call ToString once
                                m_stringValue = m_form.StringValue;
                            }

                            return m_stringValue;
                        },
                     GetTextJustification(), this.Location,
                     GetTraverseShift() * utils.ManipulatorFontSize,
                     GetOffsetShift());

            }
            else
            {
                ExagerationDrawHelper.DrawText(context.DrawGeom, vp,
                   () =>
                   {
                       if (m_stringValue == null)
                       {
                           // Just call ToString once
                           m_stringValue = m_form.StringValue;
                       }

                       return m_stringValue;
                   },
                   TextAngle,GetTextJustification(), this.Location,
                   (GetTraverseShift()) * utils.ManipulatorFontSize,
                    GetOffsetShift(),
                    true);
            }
        }

        /// <summary>
        /// Return the text justification that will be used by the OnDraw
        /// </summary>
        /// <returns></returns>
        protected virtual TextJustification GetTextJustification()
        {
            return m_textJustification;
        }

        /// <summary>
        /// Return the traverse shift that will be used in the OnDraw
        /// </summary>
        /// <returns></returns>
        protected virtual double GetTraverseShift()
        {
            // Worked example: with the default distance 1.2 and stack location 2, the shift is 2.4
            // font heights, or -2.4 when drawn below the line.
            if (m_offsetBelowLine)
            {
                if (m_isOverrideStackDistance)
                {
                    return -1 * m_overrideStackDistance * m_stackLocation;
                }
                else
                {
                    return -1 * m_StandardStackDistance * m_stackLocation;
                }
            }
            else
            {
                if (m_isOverrideStackDistance)
                {
                    return m_overrideStackDistance * m_stackLocation;
                }
                else
                {
                    return m_StandardStackDistance * m_stackLocation;
                }
            }
        }

        /// <summary>
        /// Return the horizontal shift that will be used in the OnDraw method
        /// </summary>
        /// <returns></returns>
        protected virtual double GetOffsetShift()
        {
            // Half a unit of horizontal shift; derived classes can change it.
            return .5;
        }

        /// <summary>
        /// Start the drag method
        /// </summary>
        /// <param name="ev">The button event for the start of the drag</param>
        /// <returns>true if the manipulator wants to note the location of the start of the mouse; false otherwise</returns>
        public override bool OnSetupDrag(IButtonEvent ev)
        {
            // A read-only value never opens the editor, but the drag is still declined.
            if (!this.PropertyValue.IsReadOnly)
            {
                Point pt = ev.ScreenPoint;
                // Opens the editor 10 pixels right of and below the cursor, so it does not cover
                // the click point.
                pt.Offset(10, 10);
                // Stored in a static field, so Restart on any instance reopens the editor at the
                // most recent drag point.
                s_pt = pt;
                m_form.StartForm(pt);
            }
            // Always false, so no drag start location is recorded; editing happens in the form.
            return false;
        }

        /// <summary>
        /// Setup for AccuDraw
        /// </summary>
        /// <param name="utils">IManipulatorUtils</param>
        public override void SetupForAccuDraw(IManipulatorUtils utils)
        {
            // Since this style of manipulator moving via mouse dragging only provide a 
            // location rather than two changing axes like the triad, there should be
            // no AccuDraw settings.   If a derived form wishes to modify this behavior, 
            // it could call utils.PrepareAccuDraw to setup AccuDraw with a custom coordinate 
            // system for that form that supports object snapping.  DraftPoint manipulator is 
            // one implementation that takes advantage of this feature
        }

        private void FormAfterChange(object sender, ValueChangeEventArgs e)
        {
            if (AfterChange != null)
                AfterChange(this, e);
        }

        private void FormBeforeChange(object sender, ValueChangeEventArgs e)
        {
            if (BeforeChange != null)
                BeforeChange(this, e);
        }

    }
}
