/*
 * Lets the standard color picker edit TransparentColor values. A TransparentColor is turned into a
 * System.Drawing.Color for the base editor's picking and painting, and a picked color is turned
 * back afterwards. Values of any other type go to the base editor unchanged.
 */
using System;
using System.Drawing;
using System.Drawing.Design;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Transparent color editor class.
    /// </summary>
    public class TransparentColorEditor : System.Drawing.Design.ColorEditor
        {
        /// <inheritdoc />
        public override object EditValue ( System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value )
            {
            if ( value is TransparentColor )
                {
                TransparentColor tColor = (TransparentColor) value;
                // The result is built with FromArgb(Color), so its transparency is 0 whatever the
                // incoming value held.
                return TransparentColor.FromArgb ( (Color) base.EditValue ( context, provider, tColor.AsArgb ) );
                }
            return base.EditValue ( context, provider, value );
            }

        /// <inheritdoc />
        public override void PaintValue ( PaintValueEventArgs e )
            {
            if ( e.Value is TransparentColor )
                {
                TransparentColor color = ( TransparentColor ) e.Value;
                Color argb = color.AsArgb;
                // The base painter receives a copy of the arguments whose value is the converted
                // Color.
                PaintValueEventArgs e1 = new PaintValueEventArgs ( e.Context, argb, e.Graphics, e.Bounds );
                base.PaintValue ( e1 );
                }
            else
                {
                base.PaintValue ( e );
                }
            }
        }
    }
