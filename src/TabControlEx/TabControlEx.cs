/*
 * Three owner-drawn controls that paint into an off-screen bitmap and copy only the clip rectangle
 * to the screen. Each one overrides OnPaintBackground with an empty body. ChatTabControl draws one
 * header strip and records the new-message icon's rectangle for tap testing. PortraitSelectNew
 * lists built-in and custom portrait images as rows, selected by keys or taps. TabControl draws a
 * row of tab icons over a tip row and selects pages by arrow keys, through a hidden KeyControl
 * that keeps focus, or by taps. The rectangles used for hit testing are written while painting, so
 * a tap is only recognised after a paint. Messages passed in pile up in a list, and a tap on the
 * new-message area raises NewMessageClick with the latest one.
 */
using System;
using System.Collections;
using System.Drawing;
using Imps.Client.Mobile.Utility;
using fetion;
using fg;
using System.Windows.Forms;

namespace TabControlEx
{
    /// <summary>
    /// Each visible property setter calls Invalidate, so assigning a value is enough to repaint the
    /// strip.
    /// </summary>
    public class ChatTabControl : Control
    {
        private Rectangle PortraitRect;
        private Rectangle DeviceRect;
        /// <summary>
        /// Stays an empty rectangle until a paint with pending messages stores the icon cell, and
        /// an empty rectangle contains no point, so taps before that do nothing.
        /// </summary>
        private Rectangle NewMessageRect;

        private Image portraitImage;

        public Image PortraitImage
        {
            get { return portraitImage; }
            set { portraitImage = value; Invalidate(); }
        }

        private Image deviceImage;

        public Image DeviceImage
        {
            get { return deviceImage; }
            set { deviceImage = value; Invalidate(); }
        }

        private Image statusImage;

        public Image StatusImage
        {
            get { return statusImage; }
            set { statusImage = value; Invalidate(); }
        }

        private Image newMessageImage;

        public Image NewMessageImage
        {
            get { return newMessageImage; }
            set { newMessageImage = value; Invalidate(); }
        }

        int iTabpageStartX = 0;
        int iTabpageStartY = 0;
        /// <summary>
        /// Design sizes passed through ToolsUtility.IsVGAScale; iTabPageHeight is the strip height
        /// that both OnPaintOffScreen and AddControl lay out against.
        /// </summary>
        int iTabPageHeight = ToolsUtility.IsVGAScale(38);
        int iTabPageWidth = ToolsUtility.IsVGAScale(44);
        int iTabPageImageWidth = ToolsUtility.IsVGAScale(32);
        internal int iSmallWidth = ToolsUtility.IsVGAScale(16);
        internal int iStatusWidth = ToolsUtility.IsVGAScale(10);
        internal int iStatusSpace = ToolsUtility.IsVGAScale(2);
        int iSpace = ToolsUtility.IsVGAScale(4);
        int iStart = ToolsUtility.IsVGAScale(1);
        int iImageSpace = ToolsUtility.IsVGAScale(2);

        private string nickName;

        public string NickName
        {
            get { return nickName; }
            set { nickName = value; Invalidate(); }
        }

        private string m_infoText;
        public string InfoText
        {
            get { return m_infoText; }
            set { m_infoText = value; Invalidate(); }
        }

        private object _tag;

        public object Tag
        {
            get { return _tag; }
            set { _tag = value; }
        }

        /// <summary>
        /// Holds the strings given to AddNewMessage; a non-zero Count makes the paint draw the
        /// new-message icon and lets OnMouseDown answer taps on it.
        /// </summary>
        ArrayList NewMessageList;


        public ChatTabControl()
        {
            SelectedIndex = 0;
            NewMessageList = new ArrayList();
            portraitImage = null;
            this.m_infoText = String.Empty;
        }

        public int SelectedIndex = 0;

        /// <summary>
        /// Each paint moves the control to the origin and gives it the parent's client size, so a
        /// Parent must be set before the first paint. A full-size bitmap is composed and freed
        /// every time.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {

            this.Location = new Point(0, 0);
            this.Size = this.Parent.ClientSize;
            Bitmap bitmap = new Bitmap(this.ClientRectangle.Width, this.ClientRectangle.Height);
            Graphics gg = Graphics.FromImage(bitmap);
            MyGraphics g = MyGraphics.Attach(gg);
            OnPaintOffScreen(g, e.ClipRectangle);
            // The MyGraphics wrapper is disposed before the Graphics it was attached to, and both
            // before the bitmap.
            g.Dispose();

            e.Graphics.DrawImage(bitmap, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel);
            gg.Dispose();
            bitmap.Dispose();
        }

        protected void OnPaintOffScreen(MyGraphics mg, Rectangle ClipRectangle)
        {

            // Only the top iTabPageHeight of the control is drawn on; the rest keeps the cleared
            // background or is covered by the control placed with AddControl.
            MyRect cr = MyRect.FromXYWH(0, 0, Width, iTabPageHeight);

            mg.Clear(BackColor);



            Image tabBg = ToolsUtility.GetResourceImage("T_TabBg");



            // 画背景图片
            mg.DrawImageStretch(tabBg, cr, false);
            MyRect portraitCell, textArea;
            // The strip is split into a portrait cell and a text area, the text area into two
            // rows, and each row gives up a cell of IsVGAScale(16): the top one holds the device
            // and status icons, the bottom one the new-message icon.
            cr.SplitH(iTabPageHeight, out portraitCell, out textArea);
            MyRect topRow, bottomRow;
            textArea.SplitV(out topRow, out bottomRow);
            MyRect iconCell, newMessageCell, nickNameCell;
            topRow.SplitHRight(ToolsUtility.IsVGAScale(16), out nickNameCell, out iconCell);
            MyRect infoTextCell;
            bottomRow.SplitHRight(ToolsUtility.IsVGAScale(16), out infoTextCell, out newMessageCell);
            if (portraitImage != null) mg.DrawImageStretch(portraitImage, portraitCell.Shrink(1),false);
            if (deviceImage != null) mg.DrawImage(deviceImage, iconCell,true);
            // The status icon goes into the same cell as the device icon, aligned to its
            // bottom-right corner, so it sits over the device icon's corner.
            if (statusImage != null) mg.DrawImageAlign(statusImage, iconCell, AlignH.Right, AlignV.Bottom,true);
            mg.SolidBrush.Color = Color.Black;
            mg.DrawStringSusoension(nickName, nickNameCell);

            mg.SolidBrush.Color = MyGraphicsDefault.Colors.TreeviewPresenceFore;
            
            mg.DrawStringSusoension(m_infoText, infoTextCell);
            if (NewMessageList.Count > 0)
            {
                // The icon is reloaded from resources on each such paint and written into
                // newMessageImage, so a value set through NewMessageImage is replaced once a
                // message is pending.
                newMessageImage = ToolsUtility.GetResourceImage("T_NewMessage");
                if (newMessageImage != null) mg.DrawImage(newMessageImage, newMessageCell, true);
                // Saved for tap testing in OnMouseDown, as TabControl saves its page's rectangle.
                NewMessageRect = newMessageCell;
            }
        }

        /// <summary>
        /// Left empty because the off-screen Clear already fills the background; erasing here as
        /// well would paint the area twice on each repaint.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Any tap takes focus; the icon test below uses the rectangle stored by the most
            // recent paint.
            this.Focus();
            // The click reports the most recently added message.
            if (NewMessageList.Count > 0)
                if (NewMessageRect.Contains(e.X, e.Y))
                    if (NewMessageClick != null)
                        NewMessageClick(NewMessageList[NewMessageList.Count - 1], null);
        }

        /// <summary>
        /// The child gets the full client width and the height under the strip, placed iSpace below
        /// it. For example, with a 240x320 client, a strip of 38 and iSpace 4, the child is 240x278
        /// at (2, 42). Its size is worked out once from the current client rectangle, so this
        /// should be called after the control has its final size.
        /// </summary>
        public void AddControl(Control con)
        {
            con.Parent = this;
            con.Size = new Size(this.ClientRectangle.Width, this.ClientRectangle.Height - iTabPageHeight - iSpace);
            con.Location = new Point(iSpace / 2, iTabPageHeight + iSpace);
        }

        /// <summary>
        /// The sender passed is the message string and the event args are null.
        /// </summary>
        public event EventHandler NewMessageClick;

        public void AddNewMessage(string message)
        {
            NewMessageList.Add(message);
            Invalidate();
        }
        
        
    }

    /// <summary>
    /// Empty focusable control; TabControl places one off screen and reads arrow keys from its
    /// KeyDown event.
    /// </summary>
    public class KeyControl : Control
    {
        public KeyControl()
        {
        }
    }

    public class PortraitSelectNew : Control
    {
        /// <summary>
        /// Rows are addressed by one combined index: built-in images first, then custom ones, in
        /// list order.
        /// </summary>
        public ArrayList ImageSystem;
        public ArrayList ImageCustom;
        private PictureBox showPicBox;
        public int SelectedIndex;

        /// <summary>
        /// Total height of all rows, computed in OnPaint and used by vscroll_ValueChanged to stop
        /// scrolling past the last row.
        /// </summary>
        private int iAllHeight = 0;
        private int ItemHeight = ToolsUtility.IsVGAScale(40);
        /// <summary>
        /// Vertical offset of the first row; zero at the top and negative when scrolled.
        /// </summary>
        public int iStartY = 0;


        private int iSystemStartY = 0;
        private int iCustomStartY = 0;
        /// <summary>
        /// Placed at (-100, -100) in the constructor, so it is not seen and its Value only serves
        /// as the scroll position.
        /// </summary>
        public VScrollBar vscroll = null;
        public Button DeleteButton = null;
        public MenuItem DeleteItem = null;
        /// <summary>
        /// Each entry is a file name and a display label joined by a comma; DoAddPortrait splits it
        /// at the last comma.
        /// </summary>
        private string[] imagestrings = new string[]{
                                                        "00.png,默认头像",
                                                        "01.png,默认女头像",
                                                        "02.png,默认男头像",
                                                        "03.png,儿童",
                                                        "04.png,卡通飞信",
                                                        "05.png,海盗飞信",
                                                        "06.png,辣妹",
                                                        "07.png,酷哥",
                                                        "08.png,即时贴",
                                                        "09.png,商务",
                                                        "10.png,足球",
                                                        "11.png,台球",
                                                        "12.png,篮球",
                                                        "13.png,苹果头",
                                                        "14.png,西瓜头",
                                                        "15.png,炸弹",
                                                        "16.png,满天心",
                                                        "17.png,亲亲宝贝",
                                                        "18.png,热带椰风",
                                                        "19.png,玩转地球",
                                                        "20.png,飞信印章"
                                                    };
        private Font font;
        /// <summary>
        /// Within this class only OnMouseDown assigns it; moving with the arrow keys changes
        /// SelectedIndex but leaves this as it was.
        /// </summary>
        public ImageItem SelectImageItem;

        public PortraitSelectNew()
        {
            ImageSystem = new ArrayList();
            ImageCustom = new ArrayList();
            font = new Font("Tahoma", 9, FontStyle.Regular);
            vscroll = new VScrollBar();
            this.vscroll.Location = new Point(-100, -100);
            this.vscroll.Parent = this;
            this.vscroll.SmallChange = 1;
            this.vscroll.Minimum = 0;
            this.vscroll.ValueChanged += new EventHandler(this.vscroll_ValueChanged);
        }

        /// <summary>
        /// Fills the built-in list from DefaultPortraitPath and then the custom list from
        /// CustPortrait. Neither list is cleared first, so a second call adds every image again. An
        /// OutOfMemoryException ends loading but keeps the items already added and still repaints;
        /// other exceptions pass to the caller.
        /// </summary>
        public void DoAddPortrait(object sender, EventArgs e)
        {
            try
            {
                for (int i = 0; i < this.imagestrings.Length; i++)
                {
                    // For an entry such as "00.png,label" the path is DefaultPortraitPath +
                    // "00.png" and the row text is "label".
                    string path = ToolsUtility.DefaultPortraitPath + this.imagestrings[i].Substring(0, imagestrings[i].LastIndexOf(","));
                    // A path with no dot gives LastIndexOf -1, so the whole path becomes the
                    // extension and fails the check below.
                    string ext = path.Substring(path.LastIndexOf(".") + 1).ToUpper();
                    if (ext == "BMP" || ext == "JPG" || ext == "JPEG" || ext == "GIF" || ext == "PNG")
                    {
                        ImageItem item1 = new ImageItem();
                        item1.Image = new Bitmap(path);
                        item1.ImagePath = path;
                        item1.Type = true;
                        item1.Text = imagestrings[i].Substring(imagestrings[i].LastIndexOf(",") + 1);
                        this.ImageSystem.Add(item1);
                    }
                }
                string[] filepaths = System.IO.Directory.GetFiles(ToolsUtility.CustPortrait);
                if (filepaths != null && filepaths.Length > 0)
                {
                    // Sorting the file names fixes the order of custom rows, and with it their
                    // combined indexes.
                    Array.Sort(filepaths);
                    foreach (string path in filepaths)
                    {
                        string ext = path.Substring(path.LastIndexOf(".") + 1).ToUpper();
                        if (ext == "BMP" || ext == "JPG" || ext == "JPEG" || ext == "GIF" || ext == "PNG")
                        {
                            System.IO.FileInfo fileInfo = new System.IO.FileInfo(path);
                            // Custom files over 102400 bytes (100 KiB) are skipped without notice.
                            if (fileInfo.Length <= 102400)
                            {
                                ImageItem item1 = new ImageItem();
                                item1.Image = new Bitmap(path);
                                item1.ImagePath = path;
                                item1.Type = false;
                                item1.Text = System.IO.Path.GetFileName(path);
                                this.ImageCustom.Add(item1);
                            }
                        }
                    }
                }
                Invalidate();
            }
            catch (OutOfMemoryException)
            {
                Invalidate();
            }
        }

        /// <summary>
        /// Turns the scroll value into a pixel offset and clamps it so the last row cannot rise
        /// above the bottom edge. With ItemHeight 40, 21 rows (iAllHeight 840) and a client height
        /// of 320, the lowest offset is -520; Value 15 gives -600, which is raised to -520.
        /// iAllHeight comes from the last paint.
        /// </summary>
        private void vscroll_ValueChanged(object sender, EventArgs e)
        {
            this.iStartY = -vscroll.Value * ItemHeight;
            if (this.iStartY < -this.iAllHeight + this.ClientRectangle.Height)
                this.iStartY = this.ClientRectangle.Height - this.iAllHeight;
            Invalidate();
        }
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Rows ItemHeight high from iStartY, the built-in list first and then the user's own,
            // drawn off screen and copied in one call.
            iSystemStartY = iStartY;
            // Custom rows need no separate start: laying out every row from iSystemStartY by
            // combined index puts them straight after the built-in rows.
            iCustomStartY = iSystemStartY + ImageSystem.Count * ItemHeight;
            iAllHeight = Count * ItemHeight;
            Bitmap bitmap = new Bitmap(this.ClientRectangle.Width, this.ClientRectangle.Height);
            Graphics g = Graphics.FromImage(bitmap);
            g.Clear(BackColor);
            for (int i = 0; i < Count; i++)
            {
                bool bSystem;
                ImageItem item = GetSelectedItem(i, out bSystem);
                // Bounds written here are what OnMouseDown tests taps against; rows scrolled out
                // of view still get Bounds above or below the client area. With iStartY -40 and
                // ItemHeight 40, row 0 is at y -40 and row 1 at y 0.
                item.Bounds = new Rectangle(0, iSystemStartY + i * ItemHeight, this.ClientRectangle.Width, ItemHeight);
                if (i == SelectedIndex)
                    g.FillRectangle(SystemBrushes.Highlight, item.Bounds);
                // The image is scaled into a square ItemHeight-4 wide with a 2-pixel margin, and
                // the text starts at x ItemHeight, centred vertically in the row.
                g.DrawImage(item.Image, item.Bounds.X + 2, item.Bounds.Y + 2, ItemHeight - 4, ItemHeight - 4);
                g.DrawString(item.Text, font, i == SelectedIndex ? SystemBrushes.HighlightText : SystemBrushes.ControlText,
                             item.Bounds.X + ItemHeight, item.Bounds.Y + (ItemHeight - font.Height) / 2);
            }
            e.Graphics.DrawImage(bitmap, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel);
            g.Dispose();
            bitmap.Dispose();
        }

        private int Count
        {
            get
            {
                return ImageSystem.Count + ImageCustom.Count;
            }
        }

        /// <summary>
        /// Maps a combined index to its list. With 21 built-in and 3 custom items, index 22 becomes
        /// ImageCustom[1] with bSystem false; an index of Count or more makes the ArrayList indexer
        /// throw.
        /// </summary>
        private ImageItem GetSelectedItem(int index, out bool bSystem)
        {
            if (index < ImageSystem.Count)
            {
                bSystem = true;
                return (ImageItem)ImageSystem[index];
            }
            else
            {
                index -= ImageSystem.Count;
                bSystem = false;
                return (ImageItem)ImageCustom[index];
            }
        }

        /// <summary>
        /// Works in unclamped row coordinates based on vscroll.Value. A fully visible row is left
        /// alone, and so is a partly visible one; only a row wholly outside the view is scrolled to
        /// the top. With ItemHeight 40, Height 100 and Value 0, row 2 (80 to 120) stays put, while
        /// row 3 (120 to 160) sets Value to 3.
        /// </summary>
        void MakeSelectedVisible()
        {
            int rowTop = SelectedIndex * ItemHeight;
            int rowBottom = (SelectedIndex + 1) * ItemHeight;
            int viewTop = vscroll.Value * ItemHeight;
            int viewBottom = viewTop + Height;
            if (rowTop >= viewTop && rowBottom <= viewBottom)
            {
                return;
            }
            if (rowBottom <= viewTop || rowTop >= viewBottom)
            {
                vscroll.Value = SelectedIndex;
            }
        }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // Before the portraits are loaded there is nothing to move to or report.
            if (Count == 0)
                return;
            // Up and Down stop at the first and last row instead of wrapping.
            switch (e.KeyCode)
            {
                case Keys.Down:
                    if (SelectedIndex < Count - 1) SelectedIndex++;
                    break;
                case Keys.Up:
                    if (SelectedIndex > 0) SelectedIndex--;
                    break;
            }

            bool bSystem;
            // This runs on every key, including keys other than Up and Down, so listeners hear
            // PortraitSelectChanged again even when the selection did not move.
            ImageItem item = GetSelectedItem(SelectedIndex, out bSystem);
            MakeSelectedVisible();
            if (PortraitSelectChanged != null)
                PortraitSelectChanged(item, null);

            // The delete control is enabled only for custom portraits; when DeleteButton is null,
            // DeleteItem is used instead, so one of the two must be assigned.
            if (DeleteButton != null)
                DeleteButton.Enabled = !bSystem;
            else
                DeleteItem.Enabled = !bSystem;


            Invalidate();
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {


            // Hit testing relies on each item's Bounds, set to its row by OnPaint. The built-in
            // list is checked first and the first match wins.
            foreach (ImageItem item in this.ImageSystem)
            {
                if (item.Bounds.Contains(e.X, e.Y))
                {
                    SelectedIndex = ImageSystem.IndexOf(item);
                    SelectImageItem = item;
                    if (PortraitSelectChanged != null) PortraitSelectChanged(item, null);
                    if (DeleteButton != null) DeleteButton.Enabled = false;
                    else DeleteItem.Enabled = false;
                    Invalidate();
                    return;
                }
            }
            foreach (ImageItem item in this.ImageCustom)
            {
                if (item.Bounds.Contains(e.X, e.Y))
                {
                    // IndexOf gives the position within the custom list, and adding
                    // ImageSystem.Count turns it into the combined index that painting uses.
                    SelectedIndex = ImageSystem.Count + ImageCustom.IndexOf(item);
                    SelectImageItem = item;
                    if (PortraitSelectChanged != null) PortraitSelectChanged(item, null);
                    if (DeleteButton != null) DeleteButton.Enabled = true;
                    else DeleteItem.Enabled = true;
                    Invalidate();
                    return;
                }
            }
        }

        /// <summary>
        /// The sender is the chosen ImageItem and the event args are null.
        /// </summary>
        public event EventHandler PortraitSelectChanged;
    }

    /// <summary>
    /// One portrait row: its picture, label and file path, with Bounds set by
    /// PortraitSelectNew.OnPaint for hit testing.
    /// </summary>
    public class ImageItem
    {
        public Image Image;
        public string Text;
        public Rectangle Bounds;
        public bool Type;//true为系统头像，false为自定义头像
        public string ImagePath;
    }
    public class TabControl : Control
    {
        private Contact iMyContact;
        public Contact IMyContact
        {
            get { return iMyContact; }
            set { iMyContact = value; Invalidate(); }
        }

        private bool bIsReconnecting;

        public bool IsReconnecting
        {
            get { return bIsReconnecting; }
            set { bIsReconnecting = value; Invalidate(); }
        }

        public bool AddingNewTabPage = true;
        /// <summary>
        /// Hidden child that holds keyboard focus. Its KeyDown feeds TabControl_KeyDown, and
        /// OnMouseDown and SetSelectTabPage both give it focus back.
        /// </summary>
        public KeyControl tbKeyDeal;

        /// <summary>
        /// Height of the header, the tab row plus the tip row; OnResize gives the pages what is
        /// left.
        /// </summary>
        protected internal int HeightSelf { get { return iTabPageHeight1 + iTabPageHeight2; } }

        /// <summary>
        /// A non-zero Count switches the unselected chatting tab to its highlight image, shows the
        /// new-message icon in the tip row and enables taps on it.
        /// </summary>
        public ArrayList NewMessageList;

        /// <summary>
        /// Horizontal tab offset that the key handler and SetSelectTabPage adjust and keep at zero
        /// or below.
        /// </summary>
        int iTabpageStartX = 0;
        int iTabpageStartY = 0;
        protected int iTabPageHeight1 = ToolsUtility.IsVGAScale(38);
        protected int iTabPageHeight2 = ToolsUtility.IsVGAScale(22);
        int iTabPageWidth = ToolsUtility.IsVGAScale(60);
        int iTabPageImageWidth = ToolsUtility.IsVGAScale(32);
        int iTabControlTipWidth = 0;
        int iTabControlTipSpace = ToolsUtility.IsVGAScale(6);
        int iTabPageShowCount = 0;
        int iTabControlEffectWidth = 0;
        internal int iSmallWidth = ToolsUtility.IsVGAScale(16);
        internal int iStatusWidth = ToolsUtility.IsVGAScale(10);
        internal int iStatusSpace = ToolsUtility.IsVGAScale(2);
        int iImageSpaceX = ToolsUtility.IsVGAScale(6);
        int iImageSpaceY = ToolsUtility.IsVGAScale(3);
        int iArrowSpace = ToolsUtility.IsVGAScale(1);

        private Rectangle leftRect;
        private Rectangle rightRect;

        private TabPageCollection _tabPages;

        /// <summary>
        /// When the collection is empty it is filled from the child controls, skipping the
        /// KeyControl by its full type name; once it has entries this getter returns it without
        /// scanning again.
        /// </summary>
        public TabPageCollection TabPages
        {
            get
            {
                // Select child controls that are TabPage instances.
                if (_tabPages.Count == 0)
                {
                    for (int n = 0; n < base.Controls.Count; n++)
                    {
                        if (base.Controls[n].GetType().ToString() != "TabControlEx.KeyControl")
                            _tabPages.Add(base.Controls[n] as TabPage);
                    }
                }
                return _tabPages;
            }

            set
            {
                // Add TabPages and set Parent.
                _tabPages = value;
                for (int n = 0; n < _tabPages.Count; n++)
                {
                    // Only set the child control as a parent if it does not already 
                    // exist in the TabPageCollection.
                    if (!base.Controls.Contains(_tabPages[n]))
                    {
                        _tabPages[n].Parent = this;
                    }
                }
            }
        }

        public int SelectedIndex = 0;
        public TabPage SelectedTabPage
        {
            get
            {
                // Returns null when there are no pages; otherwise SelectedIndex must be a valid
                // page index.
                if (TabPages.Count > 0)
                    return TabPages[SelectedIndex];
                else
                    return null;
            }
        }

        Font tipFont;
        public Font TipFont
        {
            get { return tipFont; }
            set { tipFont = value; }
        }

        public TabControl()
        {
            _tabPages = new TabPageCollection(this);
            // The key control is 10x10 at (-100, -100), outside the visible area but still a
            // focusable child.
            tbKeyDeal = new KeyControl();
            this.tbKeyDeal.Location = new Point(-100, -100);
            this.tbKeyDeal.Size = new Size(10, 10);
            this.tbKeyDeal.Parent = this;
            this.tbKeyDeal.KeyDown += new KeyEventHandler(TabControl_KeyDown);
            SelectedIndex = 0;
            NewMessageList = new ArrayList();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
            if (disposing)
            {
            }
        }

        /// <summary>
        /// Lays the tabs out left to right along the tab row, each iTabPageWidth wide: with a width
        /// of 60 they start at x 0, 60, 120 and so on. It runs on every paint and in
        /// SetSelectTabPage, so DestRect is up to date before it is read.
        /// </summary>
        protected virtual void DrawLayout()
        {
            MyRect r = new MyRect(this.ClientRectangle).TopRect(iTabPageHeight1);
            MyRect showRect = r.LeftRect(iTabPageWidth);
            foreach (TabPage tabpage in this.TabPages)
            {
                tabpage.DestRect = showRect;
                showRect = showRect.MoveRight(iTabPageWidth);
            }
        }
        /// <summary>
        /// Every TabPage child gets the full client width and the height below the header; with a
        /// 240x320 client and a header of 38 + 22, each page is 240x260.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            foreach (Control c in Controls)
            {
                if (c is TabPage)
                {
                    TabPage tp = (TabPage)c;
                    tp.Size = new Size(this.ClientSize.Width, this.ClientSize.Height - HeightSelf);
                }
            }
        }
        /// <summary>
        /// Like ChatTabControl, each paint fills the parent's client area. When MyGraphics.IsDebug
        /// is set, drawing goes straight to the screen Graphics without the off-screen bitmap.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {

            this.Location = new Point(0, 0);
            this.Size = this.Parent.ClientSize;

            DrawLayout();

            if (MyGraphics.IsDebug)
            {
                MyGraphics mg = MyGraphics.Attach(e.Graphics);
                OnPaintOffScreen(mg, e.ClipRectangle);
                mg.Dispose();
            }
            else
            {
                Bitmap bitmap = new Bitmap(this.ClientRectangle.Width, this.ClientRectangle.Height);
                Graphics gg = Graphics.FromImage(bitmap);
                MyGraphics g = MyGraphics.Attach(gg);
                OnPaintOffScreen(g, e.ClipRectangle);
                g.Dispose();

                e.Graphics.DrawImage(bitmap, e.ClipRectangle, e.ClipRectangle, GraphicsUnit.Pixel);
                gg.Dispose();
                bitmap.Dispose();
            }


        }
        /// <summary>
        /// The header is split into the tab row and the tip row, each with its own stretched
        /// background. Only the selected tab fills the tip row, through DrawContactStatus2, and a
        /// line marks the bottom edge of the tab row.
        /// </summary>
        protected virtual void OnPaintOffScreen(MyGraphics mg, Rectangle ClipRectangle)
        {
            MyRect con = new MyRect(this.ClientRectangle);
            MyRect headerRect = con.TopRect(iTabPageHeight1 + iTabPageHeight2);
            MyRect tabRow = headerRect.TopRect(iTabPageHeight1);

            MyRect tipRow = headerRect.BottomRect(iTabPageHeight2);


            Image tabBg = ToolsUtility.GetResourceImage("T_TabBg");
            Image tabTipBg = ToolsUtility.GetResourceImage("T_TabTipBg");

            mg.Clear(this.BackColor);


            mg.DrawImageStretch(tabBg, tabRow, false);
            mg.DrawImageStretch(tabTipBg, tipRow, false);
            for (int i = 0; i < TabPages.Count; i++)
            {
                TabPage td = TabPages[i];
                Image img = getTabPageImage(td, SelectedIndex == i);
                if (SelectedIndex == i)
                {
                    mg.DrawImage(img, td.DestRect, false);
                    DrawContactStatus2(mg, td, tipRow);
                }
                else
                {
                    // An unselected chatting tab swaps in the highlight image while messages are
                    // pending; all other unselected tabs use their normal image.
                    if (NewMessageList.Count > 0 && td.TabPageType== TabPageType.ChattingPage)
                    {
                        img =  ToolsUtility.GetResourceImage("T_chatlight");
                        mg.DrawImage(img, td.DestRect, false);
                    }
                    else
                        mg.DrawImage(img, td.DestRect, false);
                }
            }
            mg.Pen.Color = Color.FromArgb(157, 167, 175);
            mg.DrawLine(tabRow.BottomEdge);
        }

        /// <summary>
        /// Splits the tip row into three cells. The left is 2 wide, or iSmallWidth + 4 when a
        /// device or status icon exists (20 with an iSmallWidth of 16); the right is 0, or
        /// iSmallWidth + 4 when messages are pending. The tip text takes the centre.
        /// </summary>
        private void DrawContactStatus2(MyGraphics mg, TabPage tabpage, MyRect mr)
        {
            MyRect left, center, right;
            Image imgDevice = null;
            Image imgStatus = null;
            Image imgMessage = null;

            int LeftWidth = 2, RightWidth = 0;
            if (tabpage.contact != null)
            {
                imgDevice = ToolsUtility.GetMySelfDeviceImage(tabpage.contact);
                imgStatus = ToolsUtility.getStatusImage(tabpage.contact._statuType, tabpage.contact._friendsType);
            }
            if (NewMessageList.Count > 0)
            {
                imgMessage = ToolsUtility.GetResourceImage("T_NewMessage");
                RightWidth = this.iSmallWidth + 4;
            }
            if (imgDevice != null || imgStatus != null)
            {
                LeftWidth = this.iSmallWidth + 4;
            }
            mr.SplitHLeftRight(LeftWidth, RightWidth, out left, out center, out right);
            if (imgDevice != null)
                mg.DrawImage(imgDevice, left, true);
            if (imgStatus != null)
                mg.DrawImageAlign(imgStatus, left, AlignH.Right, AlignV.Bottom, true);
            if (imgMessage != null)
                mg.DrawImage(imgMessage, right, true);
            // Stored even when the right cell is zero wide, in which case it contains no point.
            // OnMouseDown reads this value for each visible page.
            tabpage.NewMessageRect = right;
            mg.SolidBrush.Color = Color.Black;
            center = center.ShrinkTop(3);
            if (tabpage.TipText != null && tabpage.TipText.Length > 0)
            {
                if (tabpage.TabPageType == TabPageType.NewsInfo)
                {
                    // News pages draw TipText together with TipText2; every other page type draws
                    // TipText alone.
                    mg.DrawDoubleStringFollow(tabpage.TipText, tabpage.TipText2, center);
                }
                else
                    mg.DrawStringSusoension(tabpage.TipText, center);
            }
            
            // Painting a page as selected clears its HaveNewMessage flag.
            tabpage.HaveNewMessage = false;
        }
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }



        /// <summary>
        /// Acts only on keys sent by tbKeyDeal, and expects at least one page. Right wraps from the
        /// last tab to the first, Left from the first to the last: with 4 tabs, Right at index 3
        /// gives 4, which wraps to 0. The offset is then adjusted and the page is selected.
        /// </summary>
        public void TabControl_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Right:
                    if (sender != tbKeyDeal)
                        return;
                    SelectedIndex++;
                    if (SelectedIndex >= TabPages.Count)
                        SelectedIndex = 0;
                    // The offset moves back one tab width when the new tab lies at or past
                    // iTabControlEffectWidth, returns to 0 when the first tab is chosen, and is
                    // never left above 0.
                    if (TabPages[SelectedIndex].DestRect.X >= iTabControlEffectWidth)
                        iTabpageStartX -= iTabPageWidth;
                    if (SelectedIndex == 0)
                        iTabpageStartX = 0;

                    if (iTabpageStartX > 0)
                        iTabpageStartX = 0;
                    SetSelectTabPage(TabPages[SelectedIndex]);
                    break;
                case Keys.Left:
                    if (sender != tbKeyDeal)
                        return;
                    SelectedIndex--;
                    if (SelectedIndex < 0)
                        SelectedIndex = TabPages.Count - 1;
                    if (TabPages[SelectedIndex].DestRect.X < 0)
                        iTabpageStartX += iTabPageWidth;

                    // Wrapping to the last tab sets the offset to iTabControlEffectWidth minus the
                    // width of all tabs; with 5 tabs 60 wide that is the effect width minus 300.
                    if (SelectedIndex == TabPages.Count - 1)
                        iTabpageStartX = iTabControlEffectWidth - TabPages.Count * iTabPageWidth;
                    if (SelectedIndex == 0)
                        iTabpageStartX = 0;

                    if (iTabpageStartX > 0)
                        iTabpageStartX = 0;
                    SetSelectTabPage(TabPages[SelectedIndex]);
                    break;
            }
        }
        /// <summary>
        /// Focus goes back to the key control so arrow keys keep working after a tap. Among visible
        /// pages the first tab-rectangle hit selects that page; otherwise, while messages are
        /// pending, a hit inside a page's NewMessageRect raises NewMessageClick with the latest
        /// message.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            tbKeyDeal.Focus();

            foreach (TabPage td in TabPages)
                if (td.IsVisible)
                {
                    if (td.DestRect.Contains(e.X, e.Y))
                    {
                        SetSelectTabPage(td);
                        return;
                    }
                    if (NewMessageList.Count > 0)
                        if (td.NewMessageRect.Contains(e.X, e.Y))
                        {
                            if (NewMessageClick != null)
                                NewMessageClick(NewMessageList[NewMessageList.Count - 1], null);
                            return;
                        }
                }
        }
        /// <summary>
        /// A page not in the collection only causes a refocus. For a page in it, the layout is
        /// refreshed, the index and offset are updated, and the page is brought in front of its
        /// sibling pages.
        /// </summary>
        public void SetSelectTabPage(TabPage tabX)
        {
            int oldIndex = SelectedIndex;
            if (TabPages.Contains(tabX))
            {
                DrawLayout();
                SelectedIndex = TabPages.IndexOf(tabX);
                if (tabX.DestRect.X < 0)
                {
                    // A tab to the left of the visible area moves the offset right by that
                    // distance, clamped at 0.
                    iTabpageStartX += -tabX.DestRect.X;
                    if (iTabpageStartX < 0)
                        iTabpageStartX = 0;
                }
                else if (tabX.DestRect.X >= iTabControlTipWidth + iTabControlEffectWidth && iTabControlEffectWidth > 0)
                    iTabpageStartX -= ((SelectedIndex - iTabPageShowCount + 1) * iTabPageWidth);
                tabX.BringToFront();
                if (TabPageChange != null)
                {
                    // TabPageChange fires only when the page differs from the last one reported,
                    // and preTabpage is only updated while a handler is attached.
                    if (preTabpage == null || preTabpage != tabX)
                        TabPageChange(tabX, null);                        
                    preTabpage = tabX;
                }
                // Only the header strip is repainted, since the page brought to the front draws
                // the area below it.
                Invalidate(new Rectangle(ClientRectangle.X,ClientRectangle.Y,ClientRectangle.Width,iTabPageHeight1+iTabPageHeight2));
            }
            tbKeyDeal.Focus();
        }

        private TabPage preTabpage = null;

        /// <summary>
        /// Maps the page type to a resource name and adds "_Selected" for the active tab; a
        /// selected ChattingPage, for example, loads "T_ChatList_Selected". Unknown types get a new
        /// 1x1 bitmap.
        /// </summary>
        private Image getTabPageImage(TabPage tp, bool bSelected)
        {
            string tag = string.Empty;
            switch (tp.TabPageType)
            {
                case TabPageType.ContactPage:
                    tag = "T_Contacts";
                    break;
                case TabPageType.PGGroup:
                    tag = "T_Groups";
                    break;
                case TabPageType.NewsInfo:
                    tag = "T_NewsInfo";
                    break;
                case TabPageType.ChattingPage:
                    tag = "T_ChatList";
                    break;
                case TabPageType.MessageHistory:
                    tag = "T_MessageHistory";
                    break;
                case TabPageType.PhoneHistory:
                    tag = "T_CallHistory";
                    break;
                default:
                    return new Bitmap(1, 1);
            }
            if (bSelected)
                tag += "_Selected";

            return ToolsUtility.GetResourceImage(tag);
        }
        /// <summary>
        /// TabPageChange's sender is the newly selected page; NewMessageClick's sender is the
        /// latest message string. Both pass null event args.
        /// </summary>
        public event EventHandler TabPageChange;
        public event EventHandler NewMessageClick;
    }
}
