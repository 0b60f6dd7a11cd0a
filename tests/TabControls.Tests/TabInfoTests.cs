/*
 * Checks TabInfo's implicit conversions from and to TabPage. Converting a page to TabInfo and back
 * yields a different TabPage whose Text, Name, TabIndex, Enabled and Tag match the original, with
 * Tag being the same object.
 */
using CaltaFen.Library.UIClient;
using System.Windows.Forms;
using Xunit;

namespace TabControls.Tests
{
    public class TabInfoTests
    {
        [Fact]
        public void ConvertsFromATabPageAndBackToANewOne()
        {
            object tag = new object();
            TabPage page = new TabPage("Title") { Name = "name", TabIndex = 4, Enabled = false, Tag = tag };

            TabInfo info = page;
            TabPage back = info;

            Assert.NotSame(page, back);
            Assert.Equal(new object[] { "Title", "name", 4, false, tag }, new object[] { info.Title, info.Name, info.TabIndex, info.Enable, info.Tag });
            Assert.Equal(new object[] { "Title", "name", 4, false, tag }, new object[] { back.Text, back.Name, back.TabIndex, back.Enabled, back.Tag });
        }
    }
}
