/*
 * Numbers the kinds of tab page the tab control can show, starting from the main page at 0.
 */
using System.Windows.Forms;
namespace TabControlEx
{
    public enum TabPageType
    {
        MainPage = 0,
        ContactPage = 0x1,
        EdenPage = 0x2,
        SingleChat = 0x3,
        GroupChat = 0x4,
        PGGroup = 0x5,
        PGGroupChat = 0x6,
        PhoneHistory = 0x7,
        MessageHistory = 0x8,
        NewsInfo = 0x9,
        ChattingPage = 0xA
    }
}  
