/*
 * Paints the main form's tab header: a background strip, a portrait area at the left, a row of tab
 * icons between two arrows, and a status line for the signed-in contact. The constructor loads
 * every bitmap once into fields. OnPaintOffScreen cuts the header into sub-areas and hands them to
 * DrawPortrait, DrawTabs and DrawContactStatus in a fixed order, so later drawing lands on top of
 * earlier drawing. Tab icons come from GetTabPageImage, which maps each page's TabPageType to a
 * resource key, and the selected index decides which tab gets the wider highlight.
 */
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Imps.Client.Mobile.Utility;
using fg;
namespace TabControlEx
{
    public class TabControlSp : TabControl
    {
        Bitmap m_bmpleftarrow;
        Bitmap m_bmprightarrow;
        Bitmap m_bmpbg;
        Bitmap m_bmphighlightleft;
        Bitmap m_bmphighlightbg;
        Bitmap m_bmphighlightright;
        Bitmap m_bmpArc;
        Bitmap m_bmpArcBg;
        Bitmap m_bmpChat;

        /// <summary>
        /// All images are fetched once here and reused on every repaint; the header height is the
        /// shared main-form value.
        /// </summary>
        public TabControlSp()
        {
            this.iTabPageHeight1 = ToolsUtility.TabControlHeight_MainForm;
            this.iTabPageHeight2 = 0;
            m_bmpleftarrow = (Bitmap)ToolsUtility.GetResourceImage("T_SP_LeftArrow");
            m_bmprightarrow = (Bitmap)ToolsUtility.GetResourceImage("T_SP_RightArrow");
            m_bmpbg = (Bitmap)ToolsUtility.GetResourceImage("T_SP_Bg");
            m_bmphighlightleft = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightLeft");
            m_bmphighlightbg = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightBg");
            m_bmphighlightright = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightRight");
            m_bmpArc = (Bitmap)ToolsUtility.GetResourceImage("T_SP_Arc");
            m_bmpArcBg = (Bitmap)ToolsUtility.GetResourceImage("T_SP_ArcBg");
            m_bmpChat = (Bitmap)ToolsUtility.GetResourceImage("T_SP_ChatList");
        }

        /// <summary>
        /// Left empty because every rectangle is recomputed from the client area in
        /// OnPaintOffScreen on each paint.
        /// </summary>
        protected override void DrawLayout()
        { }

        /// <summary>
        /// paint
        /// </summary>
        protected override void OnPaintOffScreen(MyGraphics mg, Rectangle ClipRectangle)
        {
            // Only the top iTabPageHeight1 pixels are painted. The header is split at 40 into the
            // portrait area and the rest, and the rest gives an 18-high info strip at its top and
            // a 19-high tab row at its bottom.
            MyRect mrAll = new MyRect(this.ClientRectangle);
            mrAll = mrAll.TopRect(iTabPageHeight1);
            MyRect mrPortrait, mrTabs;
            mrAll.SplitH(40, out mrPortrait, out mrTabs);
            MyRect mrPortraitInfoBg = mrTabs.TopRect(18);
            MyRect mrTabsContent = mrTabs.BottomRect(19);
            // The 16 pixels at each end of the tab row hold the arrows, and the tabs use the space
            // between them.
            MyRect mrTabsLeftArrow = mrTabsContent.LeftRect(16);
            MyRect mrTabsRightArrow = mrTabsContent.RightRect(16);
            MyRect mrTabsAll = mrTabsContent.ShrinkH(16);
            MyRect mrContactInfoBg, mrContactStatus;
            // The info strip is split again at 20: the arc image goes in the first part and the
            // status line in the second.
            mrPortraitInfoBg.SplitH(20, out mrContactInfoBg, out mrContactStatus);

            // Draw order sets stacking: the background goes first, and the arrows are drawn after
            // the tabs so they stay on top.
            mg.DrawImageStretch(m_bmpbg, mrAll, false);
            DrawPortrait(mg, mrPortrait);
            mg.DrawImageAlign(m_bmpArc, mrContactInfoBg, AlignH.Right, AlignV.Top, false);
            mg.DrawImageStretch(m_bmpArcBg, mrContactStatus, false);
            DrawTabs(mg, mrTabsAll);
            mg.DrawImageAlign(m_bmpleftarrow, mrTabsLeftArrow, AlignH.Center, AlignV.Center, true);
            mg.DrawImageAlign(m_bmprightarrow, mrTabsRightArrow, AlignH.Center, AlignV.Center, true);
            DrawContactStatus(mg, mrContactStatus);
        }
        private void DrawPortrait(MyGraphics mg, MyRect mr)
        {
            // Any queued new message replaces the portrait with the chat image; otherwise the
            // large icon for the selected page's type is shown.
            if (this.NewMessageList.Count > 0)
                mg.DrawImageAlign(m_bmpChat, mr, AlignH.Center, AlignV.Center, false);
            else
            {
                Image bmpContactPicture = GetTabPageImage(this.SelectedTabPage, false);
                mg.DrawImage(bmpContactPicture, mr, true);
            }
        }
        private void DrawTabs(MyGraphics mg, MyRect mrTabs)
        {
            // iNextLeft is a running offset from the left edge of mrTabs; each tab takes its slot
            // and then advances it. Example with three pages and index 1 selected: page 0 sits at
            // 0 with width 20, page 1 at 24 with width 30, and page 2 at 58 with width 20, so the
            // row ends at 78.
            int iNextLeft = 0;
            for (int i = 0; i < this.TabPages.Count; i++)
            {
                MyRect mrIndicator;
                TabPage tbp = TabPages[i];
                Bitmap bmpImg = GetTabPageImage(tbp, true);
                if (SelectedIndex == i)
                {
                    // The selected tab gets 4 pixels of space on each side of a 30-wide slot. The
                    // middle image is stretched first, the end caps are aligned to its bottom
                    // corners, and then the small icon is centred on top.
                    iNextLeft += 4;
                    int width = 30;
                    mrIndicator = mrTabs.MiddleRectH(iNextLeft, width);
                    mg.DrawImageStretch(m_bmphighlightbg, mrIndicator, false);
                    mg.DrawImageAlign(m_bmphighlightleft, mrIndicator, AlignH.Left, AlignV.Bottom, false);
                    mg.DrawImageAlign(m_bmphighlightright, mrIndicator, AlignH.Right, AlignV.Bottom, false);
                    mg.DrawImageAlign(bmpImg, mrIndicator, AlignH.Center, AlignV.Center, true);
                    iNextLeft += width;
                    iNextLeft += 4;
                }
                else
                {
                    // Other tabs take a bare 20-wide slot with only the centred icon and no gap.
                    mrIndicator = mrTabs.MiddleRectH(iNextLeft, 20);
                    mg.DrawImageAlign(bmpImg, mrIndicator, AlignH.Center, AlignV.Center, true);
                    iNextLeft += 20;
                }
            }
        }
        private void DrawContactStatus(MyGraphics mg, MyRect mr)
        {
            // Reconnecting takes priority over everything. Next comes a fixed wait text while no
            // contact is loaded. Only after that are the contact's face, icons and presence drawn.
            if (IsReconnecting)
            {
                //提示正在重连
                string sReconnectPrompt = ToolsUtility.rm.GetString("Reconnecting_Mainform_Title");
                mg.SolidBrush.Color = System.Drawing.Color.Black;
                mg.DrawStringSusoension(sReconnectPrompt, mr);
            }
            else
                if (this.IMyContact == null)
                {
                    string sContactInfoTips = ToolsUtility.rm.GetString("Reconnecting_Mainform_Title");
                    mg.SolidBrush.Color = System.Drawing.Color.Black;
                    mg.DrawString("正在获取用户信息...", mr);
                }
                else//显示状态信息
                {
                    // The face and the status icons take 16 pixels at each end, and the text uses
                    // the middle.
                    MyRect mrUserFace = mr.LeftRect(16);
                    MyRect mrOwnerStatusIcon = mr.RightRect(16);
                    MyRect mrPresence = mr.ShrinkH(16);

                    //绘制头像
                    mg.DrawImageStretch(this.IMyContact._userFace, mrUserFace, true);
                    mg.DrawImageAlign(this.IMyContact.GetOwnerDeviceImage, mrOwnerStatusIcon, AlignH.Center, AlignV.Center, true);
                    // The status image is optional; when present it sits in the bottom-right
                    // corner, over the device image in the same box.
                    if (this.IMyContact.GetOwnerStatuImage != null)
                        mg.DrawImageAlign(this.IMyContact.GetOwnerStatuImage, mrOwnerStatusIcon, AlignH.Right, AlignV.Bottom, true);
                    mg.SolidBrush.Color = System.Drawing.Color.Black;
                    mrPresence = mrPresence.ShrinkTop(1);
                    // Without presence text only the nickname is drawn; otherwise the nickname and
                    // then the presence follow in one row, in black and then gray.
                    if (this.IMyContact._presence == null || this.IMyContact._presence.Length == 0)
                        mg.DrawStringSusoension(this.IMyContact.GetNickName, mrPresence);
                    else
                        mg.DrawDoubleStringFollow(this.IMyContact.GetNickName, this.IMyContact._presence, mrPresence.Left, mrPresence.Top, mrPresence.Width, Color.Black, Color.Gray);
                }
        }


        private Bitmap GetTabPageImage(TabPage tp, bool bSmall)
        {
            string skey = "";
            switch (tp.TabPageType)
            {
                case TabPageType.ContactPage:
                    skey = "T_SP_Contacts";
                    break;
                case TabPageType.PGGroup:
                    skey = "T_SP_Groups";
                    break;
                case TabPageType.NewsInfo:
                    skey = "T_SP_NewsInfo";
                    break;
                case TabPageType.ChattingPage:
                    skey = "T_SP_ChatList";
                    break;
            }

            // Tab-row icons use the _Small variant of the key, while DrawPortrait asks for the
            // large one.
            if (bSmall)
                skey = skey + "_Small";
            return (Bitmap)ToolsUtility.GetResourceImage(skey);
        }
        private string GetTabPageTitle(TabPage tp)
        {
            // Handles the same four page types as GetTabPageImage; any other type gets an empty
            // title.
            string s = "";
            switch (tp.TabPageType)
            {
                case TabPageType.ContactPage:
                    s = "联系人";
                    break;
                case TabPageType.PGGroup:
                    s = "群组";
                    break;
                case TabPageType.NewsInfo:
                    s = "资讯";
                    break;
                case TabPageType.ChattingPage:
                    s = "正在会话";
                    break;
            }
            return s;
        }
           
    
    }
}
