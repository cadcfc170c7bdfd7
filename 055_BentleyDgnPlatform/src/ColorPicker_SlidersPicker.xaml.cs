/*
 * Lets the user edit one color, held in the two-way bindable SelectedColorRep, through a hue
 * wheel, a saturation/value block, and red, green and blue fields that can be dragged or typed
 * into. The wheel, block and drag handlers capture the mouse on a left press, change the color on
 * each captured move and release on left-button up. Each channel shows a text editor while its
 * IsEditing flag is set; any change of SelectedColorRep clears all three flags. The three channel
 * drags share one last-position field, which is null between drags. The OK button raises
 * BasicRgbPicker.ColorSelectedEvent.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;

namespace Bentley.DgnPlatform
    {
    /// <summary>
    /// Interaction logic for ColorPicker_SlidersPicker.xaml
    /// </summary>
    public partial class ColorPicker_SlidersPicker : UserControl
        {
        /// <summary>
        /// Registered to bind two-way by default, so a binding on it writes the picked color back
        /// to its source without Mode=TwoWay. Each change runs OnSelectedColorChanged.
        /// </summary>
        internal static readonly DependencyProperty SelectedColorRepProperty = DependencyProperty.Register
                (
                "SelectedColorRep", typeof (ColorRep), typeof (ColorPicker_SlidersPicker),
                new FrameworkPropertyMetadata (OnSelectedColorChanged){BindsTwoWayByDefault = true}
                );

        internal ColorRep SelectedColorRep
            {
            get { return (ColorRep)GetValue (SelectedColorRepProperty); }
            set { SetValue (SelectedColorRepProperty, value); }
            }

        /// <summary>
        /// Ends any open text edit when the color changes, whether from the wheel, the block, a
        /// drag, an accepted value or the bound source. Because of this, code that opens an editor
        /// must set its flag after setting the color.
        /// </summary>
        static void OnSelectedColorChanged (object sender, DependencyPropertyChangedEventArgs args)
            {
            ColorPicker_SlidersPicker This = (ColorPicker_SlidersPicker)sender;
            This.IsEditingBlue = false;
            This.IsEditingGreen = false;
            This.IsEditingRed = false;
            }

        /// <summary>
        /// Defaults to black when nothing sets it.
        /// </summary>
        internal static readonly DependencyProperty ContrastColorProperty = DependencyProperty.Register 
            ("ContrastColor", typeof(Color), typeof(ColorPicker_SlidersPicker), new PropertyMetadata(Colors.Black));

        internal Color ContrastColor
            {
            get { return (Color)GetValue(ContrastColorProperty); }
            set { SetValue(ContrastColorProperty, value); }
            }
      
        public ColorPicker_SlidersPicker()
            {
            InitializeComponent();
            }

        /// <summary>
        /// The event is marked handled before the button check, so presses of any button stop here.
        /// A left press captures the mouse so moves keep arriving outside the wheel, then applies
        /// the press point at once through the move handler.
        /// </summary>
        void OnColorWheelMouseDown (object sender, MouseButtonEventArgs args)
            {
            args.Handled = true;
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).CaptureMouse();
            OnColorWheelMouseMove (sender, args);
            }

        /// <summary>
        /// Only a left release ends the capture taken on the press.
        /// </summary>
        void OnColorWheelMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).ReleaseMouseCapture();
            }

        void OnColorWheelMouseMove (object sender, MouseEventArgs args)
            {
            Shape ellipse = (Shape)sender;
            if (!ellipse.IsMouseCaptured)
                return;
            var pos = args.GetPosition (ellipse);
            // Angle of the pointer around the wheel's center, from -π to π, with y growing
            // downward.
            var theta = Math.Atan2 (pos.Y - (ellipse.Height / 2), pos.X - (ellipse.Width / 2));

            // Shifting by π and converting to degrees gives a hue from 0 to 360. A point straight
            // right of center gives angle 0 and hue 180; straight above gives -π/2 and hue 90.
            theta += Math.PI;
            theta = theta * 180 / Math.PI;

            // Only the hue changes; saturation and value are kept from the current color.
            SelectedColorRep = ColorRep.FromHsv (theta, SelectedColorRep.Saturation, SelectedColorRep.Value);
            }

        /// <summary>
        /// Same press handling as the wheel: a left press captures and applies the press point at
        /// once.
        /// </summary>
        void OnColorBlockMouseDown (object sender, MouseButtonEventArgs args)
            {
            args.Handled = true;
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).CaptureMouse();
            OnColorBlockMouseMove (sender, args);
            }

        void OnColorBlockMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).ReleaseMouseCapture();
            }

        void OnColorBlockMouseMove (object sender, MouseEventArgs args)
            {
            Shape rect = (Shape)sender;
            if (!rect.IsMouseCaptured)
                return;
            var pos = args.GetPosition (rect);

            // Position across the block is saturation and position down is value, each clamped to
            // 0 to 1 so a drag outside the block pins at the edge.
            double s = MathUtilities.Clamp (pos.X / rect.Width, 0, 1);
            double v = MathUtilities.Clamp (pos.Y / rect.Height, 0, 1);

            double S = s;
            // Value is inverted so the top of the block is brightest. In a 100 by 100 block, point
            // (50, 25) gives S 0.5 and V 0.75.
            double V = 1 - v;

            // Only saturation and value change; the hue is kept.
            SelectedColorRep = ColorRep.FromHsv (SelectedColorRep.Hue, S, V);
            }

        // RED
        internal bool IsEditingRed
            {
            get { return (bool)GetValue (IsEditingRedProperty); }
            set { SetValue (IsEditingRedProperty, value); }
            }

        internal static readonly DependencyProperty IsEditingRedProperty = DependencyProperty.Register 
            ("IsEditingRed", typeof(bool), typeof(ColorPicker_SlidersPicker));
        
        /// <summary>
        /// Opens the red text editor: clears the other two flags, then shows and focuses the editor
        /// with its text selected so typing replaces it.
        /// </summary>
        void OnRedValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            IsEditingGreen = false;
            IsEditingBlue = false;

            IsEditingRed = true;
            m_redValueEditor.Focus();
            m_redValueEditor.SelectAll();
            }

        /// <summary>
        /// Pointer position at the previous drag move, shared by all three channel drags. It is
        /// null until the first move of a drag and is reset on each left release.
        /// </summary>
        Point? m_dragValueLastMousePos;

        /// <summary>
        /// Only captures. Unlike the wheel and block, the press changes nothing, since the first
        /// move merely records a start point.
        /// </summary>
        void OnRedDragValueMouseDown (object sender, MouseButtonEventArgs args)
            {
            args.Handled = true;
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).CaptureMouse();
            }

        void OnRedDragValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).ReleaseMouseCapture();
            m_dragValueLastMousePos = null;
            }

        void OnRedDragValueMouseMove (object sender, MouseEventArgs args)
            {
            UIElement element = (UIElement)sender;
            if (!element.IsMouseCaptured)
                return;

            Point pos = args.GetPosition (element);
            // First captured move of a drag: record the start point and apply no change.
            if (!m_dragValueLastMousePos.HasValue)
                {
                m_dragValueLastMousePos = pos;
                return;
                }

            // Each pixel of horizontal drag moves the channel by one, measured from the previous
            // move. Clamping before the byte cast keeps the value in 0 to 255. The cast drops the
            // fraction, so R 100 dragged 3.5 pixels right gives 103.5 and is stored as 103; the
            // half pixel is carried into the next move.
            double newR = MathUtilities.Clamp (SelectedColorRep.Rgb.R + (pos.X - m_dragValueLastMousePos.Value.X), 0, 255);
            m_dragValueLastMousePos = new Point (pos.X - (newR - (byte)newR), pos.Y);
            SelectedColorRep = ColorRep.FromRgb (Color.FromRgb ((byte)newR, SelectedColorRep.Rgb.G, SelectedColorRep.Rgb.B));
            }

        /// <summary>
        /// Applies the editor text as the new red value and closes the editor. Text that does not
        /// parse as a byte, such as 300, -1 or empty text, leaves the color unchanged, but editing
        /// still ends.
        /// </summary>
        void AcceptRedValue()
            {
            byte newR;
            if (byte.TryParse (m_redValueEditor.Text, out newR))
                {
                if (newR >= 0 && newR <= 255)
                    {
                    SelectedColorRep = ColorRep.FromRgb (Color.FromRgb (newR, SelectedColorRep.Rgb.G, SelectedColorRep.Rgb.B));
                    }
                }
            // Covers rejected text, where no color is set and so the change callback does not
            // clear the flag.
            IsEditingRed = false;
            }

        /// <summary>
        /// Leaving the editor commits the typed value, as Return does.
        /// </summary>
        void OnRedValueEditorLostFocus (object sender, RoutedEventArgs args)
            {
            AcceptRedValue();
            }

        void OnRedValueEditorKeyDown (object sender, KeyEventArgs args)
            {
            // The key is assumed consumed; only the default branch hands it back, so ordinary
            // typing reaches the editor.
            args.Handled = true;
            switch (args.Key)
                {
                case Key.Return:
                    AcceptRedValue();
                    break;

                // Tab commits red, then opens the green editor. The green flag is set after the
                // commit because a color change clears all flags.
                case Key.Tab:
                    AcceptRedValue();
                    IsEditingGreen = true;
                    m_greenValueEditor.Focus();
                    m_greenValueEditor.SelectAll();
                    break;

                // Escape closes the editor without applying its text.
                case Key.Escape:
                    IsEditingRed = false;
                    break;

                default:
                    args.Handled = false;
                    break;
                }
            }

        // GREEN
        internal bool IsEditingGreen
            {
            get { return (bool)GetValue (IsEditingGreenProperty); }
            set { SetValue (IsEditingGreenProperty, value); }
            }

        internal static readonly DependencyProperty IsEditingGreenProperty = DependencyProperty.Register 
            ("IsEditingGreen", typeof(bool), typeof(ColorPicker_SlidersPicker));
        
        /// <summary>
        /// Opens the green editor the same way the red one is opened.
        /// </summary>
        void OnGreenValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            IsEditingRed = false;
            IsEditingBlue = false;

            IsEditingGreen = true;
            m_greenValueEditor.Focus();
            m_greenValueEditor.SelectAll();
            }

        void OnGreenDragValueMouseDown (object sender, MouseButtonEventArgs args)
            {
            args.Handled = true;
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).CaptureMouse();
            }

        void OnGreenDragValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).ReleaseMouseCapture();
            m_dragValueLastMousePos = null;
            }

        void OnGreenDragValueMouseMove (object sender, MouseEventArgs args)
            {
            UIElement element = (UIElement)sender;
            if (!element.IsMouseCaptured)
                return;

            Point pos = args.GetPosition (element);
            if (!m_dragValueLastMousePos.HasValue)
                {
                m_dragValueLastMousePos = pos;
                return;
                }

            // Same drag arithmetic as red, on G: one unit per pixel, clamped to 0 to 255, with the
            // dropped fraction carried into the next move.
            double newG = MathUtilities.Clamp (SelectedColorRep.Rgb.G + (pos.X - m_dragValueLastMousePos.Value.X), 0, 255);
            m_dragValueLastMousePos = new Point (pos.X - (newG - (byte)newG), pos.Y);
            SelectedColorRep = ColorRep.FromRgb (Color.FromRgb (SelectedColorRep.Rgb.R, (byte)newG, SelectedColorRep.Rgb.B));
            }

        /// <summary>
        /// Same rules as AcceptRedValue, for the green channel.
        /// </summary>
        void AcceptGreenValue()
            {
            byte newG;
            if (byte.TryParse (m_greenValueEditor.Text, out newG))
                {
                if (newG >= 0 && newG <= 255)
                    {
                    SelectedColorRep = ColorRep.FromRgb (Color.FromRgb (SelectedColorRep.Rgb.R, newG, SelectedColorRep.Rgb.B));
                    }
                }
            IsEditingGreen = false;
            }

        void OnGreenValueEditorLostFocus (object sender, RoutedEventArgs args)
            {
            AcceptGreenValue();
            }

        void OnGreenValueEditorKeyDown (object sender, KeyEventArgs args)
            {
            args.Handled = true;
            switch (args.Key)
                {
                case Key.Return:
                    AcceptGreenValue();
                    break;

                // Commits green, then opens the blue editor after the commit so the color-change
                // callback cannot close it.
                case Key.Tab:
                    AcceptGreenValue();
                    IsEditingBlue = true;
                    m_blueValueEditor.Focus();
                    m_blueValueEditor.SelectAll();
                    break;

                case Key.Escape:
                    IsEditingGreen = false;
                    break;

                default:
                    args.Handled = false;
                    break;
                }
            }

        // blue
        internal bool IsEditingBlue
            {
            get { return (bool)GetValue (IsEditingBlueProperty); }
            set { SetValue (IsEditingBlueProperty, value); }
            }

        internal static readonly DependencyProperty IsEditingBlueProperty = DependencyProperty.Register 
            ("IsEditingBlue", typeof(bool), typeof(ColorPicker_SlidersPicker));
        
        void OnBlueValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            IsEditingRed = false;
            IsEditingGreen = false;

            IsEditingBlue = true;
            m_blueValueEditor.Focus();
            m_blueValueEditor.SelectAll();
            }

        void OnBlueDragValueMouseDown (object sender, MouseButtonEventArgs args)
            {
            args.Handled = true;
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).CaptureMouse();
            }

        void OnBlueDragValueMouseUp (object sender, MouseButtonEventArgs args)
            {
            if (MouseButton.Left != args.ChangedButton)
                return;
            ((UIElement)sender).ReleaseMouseCapture();
            m_dragValueLastMousePos = null;
            }

        void OnBlueDragValueMouseMove (object sender, MouseEventArgs args)
            {
            UIElement element = (UIElement)sender;
            if (!element.IsMouseCaptured)
                return;

            Point pos = args.GetPosition (element);
            if (!m_dragValueLastMousePos.HasValue)
                {
                m_dragValueLastMousePos = pos;
                return;
                }

            // Same drag arithmetic as red, on B.
            double newB = MathUtilities.Clamp (SelectedColorRep.Rgb.B + (pos.X - m_dragValueLastMousePos.Value.X), 0, 255);
            m_dragValueLastMousePos = new Point (pos.X - (newB - (byte)newB), pos.Y);
            SelectedColorRep = ColorRep.FromRgb (Color.FromRgb (SelectedColorRep.Rgb.R, SelectedColorRep.Rgb.G, (byte)newB));
            }

        /// <summary>
        /// Same rules as AcceptRedValue, for the blue channel.
        /// </summary>
        void AcceptBlueValue()
            {
            byte newB;
            if (byte.TryParse (m_blueValueEditor.Text, out newB))
                {
                if (newB >= 0 && newB <= 255)
                    {
                    SelectedColorRep = ColorRep.FromRgb (Color.FromRgb (SelectedColorRep.Rgb.R, SelectedColorRep.Rgb.G, newB));
                    }
                }
            IsEditingBlue = false;
            }

        void OnBlueValueEditorLostFocus (object sender, RoutedEventArgs args)
            {
            AcceptBlueValue();
            }

        void OnBlueValueEditorKeyDown (object sender, KeyEventArgs args)
            {
            args.Handled = true;
            switch (args.Key)
                {
                case Key.Return:
                    AcceptBlueValue();
                    break;

                // Tab commits blue, then is left unhandled so normal keyboard focus navigation
                // moves on, since no further channel editor exists.
                case Key.Tab:
                    AcceptBlueValue();
                    args.Handled = false;
                    break;

                case Key.Escape:
                    IsEditingBlue = false;
                    break;

                default:
                    args.Handled = false;
                    break;
                }
            }

        /// <summary>
        /// Raises the routed event defined on BasicRgbPicker, with this control as the source, so
        /// an ancestor listening for it learns that OK was pressed.
        /// </summary>
        void OnOkClick (object sender, RoutedEventArgs args)
            {
            RaiseEvent (new RoutedEventArgs (BasicRgbPicker.ColorSelectedEvent, this));
            }
        }
    }
