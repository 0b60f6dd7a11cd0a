/*
 * Wraps a WebBrowserEx in a control that starts it with a centred link page and keeps it one pixel
 * inside its own bounds. The control draws a blue frame around the browser when bGetFocus is set.
 * Gaining focus sets the parent tab's tip text and passes focus on to the browser.
 */
using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using TabControlEx;
using Imps.Client.Mobile.Utility.StringTable;

namespace TabControlEx{
	/// <summary>
	/// Summary description for WebContainer.
	/// </summary>
	public class WebContainer:Control
	{
		public WebBrowserEx MobileBrowser;		
        public bool bGetFocus = false;
		public WebContainer()
		{				
			MobileBrowser = new WebBrowserEx();
			MobileBrowser.Parent = this;
			MobileBrowser.Location = new Point(1,1);
			MobileBrowser.SetEnabledScript();

			StringBuilder strTemp = new StringBuilder();
            strTemp.Append("<table border='0' cellpadding='0' cellspacing='0' width = '100%' height = '100%'>");
            strTemp.Append("<tr>");
            strTemp.Append("<td align='center' valign='middle'>");
            strTemp.Append("<a href='http://wap.monternet.com'>移动梦网</a>");
            strTemp.Append("</td>");
            strTemp.Append("</tr>");
            strTemp.Append("</table>");
			MobileBrowser.AddText(strTemp.ToString());
			MobileBrowser.EnableContextMenu = true;
		}

		protected override void OnGotFocus(EventArgs e)
		{
			// The parent is expected to be a TabPage; any other parent leaves tp null, and the
			// next line then throws.
			TabPage tp = this.Parent as TabPage;
			tp.TipText = StringTable.Control.TabcontolEx.WapPortal;
			this.MobileBrowser.SetWebFocus();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			this.Size = this.Parent.Size;
			// The browser sits at (1,1) and is 2 pixels smaller, leaving a 1-pixel frame; a 240 by
			// 300 client area gives a 238 by 298 browser.
			this.MobileBrowser.Size = new Size(this.ClientSize.Width-2,this.ClientSize.Height-2);
			if(bGetFocus)
			{
				Pen pen = new Pen(Color.Blue);
				e.Graphics.DrawRectangle(pen, new Rectangle(0,0,ClientSize.Width-1,ClientSize.Height-1));
				pen.Dispose(); 
				pen = null;
			}
            else
                e.Graphics.Clear(this.BackColor);
			
		}
		/// <summary>
		/// Left empty so the default background erase is skipped; OnPaint either draws the frame or
		/// clears to BackColor.
		/// </summary>
		protected override void OnPaintBackground(
            PaintEventArgs e)
		{
		}
	}
}
