/*
 * Holds one shared colour, MyGraphicsDefault.Colors.TreeviewPresenceFore. Being static, these
 * classes are never instantiated.
 */
using System.Drawing;

namespace fetion
{
    public static class MyGraphicsDefault
    {
        public static class Colors
        {
            /// <summary>The grey of presence text.</summary>
            public static readonly Color TreeviewPresenceFore = Color.Gray;
        }
    }
}
