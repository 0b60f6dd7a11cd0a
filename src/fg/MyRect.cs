/*
 * AlignH and AlignV choose placement for MyGraphics' aligned drawing. MyRect is a small mutable
 * value type that converts both ways with Rectangle. Each carving method returns a new MyRect and
 * leaves the original unchanged. Nothing clamps the results, so a size larger than the rect yields
 * negative widths or heights, which callers must avoid.
 */
using System.Drawing;

namespace fg
{
    public enum AlignH { Left, Center, Right }

    public enum AlignV { Top, Center, Bottom }

    /// <summary>
    /// A rectangle that hands out the strips, slices and halves a header is laid out in.
    /// </summary>
    public struct MyRect
    {
        /// <summary>
        /// The fields are public and writable, but as a struct every assignment copies them.
        /// Changing a copy leaves the source as it was.
        /// </summary>
        public int Left;
        public int Top;
        public int Width;
        public int Height;

        public MyRect(Rectangle r)
        {
            Left = r.X;
            Top = r.Y;
            Width = r.Width;
            Height = r.Height;
        }

        public static MyRect FromXYWH(int x, int y, int w, int h)
        {
            return new MyRect(new Rectangle(x, y, w, h));
        }

        /// <summary>
        /// Both conversions are implicit, so MyRect values go straight into GDI+ calls and
        /// Rectangle values straight into MyRect parameters.
        /// </summary>
        public static implicit operator Rectangle(MyRect r)
        {
            return new Rectangle(r.Left, r.Top, r.Width, r.Height);
        }

        public static implicit operator MyRect(Rectangle r)
        {
            return new MyRect(r);
        }

        public MyRect TopRect(int h) { return FromXYWH(Left, Top, Width, h); }
        /// <summary>
        /// Example: BottomRect(10) of (0, 0, 100, 40) gives (0, 30, 100, 10).
        /// </summary>
        public MyRect BottomRect(int h) { return FromXYWH(Left, Top + Height - h, Width, h); }
        public MyRect LeftRect(int w) { return FromXYWH(Left, Top, w, Height); }
        public MyRect RightRect(int w) { return FromXYWH(Left + Width - w, Top, w, Height); }
        /// <summary>
        /// Example: Shrink(2) of (0, 0, 100, 40) gives (2, 2, 96, 36). An n over half the smaller
        /// side gives a negative size.
        /// </summary>
        public MyRect Shrink(int n) { return FromXYWH(Left + n, Top + n, Width - 2 * n, Height - 2 * n); }
        public MyRect ShrinkH(int n) { return FromXYWH(Left + n, Top, Width - 2 * n, Height); }
        public MyRect ShrinkTop(int n) { return FromXYWH(Left, Top + n, Width, Height - n); }
        public MyRect MoveRight(int dx) { return FromXYWH(Left + dx, Top, Width, Height); }

        /// <summary>The full-height slice x from the left edge, w wide.</summary>
        public MyRect MiddleRectH(int x, int w) { return FromXYWH(Left + x, Top, w, Height); }

        /// <summary>The bottom line, zero high, for MyGraphics.DrawLine.</summary>
        public MyRect BottomEdge { get { return FromXYWH(Left, Top + Height - 1, Width, 0); } }

        /// <summary>
        /// The rest is taken from the right edge, so the two parts meet exactly. Example: w = 30 on
        /// (0, 0, 100, 40) gives (0, 0, 30, 40) and (30, 0, 70, 40).
        /// </summary>
        public void SplitH(int w, out MyRect left, out MyRect rest)
        {
            left = LeftRect(w);
            rest = RightRect(Width - w);
        }

        public void SplitH(out MyRect left, out MyRect right)
        {
            // An odd width leaves the extra pixel on the right: 101 splits into 50 and 51.
            SplitH(Width / 2, out left, out right);
        }

        public void SplitV(out MyRect top, out MyRect bottom)
        {
            // The top takes the rounded-down half and the bottom the rest. For example, a height
            // of 19 gives a 9-high top and a 10-high bottom starting at 9.
            top = TopRect(Height / 2);
            bottom = BottomRect(Height - Height / 2);
        }

        public void SplitHRight(int w, out MyRect rest, out MyRect right)
        {
            // The right part is w wide, and the rest takes what remains.
            SplitH(Width - w, out rest, out right);
        }

        public void SplitHLeftRight(int lw, int rw, out MyRect left, out MyRect center, out MyRect right)
        {
            left = LeftRect(lw);
            right = RightRect(rw);
            // The centre spans whatever lies between the two side strips. If lw + rw exceeds
            // Width, its width turns negative.
            center = FromXYWH(Left + lw, Top, Width - lw - rw, Height);
        }
    }
}
