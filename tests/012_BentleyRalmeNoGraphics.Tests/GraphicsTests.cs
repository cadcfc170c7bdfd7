/*
 * Tests for three graphics helpers: line-style names marked as numeric by a prefix, a colour that
 * packs transparency with red, green and blue into one 32-bit value and converts to and from text
 * and System.Drawing colours, and view rotations classified by the direction they look along. The
 * converter is called with a null context and culture.
 */
using System;
using System.Drawing;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;
using Xunit;

namespace Bentley.RalmeNo.Graphics.Tests
{
    public class LevelSymbologyTests
    {
        [Fact]
        public void LineStyleEncodedThenDecodedKeepsNameAndKind()
        {
            bool numeric;
            // A numeric style is encoded by putting "BNU:" in front of it. Decoding strips that
            // prefix again and reports through the out flag that the style was numeric.
            Assert.Equal("BNU:7", LevelSymbology.EncodeLineStyle("7", true));
            Assert.Equal("7", LevelSymbology.DecodeLineStyle(LevelSymbology.EncodeLineStyle("7", true), out numeric));
            Assert.True(numeric);
            // A name holding its own colon but not the prefix comes back whole, with the flag
            // false.
            Assert.Equal("Dashed:Long", LevelSymbology.DecodeLineStyle(LevelSymbology.EncodeLineStyle("Dashed:Long", false), out numeric));
            Assert.False(numeric);
        }

        [Fact]
        public void LineStyleWithoutStyleAfterPrefixComesBackAsGiven()
        {
            bool numeric;
            // With nothing after the prefix, the text is returned unchanged and is not taken as
            // numeric.
            Assert.Equal("BNU:", LevelSymbology.DecodeLineStyle("BNU:", out numeric));
            Assert.False(numeric);
        }
    }

    public class TransparentColorTests
    {
        [Fact]
        public void PackedColorKeepsAllFourBytes()
        {
            // By the asserted bytes, T sits in the top byte and R in the lowest: 0x80FF0010 gives
            // T 0x80 (128), B 0xFF (255) and R 0x10 (16), and packing them again gives the same
            // value.
            TransparentColor color = TransparentColor.FromTrgb(0x80FF0010u);
            Assert.Equal(0x10, color.R);
            Assert.Equal(255, color.B);
            Assert.Equal(128, color.T);
            Assert.Equal(0x80FF0010u, color.ToTrgb());
        }

        [Fact]
        public void ConverterTextRoundTripIsOpaque()
        {
            var converter = new TransparentColorConverter();
            TransparentColor color = TransparentColor.FromTrgb(10, 20, 30, 40);
            // The text form holds only three values, so the transparency of 40 is lost and reads
            // back as 0.
            string text = (string)converter.ConvertTo(null, null, color, typeof(string));
            Assert.Equal("[10,20,30]", text);
            TransparentColor back = (TransparentColor)converter.ConvertFrom(null, null, text);
            Assert.Equal(new byte[] { 10, 20, 30, 0 }, new[] { back.R, back.G, back.B, back.T });
            // A part that does not parse ("x") or does not fit in a byte (300) becomes 0, while
            // the readable 20 is kept.
            TransparentColor unparsed = (TransparentColor)converter.ConvertFrom(null, null, "[x,20,300]");
            Assert.Equal(new byte[] { 0, 20, 0 }, new[] { unparsed.R, unparsed.G, unparsed.B });
        }

        [Fact]
        public void ConverterTakesSystemColor()
        {
            var converter = new TransparentColorConverter();
            TransparentColor color = (TransparentColor)converter.ConvertFrom(null, null, Color.FromArgb(255, 1, 2, 3));
            Color back = (Color)converter.ConvertTo(null, null, color, typeof(Color));
            Assert.Equal(new[] { 1, 2, 3 }, new int[] { back.R, back.G, back.B });
        }
    }

    public class RotationTests
    {
        [Fact]
        public void ViewRotationIsFoundFromTheViewDirection()
        {
            // Turning about the z axis (index 2) keeps the view looking straight down, so it is
            // still Top. Tilting 30 degrees about x (index 0) fits no named view and gives None.
            Assert.Equal(ViewRotationType.Top, Rotations.CheckViewRotationType(DMatrix3d.Rotation(2, Angle.FromDegrees(30))));
            Assert.Equal(ViewRotationType.Front, Rotations.CheckViewRotationType(Rotations.Front));
            Assert.Equal(ViewRotationType.Bottom, Rotations.CheckViewRotationType(Rotations.Bottom));
            Assert.Equal(ViewRotationType.None, Rotations.CheckViewRotationType(DMatrix3d.Rotation(0, Angle.FromDegrees(30))));
        }

        [Fact]
        public void BottomViewIsARotationNotAMirror()
        {
            DMatrix3d m = Rotations.Bottom;
            // The determinant by cofactors along the first row is +1 for a proper rotation, where
            // a mirror would give -1.
            double det = m.XX * (m.YY * m.ZZ - m.YZ * m.ZY) - m.XY * (m.YX * m.ZZ - m.YZ * m.ZX) + m.XZ * (m.YX * m.ZY - m.YY * m.ZX);
            Assert.Equal(1.0, det);
        }

        [Fact]
        public void PlanTextKeepsItsAngleAnd3dTextHasNone()
        {
            var text = new TextString("A", new DPoint3d(1, 2, 0), new DPoint3d(1, 1, 1));
            text.Angle = 0.5;
            Assert.Equal(0.5, text.Angle, 9);
            // Text built from a full rotation matrix with the trailing true flag reports an angle
            // of 0, even though the matrix turns by 0.5 radians.
            var text3d = new TextString("A", new DPoint3d(1, 2, 0), DMatrix3d.Rotation(2, Angle.FromRadians(0.5)), new DPoint3d(1, 1, 1), true);
            Assert.Equal(0.0, text3d.Angle);
        }
    }
}
