using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls
{
    /// <summary>
    /// Various static helper functions used by multiple classes.
    /// </summary>
    internal class TextUtilities
    {
        /// <summary>
        /// Draws a string using the specified values, embossed with a one pixel offset when disabled.
        /// </summary>
        /// <param name="g">The graphics context to draw on.</param>
        /// <param name="text">The string to draw.</param>
        /// <param name="font">The font to use.</param>
        /// <param name="color">The color to draw with if enabled is true.</param>
        /// <param name="r">The rectangle to draw the string in.</param>
        /// <param name="format">The string format to apply when drawing.</param>
        /// <param name="enabled">
        /// If enabled is true, <paramref name="color"/> will be used. Otherwise, <paramref name="highLight"/>
        /// and <paramref name="shadow"/> will be used to draw a disabled string.
        /// </param>
        /// <param name="highLight">The color drawn one pixel down and to the right when <paramref name="enabled"/> is false.</param>
        /// <param name="shadow">The color drawn at the original position when <paramref name="enabled"/> is false.</param>
        internal static void DrawString(
            Graphics g,
            string text,
            Font font,
            Color color,
            Rectangle r,
            StringFormat format,
            bool enabled,
            Color highLight,
            Color shadow,
            TextRenderingHint textHint)
        {
            // Don't bother if the height of the rect is zero
            if (r.Height == 0)
                return;

            // Sets the text rendering hint on the caller's Graphics and leaves it changed after
            // the call returns.
            g.TextRenderingHint = textHint;
            if (enabled)
                using (SolidBrush brush = new SolidBrush(color)) g.DrawString(text, font, brush, r, format);
            else
            {
                // When disabled, the highlight is drawn one pixel down and right first, then the
                // shadow at the original position on top, which gives the embossed look.
                r.Offset(1, 1);
                using (SolidBrush brush = new SolidBrush(highLight)) g.DrawString(text, font, brush, r, format);

                r.Offset(-1, -1);
                using (SolidBrush brush = new SolidBrush(shadow)) g.DrawString(text, font, brush, r, format);
            }
        }

        /// <summary>
        /// Determines if two fonts are equal.
        /// </summary>
        internal static bool FontsEqual(
            Font font1, 
            Font font2)
        {
            if (font1 == null && font2 == null)
                return true;
            else if (font1 == null || font2 == null)
                return false;

            // Compares the attributes field by field instead of using Font.Equals; two fonts with
            // the same values count as equal even when they are different objects.
            return font1.Bold == font2.Bold &&
                font1.GdiCharSet == font2.GdiCharSet &&
                font1.GdiVerticalFont == font2.GdiVerticalFont &&
                font1.Italic == font2.Italic &&
                font1.Name == font2.Name &&
                font1.Size == font2.Size &&
                font1.Strikeout == font2.Strikeout &&
                font1.Underline == font2.Underline &&
                font1.Unit == font2.Unit;
        }

        /// <summary>
        /// Determines the appropriate StringAlignment used for a horizontal alignment based on the RightToLeft.
        /// </summary>
        internal static StringAlignment MirrorStringAlignment(
            StringAlignment alignment, 
            RightToLeft rightToLeft)
        {
            // Only Near and Far are swapped in right-to-left layouts; Center, and any layout other
            // than RightToLeft.Yes, returns the alignment unchanged.
            if (rightToLeft == RightToLeft.Yes)
            {
                switch (alignment)
                {
                    case StringAlignment.Near:
                        return StringAlignment.Far;

                    case StringAlignment.Far:
                        return StringAlignment.Near;
                }
            }
            return alignment;
        }

        /// <summary>
        /// Determines the appropriate HorizontalAlignment used for a horizontal alignment based on the RightToLeft.
        /// </summary>
        internal static HorizontalAlignment MirrorHorizontalAlignment(
            HorizontalAlignment alignment, 
            RightToLeft rightToLeft)
        {
            if (rightToLeft == RightToLeft.Yes)
            {
                switch (alignment)
                {
                    case HorizontalAlignment.Left:
                        return HorizontalAlignment.Right;
                    case HorizontalAlignment.Right:
                        return HorizontalAlignment.Left;
                }
            }
            return alignment;
        }

        /// <summary>
        /// Near maps to Left and Far to Right regardless of reading direction; mirror the result
        /// afterwards for right-to-left layouts.
        /// </summary>
        internal static HorizontalAlignment ToHorizontalAlignment(StringAlignment alignment)
        {
            switch (alignment)
            {
                case StringAlignment.Near:
                    return HorizontalAlignment.Left;

                case StringAlignment.Far:
                    return HorizontalAlignment.Right;

                case StringAlignment.Center:
                    return HorizontalAlignment.Center;

                default:
                    // Only the three defined values are accepted; any other cast integer throws.
                    throw new ArgumentOutOfRangeException("alignment", alignment, "Expecting a StringAlignment value of Near, Far or Center.");
            }
        }

        internal static StringAlignment ToStringAlignment(HorizontalAlignment alignment)
        {
            switch (alignment)
            {
                case HorizontalAlignment.Left:
                    return StringAlignment.Near;

                case HorizontalAlignment.Right:
                    return StringAlignment.Far;

                case HorizontalAlignment.Center:
                    return StringAlignment.Center;

                default:
                    throw new ArgumentOutOfRangeException("alignment", alignment, "Expecting a StringAlignment value of Left, Right or Center.");
            }
        }

        /// <summary>
        /// Calculates the height of the string in the specified font when drawn on the graphics context.
        /// </summary>
        internal static float MeasureTextHeight(
            Graphics g, 
            Font font)
        {
            // Measure a string with both an ascender and a descender, and
            // return the greater of that height and the Font.GetHeight value.
            return Math.Max(g.MeasureString("Xy", font).Height, font.GetHeight());
        }
    }
}
