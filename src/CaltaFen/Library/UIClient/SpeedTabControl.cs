/*
 * Wraps a WinForms TabControl with a toolbar of first, previous, select, next and last buttons,
 * and hands page bookkeeping to a SpeedTabPages object that holds the inner control. Inner
 * TabControl events are re-raised through this control's own Selecting, Selected and
 * SelectedIndexChanged events. The page relayout runs in SelectedIndexChanged, using the args
 * saved in Selected. While the control changes pages itself it sets _interlChange, so the inner
 * events it triggers are ignored. Holding previous or next repeats the step on a timer, and
 * FixLocation shifts the inner control left by one tab width when needed.
 */
using System;
using System.Windows.Forms;

namespace CaltaFen.Library.UIClient
{
    public partial class SpeedTabControl : UserControl
    {
        readonly SpeedTabPages _tabPages;
        /// <summary>
        /// True while this control rebuilds pages itself, so every inner-event handler returns
        /// early instead of re-forwarding or relaying out.
        /// </summary>
        internal bool _interlChange;
        /// <summary>
        /// Auto-repeat state: 1 means next is held, -1 means previous is held, 2 or -2 means held
        /// with the pointer outside the button (paused), and 0 means idle.
        /// </summary>
        int _repeatState;
        /// <summary>
        /// Marks that the current timer run has already had its initial 500 ms delay.
        /// </summary>
        bool _timerStart;
        /// <summary>
        /// Selected args held until the inner SelectedIndexChanged arrives; null when no relayout
        /// is pending.
        /// </summary>
        TabControlEventArgs _selectedArgs;

        /// <summary>
        /// Public delegate field invoked whenever the inner TabControl gets focus.
        /// </summary>
        public EventHandler GotForcus;

        public SpeedTabControl()
        {
            InitializeComponent();
            tabControl1.SelectedIndexChanged += tabControl1_SelectedIndexChanged;
            tabControl1.Selecting += tabControl1_Selecting;
            tabControl1.Selected += tabControl1_Selected;
            tabControl1.GotFocus += tabControl1_GotFocus;
            tabControl1.KeyDown += tabControl1_KeyDown;
            SizeChanged += TabControlRo_SizeChanged;
            _tabPages = new SpeedTabPages(this, tabControl1);
            // With the designer sizes, 690 minus the 119-wide toolbar gives a 571-pixel tab area.
            _tabPages.TabWidth = Width - toolStrip1.Width;
            tsbSel.Click += tsbSel_Click;
            tsbFirst.Click += tsbFirst_Click;
            tsbPre.Click += tsbPre_Click;
            tsbNext.Click += tsbNext_Click;
            tsbLast.Click += tsbLast_Click;
            // Previous and next share one set of mouse handlers; sender or Pressed tells them
            // apart.
            tsbNext.MouseLeave += tsbNext_MouseLeave;
            tsbPre.MouseLeave += tsbNext_MouseLeave;
            tsbNext.MouseDown += tsbNext_MouseDown;
            tsbPre.MouseDown += tsbNext_MouseDown;
            tsbNext.MouseUp += tsbNext_MouseUp;
            tsbPre.MouseUp += tsbNext_MouseUp;
            tsbNext.MouseEnter += tsbNext_MouseEnter;
            tsbPre.MouseEnter += tsbNext_MouseEnter;
        }

        private void tabControl1_GotFocus(object sender, EventArgs e)
        {
            if (GotForcus != null)
            {
                GotForcus(sender, e);
            }
        }

        public SpeedTabPages TabPages
        {
            get { return _tabPages; }
        }

        public int SelectedIndex
        {
            get { return _tabPages.SelectedIndex; }
            set { _tabPages.SelectedIndex = value; }
        }

        public TabPage SelectedTab
        {
            get { return _tabPages.SelectedTab; }
            set { _tabPages.SelectedTab = value; }
        }

        void tabControl1_KeyDown(object sender, KeyEventArgs e)
        {
            if (tabControl1.ContainsFocus)
            {
                if (e.KeyData.Equals(Keys.Right) || e.KeyData.Equals(Keys.Left))
                {
                    int idx = _tabPages.SelectedIndex +
                              (e.KeyData.Equals(Keys.Right) ? 1 : -1);
                    // When InterlGetPage returns null for the neighbouring index, the key is left
                    // alone.
                    TabPage t = _tabPages.InterlGetPage(idx);
                    if (t == null)
                        return;
                    // When IsPageCanSel is true, the key goes on to the inner TabControl's default
                    // handling.
                    if (_tabPages.IsPageCanSel(idx))
                        return;
                    // From here the key is consumed, and this method raises the events itself
                    // because _interlChange suppresses the inner ones.
                    e.Handled = true;
                    var arg1 = new TabControlCancelEventArgs(t, idx, false, TabControlAction.Selecting);
                    if (Selecting != null)
                    {
                        Selecting(sender, arg1);
                    }
                    if (arg1.Cancel)
                        return;
                    _interlChange = true;
                    try
                    {
                        // Runs under _interlChange so the inner events fired by the rebuild are
                        // not forwarded twice.
                        _tabPages.RebuildPages(idx, _tabPages.IsHideLeft(idx));
                        FixLocation();
                        if (Selected != null)
                        {
                            Selected(sender, new TabControlEventArgs(t, idx, TabControlAction.Selected));
                        }
                        if (SelectedIndexChanged != null)
                        {
                            SelectedIndexChanged(sender, new EventArgs());
                        }
                    }
                    finally
                    {
                        _interlChange = false;
                    }
                }
            }
        }

        void tsbLast_Click(object sender, EventArgs e)
        {
            _tabPages.SelectedIndex = _tabPages.Count - 1;
            FixLocation();
        }

        void tsbNext_Click(object sender, EventArgs e)
        {
            TabPages.MoveByStep(1);
            FixLocation();
        }

        void tsbPre_Click(object sender, EventArgs e)
        {
            TabPages.MoveByStep(-1);
            FixLocation();
        }

        void tsbFirst_Click(object sender, EventArgs e)
        {
            _tabPages.SelectedIndex = 0;
            FixLocation();
        }

        void tsbSel_Click(object sender, EventArgs e)
        {
            if (BtnSelClicked != null)
            {
                BtnSelClicked(sender, e);
            }
        }

        void TabControlRo_SizeChanged(object sender, EventArgs e)
        {
            // Tag caches the last tab width as an int; a resize that leaves Width minus toolbar
            // width unchanged does no refresh.
            if (Tag != null && Convert.ToInt32(Tag) == (Width - toolStrip1.Width))
            {
                return; //尺寸没有过量变化 防止某时的误操作
            }
            Tag = Width - toolStrip1.Width;
            _tabPages.TabWidth = Width - toolStrip1.Width;
            _tabPages.RefreshText(null);
        }

        public new event EventHandler SelectedIndexChanged;

        public new event TabControlCancelEventHandler Selecting;

        public new event TabControlEventHandler Selected;

        public void UpdateTextChange()
        {
            _tabPages.RefreshText(null);
        }

        public event EventHandler BtnSelClicked;

        void tabControl1_Selected(object sender, TabControlEventArgs e)
        {
            // Ignores the inner Selected event that fires while this control rebuilds pages
            // itself.
            if (_interlChange)
                return;
            // Mono's SelectedIndex setter still reads its pages after raising Selected, so the
            // relayout waits for SelectedIndexChanged, which it raises last.
            _selectedArgs = e;
            if (Selected != null)
            {
                // Reports the index from _tabPages rather than e.TabPageIndex from the inner
                // control.
                Selected(sender, new TabControlEventArgs(e.TabPage, _tabPages.SelectedIndex, TabControlAction.Selected));
            }
        }

        void tabControl1_Selecting(object sender, TabControlCancelEventArgs e)
        {
            if (_interlChange)
                return;
            if (Selecting != null)
            {
                // The inner index is mapped through ViewIdx2Idx, and a cancel from a subscriber is
                // copied back to stop the inner switch.
                var args = new TabControlCancelEventArgs(e.TabPage, _tabPages.ViewIdx2Idx(e.TabPageIndex), false,
                                                         TabControlAction.Selecting);
                Selecting(sender, args);
                e.Cancel = args.Cancel;
            }
        }

        void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (_interlChange)
                return;
            if (_selectedArgs != null)
            {
                _interlChange = true;
                try
                {
                    // RefreshAfterSelected reports whether the inner control needs repositioning.
                    if (_tabPages.RefreshAfterSelected(_selectedArgs))
                    {
                        FixLocation();
                    }
                }
                finally
                {
                    // Cleared in finally so that an exception cannot leave later events
                    // permanently suppressed.
                    _selectedArgs = null;
                    _interlChange = false;
                }
            }
            if (SelectedIndexChanged != null)
            {
                SelectedIndexChanged(sender, e);
            }
        }

        internal void FixLocation()
        {
            // When _firstIdxV is above zero, the inner control is shifted left by its first tab's
            // width; with 60-pixel tabs the offset is -60.
            int offset = tabControl1.TabPages.Count > 0 && _tabPages._firstIdxV > 0
                             ? -tabControl1.GetTabRect(0).Width
                             : 0;
            // Keeps the right edge covering the control: with width 690 and offset -60, 630 < 690,
            // so the width becomes 750.
            if (tabControl1.Width + offset < Width)
            {
                tabControl1.Width = Width - offset;
            }
            if (tabControl1.Location.X != offset)
            {
                tabControl1.Location = new System.Drawing.Point(offset, 0);
            }
        }

        void tsbNext_MouseEnter(object sender, EventArgs e)
        {
            // If the held button was released elsewhere, repeat is cancelled instead of resumed.
            if ((_repeatState > 0 && !tsbNext.Pressed) || (_repeatState < 0 && !tsbPre.Pressed))
            {
                _repeatState = 0;
            }
            // Re-entering a still-pressed button resumes a paused repeat: 2 becomes 1 and -2
            // becomes -1.
            if (_repeatState == 2)
            {
                _repeatState = 1;
                return;
            }
            if (_repeatState == -2)
            {
                _repeatState = -1;
            }
        }

        void tsbNext_MouseUp(object sender, MouseEventArgs e)
        {
            // Ends repeat; the next tick sees 0 and stops the timer.
            _repeatState = 0;
        }

        void tsbNext_MouseDown(object sender, MouseEventArgs e)
        {
            if (tsbNext.Pressed && sender == tsbNext)
            {
                _repeatState = 1;
                // The timer interval is 200 ms; the button's Click still moves one step of its own
                // when released.
                timer1.Start();
                return;
            }
            if (tsbPre.Pressed && sender == tsbPre)
            {
                _repeatState = -1;
                timer1.Start();
            }
        }

        void tsbNext_MouseLeave(object sender, EventArgs e)
        {
            if (_repeatState == 1)
            {
                // Pauses rather than stops: ticks keep running but move nothing while the state is
                // 2 or -2.
                _repeatState = 2;
                return;
            }
            if (_repeatState == -1)
            {
                _repeatState = -2;
            }
        }

        void timer1_Tick(object sender, EventArgs e)
        {
            if (_repeatState == 0)
            {
                timer1.Stop();
                // Resetting the flag means the next press waits through the initial delay again.
                _timerStart = false;
                return;
            }
            if (!_timerStart)
            {
                _timerStart = true;
                // Blocks the UI thread once per press, so the first repeated step comes about 700
                // ms after pressing and later steps every 200 ms.
                System.Threading.Thread.Sleep(500);
            }
            if (_repeatState == 1)
            {
                _tabPages.MoveByStep(1);
                FixLocation();
                return;
            }
            if (_repeatState == -1)
            {
                _tabPages.MoveByStep(-1);
                FixLocation();
            }
        }
    }
}
