/*
 * Builds a tab strip whose content area is separate from the tabs: the inner TabControl is only 25
 * pixels tall and shows headers, while the panel docked below holds the visible content. The
 * control works in one of two modes, set by whichever AddTabPage overload ran last. In
 * single-panel mode a selection change is passed on to the host through SelectedIndexChanged. In
 * content mode each tab's control is kept in a list at the same index as its tab, and is moved
 * into the content panel when that tab is selected. Three buttons on the right select the first or
 * last tab or raise GroupButtonClicked.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CaltaFen.Library.UIClient
{
    public partial class TabControlExtend : UserControl
    {
        /// <summary>
        /// Keys into the inherited Events list, one per event; they are matched by object identity,
        /// so each must be its own instance.
        /// </summary>
        private static readonly object EventSelectedIndexChanged = new object();
        private static readonly object EventGroupClicked = new object();


        private static readonly object BeforeSelectedObj = new object();
        private static readonly object AfterSelectedObj = new object();

        /// <summary>
        /// Content controls kept parallel to the tab list by index. A tab that has no content holds
        /// a null entry, and the list can be shorter than the tab list when plain tabs come last.
        /// </summary>
        private List<Control> tabPages;

        public TabControlExtend()
        {
            InitializeComponent();
            this.tabPages = new List<Control>();
            // A new control starts in single-panel mode, so selection changes reach the host until
            // a tab with content is added.
            this.IsSinglePanel = true;
        }


        /// <summary>
        /// Set to false by AddTabPage(Control, …) and to true by every other AddTabPage overload,
        /// so the most recent call decides how selection changes are handled.
        /// </summary>
        private bool IsSinglePanel { get; set; }

        /// <summary>
        /// The content panel is docked to fill, so it takes whatever height is left below the
        /// header strip.
        /// </summary>
        public int TabHeight
        {
            get { return this.panelTabItem.Height; }
            set { this.panelTabItem.Height = value; }
        }

        public override Color BackColor
        {
            get { return base.BackColor; }
            set
            {
                // The inner panels are set as well, so the header strip, the button area and the
                // content area all match the control's colour.
                base.BackColor = value;
                this.panelGroupButton.BackColor = value;
                this.panelTabItem.BackColor = value;
                this.panelTabPages.BackColor = value;
            }
        }

        /// <summary>
        /// The designer already gives these buttons an image from imageList1 by ImageIndex; this
        /// background image is drawn behind that image.
        /// </summary>
        [Category("按钮组"), Browsable(true)]
        public Image ImageFirstButton
        {
            get { return this.btnFirst.BackgroundImage; }
            set { this.btnFirst.BackgroundImage = value; }
        }

        [Category("按钮组"), Browsable(true)]
        public Image ImageLastButton
        {
            get { return this.btnLast.BackgroundImage; }
            set { this.btnLast.BackgroundImage = value; }
        }

        [Category("按钮组")]
        public Image ImageMiddleButton
        {
            get { return this.btnMiddle.BackgroundImage; }
            set { this.btnMiddle.BackgroundImage = value; }
        }

        [Category("按钮组"), Browsable(true)]
        public FlatStyle ButtonGroupFlatStyle
        {
            // The getter reads only the first button, so it reflects all three only when they are
            // set through this property.
            get { return this.btnFirst.FlatStyle; }
            set
            {
                this.btnFirst.FlatStyle = value;
                this.btnLast.FlatStyle = value;
                this.btnMiddle.FlatStyle = value;
            }
        }

        public List<Control> TabPages
        {
            // Returns the live list rather than a copy; any change made through it must keep its
            // entries aligned with TabItems by index.
            get { return this.tabPages; }
        }

        public TabControl.TabPageCollection TabItems
        {
            // Tabs added straight to this collection change neither the mode flag nor the content
            // list.
            get { return this.tabControl1.TabPages; }
        }

        public TabPage SelectedTabItem
        {
            get { return this.tabControl1.SelectedTab; }
        }

        public int SelectedIndex
        {
            get { return this.tabControl1.SelectedIndex; }
        }

        public Panel ContentPanel
        {
            // In content mode this panel is cleared on every selection change, so any control
            // added here by hand is removed then.
            get { return this.panelTabPages; }
        }

        public bool ContentPanelVisible
        {
            get { return this.panelTabPages.Visible; }
            set { this.panelTabPages.Visible = value; }
        }

        public bool PanelGroupButtonVisible
        {
            get { return this.panelGroupButton.Visible; }
            set { this.panelGroupButton.Visible = value; }
        }

        #region Events

        //选择的改变 进行register这个事件
        [Browsable(true)]
        public event EventHandler SelectedIndexChanged
        {
            add { this.Events.AddHandler(EventSelectedIndexChanged, value); }
            remove { this.Events.RemoveHandler(EventSelectedIndexChanged, value); }
        }

        protected virtual void OnSelectedIndexChanged(Object sender, EventArgs e)
        {
            // The sender passed on is the inner TabControl, not this control.
            var handler = (EventHandler) this.Events[EventSelectedIndexChanged];
            if (handler != null)
                handler(sender, e);
        }

        //按钮点击
        [Browsable(true)]
        public event EventHandler GroupButtonClicked
        {
            add { this.Events.AddHandler(EventGroupClicked, value); }
            remove { this.Events.RemoveHandler(EventGroupClicked, value); }
        }

        protected virtual void OnGroupButtonClicked(Object sender, EventArgs e)
        {
            var handler = (EventHandler) this.Events[EventGroupClicked];
            if (handler != null)
                handler(sender, e);
        }

        [Browsable(true)]
        public event TabControlCancelEventHandler BeforeSelected
        {
            add { this.Events.AddHandler(BeforeSelectedObj, value); }
            remove { this.Events.RemoveHandler(BeforeSelectedObj, value); }
        }

        /// <summary>
        /// The same args object goes back to the inner TabControl's Selecting event, so setting
        /// e.Cancel in a handler stops the tab switch.
        /// </summary>
        protected virtual void OnBeforeSelected(Object sender, TabControlCancelEventArgs e)
        {
            var handler = (TabControlCancelEventHandler) this.Events[BeforeSelectedObj];
            if (handler != null)
                handler(sender, e);
        }

        [Browsable(true)]
        public event TabControlEventHandler AfterSelected
        {
            add { this.Events.AddHandler(AfterSelectedObj, value); }
            remove { this.Events.RemoveHandler(AfterSelectedObj, value); }
        }

        protected virtual void OnAfterSelected(Object sender, TabControlEventArgs e)
        {
            var handler = (TabControlEventHandler) this.Events[AfterSelectedObj];
            if (handler != null)
                handler(sender, e);
        }

        #endregion

        public TabControl MyControl
        {
            get { return this.tabControl1; }
        }

        public Rectangle GetTabRect(int index)
        {
            // The rectangle is relative to the inner TabControl, not to this control.
            return this.tabControl1.GetTabRect(index);
        }

        public void AddTabPage(Control item, string title) //添加不同卡片
        {
            this.AddTabPage(item, new TabPage(title));
        }

        public void AddTabPage(Control item, TabPage tp)
        {
            // Example: after two tabs are added by title only, adding a content tab fills the list
            // to [null, null] and then appends item at index 2, which matches the new tab's index.
            this.IsSinglePanel = false;
            // Single-panel tabs before this one get an empty entry, so the content stays at its
            // tab's index.
            while (this.tabPages.Count < this.tabControl1.TabCount)
                this.tabPages.Add(null);
            // The content goes first: Mono raises SelectedIndexChanged while the first tab is
            // added, and the handler reads the content at the tab's index.
            this.tabPages.Add(item);
            this.tabControl1.TabPages.Add(tp);
            // Mono raises no SelectedIndexChanged for a first tab added before the handle exists.
            if (this.tabControl1.SelectedTab == tp)
                this.tabControl1_SelectedIndexChanged(this.tabControl1, EventArgs.Empty);
        }

        /// <summary>
        /// A plain tab with no content entry; the list is padded later if a content tab follows.
        /// </summary>
        public void AddTabPage(TabPage tp) //单个卡片
        {
            this.IsSinglePanel = true;
            this.tabControl1.TabPages.Add(tp);
        }

        public void AddTabPage(TabInfo tab) //单个卡片
        {
            this.IsSinglePanel = true;
            this.tabControl1.TabPages.Add(tab);
        }

        public void AddTabPage(string title, string tagValue) //单个卡片
        {
            // The tag lets a SelectedIndexChanged handler identify the tab through
            // SelectedTabItem.Tag.
            this.IsSinglePanel = true;
            var p = new TabPage(title);
            p.Tag = tagValue;
            this.tabControl1.TabPages.Add(p);
        }

        public void RemoveTabPageAt(int index)
        {
            // An index out of range is ignored and raises no exception.
            if (index >= 0 && index < this.tabControl1.TabCount)
            {
                // Single-panel tabs after the last content tab have no content entry, so the
                // content list may be shorter than the tab list.
                if (index < this.tabPages.Count)
                    this.tabPages.RemoveAt(index);
                // Read before the removal, because removing a tab can change the selected index.
                int selected = this.tabControl1.SelectedIndex;
                this.tabControl1.TabPages.RemoveAt(index);
                // Mono raises nothing when the selected tab is removed and the next one takes its
                // index, so the content is swapped here.
                if (index == selected && this.tabControl1.SelectedIndex == selected)
                    this.tabControl1_SelectedIndexChanged(this.tabControl1, EventArgs.Empty);
            }
        }

        public void SetSelectedIndex(int index)
        {
            // An index out of range is ignored. Example: calling SetSelectedIndex(2) while tab 2
            // is already selected still refreshes the content panel or notifies the host through
            // the direct call below.
            if (index >= 0 && index < this.tabControl1.TabCount)
            {
                int before = this.tabControl1.SelectedIndex;
                this.tabControl1.SelectedIndex = index;
                // Setting the same index again, or any index before the handle exists, raises no
                // SelectedIndexChanged from TabControl, so the handler is called directly to
                // refresh content or notify hosts anyway. The EventArgs passed on is null.
                if (before == index || !this.tabControl1.IsHandleCreated)
                    this.tabControl1_SelectedIndexChanged(this.tabControl1, null);
            }
        }

        private void btnMiddle_Click(object sender, EventArgs e)
        {
            // Raises only the host event; the selected tab does not change.
            this.OnGroupButtonClicked(sender, e);
        }

        private void btnLast_Click_1(object sender, EventArgs e)
        {
            // Changing the index raises Selecting, Selected and SelectedIndexChanged as usual; if
            // the last tab is already selected, nothing is raised.
            if (this.tabControl1.TabPages.Count > 0)
                this.tabControl1.SelectedIndex = this.tabControl1.TabPages.Count - 1;
        }

        private void btnFirst_Click_1(object sender, EventArgs e)
        {
            if (this.tabControl1.TabPages.Count > 0)
                this.tabControl1.SelectedIndex = 0;
        }

        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // In single-panel mode the host decides what to show. In content mode the panel is
            // emptied and refilled with the content at the selected index; when no tab is selected
            // the index is -1 and the panel stays empty.
            if (this.IsSinglePanel)
            {
                this.OnSelectedIndexChanged(sender, e);
            }
            else
            {
                this.panelTabPages.Controls.Clear();
                if (this.tabControl1.SelectedIndex >= 0)
                    this.panelTabPages.Controls.Add(this.tabPages[this.tabControl1.SelectedIndex]);
            }
        }

        private void tabControl1_Selected(object sender, TabControlEventArgs e)
        {
            // Passes the inner TabControl's Selected event on to AfterSelected hosts with the same
            // sender and args.
            this.OnAfterSelected(sender, e);
        }

        private void tabControl1_Selecting(object sender, TabControlCancelEventArgs e)
        {
            this.OnBeforeSelected(sender, e);
        }
    }
}
