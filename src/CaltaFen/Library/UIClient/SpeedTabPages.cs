/*
 * Keeps a full list of tab pages but shows only a window of them in a TabControl, sized to a width
 * budget so the strip can page left and right. _pageIdxListV maps each shown position to its page
 * index, and a dictionary mirrors the same set for membership checks. _firstIdxV and _hideCountR
 * describe where the window starts and whether pages lie past its right edge. Adds and removals
 * either relayout at once or, between BeginUpdate and EndUpdate, queue actions that
 * RefreshPageAfterChange later replays to find the selected and leftmost pages again. Several
 * methods set the parent's _interlChange flag around their own tab changes, and FixHideCount
 * recomputes the hidden state after layout passes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;

namespace CaltaFen.Library.UIClient
{
    /// <summary>
    /// 由TabControlEx的数据结构调整而来
    /// </summary>
    public class SpeedTabPages : IEnumerable<TabPage>
    {
        #region 变量声明区
        /// <summary>
        /// 页签显示区的页签
        /// </summary>
        private TabControl.TabPageCollection _baseTabPages;
        /// <summary>
        /// 页签显示区的TabControl
        /// </summary>
        private TabControl _owner;
        /// <summary>
        /// 存有当前显示页签的索引。
        /// 外部View索引对应内存索引
        /// </summary>
        private List<int> _pageIdxListV = new List<int>();
        /// <summary>
        /// Holds the same page indices as _pageIdxListV, each as both key and value, so the layout
        /// walks can test whether a page is already shown without scanning the list; the methods
        /// here pair each add or remove on the list with one on this dictionary.
        /// </summary>
        private Dictionary<int, int> _pageIdxListVDic = new Dictionary<int, int>();
        /// <summary>
        /// 真实的页签（真实的数据）
        /// </summary>
        private List<TabPage> _pageList = new List<TabPage>();
        /// <summary>
        /// TabControl最左侧的页签索引。
        /// _firstIdx 对应于 _pageIdxListV
        /// </summary>
        internal int _firstIdxV = 0;
        /// <summary>
        /// 所有页签的宽度。
        /// </summary>
        internal int TabWidth;
        /// <summary>
        /// 右侧隐藏的页签数
        /// </summary>
        internal int _hideCountR { get; set; }
        /// <summary>
        /// Set by Add and AddRange and cleared once a relayout has run; EndUpdate uses it, together
        /// with a non-empty action queue, to decide whether to relayout.
        /// </summary>
        private bool _pageChanged = false;
        /// <summary>
        /// Add and remove actions recorded in call order, each with the page position it had at the
        /// time of the call; RefreshPageAfterChange replays them to carry the selected and leftmost
        /// page indices across the changes.
        /// </summary>
        private List<PageChangeAction> _pageChangeActionList = null;
        /// <summary>
        /// Set when a subscribed page's Text changes; EndUpdate then runs RefreshText(null) to
        /// remeasure the strip.
        /// </summary>
        private bool _txtChanged = false;
        /// <summary>
        /// The owning control whose _interlChange flag marks tab changes made here, and whose
        /// FixLocation is called after layouts.
        /// </summary>
        private SpeedTabControl _parent;

        /// <summary>
        /// Nesting depth of BeginUpdate calls; while it is above zero, Add, AddRange and RemoveAt
        /// only queue their work.
        /// </summary>
        private int _updateCount = 0;
        #endregion
        /// <summary>
        /// The parent supplies the _interlChange flag and FixLocation; owner is the control whose
        /// TabPages hold the shown window.
        /// </summary>
        public SpeedTabPages(SpeedTabControl parent, System.Windows.Forms.TabControl owner)
        {
            _pageChangeActionList = new List<PageChangeAction>();
            _parent = parent;
            _owner = owner;
        }
        #region 属性
        /// <summary>
        /// pages count
        /// </summary>
        public int Count
        {
            // Counts every page held, including the ones not currently shown in the owner.
            get
            {
                return this._pageList.Count;
            }
        }
        /// <summary>
        /// 按索引获取页签
        /// </summary>
        public TabPage this[int index]
        {
            get
            {
                // Indexes the full page list, not the shown positions, so the valid range is 0 to
                // Count - 1.
                return _pageList[index];
            }
        }
        /// <summary>
        /// 选中的页签的索引
        /// 外部索引 
        /// </summary>
        public int SelectedIndex
        {
            get
            {
                // Maps the owner's shown position back to a page index; with nothing selected (-1)
                // or no map built yet, the owner's own index is returned unchanged.
                if (_owner.SelectedIndex == -1 || this._pageIdxListV.Count == 0)
                {
                    return _owner.SelectedIndex;
                }
                return _pageIdxListV[_owner.SelectedIndex];
            }
            set
            {
                GoToPage(value);
            }
        }
        public TabPage SelectedTab
        {
            get
            {
                // Before any layout has filled the map, the owner's own selected tab is returned.
                if (this._pageIdxListV.Count == 0)
                {
                    return _owner.SelectedTab;
                }
                return _pageList[_pageIdxListV[_owner.SelectedIndex]];
            }
            set
            {
                // A page not in the list gives -1, which GoToPage ignores.
                GoToPage(_pageList.IndexOf(value));
            }
        }
        #endregion
        #region 实现IEnumerable<TabPage>接口
        /// <summary>
        /// Enumerates all held pages in page order, whether shown or not.
        /// </summary>
        public IEnumerator<TabPage> GetEnumerator()
        {
            return _pageList.GetEnumerator();
        }
        #endregion
        #region 实现IEnumerable接口
        IEnumerator IEnumerable.GetEnumerator()
        {
            return _pageList.GetEnumerator();
        }
        #endregion

        #region Method
        public void BeginUpdate()
        {
            // Calls nest; each one needs a matching EndUpdate before the queued work runs.
            _updateCount++;
        }

        public void EndUpdate()
        {
            // The queued text and page refresh runs when the outermost EndUpdate brings the count
            // back to zero.
            _updateCount--;
            if (_updateCount > 0)
            {
                return;
            }
            // Text is remeasured before the queued adds and removals are replayed.
            if (_txtChanged)
            {
                RefreshText(null);
            }
            if (_pageChanged || this._pageChangeActionList.Count > 0)
            {
                RefreshPageAfterChange();
            }
        }
        /// <summary>
        /// 添加页签
        /// </summary>
        /// <param name="txt"></param>
        public void Add(string txt)
        {
            Add(new TabPage(txt));
        }
        /// <summary>
        /// 添加页签
        /// </summary>
        /// <param name="tabPage"></param>
        public void Add(TabPage tabPage)
        {
            this._pageChanged = true;
            tabPage.TextChanged += new EventHandler(tabPage_TextChanged);
            _pageList.Add(tabPage);
            // The recorded index is one past the new page, so it lies beyond every earlier page
            // and replaying it never shifts a tracked index. With three pages before the call it
            // records 4, and a tracked selected index of 2 stays 2.
            _pageChangeActionList.Add(new PageChangeAction() { Del = false, PageIdx = _pageList.Count });
            if (_updateCount == 0)
            {
                // Outside an update, the new page is laid out by extending the window to the right
                // until the width budget is filled.
                RefreshPageAfterAdd(tabPage);
                // Laid out now, so nothing is left to replay against later removals.
                _pageChangeActionList.Clear();
            }
        }
        public void RemoveAt(int pageIdx)
        {
            // The queued index is the page's position at this moment, and later queued actions
            // refer to positions after this removal, so removing index 1 twice drops the pages
            // that were first at 1 and 2.
            _pageList.RemoveAt(pageIdx);
            _pageChangeActionList.Add(new PageChangeAction() { Del = true, PageIdx = pageIdx });
            if (_updateCount == 0)
            {
                RefreshPageAfterChange();
            }
        }

        /// <summary>
        /// 添加多个页签
        /// </summary>
        /// <param name="pages"></param>
        public void AddRange(TabPage[] pages)
        {
            this._pageChanged = true;
            foreach (TabPage tabPage in pages)
            {
                this._pageList.Add(tabPage);
                tabPage.TextChanged += new EventHandler(tabPage_TextChanged);
                _pageChangeActionList.Add(new PageChangeAction() { Del = false, PageIdx = _pageList.Count });
            }

            if (_updateCount == 0)
            {
                // RefreshPageAfterChange lays out from page 0 when nothing is shown yet; otherwise
                // it replays the queued appends, which leave the selected and leftmost pages where
                // they were.
                RefreshPageAfterChange();
            }
        }
        /// <summary>
        /// 清空tabControl刷新
        /// </summary>
        public void Clear()
        {
            // Resets the window, flags, maps, pages and queue together so no stale shown position
            // outlives the pages; FixLocation runs after the owner's tabs are gone.
            _firstIdxV = 0;
            _hideCountR = 0;
            this._pageChanged = false;
            this._txtChanged = false;
            this._pageIdxListV.Clear();
            this._pageIdxListVDic.Clear();
            _pageList.Clear();
            _owner.TabPages.Clear();
            _parent.FixLocation();
            _pageChangeActionList.Clear();
        }
        internal TabPage InterlGetPage(int pageIdx)
        {
            // Returns null instead of throwing for an index outside 0 to Count - 1.
            if (pageIdx < 0 || pageIdx > _pageList.Count - 1)
            {
                return null;
            }
            return _pageList[pageIdx];
        }
        /// <summary>
        /// 将tabControl上的显示索引转换为页签索引
        /// </summary>
        /// <param name="viewIdx"></param>
        /// <returns></returns>
        internal int ViewIdx2Idx(int viewIdx)
        {
            // -1 means no tab and passes straight through.
            if (viewIdx == -1)
            {
                return -1;
            }
            // A position past the map is returned as is, which treats shown and page indices as
            // equal while the map is empty.
            if (viewIdx > _pageIdxListV.Count - 1)
            {
                return viewIdx;
            }
            return _pageIdxListV[viewIdx];
        }
        /// <summary>
        /// 跳转到当前页
        /// </summary>
        /// <param name="pageIdx"></param>
        public void GoToPage(int pageIdx)
        {
            // Out-of-range targets are ignored, so GoToPage(-1) does nothing.
            if (pageIdx < 0 || pageIdx > _pageList.Count - 1)
            {
                return;
            }
            // viewIdx is the target's shown position, or -1 when the target is outside the window.
            int viewIdx = _pageIdxListV.IndexOf(pageIdx);
            if (viewIdx != -1)
            {
                // Selecting the tab that is already selected would change nothing, so the method
                // returns early.
                if (viewIdx == _owner.SelectedIndex)
                {
                    return;
                }
            }
            bool hasSelect = viewIdx != -1;
            if (_pageIdxListV.Count == 0)
            {
                // Pages added inside an update are not laid out yet, so the view is built around
                // the target now.
                this.RebuildPages(pageIdx, false);
                return;
            }
            if (!hasSelect)
            {
                // Reached only when viewIdx is -1. The right-hand comparison holds only when Count
                // minus hidden count equals 0.
                if (_firstIdxV != _pageIdxListV[_pageIdxListV.Count - 1] && viewIdx == _pageIdxListV.Count - _hideCountR - 1)
                {
                    this.MoveByStep(1);
                    return;
                }
            }
            if (!hasSelect)
            {
                if (!this.IsPageVisible(viewIdx))
                {
                    // fromLeft is true when the target lies left of the leftmost page, so the
                    // rebuild starts at the target and fills rightwards; otherwise it ends at the
                    // target and fills leftwards.
                    this.RebuildPages(pageIdx, pageIdx < _pageIdxListV[_firstIdxV]);
                    return;
                }
            }
            else
            {
                // A target already in the window only needs the owner's selection moved.
                _owner.SelectedIndex = viewIdx;
            }
        }
        /// <summary>
        /// 分页移动
        /// </summary>
        /// <param name="stepCount"></param>
        public void MoveByStep(int stepCount)
        {
            // With no pages there is nothing to scroll.
            if (_pageList.Count == 0)
            {
                return;
            }
            // Mono raises selection events when a page before the selected one is inserted or
            // removed; the parent forwards none of them for a move that keeps the selection.
            bool quiet = _parent._interlChange;
            _parent._interlChange = true;
            try
            {
                // Scroll right: the window start moves one tab right, missing pages are added
                // until the tabs from the new start exceed TabWidth, and then one tab is dropped
                // on the left.
                if (stepCount == 1)
                {
                    // A hidden count of 0 means the last page already fits, so there is nothing to
                    // reveal.
                    if (_hideCountR == 0)
                    {
                        return;
                    }
                    _firstIdxV += 1;
                    int rightSideWidth = 0;
                    int selectedIdx = _pageIdxListV[_owner.SelectedIndex];
                    // The walk starts at the page now at the window start, or one past the last
                    // shown page when the start has moved past the end of the map.
                    int rightPageIdx = _pageIdxListV.Count > _firstIdxV ? _pageIdxListV[_firstIdxV] : _pageIdxListV[_pageIdxListV.Count - 1] + 1;
                    int tabIdx = _firstIdxV;
                    while (rightPageIdx < _pageList.Count)
                    {
                        if (!_pageIdxListVDic.ContainsKey(rightPageIdx))
                        {
                            // A missing page left of the selected page goes in front of the last
                            // tab, so a selected page pinned at the right end stays last and the
                            // shown pages keep page order.
                            if (rightPageIdx < selectedIdx)
                            {
                                _owner.TabPages.Insert(_owner.TabPages.Count - 1, _pageList[rightPageIdx]);
                                _pageIdxListV.Insert(_pageIdxListV.Count - 1, rightPageIdx);
                                _pageIdxListVDic.Add(rightPageIdx, rightPageIdx);
                            }
                            else
                            {
                                _owner.TabPages.Add(_pageList[rightPageIdx]);
                                _pageIdxListV.Add(rightPageIdx);
                                _pageIdxListVDic.Add(rightPageIdx, rightPageIdx);
                            }
                        }
                        // tabIdx follows the walk's shown position, so the width of each visited
                        // tab is summed whether it was just added or already shown.
                        rightSideWidth += _owner.GetTabRect(tabIdx).Width;
                        if (rightSideWidth > TabWidth)
                        {
                            break;
                        }
                        rightPageIdx += 1;
                        tabIdx += 1;
                    }
                    // If the selection is at or right of the new start, position 0 is dropped. If
                    // the selected page is pinned at position 0 with more than one tab before the
                    // start, position 1 goes instead so the pinned tab stays. Either removal
                    // shifts positions left, hence the decrement. Example: start 0 moves to 1, the
                    // selection at 2 is right of it, position 0 is removed and the start is 0
                    // again.
                    if (_owner.SelectedIndex >= _firstIdxV)
                    {
                        _owner.TabPages.RemoveAt(0);
                        _pageIdxListVDic.Remove(_pageIdxListV[0]);
                        _pageIdxListV.RemoveAt(0);
                        _firstIdxV -= 1;
                    }
                    else if ((_firstIdxV - _owner.SelectedIndex) > 1)
                    {
                        _owner.TabPages.RemoveAt(1);
                        _pageIdxListVDic.Remove(_pageIdxListV[1]);
                        _pageIdxListV.RemoveAt(1);
                        _firstIdxV -= 1;
                    }
                }
                else if (stepCount == -1)
                {
                    // Scrolling left stops when page 0 is already the leftmost page.
                    if (_pageIdxListV[_firstIdxV] == 0)
                    {
                        return;
                    }
                    int selectedIdx = _pageIdxListV[_owner.SelectedIndex];
                    int leftPageIdx = _pageIdxListV[_firstIdxV] - 1;
                    // The page before the window is inserted at the start unless it is the
                    // selected page, which is then already shown left of the start, so the start
                    // just moves back onto it.
                    if (leftPageIdx != selectedIdx)
                    {
                        _owner.TabPages.Insert(_firstIdxV, _pageList[leftPageIdx]);
                        _pageIdxListV.Insert(_firstIdxV, leftPageIdx);
                        _pageIdxListVDic.Add(leftPageIdx, leftPageIdx);
                    }
                    else
                    {
                        _firstIdxV--;
                    }

                    // Tabs are measured from the new start; i ends one past the tab whose width
                    // first pushes the total over TabWidth.
                    int leftWidth = 0;
                    int i = _firstIdxV;
                    leftPageIdx = _pageIdxListV[_firstIdxV];
                    while (leftPageIdx < _pageList.Count)
                    {
                        leftWidth += _owner.GetTabRect(i).Width;
                        if (leftWidth > TabWidth)
                        {
                            i += 1;
                            break;
                        }
                        leftPageIdx += 1;
                        i += 1;
                    }
                    // Every shown tab from i onward is removed except the selected page, so a
                    // selected page off the right edge stays pinned there.
                    while (i < _pageIdxListV.Count)
                    {
                        if (_pageIdxListV[i] != selectedIdx)
                        {
                            _owner.TabPages.RemoveAt(i);
                            _pageIdxListVDic.Remove(_pageIdxListV[i]);
                            _pageIdxListV.RemoveAt(i);
                            i -= 1;
                        }
                        i += 1;
                    }
                }
                // Recomputed after either direction, since the window's contents changed.
                FixHideCount();
            }
            finally
            {
                // The caller's flag value is restored rather than cleared, so a call made inside
                // another quiet section stays quiet.
                _parent._interlChange = quiet;
            }
        }
        /// <summary>
        /// 判断某个索引对应的页签是否可见
        /// </summary>
        /// <param name="pageIndex"></param>
        /// <returns></returns>
        internal bool IsPageVisible(int pageIndex)
        {
            // The visible span runs from the leftmost page to the last shown page not counted as
            // hidden. Example: shown pages 4, 5, 6, 7 with _firstIdxV 0 and _hideCountR 1 make
            // pages 4 to 6 visible.
            if (pageIndex < _pageIdxListV[_firstIdxV] || pageIndex > _pageIdxListV[_pageIdxListV.Count - _hideCountR - 1])
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// 重新构建页签显示区，以某个页签为起点，向两边发展。
        /// 实现页签显示区的初始化
        /// </summary>
        /// <param name="selPageIndex"></param>
        /// <param name="fromLeft"></param>
        internal void RebuildPages(int selPageIndex, bool fromLeft)
        {
            // A negative target or an empty list leaves the current view untouched.
            if (selPageIndex < 0 || _pageList.Count == 0)
            {
                return;
            }
            _pageIdxListV.Clear();
            _pageIdxListVDic.Clear();
            // The view is built anew from the current pages, so no queued change is left to replay.
            _pageChangeActionList.Clear();
            bool quiet = _parent._interlChange;
            _parent._interlChange = true;
            // The owner's tabs are cleared only after _interlChange is set, so the selection
            // changes this causes are marked as internal.
            _owner.TabPages.Clear();
            // Widths recorded as tabs are added, in shown order, so later trimming can subtract
            // them.
            List<int> tabWidthList = new List<int>();
            try
            {
                if (fromLeft)
                {
                    // fromLeft builds rightwards from the target; if the last page is reached
                    // before the strip is full, earlier pages are then added in front of it.
                    _firstIdxV = 0;
                    int totalWidth = 0;
                    int nextPageIdx;
                    for (nextPageIdx = selPageIndex; nextPageIdx < _pageList.Count; nextPageIdx++)
                    {
                        _owner.TabPages.Add(_pageList[nextPageIdx]);
                        _pageIdxListV.Add(nextPageIdx);
                        _pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                        int pageWidth = _owner.GetTabRect(_owner.TabPages.Count - 1).Width;
                        tabWidthList.Add(pageWidth);
                        totalWidth += pageWidth;

                        // Overflow while filling rightwards ends the build with the target as the
                        // leftmost tab.
                        if (totalWidth > TabWidth)
                        {
                            return;
                        }
                    }
                    nextPageIdx = selPageIndex - 1;
                    while (nextPageIdx >= 0)
                    {
                        _owner.TabPages.Insert(0, _pageList[nextPageIdx]);
                        int pageWidth = _owner.GetTabRect(0).Width;
                        totalWidth += pageWidth;
                        _pageIdxListV.Insert(0, nextPageIdx);
                        _pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                        // Once front insertion overflows, tabs are dropped from the right end,
                        // subtracting recorded widths, until the total fits; the tab whose
                        // subtraction brought it under is kept.
                        if (totalWidth > TabWidth)
                        {
                            //超长了,恢复底部
                            for (int i = tabWidthList.Count - 1; i >= 0; i--)
                            {
                                totalWidth -= tabWidthList[i];
                                if (totalWidth <= TabWidth)
                                {
                                    // If the target has become the rightmost tab, the leftmost tab
                                    // is dropped too, unless the total is more than 60 below
                                    // TabWidth.
                                    if (_pageIdxListV[_pageIdxListV.Count - 1] == selPageIndex)
                                    {
                                        if (totalWidth < TabWidth - 60)
                                        {
                                            return;
                                        }
                                        _owner.TabPages.RemoveAt(0);
                                        _pageIdxListVDic.Remove(_pageIdxListV[0]);
                                        _pageIdxListV.RemoveAt(0);
                                    }
                                    return;
                                }
                                _owner.TabPages.RemoveAt(_owner.TabPages.Count - 1);
                                _pageIdxListVDic.Remove(_pageIdxListV[_pageIdxListV.Count - 1]);
                                _pageIdxListV.RemoveAt(_pageIdxListV.Count - 1);
                            }
                        }
                        nextPageIdx--;
                    }
                }
                else
                {
                    // Otherwise the build runs leftwards, inserting the target and then earlier
                    // pages at position 0.
                    _firstIdxV = 0;
                    int totalWidth = 0;
                    int nextPageIdx;
                    for (nextPageIdx = selPageIndex; nextPageIdx >= 0; nextPageIdx--)
                    {
                        _owner.TabPages.Insert(0, _pageList[nextPageIdx]);
                        int pageWidth = _owner.GetTabRect(0).Width;
                        totalWidth += pageWidth;
                        tabWidthList.Insert(0, pageWidth);
                        _pageIdxListV.Insert(0, nextPageIdx);
                        _pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                        if (totalWidth > TabWidth)
                        {
                            // If the target alone overflows, it is shown alone; otherwise the tab
                            // that overflowed is removed and pages after the target are appended
                            // until the strip is full.
                            if (nextPageIdx == selPageIndex)
                            {
                                return;
                            }
                            _owner.TabPages.RemoveAt(0);
                            _pageIdxListVDic.Remove(_pageIdxListV[0]);
                            _pageIdxListV.RemoveAt(0);
                            totalWidth -= tabWidthList[0];
                            for (nextPageIdx = selPageIndex + 1; nextPageIdx < _pageList.Count; nextPageIdx++)
                            {
                                _owner.TabPages.Add(_pageList[nextPageIdx]);
                                pageWidth = _owner.GetTabRect(_owner.TabPages.Count - 1).Width;
                                totalWidth += pageWidth;
                                tabWidthList.Add(pageWidth);
                                _pageIdxListV.Add(nextPageIdx);
                                _pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                                if (totalWidth > TabWidth)
                                {
                                    return;
                                }
                            }
                            return;
                        }
                    }
                    // Reaching page 0 without overflow leaves room, so later pages are appended.
                    for (nextPageIdx = selPageIndex + 1; nextPageIdx < _pageList.Count; nextPageIdx++)
                    {
                        _owner.TabPages.Add(_pageList[nextPageIdx]);
                        int pageWidth = _owner.GetTabRect(_owner.TabPages.Count - 1).Width;
                        totalWidth += pageWidth;
                        tabWidthList.Add(pageWidth);
                        _pageIdxListV.Add(nextPageIdx);
                        _pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                        if (totalWidth > TabWidth)
                        {
                            return;
                        }
                    }
                }
            }
            finally
            {
                // Clearing first makes the next assignment a real change, so the selection event
                // fires once _interlChange is back to what the caller had.
                this._owner.SelectedIndex = -1;
                this._parent._interlChange = quiet;
                // Selects the target by its new shown position; FixHideCount then reads that
                // selection.
                this._owner.SelectedIndex = this._pageIdxListV.IndexOf(selPageIndex);
                this.FixHideCount();
            }
        }
        /// <summary>
        /// 刷新页签上的文字.
        /// tabPage的Text属性改变后，会去同步运行时已经生成的TabPage.
        /// </summary>
        /// <param name="tabPage"></param>
        internal void RefreshText(TabPage tabPage)
        {
            // Without pages or a built map there is nothing to remeasure.
            if (_pageList.Count == 0 || _pageIdxListV.Count == 0)
            {
                return;
            }
            // A specific page whose text changed matters only when it is currently shown.
            if (tabPage != null)
            {
                int tabPageIndex = _owner.TabPages.IndexOf(tabPage);
                if (tabPageIndex == -1)
                {
                    return;
                }
            }
            bool quiet = _parent._interlChange;
            _parent._interlChange = true;
            try
            {
                // Widths change with text, so the strip is measured again from the window start,
                // filling gaps the same way MoveByStep does: pages left of the selected one go
                // before the last tab, and the others are appended.
                int totalWidth = 0;
                int tabIdx = _firstIdxV;
                int selectedIdx = _pageIdxListV[_owner.SelectedIndex];
                int rightPageIdx = _pageIdxListV[_firstIdxV];
                while (rightPageIdx < _pageList.Count)
                {
                    if (!_pageIdxListVDic.ContainsKey(rightPageIdx))
                    {
                        if (rightPageIdx < selectedIdx)
                        {
                            _owner.TabPages.Insert(_owner.TabPages.Count - 1, _pageList[rightPageIdx]);
                            _pageIdxListV.Insert(_pageIdxListV.Count - 1, rightPageIdx);
                            _pageIdxListVDic.Add(rightPageIdx, rightPageIdx);
                        }
                        else
                        {
                            _owner.TabPages.Add(_pageList[rightPageIdx]);
                            _pageIdxListV.Add(rightPageIdx);
                            _pageIdxListVDic.Add(rightPageIdx, rightPageIdx);
                        }
                    }
                    totalWidth += _owner.GetTabRect(tabIdx).Width;
                    if (totalWidth > TabWidth)
                    {
                        break;
                    }
                    rightPageIdx += 1;
                    tabIdx += 1;
                }
                // Tabs past the overflowing one are removed, except the selected page, which stays
                // pinned at the right.
                for (int i = _pageIdxListV.Count - 1; i > tabIdx; i--)
                {
                    if (_pageIdxListV[i] != selectedIdx)
                    {
                        _owner.TabPages.RemoveAt(i);
                        _pageIdxListVDic.Remove(_pageIdxListV[i]);
                        _pageIdxListV.RemoveAt(i);
                    }
                }
                this._txtChanged = false;
            }
            finally
            {
                // FixLocation runs after the hidden state is recomputed, once the flag is back to
                // the caller's value.
                _parent._interlChange = quiet;
                FixHideCount();
                _parent.FixLocation();
            }
        }

        /// <summary>
        /// Moves one tracked page index across one queued action. Removing the tracked page moves
        /// it to the page before (or keeps 0) and sets selectedChange; a removal before it shifts
        /// it down by one; an insert at or before it shifts it up. Example: tracked 3 with delete 1
        /// gives 2; tracked 0 with delete 0 stays 0 and is flagged.
        /// </summary>
        private int UpdatePageIdx(PageChangeAction pageChangeInfo, int pageIdx, out bool selectedChange)
        {
            selectedChange = false;
            if (pageChangeInfo.Del)
            {
                if (pageChangeInfo.PageIdx == pageIdx)
                {
                    if (pageChangeInfo.PageIdx == 0)
                    {
                        pageIdx = 0;
                    }
                    else
                    {
                        pageIdx = pageChangeInfo.PageIdx - 1;
                    }
                    selectedChange = true;
                }
                else if (pageChangeInfo.PageIdx < pageIdx)
                {
                    pageIdx -= 1;
                }
            }
            else
            {
                if (pageChangeInfo.PageIdx <= pageIdx)
                {
                    pageIdx += 1;
                }
            }
            return pageIdx;
        }
        /// <summary>
        /// 刷新页签的布局，用于增加或者删除页签之后
        /// </summary>
        private void RefreshPageAfterChange()
        {
            // Pages added while nothing is shown need no replay: the queue is dropped and
            // RefreshPageAfterAdd fills the window from page 0.
            if (this._pageChanged && this._pageIdxListV.Count == 0)
            {
                _pageChangeActionList.Clear();
                RefreshPageAfterAdd(null);
                this._pageChanged = false;
                return;
            }
            // Adds already laid out leave no queue, so the window is just extended to the right.
            if (this._pageChanged && _pageChangeActionList.Count == 0)
            {
                RefreshPageAfterAdd(null);
                this._pageChanged = false;
                return;
            }
            // With nothing queued and no add pending, the layout stays as it is.
            if (_pageChangeActionList.Count == 0)
            {
                this._pageChanged = false;
                return;
            }
            bool selectedChange = false;
            int curSelectedIdx;
            int curTabLeftPageIdx;
            int selectedIdx = _owner.SelectedIndex;
            // With nothing selected or nothing shown, both trackers start at page 0 and a
            // reselection is forced.
            if (selectedIdx < 0 || this._pageIdxListV.Count == 0)
            {
                curSelectedIdx = 0;
                curTabLeftPageIdx = 0;
                selectedChange = true;
            }
            else
            {
                curSelectedIdx = _pageIdxListV[selectedIdx];
                curTabLeftPageIdx = _pageIdxListV[_firstIdxV];
            }

            // The queue is replayed in the order it was made, each action against the indices
            // left by the one before. Example: selected page 3, queued delete 1 then delete 3:
            // replay gives 3→2→2.
            for (int i = 0; i < _pageChangeActionList.Count; i++)
            {
                PageChangeAction pageChangeInfo = _pageChangeActionList[i];
                bool subSelectedChange;
                curSelectedIdx = UpdatePageIdx(pageChangeInfo, curSelectedIdx, out subSelectedChange);
                if (subSelectedChange)
                {
                    selectedChange = true;
                }
                // The leftmost page is tracked with the same rules; its own flag is ignored, since
                // only the selected page's removal forces a reselection.
                curTabLeftPageIdx = UpdatePageIdx(pageChangeInfo, curTabLeftPageIdx, out subSelectedChange);
            }
            _parent._interlChange = true;
            try
            {
                // The window is rebuilt from scratch around the two tracked pages.
                this._pageIdxListV.Clear();
                this._pageIdxListVDic.Clear();
                _owner.TabPages.Clear();
                int totalWidth = 0;
                int nextPageIdx = curTabLeftPageIdx;
                int tabIdx = 0;
                if (curTabLeftPageIdx > curSelectedIdx)
                {
                    // Position 0 holds the selected page, pinned left of the leftmost one.
                    _owner.TabPages.Add(_pageList[curSelectedIdx]);
                    this._pageIdxListV.Add(curSelectedIdx);
                    this._pageIdxListVDic.Add(curSelectedIdx, curSelectedIdx);
                }
                // Starting at the leftmost page, missing pages are appended until the summed
                // widths exceed TabWidth.
                while (nextPageIdx < _pageList.Count)
                {
                    if (!this._pageIdxListVDic.ContainsKey(nextPageIdx))
                    {
                        _owner.TabPages.Add(_pageList[nextPageIdx]);
                        this._pageIdxListV.Add(nextPageIdx);
                        this._pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                    }
                    if (curTabLeftPageIdx <= curSelectedIdx)
                    {
                        //不计算返回右侧的长度
                        totalWidth += _owner.GetTabRect(tabIdx).Width;
                    }
                    if (totalWidth > TabWidth)
                    {
                        break;
                    }
                    nextPageIdx += 1;
                    tabIdx += 1;
                }
                // With the selected page pinned at position 0, the window starts at position 1.
                if (curTabLeftPageIdx > curSelectedIdx)
                {
                    this._firstIdxV = 1;
                }
                else
                {
                    // If the walk stopped before reaching the selected page, that page is appended
                    // at the right end so it stays shown.
                    if (nextPageIdx < curSelectedIdx)
                    {
                        _owner.TabPages.Add(_pageList[curSelectedIdx]);
                        this._pageIdxListV.Add(curSelectedIdx);
                        this._pageIdxListVDic.Add(curSelectedIdx, curSelectedIdx);
                    }
                }
                FixHideCount();
                _parent.FixLocation();
            }
            finally
            {
                this._pageChanged = false;
                _pageChangeActionList.Clear();
                _parent._interlChange = false;
                // Reselects when the selected page was removed, nothing was selected, or the
                // relayout left the selection elsewhere (Mono selects the first page added after
                // Clear). The wrap with _interlChange keeps this selection from raising the
                // parent's handler.
                if (selectedChange || _owner.SelectedIndex != this._pageIdxListV.IndexOf(curSelectedIdx))
                {
                    _parent._interlChange = true;
                    try
                    {
                        _owner.SelectedIndex = this._pageIdxListV.IndexOf(curSelectedIdx);
                    }
                    finally
                    {
                        _parent._interlChange = false;
                    }
                }
            }
        }
        /// <summary>
        /// 刷新页签的布局，用于增加之后
        /// </summary>
        private void RefreshPageAfterAdd(TabPage tabPage)
        {
            try
            {
                // Nothing to lay out without pages.
                if (_pageList.Count == 0 || (_pageIdxListV.Count == 0 && _hideCountR != 0))
                {
                    return;
                }

                // With nothing shown yet, page 0 seeds the window, so the walk below starts from
                // it.
                if (_pageIdxListV.Count == 0)
                {
                    _owner.TabPages.Add(_pageList[0]);
                    _pageIdxListV.Add(0);
                    _pageIdxListVDic.Add(0, 0);
                }
                // From the window start, missing pages are appended and widths summed until they
                // exceed TabWidth; the tab that overflows is kept.
                int totalWidth = 0;
                int tabIdx = _firstIdxV;
                int nextPageIdx = _pageIdxListV[_firstIdxV];
                while (nextPageIdx < _pageList.Count)
                {
                    if (!this._pageIdxListVDic.ContainsKey(nextPageIdx))
                    {
                        _owner.TabPages.Add(_pageList[nextPageIdx]);
                        this._pageIdxListV.Add(nextPageIdx);
                        this._pageIdxListVDic.Add(nextPageIdx, nextPageIdx);
                    }

                    totalWidth += _owner.GetTabRect(tabIdx).Width;
                    if (totalWidth > TabWidth)
                    {
                        break;
                    }
                    nextPageIdx += 1;
                    tabIdx += 1;
                }
            }
            finally
            {
                // Runs in finally, so the hidden state is recomputed even after an early return.
                this.FixHideCount();
            }
        }
        private void tabPage_TextChanged(object sender, EventArgs e)
        {
            // Only marks the change; EndUpdate reads this flag and runs RefreshText.
            this._txtChanged = true;
        }
        /// <summary>
        /// 继续更新页签显示逻辑。
        /// 如果应用了，返回True
        /// </summary>
        /// <param name="e"></param>
        /// <returns></returns>
        internal bool RefreshAfterSelected(TabControlEventArgs e)
        {
            if (e.TabPageIndex == -1)
            {
                //视图删除API导致，不处理
                return true;
            }
            bool revertToZero = false;


            // A tab pinned at position 0 left of the window is removed and the window restarts at
            // 0; the true return value reports this.
            if (_firstIdxV != 0)
            {
                this._owner.TabPages.RemoveAt(0);
                this._pageIdxListVDic.Remove(this._pageIdxListV[0]);
                this._pageIdxListV.RemoveAt(0);
                _firstIdxV = 0;
                revertToZero = true;
            }

            if (_owner.GetTabRect(0).Width >= TabWidth)
            {
                //这个时候需要移除右侧所有的页签，因为移除左侧后页面已经显示不完了
                for (int i = this._pageIdxListV.Count - 1; i >= 1; i--)
                {
                    this._owner.TabPages.RemoveAt(i);
                    this._pageIdxListVDic.Remove(this._pageIdxListV[i]);
                    this._pageIdxListV.RemoveAt(i);
                }
            }
            else
            {
                // With one hidden tab, selecting the last shown tab scrolls right once. The -1
                // maps the event's position, taken before the pinned tab was removed, onto the
                // current list. Example: 7 tabs with one pinned at 0, selecting position 6 gives
                // 5, which equals 6 - 1.
                if (this._hideCountR == 1 && e.TabPageIndex + (revertToZero ? -1 : 0) == _pageIdxListV.Count - _hideCountR)
                {
                    //正好手动选中最右侧可见的第1个[即隐藏值为0的第一个]，自动移动一次。
                    MoveByStep(1);
                }
                else if (_hideCountR == 2)
                {
                    // A count of 2 marks a strip that overflowed before the selected tab; the last
                    // shown tab is dropped.
                    _owner.TabPages.RemoveAt(_owner.TabPages.Count - 1);
                    this._pageIdxListVDic.Remove(this._pageIdxListV[this._pageIdxListV.Count - 1]);
                    this._pageIdxListV.RemoveAt(this._pageIdxListV.Count - 1);
                }
            }
            // The hidden state is recomputed for the trimmed window.
            FixHideCount();
            return revertToZero;
        }

        /// <summary>
        /// 是否可以选择这个页签
        /// </summary>
        internal bool IsPageCanSel(int selectingPageIdx)
        {
            // A page is selectable from the leftmost page up to the last shown page, or, with
            // pages hidden on the right, up to one past the last page not counted as hidden; a
            // window holding only one tab from its start allows none. Example: shown pages 4 to 7
            // with _hideCountR 1 allow 4 to 7.
            if (selectingPageIdx < _pageIdxListV[_firstIdxV])
            {
                return false;
            }
            if (_hideCountR == 0 && selectingPageIdx > _pageIdxListV[_pageIdxListV.Count - 1])
            {
                return false;
            }
            if (_hideCountR > 0 && (_firstIdxV != _pageIdxListV.Count - 1) && selectingPageIdx > _pageIdxListV[_pageIdxListV.Count - _hideCountR - 1] + 1)
            {
                return false;
            }
            if (_firstIdxV == _pageIdxListV.Count - 1)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// 隐藏在左侧
        /// </summary>
        internal bool IsHideLeft(int selectingTabPageIdx)
        {
            // Pages left of the window start count as hidden on the left.
            if (selectingTabPageIdx < _pageIdxListV[_firstIdxV])
            {
                return true;
            }
            return false;
        }
        /// <summary>
        /// Sets _hideCountR to 0 when the last page is shown and the tabs fit, to 2 when the summed
        /// widths pass TabWidth at a tab left of the selected one, and to 1 otherwise; a window
        /// with a single tab from its start is handled separately.
        /// </summary>
        private void FixHideCount()
        {
            if (_pageIdxListV.Count == 0)
            {
                _hideCountR = 0;
                return;
            }
            if (_firstIdxV == _pageIdxListV.Count - 1)
            {
                //只有一个tabPage.
                if (_pageIdxListV[_firstIdxV] == _pageList.Count - 1)
                {
                    _hideCountR = 0;
                    return;
                }

                if (_owner.SelectedIndex > _firstIdxV)
                {
                    _hideCountR = 2;
                    return;
                }
                _hideCountR = 1;
                return;
            }
            Rectangle lastTabRect = _owner.GetTabRect(_pageIdxListV.Count - 1);
            // For nothing to be hidden, the span from the start tab's left edge to the last tab's
            // right edge must be under TabWidth and the last page must be shown.
            if (lastTabRect.Right - _owner.GetTabRect(_firstIdxV).Left < TabWidth
                   && this._pageIdxListV[_pageIdxListV.Count - 1] == _pageList.Count - 1)
            {
                _hideCountR = 0;
                return;
            }
            _hideCountR = 1;
            int totalWidth = 0;
            for (int i = _firstIdxV; i < _pageIdxListV.Count; i++)
            {
                totalWidth += _owner.GetTabRect(i).Width;
                // Overflow before the selected tab means the selected tab is shown past the width
                // budget, which is recorded as 2.
                if (totalWidth > TabWidth && i < _owner.SelectedIndex)
                {
                    _hideCountR = 2;
                    return;
                }
            }
            return;
        }
        /// <summary>
        /// 以VIEW索引为基础
        /// 某个页签发生了选择动作
        /// </summary>
        /// <param name="viewIdx"></param>
        private void ApplySelectedEvent(int viewIdx)
        {
            // Clears the selection under _interlChange, then sets viewIdx outside it, so the owner
            // raises a selection change even when viewIdx was already selected, and that change is
            // not marked as internal.
            _parent._interlChange = true;
            try
            {
                _owner.SelectedIndex = -1;// 强制触发。
            }
            finally { _parent._interlChange = false; }
            _owner.SelectedIndex = viewIdx;
        }
        /// <summary>
        /// One queued change: Del marks a removal (otherwise an add), and PageIdx holds the page
        /// position recorded when it was queued.
        /// </summary>
        private class PageChangeAction
        {
            public bool Del;
            public int PageIdx;
        };
        #endregion
    }
}
