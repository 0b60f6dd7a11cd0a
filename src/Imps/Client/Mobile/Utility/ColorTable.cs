/*
 * Holds two fixed opaque RGB colours, reached as ColorTable.TabPageColors.SmsStatusLineColor and
 * SmsStatusForeColor and shared by all readers.
 */
using System.Drawing;

namespace Imps.Client.Mobile.Utility
{
    public class ColorTable
    {
        public class TabPageColors
        {
            public static readonly Color SmsStatusLineColor = Color.FromArgb(157, 167, 175);
            public static readonly Color SmsStatusForeColor = Color.FromArgb(0, 102, 153);
        }
    }
}
