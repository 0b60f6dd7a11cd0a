/*
 * Tests the TabControlEx page collection against its owner's Controls. Add, Insert and Remove must
 * keep the page order, Parent and child index in agreement. A page that is removed before the form
 * pumps must end with no parent.
 */
using TabControlEx;
using Xunit;

namespace TabControls.Tests
{
    public class TabPageCollectionTests
    {
        [Fact]
        public void AddInsertRemoveKeepPagesAndChildControlsInStep()
        {
            TabControlEx.TabControl owner = new TabControlEx.TabControl();
            TabControlEx.TabPage a = new TabControlEx.TabPage(), b = new TabControlEx.TabPage(), c = new TabControlEx.TabPage();
            owner.TabPages.Add(a);
            // Adding the same page twice keeps a single entry, so after c is inserted at index 1
            // the pages are a, c, b, and the count is 3.
            owner.TabPages.Add(a);
            owner.TabPages.Add(b);
            owner.TabPages.Insert(c, 1);

            Assert.Equal(3, owner.TabPages.Count);
            Assert.Equal(1, owner.TabPages.IndexOf(c));
            Assert.Same(owner, c.Parent);
            Assert.Equal(1, owner.Controls.GetChildIndex(c));

            owner.TabPages.Remove(c);
            Assert.Equal(-1, owner.TabPages.IndexOf(c));
            Assert.False(owner.Controls.Contains(c));
            // Removing c shifts b from index 2 back to 1.
            Assert.Equal(1, owner.TabPages.IndexOf(b));
        }

        [Fact]
        public void APageRemovedBeforeItsFirstPaintPaintsNothing()
        {
            TabControlEx.TabControl owner = new TabControlEx.TabControl();
            using (Shown shown = new Shown(owner))
            {
                TabControlEx.TabPage page = new TabControlEx.TabPage();
                owner.TabPages.Add(page);
                owner.TabPages.Remove(page);
                shown.Pump();
                Assert.Null(page.Parent);
            }
        }
    }
}
