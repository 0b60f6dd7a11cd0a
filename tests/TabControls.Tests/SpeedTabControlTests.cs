/*
 * Drives SpeedTabControl through its public API and through private members reached by reflection.
 * These are the inner TabControl tabControl1 and the tool strip buttons. View writes out what the
 * inner strip shows, so tests can compare the shown window of pages with the outer selection.
 * xUnit makes a fresh instance for each test, so each starts with the same shown control and
 * twenty pages. Dispose then closes its form. Every test relies on nine two-character captions
 * fitting in 500 pixels.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CaltaFen.Library.UIClient;
using Xunit;

namespace TabControls.Tests
{
    /// <summary>
    /// SpeedTabControl 500 pixels wide on a shown form, with twenty pages "P0" to "P19".
    /// </summary>
    public sealed class SpeedTabControlTests : IDisposable
    {
        /// <summary>
        /// The 500 width is what fits exactly nine captions from "P0" to "P8" on the inner strip.
        /// </summary>
        readonly SpeedTabControl speed = new SpeedTabControl { Width = 500 };
        readonly Shown shown;
        readonly List<string> events = new List<string>();

        public SpeedTabControlTests()
        {
            // The form is shown before the pages are added, so pages go onto a live control. The
            // handlers are attached after the adds, so the initial selection of P0 never reaches
            // the events list.
            shown = new Shown(speed);
            for (int i = 0; i < 20; i++)
                speed.TabPages.Add("P" + i);
            speed.Selecting += (sender, e) => events.Add("Selecting " + e.TabPageIndex);
            speed.Selected += (sender, e) => events.Add("Selected " + e.TabPageIndex);
            // The event carries no index, so the entry records SelectedIndex at the moment it is
            // raised.
            speed.SelectedIndexChanged += (sender, e) => events.Add("SelectedIndexChanged " + speed.SelectedIndex);
            // Pumping lets any queued layout and paint run before a test starts.
            shown.Pump();
        }

        public void Dispose()
        {
            shown.Dispose();
        }

        T Field<T>(string name, SpeedTabControl owner = null)
        {
            // The field is looked up on SpeedTabControl itself by name, so renaming it breaks
            // these tests only at run time. owner defaults to this test's control.
            return (T)typeof(SpeedTabControl).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner ?? speed);
        }

        TabControl Inner
        {
            // This is the inner Windows Forms TabControl, holding only the pages currently on
            // view.
            get { return Field<TabControl>("tabControl1"); }
        }

        /// <summary>The captions on the inner strip, the selected one marked with *.</summary>
        string View
        {
            // Pages are compared by reference, so the star marks the inner SelectedTab. For
            // example, the initial value is "P0* P1 ... P8".
            get { return string.Join(" ", Inner.TabPages.Cast<TabPage>().Select(p => p.Text + (p == Inner.SelectedTab ? "*" : ""))); }
        }

        void Click(string button)
        {
            // PerformClick raises the button's Click without mouse input. Pump then lets the
            // resulting layout and paint finish.
            Field<ToolStripButton>(button).PerformClick();
            shown.Pump();
        }

        void Key(Keys key)
        {
            // The inner control is focused first, as it would be for real typing. Raise then calls
            // its protected OnKeyDown directly.
            Inner.Focus();
            Shown.Raise(Inner, "OnKeyDown", new KeyEventArgs(key));
            shown.Pump();
        }

        /// <summary>
        /// All three views must agree: the outer index, the outer tab, and the starred caption on
        /// the inner strip.
        /// </summary>
        void AssertSelected(int index)
        {
            Assert.Equal(index, speed.SelectedIndex);
            Assert.Equal("P" + index, speed.SelectedTab.Text);
            Assert.Contains("P" + index + "*", View.Split(' '));
        }

        [Fact]
        public void PagesShowAsManyTabsAsFitHoweverTheyAreAdded()
        {
            Assert.Equal("P0* P1 P2 P3 P4 P5 P6 P7 P8", View);

            SpeedTabControl other = new SpeedTabControl { Width = 500 };
            using (new Shown(other))
            {
                // Pages added between BeginUpdate and EndUpdate are still laid out to nine tabs
                // when the batch ends. The AddRange after it shows that adds outside a batch count
                // as well, giving 22.
                other.TabPages.BeginUpdate();
                for (int i = 0; i < 20; i++)
                    other.TabPages.Add("P" + i);
                other.TabPages.EndUpdate();
                Assert.Equal(9, Field<TabControl>("tabControl1", other).TabCount);
                other.TabPages.AddRange(new[] { new TabPage("P20"), new TabPage("P21") });
                Assert.Equal(22, other.TabPages.Count);
            }
        }

        [Fact]
        public void PagesAddedToAnEmptyStripShowAtOnce()
        {
            SpeedTabControl one = new SpeedTabControl { Width = 500 };
            SpeedTabControl many = new SpeedTabControl { Width = 500 };
            using (new Shown(one, many))
            {
                one.TabPages.Add("A");
                // A single page added to an empty strip can be selected at once.
                one.SelectedIndex = 0;
                Assert.Equal("A", one.SelectedTab.Text);
                many.TabPages.AddRange(Enumerable.Range(0, 20).Select(i => new TabPage("P" + i)).ToArray());
                TabControl inner = Field<TabControl>("tabControl1", many);
                Assert.Equal(9, inner.TabCount);
                // A caption changed inside a batch is picked up at EndUpdate. A longer caption
                // leaves room for fewer than nine tabs.
                many.TabPages.BeginUpdate();
                many.TabPages[1].Text = "a much longer caption than the others";
                many.TabPages.EndUpdate();
                Assert.True(inner.TabCount < 9);

                one.TabPages.Clear();
                one.TabPages.BeginUpdate();
                one.TabPages.Add("A");
                one.TabPages.Add("B");
                // The selection is set inside the batch and must survive EndUpdate.
                one.SelectedIndex = 1;
                one.TabPages.EndUpdate();
                Assert.Equal("B", one.SelectedTab.Text);
            }
        }

        [Fact]
        public void NextAndPreviousScrollOnePageKeepingTheSelectionPinned()
        {
            // After two clicks the selected P0 stays first while the rest of the strip starts two
            // pages further on, so P1 drops out of view.
            Click("tsbNext");
            Click("tsbNext");
            Assert.Equal("P0* P2 P3 P4 P5 P6 P7 P8 P9 P10", View);
            // Scrolling leaves the inner control placed at a negative left.
            Assert.True(Inner.Left < 0);
            // One step back brings P1 in again. Scrolling changes neither the selection nor raises
            // any selection event.
            Click("tsbPre");
            Assert.Equal("P0* P1 P2 P3 P4 P5 P6 P7 P8 P9", View);
            AssertSelected(0);
            Assert.Empty(events);
        }

        [Fact]
        public void HoldingNextRepeatsTheStep()
        {
            // Holding is simulated by a mouse move and a mouse down at the centre of tsbNext, then
            // pumping messages for 1.3 seconds so timers can fire before the release.
            ToolStrip strip = Field<ToolStrip>("toolStrip1");
            System.Drawing.Rectangle r = Field<ToolStripButton>("tsbNext").Bounds;
            MouseEventArgs at = new MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width / 2, r.Y + r.Height / 2, 0);
            Shown.Raise(strip, "OnMouseMove", at);
            Shown.Raise(strip, "OnMouseDown", at);
            DateTime end = DateTime.Now.AddMilliseconds(1300);
            while (DateTime.Now < end)
                Application.DoEvents();
            Shown.Raise(strip, "OnMouseUp", at);
            // "P2 " absent means the strip moved at least three steps, more than one press would
            // give.
            Assert.DoesNotContain("P2 ", View);
        }

        [Fact]
        public void FirstAndLastSelectAndShowTheEnds()
        {
            Click("tsbLast");
            AssertSelected(19);
            // One selection raises exactly these three events, in this order, all with the outer
            // index.
            Assert.Equal(new[] { "Selecting 19", "Selected 19", "SelectedIndexChanged 19" }, events);
            Click("tsbFirst");
            AssertSelected(0);
            Assert.StartsWith("P0*", View);
        }

        [Fact]
        public void AnyPageCanBeSelectedByIndexTabOrGoToPage()
        {
            // The selection can be set by index, by page, and through GoToPage. An out-of-range
            // index of 40 is ignored and leaves 17 selected.
            speed.SelectedIndex = 12;
            AssertSelected(12);
            speed.SelectedTab = speed.TabPages[3];
            AssertSelected(3);
            speed.TabPages.GoToPage(17);
            AssertSelected(17);
            speed.SelectedIndex = 40;
            AssertSelected(17);
        }

        [Fact]
        public void ArrowKeysMoveOverHiddenPagesWithRealIndices()
        {
            Click("tsbNext");
            Click("tsbNext");
            // The closure reads cancel on each call, so one handler first vetoes and later allows.
            // It is attached after the recording handler, so Selecting is logged before being
            // cancelled.
            bool cancel = true;
            speed.Selecting += (sender, e) => e.Cancel = cancel;
            // After two Next clicks P1 is off the strip. Right from P0 still targets outer index
            // 1, and the cancelled Selecting is the only event.
            Key(Keys.Right);
            AssertSelected(0);
            Assert.Equal(new[] { "Selecting 1" }, events);

            cancel = false;
            events.Clear();
            Key(Keys.Right);
            AssertSelected(1);
            Assert.Equal(new[] { "Selecting 1", "Selected 1", "SelectedIndexChanged 1" }, events);
        }

        [Fact]
        public void ACancelledSelectingKeepsTheSelection()
        {
            speed.Selecting += (sender, e) => e.Cancel = true;
            // Inner tab 3 is P3 in the unscrolled view. Both the click and the Right key are
            // vetoed, yet each Selecting still reports the outer index.
            System.Drawing.Rectangle r = Inner.GetTabRect(3);
            Shown.Raise(Inner, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width / 2, r.Y + r.Height / 2, 0));
            shown.Pump();
            AssertSelected(0);
            Key(Keys.Right);
            AssertSelected(0);
            Assert.Equal(new[] { "Selecting 3", "Selecting 1" }, events);
        }

        [Fact]
        public void LeftKeyOverAPageHiddenLeftRebuildsTheView()
        {
            speed.SelectedIndex = 12;
            // With 12 selected, the first caption on view is selected. Then Left moves to the page
            // just before it, which is off the strip. For example, if the view starts "P4", Left
            // selects P3 and the view is rebuilt to start "P3*".
            string left = View.Split(' ')[0];
            speed.SelectedIndex = int.Parse(left.Substring(1));
            Key(Keys.Left);
            AssertSelected(int.Parse(left.Substring(1)) - 1);
            Assert.StartsWith(speed.SelectedTab.Text + "*", View);
        }

        [Fact]
        public void SelectingLeftOfTheLastViewHighlightsThatPage()
        {
            Click("tsbLast");
            events.Clear();
            TabPage reported = null;
            speed.Selected += (sender, e) => reported = e.TabPage;
            // After tsbLast, page 13 lies left of the final window. Selected's TabPage must be the
            // outer selected page, both here and after the Left key.
            speed.SelectedIndex = 13;
            AssertSelected(13);
            Assert.Same(speed.SelectedTab, reported);
            Assert.Equal(new[] { "Selecting 13", "Selected 13", "SelectedIndexChanged 13" }, events);
            Key(Keys.Left);
            AssertSelected(12);
            Assert.Same(speed.SelectedTab, reported);
        }

        [Fact]
        public void AClickOnAShownTabForwardsTheRealIndex()
        {
            Click("tsbNext");
            // After one Next the view still shows P3 as inner tab 3. A click there must report
            // outer index 3 in every event.
            System.Drawing.Rectangle r = Inner.GetTabRect(3);
            Shown.Raise(Inner, "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width / 2, r.Y + r.Height / 2, 0));
            shown.Pump();
            AssertSelected(3);
            Assert.Equal(new[] { "Selecting 3", "Selected 3", "SelectedIndexChanged 3" }, events);
        }

        [Fact]
        public void SelectButtonAndFocusReachTheHost()
        {
            int clicks = 0, focus = 0;
            speed.BtnSelClicked += (sender, e) => clicks++;
            // GotForcus is assigned with =, so this replaces rather than adds a handler. Focus
            // goes to a text box first so the inner strip gains focus anew, and exactly one call
            // is expected.
            speed.GotForcus = (sender, e) => focus++;
            Click("tsbSel");
            TextBox box = new TextBox();
            shown.Form.Controls.Add(box);
            box.Focus();
            Inner.Focus();
            shown.Pump();
            Assert.Equal(1, clicks);
            Assert.Equal(1, focus);
        }

        [Fact]
        public void RemoveAtKeepsOrMovesTheSelection()
        {
            // Removing a shown page lets the next hidden page, P9, fill the ninth slot.
            speed.TabPages.RemoveAt(8);
            Assert.Equal("P0* P1 P2 P3 P4 P5 P6 P7 P9", View);
            speed.SelectedIndex = 5;
            // Removing a page before the selection keeps P5 selected at its shifted index.
            // Removing the selected page then selects the one before it, P4.
            speed.TabPages.RemoveAt(2);
            Assert.Equal("P5", speed.SelectedTab.Text);
            speed.TabPages.RemoveAt(speed.SelectedIndex);
            Assert.Equal("P4", speed.SelectedTab.Text);
            Assert.Equal("P0 P1 P3 P4* P6 P7 P9 P10 P11", View);

            speed.TabPages.RemoveAt(0);
            Assert.Equal("P4", speed.SelectedTab.Text);
            speed.SelectedIndex = 0;
            Click("tsbNext");
            // The list is now P1 P3 P4 P6 P7 and so on, with P1 selected and pinned after a Next
            // click. Index 3 is P6, so the view closes up around the gap.
            speed.TabPages.RemoveAt(3);
            Assert.StartsWith("P1* P3 P4 P7 ", View);
            // The removed P1 has no page before it, so P3, which takes index 0, becomes selected.
            speed.TabPages.RemoveAt(0);
            Assert.Equal("P3", speed.SelectedTab.Text);

            // Clear empties both the outer collection and the inner strip.
            speed.TabPages.Clear();
            Assert.Equal(0, speed.TabPages.Count);
            Assert.Equal(0, Inner.TabCount);
        }

        [Fact]
        public void QueuedRemovalsReplayOntoTheSelection()
        {
            // The removals are queued until EndUpdate and then replayed onto the selection. P5
            // moves from 5 to 4 to 3. The third removal, at index 4, takes P6 and leaves P5 at 3.
            speed.SelectedIndex = 5;
            speed.TabPages.BeginUpdate();
            speed.TabPages.RemoveAt(1);
            speed.TabPages.RemoveAt(0);
            speed.TabPages.RemoveAt(4);
            speed.TabPages.EndUpdate();
            Assert.Equal(3, speed.SelectedIndex);
            Assert.Equal("P5", speed.SelectedTab.Text);
        }

        [Fact]
        public void CaptionChangesAndResizesLayTheStripOutAgain()
        {
            speed.TabPages[1].Text = "a much longer caption than the others";
            // A caption changed outside a batch is only laid out again when UpdateTextChange is
            // called.
            speed.UpdateTextChange();
            Assert.True(Inner.TabCount < 9);

            speed.TabPages.BeginUpdate();
            speed.TabPages[1].Text = "P1";
            speed.TabPages.EndUpdate();
            Assert.Equal(9, Inner.TabCount);

            // Width alone decides how many tabs fit. At 700 more than nine fit, and back at 500 it
            // is nine again. The Pump lets the resize be handled.
            speed.Width = 700;
            shown.Pump();
            Assert.True(Inner.TabCount > 9);
            speed.Width = 500;
            shown.Pump();
            Assert.Equal(9, Inner.TabCount);
        }
    }
}
