/*
 * Exercises TabControlExtend hosted in a Shown form. Each test adds pages through the AddTabPage
 * overloads. It then changes the selection through MyControl, SetSelectedIndex or the private
 * group buttons. Finally it checks which control sits in ContentPanel and what
 * SelectedIndexChanged, BeforeSelected, AfterSelected and GroupButtonClicked reported. xUnit
 * builds a new instance per test, so the extend, form and event log start fresh each time, and
 * Dispose disposes the form.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CaltaFen.Library.UIClient;
using Xunit;

namespace TabControls.Tests
{
    /// <summary>TabControlExtend on a shown form.</summary>
    public sealed class TabControlExtendTests : IDisposable
    {
        readonly TabControlExtend extend = new TabControlExtend();
        readonly Shown shown;
        /// <summary>
        /// Log of SelectedIndexChanged calls as "changed &lt;index&gt; &lt;tag&gt;" strings, read
        /// from the extend at the moment the event fires and compared verbatim by the tests.
        /// </summary>
        readonly List<string> events = new List<string>();

        public TabControlExtendTests()
        {
            shown = new Shown(extend);
            extend.SelectedIndexChanged += (sender, e) => events.Add("changed " + extend.SelectedIndex + " " + extend.SelectedTabItem.Tag);
        }

        public void Dispose()
        {
            shown.Dispose();
        }

        /// <summary>
        /// Fetches a private Button field of TabControlExtend by name through reflection and clicks
        /// it. An unknown name makes GetField return null, so the cast and click throw and the test
        /// fails.
        /// </summary>
        void Click(string button)
        {
            ((Button)typeof(TabControlExtend).GetField(button, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(extend)).PerformClick();
            shown.Pump();
        }

        /// <summary>
        /// Adds three Label pages, the first two with a string tag and the third with its own
        /// TabPage, and returns them in order so tests can compare by reference.
        /// </summary>
        Label[] AddContent()
        {
            Label[] content = { new Label { Text = "a" }, new Label { Text = "b" }, new Label { Text = "c" } };
            extend.AddTabPage(content[0], "a");
            extend.AddTabPage(content[1], "b");
            extend.AddTabPage(content[2], new TabPage("c"));
            shown.Pump();
            return content;
        }

        [Fact]
        public void SelectingATabShowsItsControl()
        {
            Label[] content = AddContent();
            // Before any selection change, the first page's label is the only control in
            // ContentPanel.
            Assert.Same(content[0], Assert.Single(extend.ContentPanel.Controls.Cast()));
            extend.MyControl.SelectedIndex = 2;
            shown.Pump();
            Assert.Same(content[2], Assert.Single(extend.ContentPanel.Controls.Cast()));
        }

        [Fact]
        public void ContentTabsAfterASinglePanelTabShowTheirOwnControl()
        {
            // The string overload adds a tab with no content control, so selecting it leaves
            // ContentPanel empty; no Pump runs in this test, so the swap happens during the
            // SelectedIndex set itself.
            extend.AddTabPage("a", "tag a");
            Label b = new Label();
            extend.AddTabPage(b, "b");
            extend.MyControl.SelectedIndex = 1;
            Assert.Same(b, Assert.Single(extend.ContentPanel.Controls.Cast()));
            extend.MyControl.SelectedIndex = 0;
            Assert.Empty(extend.ContentPanel.Controls);
        }

        [Fact]
        public void ContentAddedBeforeTheFormIsShownShowsTheFirstTab()
        {
            TabControlExtend early = new TabControlExtend();
            Label first = new Label();
            early.AddTabPage(first, "a");
            early.AddTabPage(new Label(), "b");
            early.AddTabPage(new Label(), new TabPage("c"));
            using (new Shown(early))
                Assert.Same(first, Assert.Single(early.ContentPanel.Controls.Cast()));
        }

        [Fact]
        public void SinglePanelTabsTellTheHostWithTheirTag()
        {
            extend.AddTabPage("a", "tag a");
            extend.AddTabPage(new TabPage("b") { Tag = "tag b" });
            extend.AddTabPage(new TabInfo("c", "c", 2, true, "tag c"));
            shown.Pump();
            // Drops the events raised while adding and pumping, so only the two selections below
            // are compared.
            events.Clear();
            extend.MyControl.SelectedIndex = 2;
            extend.MyControl.SelectedIndex = 1;
            Assert.Equal(new[] { "changed 2 tag c", "changed 1 tag b" }, events);
            Assert.Empty(extend.ContentPanel.Controls);
        }

        [Fact]
        public void ButtonGroupSelectsTheEndsAndReportsTheMiddle()
        {
            AddContent();
            int middle = 0;
            extend.GroupButtonClicked += (sender, e) => middle++;
            Click("btnLast");
            Assert.Equal(2, extend.SelectedIndex);
            Click("btnFirst");
            Assert.Equal(0, extend.SelectedIndex);
            Click("btnMiddle");
            Assert.Equal(1, middle);
        }

        [Fact]
        public void BeforeSelectedCanCancelAndAfterSelectedFollows()
        {
            AddContent();
            List<int> after = new List<int>();
            // Cancelling index 1 keeps the selection on 0 and raises no AfterSelected, so after
            // ends up holding only the 2.
            extend.BeforeSelected += (sender, e) => e.Cancel = e.TabPageIndex == 1;
            extend.AfterSelected += (sender, e) => after.Add(e.TabPageIndex);
            extend.MyControl.SelectedIndex = 1;
            Assert.Equal(0, extend.SelectedIndex);
            extend.MyControl.SelectedIndex = 2;
            Assert.Equal(2, extend.SelectedIndex);
            Assert.Equal(new[] { 2 }, after);
        }

        [Fact]
        public void RemoveTabPageAtDropsTabAndContent()
        {
            Label[] content = AddContent();
            extend.SetSelectedIndex(1);
            // Removing the selected middle tab shows the label that slides into index 1; removing
            // that one too leaves content[0] shown.
            extend.RemoveTabPageAt(1);
            shown.Pump();
            // TabPages is compared against the content labels themselves, with the removed one
            // gone and the order kept.
            Assert.Equal(new Control[] { content[0], content[2] }, extend.TabPages);
            Assert.Equal(2, extend.TabItems.Count);
            Assert.Same(content[2], Assert.Single(extend.ContentPanel.Controls.Cast()));

            extend.RemoveTabPageAt(1);
            shown.Pump();
            Assert.Same(content[0], Assert.Single(extend.ContentPanel.Controls.Cast()));
        }

        [Fact]
        public void SetSelectedIndexRaisesAgainForTheSameIndex()
        {
            extend.AddTabPage("a", "tag a");
            extend.AddTabPage("b", "tag b");
            shown.Pump();
            events.Clear();
            // Setting the already selected index still raises SelectedIndexChanged, so two calls
            // log two identical entries.
            extend.SetSelectedIndex(1);
            extend.SetSelectedIndex(1);
            Assert.Equal(new[] { "changed 1 tag b", "changed 1 tag b" }, events);
        }

        [Fact]
        public void BackColorReachesTheInnerPanels()
        {
            extend.BackColor = Color.Red;
            Assert.Equal(Color.Red, extend.ContentPanel.BackColor);
        }
    }

    static class ControlsExtensions
    {
        /// <summary>
        /// ControlCollection only enumerates as a non-generic IEnumerable; yielding it as
        /// IEnumerable&lt;Control&gt; lets Assert.Single and Assert.Same work on Control.
        /// </summary>
        public static IEnumerable<Control> Cast(this Control.ControlCollection controls)
        {
            foreach (Control control in controls)
                yield return control;
        }
    }
}
