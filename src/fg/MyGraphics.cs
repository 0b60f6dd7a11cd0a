/*
 * Wraps a Graphics handed to Attach and draws into it in MyRect areas. Text calls converge on
 * DrawText, which measures with the same font it draws with. Image calls converge on
 * DrawImageStretch. The object owns its brush, pen and font and frees them in Dispose. Attach is
 * the only place g is set, so a MyGraphics made with new has no surface to draw on. Callers wrap
 * it in using next to the Graphics they own, as the tests' Render does.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace fg
{
    /// <summary>
    /// Draws images and one-line texts into MyRect areas of a Graphics it is given.
    /// </summary>
    public class MyGraphics : IDisposable
    {
        /// <summary>False: the controls paint through an off-screen bitmap.</summary>
        public static bool IsDebug = false;

        /// <summary>
        /// Only this brush's Color is read, as the text colour of the DrawString overloads.
        /// DrawText paints with a brush of its own made from that colour, so setting
        /// SolidBrush.Color before a call recolours the text.
        /// </summary>
        public SolidBrush SolidBrush = new SolidBrush(Color.Black);
        /// <summary>
        /// DrawLine strokes with this pen, so its colour and width set the line's look.
        /// </summary>
        public Pen Pen = new Pen(Color.Black);
        /// <summary>
        /// The font is used both to measure and to draw. Its Height is the line height in
        /// DrawDoubleStringFollow.
        /// </summary>
        private Font font = new Font(FontFamily.GenericSansSerif, 9);
        private Graphics g;

        public static MyGraphics Attach(Graphics graphics)
        {
            MyGraphics mg = new MyGraphics();
            mg.g = graphics;
            return mg;
        }

        public void Clear(Color color)
        {
            g.Clear(color);
        }

        /// <summary>At the rect's top-left, at the image's own size.</summary>
        public void DrawImage(Image img, MyRect r, bool transparent)
        {
            // The target rect is replaced by one of the image's own size at r's corner, so the
            // stretch call draws it unscaled. For example, a 16 x 16 icon into a rect of (5, 5,
            // 100, 40) lands at (5, 5, 16, 16).
            if (img != null)
                DrawImageStretch(img, MyRect.FromXYWH(r.Left, r.Top, img.Width, img.Height), transparent);
        }

        /// <summary>
        /// Fills the rect. A transparent image leaves out the colour of its top-left pixel.
        /// </summary>
        public void DrawImageStretch(Image img, MyRect r, bool transparent)
        {
            if (img == null)
                return;
            // The attributes exist only for this one draw and are disposed straight after it.
            using (ImageAttributes attributes = new ImageAttributes())
            {
                Bitmap bmp = img as Bitmap;
                // Colour keying needs GetPixel, so only a Bitmap gets it. Any other Image draws
                // opaque even when transparent is true.
                if (transparent && bmp != null)
                {
                    Color key = bmp.GetPixel(0, 0);
                    // Setting low and high to the same colour makes exactly that colour
                    // transparent, wherever it appears in the image.
                    attributes.SetColorKey(key, key);
                }
                // The whole source image, in pixels, is scaled into r. A rect of a different size
                // stretches or squeezes it.
                g.DrawImage(img, r, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, attributes);
            }
        }

        public void DrawImageAlign(Image img, MyRect r, AlignH h, AlignV v, bool transparent)
        {
            if (img == null)
                return;
            // Example: for a rect at left 10, 100 wide, and an image 20 wide, Left gives 10, Right
            // gives 90 and Center gives 50. An image wider than the rect gets a negative centre
            // offset and overhangs both sides.
            int x = h == AlignH.Left ? r.Left : h == AlignH.Right ? r.Left + r.Width - img.Width : r.Left + (r.Width - img.Width) / 2;
            int y = v == AlignV.Top ? r.Top : v == AlignV.Bottom ? r.Top + r.Height - img.Height : r.Top + (r.Height - img.Height) / 2;
            DrawImage(img, MyRect.FromXYWH(x, y, img.Width, img.Height), transparent);
        }

        public void DrawString(string s, MyRect r)
        {
            DrawString(s, r, AlignH.Left);
        }

        public void DrawString(string s, MyRect r, AlignH h)
        {
            DrawText(s, r, h, false, SolidBrush.Color);
        }

        /// <summary>One line, cut with "..." where it does not fit.</summary>
        public void DrawStringSusoension(string s, MyRect r)
        {
            DrawText(s, r, AlignH.Left, true, SolidBrush.Color);
        }

        public void DrawDoubleStringFollow(string s1, string s2, MyRect r)
        {
            DrawDoubleStringFollow(s1, s2, r.Left, r.Top, r.Width, SolidBrush.Color, SolidBrush.Color);
        }

        /// <summary>s1, then s2 right after it, both on one line cut at the width.</summary>
        public void DrawDoubleStringFollow(string s1, string s2, int left, int top, int width, Color color1, Color color2)
        {
            int height = font.Height;
            DrawText(s1, MyRect.FromXYWH(left, top, width, height), AlignH.Left, true, color1);
            // The width is measured on s1 as given, rounded up, with null counted as empty. When
            // s1 was cut to fit, w1 is at least the available width, so s2 is skipped. Example: a
            // width of 100 and w1 of 60 puts s2 at left + 60 with 40 pixels.
            int w1 = (int)Math.Ceiling(g.MeasureString(s1 ?? "", font).Width);
            if (w1 < width)
                DrawText(s2, MyRect.FromXYWH(left + w1, top, width - w1, height), AlignH.Left, true, color2);
        }

        public void DrawLine(MyRect edge)
        {
            // The line runs from (Left, Top) to (Left + Width - 1, Top + Height). With
            // BottomEdge's zero height, that is one horizontal row whose last pixel stays inside
            // the width.
            g.DrawLine(Pen, edge.Left, edge.Top, edge.Left + edge.Width - 1, edge.Top + edge.Height);
        }

        private void DrawText(string s, MyRect r, AlignH h, bool cut, Color color)
        {
            // Null or empty text draws nothing, so callers need no checks of their own.
            if (string.IsNullOrEmpty(s))
                return;
            // Trimming starts only when the full text is too wide. It then drops one character at
            // a time, measuring again each time, until the text plus "..." fits. If even "..." is
            // too wide, s ends empty and "..." is drawn alone.
            if (cut && g.MeasureString(s, font).Width > r.Width)
            {
                while (s.Length > 0 && g.MeasureString(s + "...", font).Width > r.Width)
                    s = s.Substring(0, s.Length - 1);
                s += "...";
            }
            using (StringFormat format = new StringFormat(StringFormatFlags.NoWrap))
            using (SolidBrush brush = new SolidBrush(color))
            {
                // Center is the fall-through for any value other than Left or Right.
                format.Alignment = h == AlignH.Left ? StringAlignment.Near : h == AlignH.Right ? StringAlignment.Far : StringAlignment.Center;
                // The cast uses MyRect's implicit conversion. NoWrap keeps the text on one line
                // inside the layout rectangle.
                g.DrawString(s, font, brush, (Rectangle)r, format);
            }
        }

        /// <summary>Frees what this made; the Graphics it was given stays with its owner.</summary>
        public void Dispose()
        {
            // Only the objects made in this class are freed. The attached Graphics is left for its
            // owner.
            SolidBrush.Dispose();
            Pen.Dispose();
            font.Dispose();
        }
    }
}
