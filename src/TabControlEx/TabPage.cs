/*
 * Defines the panel that holds one screen inside a TabControl, and the collection that keeps pages
 * in step with the control's child controls. On each paint a TabPage places and sizes itself under
 * its parent's header using HeightTabControl; single-chat pages with SmsStatus set also draw an
 * SMS status panel. Setting TipText or TipText2 invalidates the parent so the header repaints with
 * the new text. TabPageCollection routes Add, AddRange and Insert through the CollectionBase list,
 * so OnInsertComplete parents each page to the control at the same index, and OnRemove takes the
 * page back out of the control's children.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using Imps.Client.Mobile.Utility;
using Imps.Client.Mobile.Utility.StringTable;

namespace TabControlEx
{
    /// <summary>
    /// TabPage用来装入其它窗口内容
    /// </summary>
    public class TabPage : Panel
    {
        /// <summary>
        /// 存储用户数据
        /// </summary>
        private object _tag = null;
        #region field
        private const int iTabpageStartX = 0;
        private Rectangle destRect;
        private string tipText;
        private string tipText2;
        public string SmsStatusTipInfo;
        public Image SecondPortrait;
        public bool IsVisible;
        public bool HaveNewMessage;
        public bool SmsStatus;
        public Contact contact;
        private Rectangle newMessageRect;
        public TabPageType TabPageType;
        #endregion

        #region property
        public Rectangle DestRect
        {
            get { return destRect; }
            set { destRect = value; }
        }
        /// <summary>
        /// TipText是TabHeader上的显示的文本
        /// </summary>
        public string TipText
        {
            get { return tipText; }
            set
            {
                tipText = value;
                // A page with no parent, as during construction, only stores the text.
                if(null!=Parent)
                    Parent.Invalidate();
            }
        }
        public string TipText2
        {
            get { return tipText2; }
            set
            {
                tipText2 = value;
                if (null != Parent)
                    Parent.Invalidate();
            }
        }
        /// <summary>
        /// 小红点区域
        /// </summary>
        public Rectangle NewMessageRect
        {
            get { return newMessageRect; }
            set { newMessageRect = value; }
        }
        #endregion

        #region Constructor
        /// <summary>
        /// With these defaults a new page is a visible single-chat page with SmsStatus on, so it
        /// draws the SMS panel until its type or status changes.
        /// </summary>
        public TabPage():base()
        {
            this.ParentChanged += new EventHandler(TabPage_ParentChanged);
            DestRect = new Rectangle();
            TipText = "";
            SmsStatusTipInfo = "";
            IsVisible = true;
            TabPageType = TabPageType.SingleChat;
            HaveNewMessage = false;
            SmsStatus = true;
            NewMessageRect = new Rectangle();
        }
        public TabPage(string stext):this()
        {
        }
        #endregion

        #region Dispose
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }
        #endregion


        /// <summary>
        /// A page in a TabControl sits right under that control's header. Outside one,
        /// history-type pages take the shorter history header; all other types the main header.
        /// </summary>
        public int HeightTabControl
        { 
            get
            {
                if (Parent is TabControl)
                    return ((TabControl)Parent).HeightSelf;
                if(this.TabPageType == TabPageType.MessageHistory || this.TabPageType == TabPageType.PhoneHistory )
                    return ToolsUtility.TabControlHeight_History;
                else
                    return ToolsUtility.TabControlHeight_MainForm;
            }
        }
        #region Eventhandler
        /// <summary>
        /// Paint事件
        /// <param name="e">PaintEventArgs</param>
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // A page removed before its queued paint arrives has no parent and paints nothing.
            if (Parent == null)
                return;
            // Position and size are reset on every paint so the page fills the parent's client
            // area below the header. For example, with a 320-high parent and a 40-high header the
            // page sits at y 40 and is 280 high.
            BackColor = Parent.BackColor;
            Location = new Point(0, HeightTabControl);
            Size = new System.Drawing.Size(Parent.ClientSize.Width, Parent.ClientSize.Height - HeightTabControl);
            if (TabPageType == TabPageType.SingleChat && this.SmsStatus)
            {
                // The panel is drawn into an off-screen bitmap of the client size and copied in
                // one step; every GDI object created in this branch is disposed at its end.
                Bitmap bmpShow = new Bitmap(this.ClientRectangle.Width, this.ClientRectangle.Height);
                Graphics g = Graphics.FromImage(bmpShow);
                g.Clear(BackColor);
                Font fTextFlow = new Font("Nina", 9, FontStyle.Regular);
                Font fClientName = new Font("Nina", 18, FontStyle.Bold);
                SolidBrush sbText = new SolidBrush(Color.Black);
                Pen pl = new Pen(ColorTable.TabPageColors.SmsStatusLineColor);
                Image bmpLogo = ToolsUtility.GetResourceImage("T_Contacts");
                int iTextLeft, iTextTop, iLineHeight, iImageLeft, iImageTop;
                // Layout is proportional to the client size. For 240 by 200: the text box starts
                // at x 40, y 12; the divider is at y 160; the logo sits at x 16, taken from the
                // height, with its top two thirds of its own height above the line; the name and
                // pattern strings start at x 144, three fifths of the width.
                iTextLeft = this.ClientRectangle.Width / 6;
                iTextTop = this.ClientRectangle.Height / 16;
                iLineHeight = this.ClientRectangle.Height * 4 / 5;
                iImageLeft = this.ClientRectangle.Height / 12;
                int iClientNameLeft = this.ClientRectangle.Width * 4 / 5;
                iImageTop = iLineHeight - bmpLogo.Height * 2 / 3;
                int iClientNameTop = this.ClientRectangle.Width * 3 / 5;
                g.DrawString(SmsStatusTipInfo, fTextFlow, sbText, new RectangleF(iTextLeft, iTextTop, this.ClientRectangle.Width - iTextLeft, this.ClientRectangle.Height - iTextTop));
                sbText.Color = ColorTable.TabPageColors.SmsStatusForeColor;
                // The name's measured height sets its top so that it ends on the divider; the
                // pattern text starts 2 pixels below the divider.
                int iHeight = (int)g.MeasureString(StringTable.Control.TabcontolEx.ClientName, fClientName).Height;
                g.DrawString(StringTable.Control.TabcontolEx.ClientName, fClientName, sbText, iClientNameTop, iLineHeight - iHeight);
                g.DrawString(StringTable.Control.TabcontolEx.SmsPattern, fTextFlow, sbText, iClientNameTop, iLineHeight+2);
                g.DrawLine(pl, 0, iLineHeight, this.ClientRectangle.Width, iLineHeight);
                g.DrawImage(bmpLogo, iImageLeft, iImageTop);
                e.Graphics.DrawImage(bmpShow, 0, 0);
                g.Dispose();
                bmpShow.Dispose();
                fTextFlow.Dispose();
                fClientName.Dispose();
                sbText.Dispose();
                pl.Dispose();
                g = null;
                bmpShow = null;
                sbText = null;
                fTextFlow = null;
                fClientName = null;
                pl = null;
            }
        }
        /// <summary>
        /// 获取绘制提示信息的字符串
        /// </summary>
        private string FormatTipString2(Graphics g, string sText, int tipWidth, Font font)
        {
            // Text that fits in tipWidth is returned with a trailing newline. Longer text is
            // walked one character at a time while the measured widths are summed. When the sum
            // passes tipWidth, a newline goes in before that character and the sum restarts at 1,
            // so the next step measures that same character again as the first one of the new
            // line.
            string RetString = "";
            if (g.MeasureString(sText, font).Width > tipWidth)
            {
                float fWidth = 0;
                for (int i=0 ; i<sText.Length; i++ )
                {
                    fWidth += g.MeasureString(sText.Substring(i, 1), font).Width;
                    if (fWidth > tipWidth)
                    {
                        sText = sText.Insert(i, "\n");
                        fWidth = 1;
                    }
                }
                RetString = sText;
            }
            else 
            {
                RetString = sText + "\n";
            }
            return RetString;
        }
        #endregion

        private void TabPage_ParentChanged(object sender, EventArgs e)
        {
        }

        public object Tag
        {
            get { return this._tag; }
            set { this._tag = value; }
        }
    }
    /// <summary>
    /// TabPages集合类
    /// </summary>
    public class TabPageCollection : System.Collections.CollectionBase, System.Collections.IList
    {
        /// <summary>
        /// The control whose child list mirrors this collection.
        /// </summary>
        private TabControl   _tabcontrol = null;

        public TabPageCollection(TabControl tabControl)
            : base()
        {
            _tabcontrol = tabControl;
        }

        #region Method

        /// <summary>
        /// Duplicates are skipped. The IList.Add call goes through CollectionBase, so
        /// OnInsertComplete runs and parents the page to the control.
        /// </summary>
        public void Add(TabPage tabpage)
        {
            if (!base.List.Contains(tabpage))
            {
                ((System.Collections.IList)this).Add(tabpage);
            }
        }
        /// <summary>
        /// The duplicate check runs per page, so a page repeated in the array is added only once.
        /// </summary>
        public void AddRange(TabPage[] tabpages)
        {
            foreach (TabPage tabpage in tabpages)
            {
                if (!base.List.Contains(tabpage))
                {
                    ((System.Collections.IList)this).Add(tabpage);
                }
            }
        }

        /// <summary>
        /// Inserting through List also runs OnInsertComplete, so the page becomes a child at
        /// iPosition.
        /// </summary>
        public void Insert(TabPage tabx,int iPosition)
        {
            (base.List).Insert(iPosition,tabx);
        }

        protected override void OnInsertComplete(int index, object value)
        {
            base.OnInsertComplete(index, value);
            TabPage tabX = value as TabPage;
            // A page already among the control's children is left where it is. Otherwise it is
            // parented and given the child index equal to its position here; for example,
            // inserting at 1 makes it child 1.
            if (!_tabcontrol.Controls.Contains(tabX))
            {
                tabX.Parent = _tabcontrol;
                _tabcontrol.Controls.SetChildIndex(tabX, index);                
            }
        }
        /// <summary>
        /// This runs before the item leaves the list; the page is also taken out of the control's
        /// children.
        /// </summary>
        protected override void OnRemove(int index, object value)
        {
            TabPage Item = value as TabPage;
            base.OnRemove(index, Item);
            _tabcontrol.Controls.Remove(Item);
        }
        


        public void Remove(TabPage tabpage)
        {
            // An empty collection returns without touching the list.
            if (base.List.Count > 0)
            {
                ((System.Collections.IList)this).Remove(tabpage);
            }
        }

        bool bVisible = false;
        /// <summary>
        /// Sets the bVisible flag, then removes the page the same way Remove does.
        /// </summary>
        internal void RemoveX(TabPage ldbTabPage)
        {
            bVisible = true;
            this.Remove(ldbTabPage);
        }
        public bool Contains(TabPage tabpage)
        {
            return ((System.Collections.IList)this).Contains(tabpage);
        }
        #endregion

        #region Property

        /// <summary>
        /// Read-only. An index outside 0 to Count-1 throws from the underlying list.
        /// </summary>
        public TabPage this[int index]
        {
            get
            {
                return (TabPage)base.List[index];
            }
        }
        /// <summary>
        /// Return the index of the Specified TabPage
        /// </summary>
        public int IndexOf(TabPage tabX)
        {
            // Compares by reference and stops at the first match; returns -1 when the page is not
            // present.
            int e = -1;
            for (int index = 0; index < base.List.Count; index++)
            {
                if (tabX == (base.List[index]as TabPage))
                {
                    e = index;
                    break;
                }
            }
            return e;
        }
        #endregion

    }
}
