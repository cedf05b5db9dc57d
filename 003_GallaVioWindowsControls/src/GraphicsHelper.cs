/*
 * Static GDI and GDI+ helpers for the controls. They copy a window region into a bitmap, fill a
 * rectangle with a solid or gradient style, draw a two-tone frame and paint an image as a faint
 * black silhouette. The methods share no state. The drawing methods take the caller's Graphics,
 * create their own pens, brushes and attributes, and leave that Graphics to the caller.
 * CaptureWindow instead creates both of its Graphics objects itself and hands ownership of the new
 * bitmap back to the caller.
 */
using System;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GallaVio.Windows.Controls
{
    class GraphicsHelper
    {
        /// <summary>
        /// Raster-operation code passed to BitBlt as RasterOp; with it the destination pixels are
        /// simply replaced by the source pixels.
        /// </summary>
        internal const int SourceCopy = 0xCC0020;
        
        /// <summary>
        /// Works on raw device contexts, so callers must get them with GetHdc and release them
        /// after the copy.
        /// </summary>
        [DllImport("gdi32")]
        internal static extern bool BitBlt(
           IntPtr pDestDC,
           int xDest,
           int yDest,
           int width,
           int height,
           IntPtr pSrcDC,
           int xSrc,
           int ySrc,
           int RasterOp);
        
        /// <summary>
        /// Copies the area sourceRect of the given window's client surface into a new bitmap of
        /// the same size. The caller owns the returned bitmap and must dispose it.
        /// </summary>
        internal static Bitmap CaptureWindow(
            IntPtr BackgroundWindowHandle,
            Rectangle sourceRect
            )
        {
            // Get an image of the background

            Bitmap BackgroundImage = new Bitmap(sourceRect.Width,
              sourceRect.Height);
            // The bitmap's own Graphics is needed only to obtain a destination HDC for BitBlt.
            Graphics BackgroundGraphics = Graphics.FromImage(BackgroundImage);

            // sourceRect.X and Y are read in this window's coordinates, while the copy always
            // lands at 0,0 in the bitmap.
            Graphics g = Graphics.FromHwnd(BackgroundWindowHandle);

            // GetHdc locks each Graphics until ReleaseHdc, so nothing may draw through g or
            // BackgroundGraphics between here and the releases below.
            IntPtr hdcSrc = g.GetHdc();
            IntPtr hdcDest = BackgroundGraphics.GetHdc();

            // Copies Width by Height pixels from sourceRect.X,Y in the window to the bitmap's
            // origin, e.g. a rect at 40,30 sized 100x20 yields a 100x20 bitmap of that strip.
            BitBlt(hdcDest, 0, 0, sourceRect.Width, sourceRect.Height,
                hdcSrc, sourceRect.X, sourceRect.Y, SourceCopy);
            // Both HDCs are released before their Graphics are disposed; the bitmap survives both
            // disposals and keeps the copied pixels.
            g.ReleaseHdc(hdcSrc);
            BackgroundGraphics.ReleaseHdc(hdcDest);
            g.Dispose();
            BackgroundGraphics.Dispose();
            return BackgroundImage;
        }

        /// <summary>
        /// Fills rect with startColor alone for Solid and Inherit, or with a gradient otherwise. A
        /// FillStyle missing from the switch draws nothing. Any exception during filling is caught
        /// and dropped, so painting carries on and the area may be left partly filled.
        /// </summary>
        internal static void FillGradient(
            Graphics g,
            Rectangle rect,
            FillStyle fillStyle,
            Color startColor,
            Color endColor)
        {
            try
            {
                Brush brush;

                switch (fillStyle)
                {
                    case FillStyle.Solid:
                    case FillStyle.Inherit:
                        brush = new SolidBrush(startColor);
                        g.FillRectangle(brush, rect);
                        brush.Dispose();
                        break;

                    case FillStyle.Vertical:
                    case FillStyle.Horizontal:
                    case FillStyle.ForwardDiagonal:
                    case FillStyle.BackwardDiagonal:
                        {
                            // Small areas and plain Horizontal and Vertical fills get a brush one pixel
                            // larger on every side. For example, a 20x20 rect at 10,10 gets a brush over
                            // 9,9 to 30,30, which keeps the edge colours away from the filled pixels.
                            if (rect.Width <= 25 || rect.Height <= 25 || fillStyle == FillStyle.Horizontal || fillStyle == FillStyle.Vertical)
                            {
                                Rectangle BigRect = rect;
                                BigRect.X -= 1;
                                BigRect.Y -= 1;
                                BigRect.Width += 2;
                                BigRect.Height += 2;

                                // The FillStyle value is cast directly to LinearGradientMode, so
                                // these four members are read by their numeric values.
                                brush = new
                                    LinearGradientBrush(
                                    BigRect,
                                    startColor,
                                    endColor,
                                    (LinearGradientMode)fillStyle);
                            }
                            else
                            {
                                brush = new
                                    LinearGradientBrush(
                                    rect,
                                    startColor,
                                    endColor,
                                    (LinearGradientMode)fillStyle);
                            }
                            g.FillRectangle(brush, rect);
                            brush.Dispose();
                        }
                        break;

                    // Mirrored horizontal gradient: startColor at both sides, endColor at the
                    // middle. With rect at 0 and width 100, left spans 0 to 52 and right spans 50
                    // to 102. Only 51 to 100 of right is filled (right2), so the halves meet in
                    // the middle and the right fill stays inside rect.
                    case FillStyle.HorizontalCenter:
                        {
                            Rectangle left = new Rectangle(
                                rect.X,
                                rect.Y,
                                (rect.Width / 2) + 2,
                                rect.Height);

                            Rectangle right = new Rectangle(
                                rect.X + (rect.Width / 2),
                                rect.Y,
                                left.Width,
                                rect.Height);

                            Rectangle right2 = new Rectangle(
                                right.Left + 1,
                                right.Y,
                                right.Width - 3,
                                right.Height);

                            // Left half runs start to end colour; the right half's brush below
                            // runs end to start, so both show endColor where they meet.
                            brush = new LinearGradientBrush(
                                left,
                                startColor,
                                endColor,
                                LinearGradientMode.Horizontal);
                            g.FillRectangle(brush, left);
                            brush.Dispose();

                            brush = new LinearGradientBrush(
                                right,
                                endColor,
                                startColor,
                                LinearGradientMode.Horizontal);
                            g.FillRectangle(brush, right2);
                            brush.Dispose();
                        }
                        break;
                    // Vertical counterpart of HorizontalCenter. With rect at Y 0 and height 100,
                    // up spans -1 to 52 but is filled only from 0 (up2). Down spans 50 to 103 but
                    // is filled only to 100 (down2), giving startColor at top and bottom and
                    // endColor across the middle.
                    case FillStyle.VerticalCenter:
                        {
                            Rectangle up = new Rectangle(
                                rect.X,
                                rect.Y - 1,
                                rect.Width,
                                (rect.Height / 2) + 3);

                            Rectangle up2 = new Rectangle(
                                up.X,
                                up.Y + 1,
                                up.Width,
                                up.Height - 1);


                            Rectangle down = new Rectangle(
                                rect.X,
                                rect.Y + (rect.Height / 2),
                                rect.Width,
                                up.Height);

                            Rectangle down2 = new Rectangle(
                                down.X,
                                down.Top,
                                down.Width,
                                down.Height - 3);


                            // The lower half is painted first, so the upper half's fill covers the
                            // overlapping rows 50 to 52.
                            brush = new LinearGradientBrush(
                                down,
                                endColor,
                                startColor,
                                LinearGradientMode.Vertical);
                            g.FillRectangle(brush, down2);
                            brush.Dispose();
                            brush = new LinearGradientBrush(
                                up,
                                startColor,
                                endColor,
                                LinearGradientMode.Vertical);
                            g.FillRectangle(brush, up2);
                            brush.Dispose();

                        }
                        break;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Draws a one-pixel frame just inside rect, with LightColor on the top and left edges and
        /// DarkColor on the bottom and right. The lines end on Right - 1 and Bottom - 1 so they
        /// stay within rect. The bottom-left and top-right corners are drawn by both pens, dark
        /// last. Drawing is skipped only when both colours are Transparent.
        /// </summary>
        internal static void DrawTwoToneBorder(
            Graphics g, 
            Rectangle rect, 
            Color LightColor,
            Color DarkColor)
        {
            if (LightColor == Color.Transparent && DarkColor == Color.Transparent)
                return;
            Pen lightPen = new Pen(LightColor);
            Pen darkPen = new Pen(DarkColor);
            g.DrawLines(lightPen,
                new Point[] 
                {
                    new Point(rect.Right - 1, rect.Top), 
                    new Point(rect.Left, rect.Top), 
                    new Point(rect.Left, rect.Bottom - 1)
                });
            g.DrawLines(darkPen,
                new Point[]
                {
                    new Point(rect.Left, rect.Bottom - 1), 
                    new Point(rect.Right - 1, rect.Bottom - 1), 
                    new Point(rect.Right - 1, rect.Top)
                });
            lightPen.Dispose();
            darkPen.Dispose();
        }
        /// <summary>
        /// Draws image at x,y at its own pixel size as a black shape at a quarter of its opacity; a
        /// null image draws nothing.
        /// </summary>
        internal static void DrawFadedImage(
            Graphics g,
            Image image,
            int x, int y)
        {
            if (image == null)
                return;
            ImageAttributes ia = new ImageAttributes();
            
            // A new ColorMatrix starts as identity; zeroing the red, green and blue scales turns
            // every pixel black, and 0.25 on alpha keeps a quarter of each pixel's opacity.
            ColorMatrix ColorMatrix = new ColorMatrix();

            ColorMatrix.Matrix00 = 0f;
            ColorMatrix.Matrix11 = 0f;
            ColorMatrix.Matrix22 = 0f;
            ColorMatrix.Matrix33 = 0.25f;
            
            Rectangle ButtonDestRect = new Rectangle(
                x,
                y,
                image.Width,
                image.Height);

            ia.SetColorMatrix(ColorMatrix);
            g.DrawImage(
                image,
                ButtonDestRect,
                0,0,
                image.Width,
                image.Height,
                System.Drawing.GraphicsUnit.Pixel, 
                ia);
            ia.Dispose();
        }
    }
}
