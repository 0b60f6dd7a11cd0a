/*
 * Each test builds one control with a minimal set of pages or data, then hands it to Paints.
 * Paints puts it on a shown form and runs a paint and the message queue. A test passes when no
 * exception is raised while loading resources, painting or handling messages, since Shown rethrows
 * any it catches. The last test instead checks how many built-in portraits load.
 */
using System;
using System.Windows.Forms;
using CaltaFen.Library.UIClient;
using TabControlEx;
using Xunit;

namespace TabControls.Tests
{
    /// <summary>Each control loads its resources and paints on a shown form.</summary>
    public class PaintTests
    {
        /// <summary>
        /// Shown's constructor already shows the form and pumps once, so the second Pump repaints a
        /// control that has been laid out. Disposing closes the form.
        /// </summary>
        static void Paints(Control control)
        {
            using (Shown shown = new Shown(control))
                shown.Pump();
        }

        [Fact]
        public void SpeedTabControlPaints()
        {
            SpeedTabControl speed = new SpeedTabControl();
            speed.TabPages.Add("one");
            Paints(speed);
        }

        [Fact]
        public void TabControlExtendPaints()
        {
            TabControlExtend extend = new TabControlExtend();
            // This AddTabPage overload takes two strings rather than a content control.
            extend.AddTabPage("one", "1");
            Paints(extend);
        }

        [Fact]
        public void TabControlPaints()
        {
            // WithPages fills the control with one page per type and returns it with its own type.
            Paints(TabControlExTests.WithPages(new TabControlEx.TabControl(), TabPageType.ContactPage, TabPageType.SingleChat));
        }

        [Fact]
        public void TabControlSpPaints()
        {
            Paints(TabControlExTests.WithPages(new TabControlSp(), TabPageType.ContactPage, TabPageType.ChattingPage));
        }

        [Fact]
        public void TabControlSpInfoPaintsWithTwoPages()
        {
            Paints(TabControlExTests.WithPages(new TabControlSpInfo(), TabPageType.PhoneHistory, TabPageType.MessageHistory));
        }

        [Fact]
        public void ChatTabControlPaints()
        {
            Paints(new ChatTabControl { NickName = "nick" });
        }

        [Fact]
        public void DoAddPortraitLoadsTheBuiltInPortraits()
        {
            PortraitSelectNew portraits = new PortraitSelectNew();
            portraits.DoAddPortrait(null, EventArgs.Empty);
            // 21 is the count of built-in portraits 00.png to 20.png named in ToolsUtility.
            Assert.Equal(21, portraits.ImageSystem.Count);
        }
    }
}
