/*
 * Hosts the Windows CE HTML viewer inside a Windows Forms control through three nested native
 * windows: the control's own window, a MessageWindow adapter made its child, and the HTML view
 * window created as the adapter's child. Public members send DTM_ messages to the HTML view to
 * load text, navigate, zoom or toggle features. The adapter resizes the HTML view whenever it is
 * sized itself, and it forwards WM_NOTIFY notifications back to the control. There OnNotifyMessage
 * decodes them into the virtual OnTitle and OnBeforeNavigate hooks.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.WindowsCE.Forms;

namespace TabControlEx
{
	/// <summary>
	/// 用于显示HTML的COMMON控件
	/// </summary>
	public class WebBrowserEx : Control
	{
        /// <summary>
        /// Style bits given to the HTML view so it is created as a visible child of the adapter
        /// window.
        /// </summary>
        private const int WS_CHILD = 0x40000000;
        private const int WS_VISIBLE = 0x10000000;
        private const int WM_USER = 0x0400;
        /// <summary>
        /// Messages the HTML view understands are offsets from WM_USER and are always sent to
        /// htmlViewHwnd with SendMessage.
        /// </summary>
        private const int DTM_ADDTEXT = WM_USER + 101;
        private const int DTM_ADDTEXTW = WM_USER + 102;
        private const int DTM_ENDOFSOURCE = WM_USER + 104;
        private const int DTM_ENABLESHRINK = WM_USER + 107;
        private const int DTM_ENABLECONTEXTMENU = WM_USER + 110;
        private const int DTM_CLEAR = WM_USER + 113;
        private const int DTM_ENABLESCRIPTING = WM_USER + 115;
        private const int DTM_ZOOMLEVEL = WM_USER + 116;
        private const int DTM_LAYOUTWIDTH = WM_USER + 117;
        private const int DTM_LAYOUTHEIGHT = WM_USER + 118;
        private const int DTM_NAVIGATE = WM_USER + 120;
        private const int DTM_DOCUMENTDISPATCH = WM_USER + 123;
        /// <summary>
        /// These notification codes are compared against NmHdr.code inside WM_NOTIFY, not against a
        /// message id, so sharing values with the DTM_ messages does not clash.
        /// </summary>
        protected const int NM_HOTSPOT = WM_USER + 101;
        protected const int NM_INLINE_IMAGE = WM_USER + 102;
        protected const int NM_INLINE_SOUND = WM_USER + 103;
        protected const int NM_TITLE = WM_USER + 104;
        protected const int NM_META = WM_USER + 105;
        protected const int NM_BASE = WM_USER + 106;
        protected const int NM_CONTEXTMENU = WM_USER + 107;
        protected const int NM_INLINE_XML = WM_USER + 108;
        protected const int NM_BEFORENAVIGATE = WM_USER + 109;
        protected const int NM_DOCUMENTCOMPLETE = WM_USER + 110;
        protected const int NM_NAVIGATECOMPLETE = WM_USER + 111;
        protected const int NM_TITLECHANGE = WM_USER + 112;

        /// <summary>
        /// Prepares the native HTML viewer library so windows of its "DISPLAYCLASS" class can be
        /// created.
        /// </summary>
        [DllImport("htmlview.dll", EntryPoint = "InitHTMLControl")]
        private static extern bool InitHTMLControl(int hInst);
		
		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 

		static WebBrowserEx()
		{
			// A static constructor runs once, before the first instance is built, so
			// initialisation happens before any CreateWindowEx call for the HTML view.
			InitHTMLControl(0);
		}

		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
        private IntPtr HtmlCtrlHwnd = IntPtr.Zero;
		public WebBrowserEx()
		{

			// While this control holds the mouse capture, GetCapture returns its native window
			// handle, which is then kept in HtmlCtrlHwnd.
			Capture = true;//获取CE光标
			HtmlCtrlHwnd = GetCapture();//获取CE光标的句柄
            Capture = false;//取消CE光标
			
			// The adapter must be built after HtmlCtrlHwnd is set, because its constructor parents
			// itself to that handle through the Hwnd property.
			_msgWnd = new MsgAdapter(this);
			// The HTML view starts at zero size; it gets its real size when OnResize moves the
			// adapter and the adapter handles WM_SIZE.
			_msgWnd.Child = htmlViewHwnd = CreateWindowEx(0, "DISPLAYCLASS", "", WS_CHILD | WS_VISIBLE, 0, 0, 0, 0, _msgWnd.Hwnd, IntPtr.Zero, 0);
		}
		/// <summary>
		/// The handle captured in the constructor; the MsgAdapter constructor uses it as the parent
		/// window.
		/// </summary>
		private IntPtr Hwnd
		{
			get
			{
				return HtmlCtrlHwnd;
			}
		}


		private MsgAdapter _msgWnd;

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// The HTML view and the message window are native windows of their own.
				DestroyWindow(htmlViewHwnd);
				_msgWnd.Dispose();
			}
			base.Dispose(disposing);
		}


		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
        #region DLL Import
        [DllImport("coredll.dll", EntryPoint = "CreateWindowEx")]
        public static extern IntPtr CreateWindowEx(uint exStyle, string className, string windowName, uint style, int x, int y, int w, int h, IntPtr hWndParent, IntPtr hInstance, int param);
        [DllImport("coredll.dll", EntryPoint = "GetCapture")]
        public static extern IntPtr GetCapture();
        [DllImport("coredll.dll", EntryPoint = "DestroyWindow")]
        public static extern bool DestroyWindow(IntPtr hwnd);
        [DllImport("coredll.dll", EntryPoint = "SetWindowPos")]
        public static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);
        [DllImport("coredll.dll", EntryPoint = "MoveWindow")]
        public static extern bool MoveWindow(IntPtr hWnd, int X, int Y, int nWidth, int nHeight, bool bRepaint);
        [DllImport("coredll.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessage(IntPtr hWnd, uint Msg, uint wParam, uint lParam);
        [DllImport("coredll.dll", EntryPoint = "SendMessage")]
        private static extern int SendMessage(IntPtr hWnd, uint Msg, uint wParam, string lParam);
        [DllImport("coredll.dll", EntryPoint = "GetWindowLong")]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);
        [DllImport("coredll.dll", EntryPoint = "SetWindowLong")]
        private static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);
        [DllImport("coredll.dll", EntryPoint = "SetParent")]
        public static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);
        [DllImport("coredll.dll", EntryPoint = "GetWindow", SetLastError = true)]
        public static extern IntPtr GetWindow(IntPtr hWnd, int nCmd);
        [DllImport("coredll.dll", EntryPoint = "SetFocus", SetLastError = true)]
        public static extern bool SetFocus(IntPtr hWnd);
        #endregion

		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		internal struct NmHdr 
		{
			/// <summary>
			/// Field order follows the native NMHDR header that begins every notification, so
			/// PtrToStructure can read it straight from the lParam of WM_NOTIFY.
			/// </summary>
			internal IntPtr hwndFrom;
			internal uint idFrom;
			internal uint code;

			internal static NmHdr GetStruct(IntPtr p)
			{
				return (NmHdr)Marshal.PtrToStructure(p, typeof(NmHdr));
			}
		}

		internal struct HtmlViewMessage 
		{
			/// <summary>
			/// Because the header comes first, the same lParam can be reread as this larger struct
			/// once the notification code is known.
			/// </summary>
			internal NmHdr hdr;
			internal IntPtr szTarget;
			internal IntPtr szData;
            internal int dwCookieFlags;  //sniffed cookies to be send in header for this request.
			internal IntPtr szExInfo;

			internal  static HtmlViewMessage GetStruct(IntPtr p)
			{
				return (HtmlViewMessage)Marshal.PtrToStructure(p, typeof(HtmlViewMessage));
			}

			internal string target
			{
				get
				{
					// A null pointer gives a null string; otherwise the pointer is read as a
					// null-terminated UTF-16 string.
					return (szTarget != IntPtr.Zero) ? Marshal.PtrToStringUni(szTarget) : null;
				}
			}

			internal string data
			{
				get
				{
					return (szData != IntPtr.Zero) ? Marshal.PtrToStringUni(szData) : null;
				}
			}
			
			internal string exInfo
			{
				get
				{
					return (szExInfo != IntPtr.Zero) ? Marshal.PtrToStringUni(szExInfo) : null;
				}
			}

		}

		internal struct HtmlContextMessage 
		{
			/// <summary>
			/// Values that describe what was under the point in uTypeFlags.
			/// </summary>
			internal const int HTMLCONTEXT_BACKGROUND = 0;
            internal const int HTMLCONTEXT_LINK = 1;
            internal const int HTMLCONTEXT_IMAGE = 2;
			internal const int HTMLCONTEXT_IMAGENOTLOADED = 4;

			internal NmHdr hdr;
			internal Point pt;
			internal uint  uTypeFlags;
			internal IntPtr szLinkHREF;
			internal IntPtr szLinkName;
			internal int dwUnused1;
			internal int dwImageCookie;
			internal int dwUnused2;
			internal static HtmlContextMessage GetStruct(IntPtr p)
			{
				return (HtmlContextMessage)Marshal.PtrToStructure(p, typeof(HtmlContextMessage));
			}

			internal string linkHREF
			{
				get
				{
					return (szLinkHREF != IntPtr.Zero) ? Marshal.PtrToStringUni(szLinkHREF) : null;
				}
			}

			internal string linkName
			{
				get
				{
					return (szLinkName != IntPtr.Zero) ? Marshal.PtrToStringUni(szLinkName) : null;
				}
			}

		}
		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		private class MsgAdapter : MessageWindow
		{ // HTML控件包装类
			private const int WM_NOTIFY = 0x4E;
            private const int WM_MOVE = 0x0003;
            private const int WM_SIZE = 0x0005;
			private const int WM_PAINT = 0x000F;
			private const int WM_ERASEBKGND = 0x0014;
            private const int WM_WINDOWPOSCHANGED = 0x0047;
            private const int WS_CAPTION = 0x00C00000;//标题条WS_BORDER   WS_DLGFRAME的组合
            private const int WS_POPUP = unchecked((int)0x80000000);
            private const int GWL_STYLE = -16;
            private const int SWP_NOSIZE = 0x0001;
            private const int SWP_NOMOVE = 0x0002;
            private const int SWP_NOZORDER = 0x0004;
            private const int SWP_SHOWWINDOW = 0x0040;
            /// <summary>
            /// _ctrl receives the forwarded notifications; _child is the HTML view window that
            /// follows this window's size.
            /// </summary>
            private WebBrowserEx _ctrl;
			private IntPtr _child;

			internal IntPtr Child
			{
				set
				{
					_child = value;
				}
				get
				{
					return _child;
				}
			}

			
			//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
			internal MsgAdapter(WebBrowserEx ctrl) 
			{
				_ctrl = ctrl;
				int style = GetWindowLong(base.Hwnd, GWL_STYLE);
				// Clears the caption and popup bits and adds child and visible, so the message
				// window can sit inside the control as an ordinary child.
				SetWindowLong(base.Hwnd, GWL_STYLE, (style & (~(WS_CAPTION | WS_POPUP))) | WS_CHILD | WS_VISIBLE);
				SetParent(Hwnd, ctrl.Hwnd);
				// Applies the new style and shows the window; the flags keep its position, size
				// and Z order unchanged.
				SetWindowPos(Hwnd, IntPtr.Zero, 0, 0, 0, 0, SWP_NOSIZE | SWP_NOMOVE | SWP_NOZORDER | SWP_SHOWWINDOW);
			}
			
			//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
			protected override void WndProc(ref Message m)
			{
				switch (m.Msg) {
					case WM_NOTIFY:
						// The value from OnNotifyMessage becomes the reply the HTML view receives
						// for its notification.
						int res = _ctrl.OnNotifyMessage(ref m);
						m.Result = new IntPtr(res);
						break;
					case WM_SIZE:
						// lParam packs the new width in the low 16 bits and the height in the high
						// 16 bits; for example, 0x00F000A0 sizes the HTML view to 160 by 240.
						int size = m.LParam.ToInt32();
						WebBrowserEx.SetWindowPos(_child, IntPtr.Zero, 0, 0, size & 0xffff, (size >> 16) & 0xffff, SWP_NOZORDER);
						break;
				}
				// Every message, handled or not, still reaches the base MessageWindow.
				base.WndProc (ref m);
			}

		}

		private IntPtr htmlViewHwnd = IntPtr.Zero;
		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			// Stretches the adapter over the whole control; when its size changes it gets WM_SIZE
			// and resizes the HTML view in turn.
			MoveWindow(_msgWnd.Hwnd, 0, 0, base.Width, base.Height, true);
		}

		public int LayoutWidth
		{
			get
			{
				// The viewer's reply to the query message is returned unchanged.
				return SendMessage(htmlViewHwnd, DTM_LAYOUTWIDTH, 0, 0);
			}
		}

		public int LayoutHeight
		{
			get
			{
				return SendMessage(htmlViewHwnd, DTM_LAYOUTHEIGHT, 0, 0);
			}
		}

		public bool EnableContextMenu
		{
			set
			{
				// The flag is carried in lParam as 1 or 0.
				SendMessage(htmlViewHwnd, DTM_ENABLECONTEXTMENU, 0, value ? 1U : 0);		
			}
		}

		public bool EnableShrink
		{
			set
			{
				SendMessage(htmlViewHwnd, DTM_ENABLESHRINK, 0, value ? 1U : 0);
			}
		}

		public int ZoomLevel
		{
			set
			{
				// Values outside 0 to 4 are clamped to the nearest end; for example, 7 is sent as
				// 4 and -1 as 0.
				int newValue = value;
				if (newValue < 0) newValue = 0;
				else if (newValue > 4) newValue = 4;
				SendMessage(htmlViewHwnd, DTM_ZOOMLEVEL, 0, (uint)newValue);
			}
		}

		public void AddText(string txt)
		{
			// The string overload of SendMessage marshals txt as a wide-character pointer, which
			// matches the wide-text message.
			SendMessage(htmlViewHwnd, DTM_ADDTEXTW, 0, txt);
		}

		public void SetEnabledScript()
		{
			SendMessage(htmlViewHwnd, DTM_ENABLESCRIPTING, 0, 1);
		}

		public void Clear()
		{
			SendMessage(htmlViewHwnd, DTM_CLEAR, 0, 0);
		}

		public void EndOfSource()
		{
			// Tells the viewer that the text sent through AddText is complete.
			SendMessage(htmlViewHwnd, DTM_ENDOFSOURCE, 0, 0);
		}

		public void Navigate(string url) 
		{
			SendMessage(htmlViewHwnd, DTM_NAVIGATE, 0, url);
		}

		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		protected virtual int OnNotifyMessage(ref Message m)
		{
			// Only the header is read first, because the notification code decides which larger
			// struct the same pointer holds.
			NmHdr hdr = NmHdr.GetStruct(m.LParam);

			switch (hdr.code) {
				case NM_TITLE:
					HtmlViewMessage vmsg = HtmlViewMessage.GetStruct(m.LParam);
					OnTitle(vmsg.target);
					break;
				case NM_BEFORENAVIGATE:
					vmsg = HtmlViewMessage.GetStruct(m.LParam);
					// The target, data and extra-info strings may each be null when the viewer
					// passes no pointer.
					OnBeforeNavigate(vmsg.target, vmsg.data, vmsg.exInfo, vmsg.dwCookieFlags);
					break;
				case NM_CONTEXTMENU:
					HtmlContextMessage cmsg = HtmlContextMessage.GetStruct(m.LParam);
					string linkhref = cmsg.linkHREF;
					string linkname = cmsg.linkName;
					Point p = cmsg.pt;
					break;
				case NM_INLINE_XML:
					break;
			}
			// Every notification is answered with 0.
			return (0);
		}

		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		protected virtual void OnTitle(string title)
		{
		}

		/// <summary>
		/// Overridable hooks that OnNotifyMessage calls; both do nothing here.
		/// </summary>
		protected virtual void OnBeforeNavigate(string url, string postdata, string headers, int flags)
		{
		}

		//  * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
		public void SetWebFocus()
		{
			{
				// Command 5 is GW_CHILD, so focus goes to the first child window of the HTML view
				// rather than to the view itself.
				IntPtr wHWND =  GetWindow(htmlViewHwnd, 5);
				SetFocus(wHWND);
			}
		}
		// * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * * 
	}
}
