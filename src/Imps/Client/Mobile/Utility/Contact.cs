using System.Drawing;

namespace Imps.Client.Mobile.Utility
{
    /// <summary>
    /// A contact as the headers show it.
    /// </summary>
    public class Contact
    {
        /// <summary>0 online, 1 away, 2 busy, 3 offline.</summary>
        public int _statuType;
        /// <summary>0 a friend; any other value one who has not accepted yet.</summary>
        public int _friendsType;
        public Image _userFace;
        public string _presence;

        public string GetNickName { get; set; }

        public Image GetOwnerDeviceImage
        {
            get { return ToolsUtility.GetMySelfDeviceImage(this); }
        }

        public Image GetOwnerStatuImage
        {
            get { return ToolsUtility.getStatusImage(_statuType, _friendsType); }
        }
    }
}
