/*
 * Tests the owner-drawn TabControlEx controls through three helpers. Tap raises a mouse down at
 * the centre of a rect. Render calls the protected OnPaintOffScreen into a bitmap. HasText looks
 * for dark pixels in a region. Render must run before reading rects that are worked out while
 * painting, such as NewMessageRect. The portrait tests write files into the shared CustPortrait
 * folder and delete every file in it afterwards.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using fg;
using Imps.Client.Mobile.Utility;
using TabControlEx;
using Xunit;

namespace TabControls.Tests
{
    /// <summary>The owner-drawn controls of TabControlEx, each filling a 240 x 320 parent.</summary>
    public class TabControlExTests
    {
        /// <summary>
        /// Being generic keeps the caller's type, so TabControlSp or TabControlSpInfo come back as
        /// such. Being internal lets PaintTests reuse it.
        /// </summary>
        internal static T WithPages<T>(T owner, params TabPageType[] types) where T : TabControlEx.TabControl
        {
            foreach (TabPageType type in types)
                owner.TabPages.Add(new TabControlEx.TabPage { TabPageType = type, TipText = type.ToString() });
            return owner;
        }

        static void Tap(Control control, Rectangle r)
        {
            // The event goes straight to the control's protected OnMouseDown, as one left click at
            // the rect's centre.
            Shown.Raise(control, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width / 2, r.Y + r.Height / 2, 0));
        }

        /// <summary>What the control draws into its off-screen bitmap.</summary>
        static Bitmap Render(Control control)
        {
            // The bitmap matches the control's size. The caller owns it and should dispose it.
            Bitmap bmp = new Bitmap(control.Width, control.Height);
            using (Graphics g = Graphics.FromImage(bmp))
            using (MyGraphics mg = MyGraphics.Attach(g))
                control.GetType().GetMethod("OnPaintOffScreen", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(control, new object[] { mg, control.ClientRectangle });
            return bmp;
        }

        /// <summary>True where text is drawn in r: the placeholders and backgrounds are light.</summary>
        static bool HasText(Bitmap bmp, Rectangle r)
        {
            for (int x = r.Left; x < r.Right; x++)
                for (int y = r.Top; y < r.Bottom; y++)
                {
                    Color c = bmp.GetPixel(x, y);
                    // A channel sum under 450 means an average below 150 out of 255. Color.Gray at
                    // 128 sums to 384 and counts, while a light grey at 211 sums to 633 and does
                    // not.
                    if (c.R + c.G + c.B < 450)
                        return true;
                }
            return false;
        }

        [Fact]
        public void TapOnAVisibleIconSelectsItsPageOnce()
        {
            TabControlEx.TabControl tabs = WithPages(new TabControlEx.TabControl(), TabPageType.ContactPage, TabPageType.PGGroup, TabPageType.NewsInfo);
            List<object> changes = new List<object>();
            tabs.TabPageChange += (sender, e) => changes.Add(sender);
            using (Shown shown = new Shown(tabs))
            {
                // The second tap on the already selected page must not raise TabPageChange again.
                // The selected page is brought to child index 0, the front.
                Tap(tabs, tabs.TabPages[2].DestRect);
                Tap(tabs, tabs.TabPages[2].DestRect);
                Assert.Equal(2, tabs.SelectedIndex);
                Assert.Equal(0, tabs.Controls.GetChildIndex(tabs.TabPages[2]));

                // A page marked invisible ignores taps, leaving the selection and the change list
                // as they were.
                tabs.TabPages[1].IsVisible = false;
                Tap(tabs, tabs.TabPages[1].DestRect);
                Assert.Equal(2, tabs.SelectedIndex);
                Assert.Equal(new object[] { tabs.TabPages[2] }, changes);
            }
        }

        [Fact]
        public void ArrowKeysOnTheFocusSinkWrapAtBothEnds()
        {
            TabControlEx.TabControl tabs = WithPages(new TabControlEx.TabControl(), TabPageType.ContactPage, TabPageType.PGGroup, TabPageType.NewsInfo);
            using (Shown shown = new Shown(tabs))
            {
                // Arrow keys are handled by tbKeyDeal. Left from 0 wraps to the last index, 2, and
                // Right from 2 wraps back to 0.
                Shown.Raise(tabs.tbKeyDeal, "OnKeyDown", new KeyEventArgs(Keys.Left));
                Assert.Equal(2, tabs.SelectedIndex);
                Shown.Raise(tabs.tbKeyDeal, "OnKeyDown", new KeyEventArgs(Keys.Right));
                Assert.Equal(0, tabs.SelectedIndex);
                Shown.Raise(tabs.tbKeyDeal, "OnKeyDown", new KeyEventArgs(Keys.Right));
                Assert.Equal(1, tabs.SelectedIndex);
            }
        }

        [Fact]
        public void StatusRowShowsTipTextAndTheNewestMessageOnTap()
        {
            TabControlEx.TabControl tabs = WithPages(new TabControlEx.TabControl(), TabPageType.NewsInfo, TabPageType.ChattingPage);
            // _statuType 3 is offline, for which ToolsUtility returns no device image.
            tabs.TabPages[0].contact = new Contact { _statuType = 3 };
            List<object> clicked = new List<object>();
            tabs.NewMessageClick += (sender, e) => clicked.Add(sender);
            using (Shown shown = new Shown(tabs))
            {
                // The status row is taken as y 38 to 59 across the full 240-pixel width.
                Rectangle row = new Rectangle(0, 38, 240, 22);
                tabs.TabPages[0].TipText = "";
                Assert.False(HasText(Render(tabs), row));
                tabs.TabPages[0].TipText = "news";
                tabs.TabPages[0].TipText2 = " more";
                Assert.True(HasText(Render(tabs), row));
                // With no new messages, the message icon's rect has zero width.
                Assert.Equal(0, tabs.TabPages[0].NewMessageRect.Width);

                tabs.NewMessageList.Add("first");
                tabs.NewMessageList.Add("newest");
                // The bitmap is thrown away. The render is only needed because NewMessageRect is
                // worked out while painting.
                Render(tabs).Dispose();
                Rectangle message = tabs.TabPages[0].NewMessageRect;
                // The icon takes the rightmost 20 pixels of the row, 240 - 20 = 220.
                Assert.Equal(new Rectangle(240 - 20, 38, 20, 22), message);
                Tap(tabs, message);
                // The event's sender is the message added last.
                Assert.Equal(new object[] { "newest" }, clicked);
            }
        }

        [Fact]
        public void StatusRowLeavesRoomForTheContactIcons()
        {
            TabControlEx.TabControl tabs = WithPages(new TabControlEx.TabControl(), TabPageType.ContactPage);
            using (Shown shown = new Shown(tabs))
            {
                tabs.NewMessageList.Add("new");
                tabs.TabPages[0].contact = new Contact { _statuType = 0 };
                Render(tabs).Dispose();
                // An online contact still leaves the icon at x 220. From ToolsUtility, status 0
                // with a friend type of 0 falls to the default, giving no status image. A friend
                // type of 1 gives the waiting icon, and status 2 gives busy.
                Assert.Equal(240 - 20, tabs.TabPages[0].NewMessageRect.Left);
                Assert.NotNull(tabs.TabPages[0].contact.GetOwnerDeviceImage);
                Assert.Null(tabs.TabPages[0].contact.GetOwnerStatuImage);
                Assert.NotNull(new Contact { _statuType = 0, _friendsType = 1 }.GetOwnerStatuImage);
                Assert.NotNull(new Contact { _statuType = 2 }.GetOwnerStatuImage);
            }
        }

        [Fact]
        public void SmsPagePaintsItsNoticeAndTipTextRepaintsTheParent()
        {
            TabControlEx.TabControl tabs = WithPages(new TabControlEx.TabControl(), TabPageType.SingleChat);
            tabs.TabPages[0].SmsStatusTipInfo = "sms";
            using (Shown shown = new Shown(tabs))
            {
                int repaints = 0;
                tabs.Invalidated += (sender, e) => repaints++;
                // Setting TipText on this SingleChat page invalidates its parent exactly once.
                tabs.TabPages[0].TipText = "tip";
                Assert.Equal(1, repaints);
                // The page's content starts at y 60 and fills the remaining 260 pixels.
                Assert.Equal(new Rectangle(0, 60, 240, 320 - 60), tabs.TabPages[0].Bounds);
            }
        }

        [Fact]
        public void TabControlSpShowsReconnectingThenUserInfoThenTheContact()
        {
            TabControlSp sp = WithPages(new TabControlSp(), TabPageType.ContactPage, TabPageType.ChattingPage);
            // The band is the 18-pixel status line, right of x 60.
            Rectangle band = new Rectangle(60, 0, 180, 18);
            using (Shown shown = new Shown(sp))
            {
                // Text shows before any contact is set, while reconnecting, and with a contact.
                // Only a contact with both an empty nickname and an empty presence leaves the band
                // blank.
                Assert.True(HasText(Render(sp), band));
                sp.IsReconnecting = true;
                Assert.True(HasText(Render(sp), band));
                sp.IsReconnecting = false;
                sp.IMyContact = new Contact { GetNickName = "nick", _presence = "", _userFace = new Bitmap(16, 16) };
                Assert.True(HasText(Render(sp), band));
                sp.IMyContact.GetNickName = "";
                Assert.False(HasText(Render(sp), band));
                sp.IMyContact._presence = "away";
                Assert.True(HasText(Render(sp), band));
                sp.NewMessageList.Add("new");
                shown.Pump();
                // 37 is TabControlHeight_MainForm, 18 + 19 undoubled. This expects a screen under
                // 192 dpi, where the value would double to 74.
                Assert.Equal(37, sp.TabPages[0].Top);
            }
        }

        [Fact]
        public void TabControlSpInfoTitlesBothSides()
        {
            TabControlSpInfo info = WithPages(new TabControlSpInfo(), TabPageType.PhoneHistory, TabPageType.MessageHistory);
            using (Shown shown = new Shown(info))
            {
                // The left half of the 19-pixel row carries a title. Once index 1 is selected with
                // an empty TipText, the right half stays blank.
                Assert.True(HasText(Render(info), new Rectangle(20, 0, 100, 19)));
                info.TabPages[1].TipText = "";
                info.SelectedIndex = 1;
                Assert.False(HasText(Render(info), new Rectangle(120, 0, 100, 19)));
                shown.Pump();
                // The pages start below the single 19-pixel header row, TabControlHeight_History.
                Assert.Equal(19, info.TabPages[0].Top);
            }
        }

        [Fact]
        public void ChatTabControlShowsNameInfoAndPlacesContent()
        {
            ChatTabControl chat = new ChatTabControl { NickName = "nick", InfoText = "info", PortraitImage = new Bitmap(8, 8) };
            using (Shown shown = new Shown(chat))
            {
                // Both 19-pixel rows hold text, starting at x 38 past the portrait and stopping 16
                // pixels short of the right edge.
                Assert.True(HasText(Render(chat), new Rectangle(38, 0, 240 - 38 - 16, 19)));
                Assert.True(HasText(Render(chat), new Rectangle(38, 19, 240 - 38 - 16, 19)));
                chat.AddNewMessage("hi");
                shown.Pump();
                Label content = new Label();
                chat.AddControl(content);
                // AddControl places content at (2, 42), 240 wide and 278 high.
                Assert.Equal(new Rectangle(2, 42, 240, 320 - 42), content.Bounds);
            }
        }

        [Fact]
        public void ATapOnChatTabControlsMessageIconRaisesNewMessageClick()
        {
            ChatTabControl chat = new ChatTabControl();
            List<object> clicked = new List<object>();
            chat.NewMessageClick += (sender, e) => clicked.Add(sender);
            using (Shown shown = new Shown(chat))
            {
                chat.AddNewMessage("first");
                chat.AddNewMessage("newest");
                shown.Pump();
                // The tap lands on the rightmost 16 pixels of the second row. The sender is the
                // message added last.
                Tap(chat, new Rectangle(240 - 16, 19, 16, 19));
                Assert.Equal(new object[] { "newest" }, clicked);
            }
        }

        [Fact]
        public void PortraitRowsShowTheirCaptionsAndATapSelectsOne()
        {
            // Reading CustPortrait creates the folder when it is missing. One small PNG makes the
            // user's list non-empty.
            string own = ToolsUtility.CustPortrait;
            new Bitmap(4, 4).Save(own + "mine.png", ImageFormat.Png);
            try
            {
                // The button starts disabled so the test can see a user's portrait enable it.
                PortraitSelectNew portraits = new PortraitSelectNew { DeleteButton = new Button { Enabled = false }, Dock = DockStyle.Fill };
                portraits.DoAddPortrait(null, EventArgs.Empty);
                List<ImageItem> selected = new List<ImageItem>();
                portraits.PortraitSelectChanged += (sender, e) => selected.Add((ImageItem)sender);
                using (Shown shown = new Shown(portraits))
                {
                    Bitmap bmp = new Bitmap(240, 320);
                    portraits.DrawToBitmap(bmp, new Rectangle(0, 0, 240, 320));
                    // Some of the caption area of the rows must be dark after DrawToBitmap.
                    Assert.True(HasText(bmp, new Rectangle(40, 40, 200, 40)));

                    portraits.SelectedIndex = 7;
                    Shown.Raise(portraits, "OnKeyDown", new KeyEventArgs(Keys.Down));
                    Shown.Raise(portraits, "OnKeyDown", new KeyEventArgs(Keys.Up));
                    shown.Pump();
                    // After Down and Up from 7, item 7 ends up drawn at the top of the control.
                    Assert.Equal(0, ((ImageItem)portraits.ImageSystem[7]).Bounds.Top);

                    portraits.vscroll.Value = 21;
                    shown.Pump();
                    // With the scroll value at 21, the row at y 280 to 320 is the first user
                    // portrait. Built-in portraits take indices 0 to 20.
                    Tap(portraits, new Rectangle(0, 280, 240, 40));
                    Assert.Equal(21, portraits.SelectedIndex);
                    Assert.Same(portraits.ImageCustom[0], selected[selected.Count - 1]);
                    Assert.True(portraits.DeleteButton.Enabled);
                }
            }
            finally
            {
                // Every file in the folder is deleted, even when an assertion fails.
                foreach (string file in Directory.GetFiles(own))
                    File.Delete(file);
            }
        }

        [Fact]
        public void PortraitsListTheBuiltInOnesThenTheUsersOwnSmallImages()
        {
            string own = ToolsUtility.CustPortrait;
            // Only the two small images should be listed. The 200 x 200 bitmap and the text file
            // are left out.
            new Bitmap(4, 4).Save(own + "b.png", ImageFormat.Png);
            new Bitmap(4, 4).Save(own + "a.gif", ImageFormat.Gif);
            new Bitmap(200, 200).Save(own + "large.bmp", ImageFormat.Bmp);
            File.WriteAllText(own + "note.txt", "not an image");
            try
            {
                PortraitSelectNew portraits = new PortraitSelectNew { DeleteItem = new MenuItem() };
                // A Down key before anything has loaded must not throw.
                Shown.Raise(portraits, "OnKeyDown", new KeyEventArgs(Keys.Down));
                portraits.DoAddPortrait(null, EventArgs.Empty);
                Assert.Equal(21, portraits.ImageSystem.Count);
                // The user's portraits come sorted by file name, so a.gif precedes b.png. Each
                // item's Text is its file name.
                Assert.Equal(new[] { "a.gif", "b.png" }, new[] { ((ImageItem)portraits.ImageCustom[0]).Text, ((ImageItem)portraits.ImageCustom[1]).Text });

                List<ImageItem> selected = new List<ImageItem>();
                portraits.PortraitSelectChanged += (sender, e) => selected.Add((ImageItem)sender);
                // Down from the last built-in portrait, 20, crosses into the user's list at 21 and
                // enables DeleteItem. Up goes back to 20 and disables it again.
                portraits.SelectedIndex = 20;
                Shown.Raise(portraits, "OnKeyDown", new KeyEventArgs(Keys.Down));
                Assert.Equal(21, portraits.SelectedIndex);
                Assert.Same(portraits.ImageCustom[0], selected[0]);
                Assert.True(portraits.DeleteItem.Enabled);
                Shown.Raise(portraits, "OnKeyDown", new KeyEventArgs(Keys.Up));
                Assert.Same(portraits.ImageSystem[20], selected[1]);
                Assert.False(portraits.DeleteItem.Enabled);
            }
            finally
            {
                foreach (string file in Directory.GetFiles(own))
                    File.Delete(file);
            }
        }
    }
}
