using System;
using System.Drawing;
using System.IO;
using System.Resources;

namespace Imps.Client.Mobile.Utility
{
    public static class ToolsUtility
    {
        public static readonly ResourceManager rm = new ResourceManager(typeof(ToolsUtility));

        private static readonly bool isVGA = GetScreenDpi() >= 192;

        private static float GetScreenDpi()
        {
            using (System.Windows.Forms.Control probe = new System.Windows.Forms.Control())
            using (Graphics g = probe.CreateGraphics())
                return g.DpiX;
        }

        /// <summary>n doubled on a 192-dpi (VGA) screen, else n.</summary>
        public static int IsVGAScale(int n)
        {
            return isVGA ? n * 2 : n;
        }

        /// <summary>TabControlSp's header: the 18-pixel status band above the 19-pixel tab row.</summary>
        public static int TabControlHeight_MainForm
        {
            get { return IsVGAScale(18 + 19); }
        }

        /// <summary>TabControlSpInfo's header: one row.</summary>
        public static int TabControlHeight_History
        {
            get { return IsVGAScale(19); }
        }

        /// <summary>Null where the resources hold no image of that name.</summary>
        public static Image GetResourceImage(string name)
        {
            return rm.GetObject(name) as Image;
        }

        /// <summary>The built-in portraits 00.png to 20.png, shipped beside the assembly.</summary>
        public static string DefaultPortraitPath
        {
            get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Portrait") + Path.DirectorySeparatorChar; }
        }

        /// <summary>The user's own portraits; the folder is made when missing.</summary>
        public static string CustPortrait
        {
            get { return Directory.CreateDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CustPortrait")).FullName + Path.DirectorySeparatorChar; }
        }

        /// <summary>The phone the contact is signed in on; an offline contact has none.</summary>
        public static Image GetMySelfDeviceImage(Contact contact)
        {
            return contact._statuType == 3 ? null : GetResourceImage("T_Device_Mobile");
        }

        /// <summary>
        /// The presence icon: one who has not accepted yet shows the waiting icon; a friend online
        /// shows none.
        /// </summary>
        public static Image getStatusImage(int statuType, int friendsType)
        {
            if (friendsType != 0)
                return GetResourceImage("T_Status_Waiting");
            switch (statuType)
            {
                case 1:
                    return GetResourceImage("T_Status_Away");
                case 2:
                    return GetResourceImage("T_Status_Busy");
                case 3:
                    return GetResourceImage("T_Status_Offline");
                default:
                    return null;
            }
        }
    }
}
