using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Design;
using System.Drawing.Imaging;

namespace Bentley.RalmeNo.UI.Controls
    {
    /// <summary>
    ///	Raised Button Control
    /// </summary>
    [ToolboxItem(true), ToolboxBitmap(typeof(RaisedButtonControl), "RaisedButtonControl.RaisedButtonControl.ico"),
     DefaultEvent("RaisedButtonClick"), DefaultProperty("ButtonImage"), Designer(typeof(RaisedButtonControlDesigner))]
    public class RaisedButtonControl : System.Windows.Forms.Control
        {
        /// <summary>
        /// This delegate handles the RaisedButtonClicked event.
        /// </summary>
        public delegate void RaisedButtonClickEventHandler (Object sender, RaisedButtonClickedEventArgs e);

        /// <summary>
        /// Raised means the mouse is over the button; Pressed means a left press is in progress.
        /// </summary>
        private enum ButtonState
            {
            Normal, Raised, Pressed
            }
        private int             m_buttonTag;
        private Boolean         m_toggleButton;
        private Boolean         m_selected;

        // Associate with disabled images
        // Images are drawn as gray scale images
        private ImageAttributes m_disabledImageAttributes;
        private ButtonState     m_buttonState;

        private Boolean         m_centreY           = true;
        private Boolean         m_centreX           = true;
        private Boolean         m_drawFocus         = true;
        private Boolean         m_makeTransparent   = true;

        // These are not public, access through properties

        private String          m_text              = "";
        private TextBitmapPosition  m_textPosition       = TextBitmapPosition.TextBelowBitmap;
        private Color           m_buttonTextColor   = SystemColors.ControlText;
        private Color           m_buttonNormalColor = SystemColors.Control;
        private Color           m_buttonHoverColor  = System.Drawing.Color.Beige;
        private Color           m_buttonSelectedColor = System.Drawing.Color.Ivory;
        private Color           m_buttonHoverSelectedColor = System.Drawing.Color.Cornsilk;
        /// <summary>
        /// Text is always measured and drawn with this fixed font; the control's Font and Text
        /// properties are not used for painting.
        /// </summary>
        private Font            m_font              = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, FontStyle.Bold, GraphicsUnit.Point, 0);

        private Image mm_buttonImage;

        /// <summary>
        /// Fires on button click.
        /// </summary>

        [Category ("Action"), Description("Uccurs when button is clicked")]
        public event RaisedButtonClickEventHandler RaisedButtonClick;

        // Designer support

        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Default, zero parameter constructor
        /// </summary>
        public RaisedButtonControl()
            {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent ();
            }



        /// <summary>
        /// Dispose() pattern
        /// </summary>
        protected override void Dispose( bool disposing )
            {
            if (disposing)
                {
                if (components != null) 
                    {
                    components.Dispose();
                    }
                }

            base.Dispose( disposing );
            }


        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify<br />
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
            {
            this.components = new System.ComponentModel.Container();
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Get or set button user value
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"),
            DefaultValue(0), Description ("Integer Used for Return value from RaisedButtonClick Event")]
        public int ButtonTag
            {
            get
                {
                return m_buttonTag;
                }
            set
                {
                m_buttonTag = value;
                }
            }
        /// <summary>
        /// Get or set button transparency assuming pixel (0,0) is transparent
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"),
            Description ("Use pixel 0,0 as transparent color")]
        public bool TransparentBitmap
            { 
            get { return m_makeTransparent; }
            set { m_makeTransparent = value; }
            }

        /// <summary>
        /// Get or set default button image
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Icon Imaged used for Button control")]
        public Image ButtonImage
            {
            get
                {
                return mm_buttonImage;
                }
            set
                {
                mm_buttonImage = value;
                if (mm_buttonImage != null)
                    Invalidate ();
                }
            }

        /// <summary>
        /// Get or set button text to be displayed.
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Text to display on button")]
        public String ButtonText
            {
            get
                {
                return m_text;
                }
            set
                {
                if (m_text != value)
                    { 
                    m_text = value;
                    Invalidate();
                    }
                }
            }
            /// <summary>
        /// Get or set button text position for bitmapped buttons when both bitmapped and text are to be displayed
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Text location when bitmap and text are to be shown")]
        public TextBitmapPosition TextPosition
            {
            get
                {
                return m_textPosition;
                }
            set
                {
                if (m_textPosition != value)
                    { 
                    m_textPosition = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set flag for centering bitmap and text inside button on Y axis
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Centre image and text on Y axis")]
        public Boolean CentreY
            {
            get 
                {
                return m_centreY;
                }
            set 
                {
                if (m_centreY != value)
                    {
                    m_centreY = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set flag for centering bitmap and text inside button on X axis
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Centre image and text on X axis")]
        public Boolean CentreX
            {
            get
                {
                return m_centreX;
                }
            set
                {
                if (m_centreX != value)
                    {
                    m_centreX = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set background color painted on button normal state
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Normal button background color")]
        public Color ButtonNormalColor
            {
            get
                {
                return m_buttonNormalColor;
                }
            set
                {
                if (m_buttonNormalColor != value)
                    {
                    m_buttonNormalColor = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set foreground color painted on button state
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Button text foreground color")]
        public Color ButtonTextColor
            {
            get
                {
                return m_buttonTextColor;
                }
            set
                {
                if (m_buttonTextColor != value)
                    {
                    m_buttonTextColor = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set background color painted on button hover state
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Button background color during mouse hover")]
        public Color ButtonHoverColor
            {
            get
                {
                return m_buttonHoverColor;
                }
            set
                {
                if (m_buttonHoverColor != value)
                    {
                    m_buttonHoverColor = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set background color painted on button selected state
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Button background color when selected")]
        public Color ButtonSelectedColor
            {
            get
                {
                return m_buttonSelectedColor;
                }
            set
                {
                if (m_buttonSelectedColor != value)
                    {
                    m_buttonSelectedColor = value;
                    Invalidate();
                    }
                }
            }
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Button background color when selected with mouse hover")]
        public Color ButtonHoverSelectedColor
            {
            get
                {
                return m_buttonHoverSelectedColor;
                }
            set
                {
                if (m_buttonHoverSelectedColor != value)
                    {
                    m_buttonHoverSelectedColor = value;
                    Invalidate();
                    }
                }
            }
        /// <summary>
        /// Get or set the button toggling capability
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Two state button")]
        public Boolean ToggleButton
            {
            get
                {
                return m_toggleButton;
                }
            set
                {
                m_toggleButton = value;
                }
            }
        /// <summary>
        /// Get or set button selected when used as a toggle button
        /// </summary>
        [Browsable (false), Description ("Button selected state")]
        public Boolean Selected
            {
            get
                {
                return m_selected;
                }
            // Sets BackColor at once. A hover or press later replaces it until the mouse leaves or
            // is released.
            set
                {
                if (m_selected != value)
                    {
                    m_selected = value;
                    if (m_selected)
                        this.BackColor = m_buttonSelectedColor;
                    else
                        this.BackColor = m_buttonNormalColor;

                    Invalidate ();
                    }
                }
            }
        /// <summary>
        /// Get or set flag draw focus rectangle when control gets control focus
        /// </summary>
        [Bindable(true), Browsable (true), Category ("Raised Button"), Description ("Draw focus regtangle")]
        public Boolean DrawFocusRectangle
            {
            get
                {
                return m_drawFocus;
                }
            set
                {
                if (m_drawFocus != value)
                    {
                    m_drawFocus = value;
                    Invalidate ();
                    }
                }
            }
        /// <summary>
        /// Built on first use and reused afterwards. Each row weights the red, green and blue
        /// outputs equally, so a disabled image is drawn in grey.
        /// </summary>
        internal ImageAttributes DisabledImageAttribs
            {
            get
                {
                if (m_disabledImageAttributes == null)
                    {
                    ColorMatrix   cm;

                    cm = new ColorMatrix(new float[][] 
                        {
                        new float[] {.3f, .3f, .3f, 1, 1},
                        new float[] {.1f, .1f, .1f, 1, 1},
                        new float[] {.1f, .1f, .1f, 1, 1}, 
                        new float[] {.3f, .3f, .3f, 1, 1}, 
                        new float[] {.08f, .08f, .08f, 0, 1},
                        new float[] {1, 1, 1, 1, 1}
                        });

                    m_disabledImageAttributes = new ImageAttributes();
                    m_disabledImageAttributes.SetColorMatrix(cm);
                    }

                return m_disabledImageAttributes;
                }
            }
        #endregion
        #region Mouse Event Overrides
        /// <remarks>
        /// This method overrides the base MouseMove processing.
        /// The button state is set to Raised, thereby displaying it in the raised state.<br />
        /// The button is then refreshed.
        /// </remarks>
        protected override void OnMouseMove(MouseEventArgs e)
            {
            base.OnMouseMove(e);

            // Only the change from Normal is handled, so moving the mouse while pressed keeps the
            // Pressed look.
            if (m_buttonState == ButtonState.Normal)
                {
                m_buttonState = ButtonState.Raised;
                if (m_toggleButton && m_selected)
                    this.BackColor = m_buttonHoverSelectedColor;
                else
                    this.BackColor = m_buttonHoverColor;
                    
                Invalidate();
                }
            }
        /// <remarks>
        /// This method overrides the base MouseLeave processing.
        /// The button state is set to Normal, thereby displaying it in the normal state.<br />
        /// The button is then refreshed.
        /// </remarks>
        protected override void OnMouseLeave(EventArgs e)
            {
            // Mouse passed from this control to another
            if (m_buttonState != ButtonState.Normal)
                {
                // When the button is a selected toggle, the selected colour replaces the normal
                // colour just set.
                m_buttonState = ButtonState.Normal;

                this.BackColor = m_buttonNormalColor;
                if (m_toggleButton && m_selected)
                    this.BackColor = m_buttonSelectedColor;

                Invalidate();
                }
            }
        /// <remarks>
        /// This method overrides the base MouseDown processing.
        /// The button state is set to Pressed, thereby displaying it in the Pressed state.<br />
        /// The button is then refreshed.
        /// </remarks>
        protected override void OnMouseDown(MouseEventArgs e)
            {
            // Only the left button changes state. Taking focus lets the focus rectangle show and
            // routes Enter and Space to this control.
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
                {
                Focus();

                m_buttonState = ButtonState.Pressed;
                
                this.BackColor = m_buttonSelectedColor;
                // While being pressed, a toggle button shows the hover-selected colour and any
                // other button shows the selected colour.
                if (m_toggleButton)
                    this.BackColor = m_buttonHoverSelectedColor;

                Invalidate ();
                }
            }
        /// <remarks>
        /// This method overrides the base MouseUp processing.
        /// The button state is set to normal, thereby displaying it as being unpressed.<br />
        /// The button is then refreshed.
        /// 
        /// If this is a toggle button released over the control, it becomes selected.
        /// </remarks>
        protected override void OnMouseUp(MouseEventArgs e)
            {
            if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
                {
                // Coordinates are client-relative, so this tests whether the release happened over
                // the button.
                if (new Rectangle(0,0, Width, Height).Contains (e.X, e.Y))
                    {
                    // A release over a toggle button always selects it, even when it is already
                    // selected. Only the Selected property clears it; m_selected is set directly,
                    // so the Selected setter's BackColor change does not run here.
                    if (m_toggleButton)
                        {
                        m_selected = true;
                        BackColor = m_buttonHoverSelectedColor;
                        }
                    else
                        this.BackColor = m_buttonHoverColor;
                    }
                else
                    {
                    // Released outside: restore the resting colour, selected or normal, with no
                    // change to the selection.
                    if (m_toggleButton && m_selected)
                        {
                        BackColor = m_buttonSelectedColor;
                        }
                    else
                        {
                        BackColor = m_buttonNormalColor;
                        }
                    }

                m_buttonState = ButtonState.Normal;

                Invalidate ();
                }
            }
        /// <summary>
        /// This method handles the MouseClick event.
        /// </summary>
        /// <remarks>
        /// If the button has been pressed, this method will invoke the RaisedButtonClick event handler.
        /// </remarks>
        protected override void OnClick(EventArgs e)
            {
            // RaisedButtonClick is raised only while a left press is in progress; a Click not
            // started by a left press on this control is ignored.
            if (m_buttonState == ButtonState.Pressed)
                {
                base.OnClick(e);
                if (RaisedButtonClick != null)
                    {
                    RaisedButtonClickedEventArgs args = new RaisedButtonClickedEventArgs (m_buttonTag);
                    this.RaisedButtonClick (this, args);
                    }
                }
            }
        #endregion
        #region Paint
        protected override void OnPaint(PaintEventArgs e)
            {
            Bitmap      bmp;
            SizeF       textDimension;
            // With no centring, image and text start 5 pixels from the top and left edges.
            int         textY           = 5;
            int         textX           = 5;
            int         bitmapY         = 5; 
            int         bitmapX         = 5; 
            int         fontOffset      = 0;

            // Measure how much space the text occupies

            bmp = null;
            // Measured before any layout, because every stacked or centred position depends on the
            // text size.
            textDimension = e.Graphics.MeasureString (m_text, m_font);

            base.OnPaint(e);

            if (mm_buttonImage != null)
                bmp = new Bitmap (mm_buttonImage);

            // For  graphical effect, the bitmap/text should shift when a button is depressed
            switch (m_buttonState)
                        {
                        case ButtonState.Raised:
                            DrawBorders (e.Graphics, new Rectangle (0,0, Width, Height), false);
                            break;

                        case ButtonState.Pressed:
                            DrawBorders (e.Graphics, new Rectangle (0,0, Width, Height), true); 
                            // A pressed button draws image and text 1 pixel right and down, so
                            // they look pushed in.
                            fontOffset = 1;
                            break;
                        }

            if (m_centreY)
                {
                // We are centring on Y, want Text above centred bitmap, calculate text position to center both bitmap and text between margins
                if (bmp != null)
                    {
                    if (m_text.Length > 0)  // Bitmap and text
                        {
                        // For stacked layouts the 5-pixel gap is counted in the block height.
                        // Height 40, image 16, text 13: textY = (40-5-16-13)/2 = 3, and bitmapY =
                        // 3+13+5 = 21. Contents taller than the control give negative positions
                        // and are clipped.
                        switch (m_textPosition)
                            {
                            case TextBitmapPosition.TextAboveBitmap:
                                textY = (int)(Height - 5 - bmp.Height - textDimension.Height) / 2;
                                bitmapY = textY + (int)textDimension.Height + 5;
                                break;

                            case TextBitmapPosition.TextBelowBitmap:
                                bitmapY = (int)(Height - 5 - bmp.Height - textDimension.Height) / 2;
                                textY = bitmapY + bmp.Height + 5;
                                break;

                            // Left and right text positions centre the image and the text on Y
                            // each on its own.
                            default:
                                bitmapY = (Height - bmp.Height) / 2;
                                textY = (int)(Height - textDimension.Height) / 2;
                                break;
                            }
                        }
                    else // Bitmap, no text
                        bitmapY = (Height - bmp.Height) / 2;
                    }
                else
                    {
                    if (m_text.Length > 0)  // Text, no bitmap
                        textY = (int)(Height - textDimension.Height) / 2;
                    }
                }
            else    
                {
                // We are not centring on Y
                if ((bmp != null) && (m_text.Length > 0))
                    {
                    // The top item stays at 5 and the other sits 5 pixels below it. Left and right
                    // positions leave both at 5.
                    if (m_textPosition == TextBitmapPosition.TextBelowBitmap)
                        {
                        textY = bitmapY + bmp.Height + 5;
                        }
                    else
                        {
                        if (m_textPosition == TextBitmapPosition.TextAboveBitmap)
                            {
                            bitmapY = textY + (int)textDimension.Height + 5;
                            }
                        }
                    }
                }

                if (m_centreX)
                    {
                    // Centre text and bitmap on X axis
                    if (bmp != null)
                        {
                        if (m_text.Length > 0)  // Bitmap and text
                            {
                            // Width 100, image 16, text 40 wide, text on the left: textX =
                            // (100-16-40)/2 = 22 and bitmapX = 22+40+5 = 67. This sum has no gap
                            // term, unlike the Y case.
                            switch (m_textPosition)
                                {
                                case TextBitmapPosition.TextLeftOfBitmap:
                                    textX = (int)(Width - bmp.Width - textDimension.Width) / 2;
                                    bitmapX = textX + (int)textDimension.Width + 5;
                                    break;

                                case TextBitmapPosition.TextRightOfBitmap:
                                    bitmapX = (int)(Width - bmp.Width - textDimension.Width) / 2;
                                    textX = bitmapX + bmp.Width + 5;
                                    break;

                                // Above and below text positions centre the image and the text on
                                // X each on its own.
                                default:
                                    bitmapX = (Width - bmp.Width) / 2;
                                    textX = (int)(Width - textDimension.Width) / 2;
                                    break;
                                }
                            }
                        else // Bitmap, no text
                            bitmapX = (Width - bmp.Width) / 2;
                        }
                    else
                        {
                        if (m_text.Length > 0)  // Text, no bitmap
                            textX = (int)(Width - textDimension.Width) / 2;
                        }
                    }
                else    
                    {
                    // We are not centring on X
                    if ((bmp != null) && (m_text.Length > 0))
                        {
                        // The left item stays at 5 and the other sits 5 pixels to its right.
                        if (m_textPosition == TextBitmapPosition.TextRightOfBitmap)
                            {
                            textX = bitmapX + bmp.Width + 5;
                            }
                        else
                            {
                            if (m_textPosition == TextBitmapPosition.TextLeftOfBitmap)
                                {
                                bitmapX = textX + (int)textDimension.Width + 5;
                                }
                            }
                        }
                    }

                if (bmp != null)
                    {
                    if (m_makeTransparent)
                        bmp.MakeTransparent (bmp.GetPixel (0,0));

                    // A disabled button draws the image through the grey colour matrix at the same
                    // size and position.
                    if (this.Enabled)
                        e.Graphics.DrawImage (bmp, bitmapX + fontOffset, bitmapY + fontOffset);
                    else
                        e.Graphics.DrawImage (bmp, new Rectangle (bitmapX + fontOffset, bitmapY + fontOffset, bmp.Width, bmp.Height), 0,0, bmp.Width, bmp.Height, 
                                            GraphicsUnit.Pixel, DisabledImageAttribs);

                    bmp.Dispose ();
                    }

                if (m_text.Length > 0)
                    {
                    SolidBrush      painter = new SolidBrush (m_buttonTextColor);
                    e.Graphics.DrawString (m_text, m_font, painter, textX + fontOffset, textY + fontOffset);
                    }
                if (Focused && m_drawFocus)
                    {
                    // The focus rectangle is inset 3 pixels on each side, inside the 1-pixel
                    // border.
                    Rectangle rect = new Rectangle (3, 3, this.Width - 2 * 3, this.Height - 2 * 3);
                    ControlPaint.DrawFocusRectangle(e.Graphics, rect);
                    }
            }
        /// <summary>
        /// A pressed button gets dark top and left edges and light bottom and right edges;
        /// otherwise the shading is reversed. The -1 is needed because Right and Bottom lie one
        /// pixel past the last drawn pixel.
        /// </summary>
        private static void DrawBorders (Graphics g, Rectangle rect, Boolean bDepressed)
            {
            if(bDepressed)
                {
                g.DrawLine(SystemPens.ControlDark, rect.Left, rect.Top, rect.Right - 1, rect.Top); // top
                g.DrawLine(SystemPens.ControlDark, rect.Left, rect.Top, rect.Left, rect.Bottom - 1);  // left
                g.DrawLine(SystemPens.ControlLightLight, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);  // right
                g.DrawLine(SystemPens.ControlLightLight, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);   // bottom
                }
            else
                {
                g.DrawLine(SystemPens.ControlLightLight, rect.Left, rect.Top, rect.Right - 1, rect.Top); // top
                g.DrawLine(SystemPens.ControlLightLight, rect.Left, rect.Top, rect.Left, rect.Bottom - 1);    // left
                g.DrawLine(SystemPens.ControlDark, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);    // right
                g.DrawLine(SystemPens.ControlDark, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);   // bottom
                }
            }
        /// <summary>
        /// Repaint so the focus rectangle appears or disappears. It is only drawn when
        /// DrawFocusRectangle is set.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
            {
            if (m_drawFocus)
                Invalidate ();

            base.OnGotFocus (e);
            }
        protected override void OnLostFocus(EventArgs e)
            {
            if (m_drawFocus)
                Invalidate ();

            base.OnLostFocus (e);
            }
        #endregion

        protected override void OnKeyPress(KeyPressEventArgs e)
            {
            // Enter or Space raises RaisedButtonClick right away. Unlike a mouse press, this does
            // not need a pressed state and never changes the toggle selection.
            if (((e.KeyChar.CompareTo ('\x000D') == 0) || (e.KeyChar.CompareTo (' ') == 0)))
                {
                if (RaisedButtonClick != null)
                    {
                    RaisedButtonClickedEventArgs args = new RaisedButtonClickedEventArgs (m_buttonTag);
                    this.RaisedButtonClick (this, args);
                    }
                }
            base.OnKeyPress(e);
            }
        }
    }
