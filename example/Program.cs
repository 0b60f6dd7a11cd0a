/*
 * Main builds each control, gives it a few pages or data, and places it on one form. Every
 * TabControlEx control goes through Phone into its own 240 x 320 panel on the bottom row.
 * TabPageType pages are added through AddPages. Application.Run then shows the form and keeps the
 * message loop running until it closes, so nothing after it runs while the window is open.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using CaltaFen.Library.UIClient;
using Imps.Client.Mobile.Utility;
using TabControlEx;

namespace Example
{
    /// <summary>
    /// One window that sets every control of the library going with a few items of its own.
    /// </summary>
    static class Program
    {
        /// <summary>
        /// Windows Forms controls expect to be created and run on a single-threaded apartment
        /// thread.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // The width fits five 240-wide panels at lefts 10, 260, 510, 760 and 1010, with the
            // last ending at 1250. The height fits the panel row at top 310 plus 320, ending at
            // 630.
            Form form = new Form { Text = "Tab controls", ClientSize = new Size(1260, 640) };

            // Only the left and the width are set, so the control keeps its own default height.
            // The next control, at top 60, starts below it.
            SpeedTabControl speed = new SpeedTabControl { Location = new Point(10, 10), Width = 700 };
            form.Controls.Add(speed);
            // Twenty pages is more than fit in 700 pixels, so the scrolling buttons have something
            // to do.
            for (int i = 1; i <= 20; i++)
                speed.TabPages.Add("Page " + i);

            TabControlExtend extend = new TabControlExtend { Location = new Point(10, 60), Size = new Size(700, 240) };
            form.Controls.Add(extend);
            // Here AddTabPage takes a Label as the page's content and the string as its title.
            foreach (string title in new[] { "Inbox", "Sent", "Drafts" })
                extend.AddTabPage(new Label { Text = title + " content", Dock = DockStyle.Fill }, title);

            TabControlSp sp = new TabControlSp();
            Phone(form, 10, sp);
            // The contact is assigned after the control is in its panel. A _statuType of 1 is the
            // away state in Contact's own numbering.
            sp.IMyContact = new Contact { GetNickName = "Li Lei", _presence = "At work", _statuType = 1 };
            AddPages(sp, TabPageType.ContactPage, TabPageType.PGGroup, TabPageType.NewsInfo, TabPageType.ChattingPage);

            TabControlEx.TabControl tabs = new TabControlEx.TabControl();
            Phone(form, 260, tabs);
            AddPages(tabs, TabPageType.ContactPage, TabPageType.PGGroup, TabPageType.NewsInfo);
            // The pages must already be added, or TabPages[0] has nothing to index.
            tabs.SetSelectTabPage(tabs.TabPages[0]);

            TabControlSpInfo info = new TabControlSpInfo();
            Phone(form, 510, info);
            AddPages(info, TabPageType.PhoneHistory, TabPageType.MessageHistory);
            // Index 1 is the MessageHistory page added on the line above.
            info.TabPages[1].TipText = "Messages";

            ChatTabControl chat = new ChatTabControl { NickName = "Han Meimei", InfoText = "Online" };
            Phone(form, 760, chat);
            chat.AddNewMessage("Hello");

            // DeleteButton is set before any portraits load. The tests show that selecting one of
            // the user's own portraits enables this button.
            PortraitSelectNew portraits = new PortraitSelectNew { DeleteButton = new Button(), Dock = DockStyle.Fill };
            Phone(form, 1010, portraits);
            // DoAddPortrait has an event-handler signature, so it is called directly with a null
            // sender to fill the list at start-up.
            portraits.DoAddPortrait(null, EventArgs.Empty);

            Application.Run(form);
        }

        /// <summary>A phone-sized panel that the control fills.</summary>
        static void Phone(Form form, int left, Control control)
        {
            // Top 310 is below TabControlExtend, which spans 60 to 300. The panel's size matches
            // the 240 x 320 parent the tests use.
            Panel panel = new Panel { Location = new Point(left, 310), Size = new Size(240, 320), BorderStyle = BorderStyle.FixedSingle };
            form.Controls.Add(panel);
            panel.Controls.Add(control);
        }

        /// <summary>
        /// params lets each call list as many page types as it needs. Each page's TipText is its
        /// enum name, so the header has text to show.
        /// </summary>
        static void AddPages(TabControlEx.TabControl owner, params TabPageType[] types)
        {
            foreach (TabPageType type in types)
                owner.TabPages.Add(new TabControlEx.TabPage { TabPageType = type, TipText = type.ToString() });
        }
    }
}
