/*
 * Holds two caption constants reached through StringTable.Control.TabcontolEx. Being const, their
 * values are compiled into every caller.
 */
namespace Imps.Client.Mobile.Utility.StringTable
{
    public class StringTable
    {
        public class Control
        {
            public class TabcontolEx
            {
                public const string ClientName = "客户端";
                public const string SmsPattern = "短信模式";
            }
        }
    }
}
