/*
 * Paints a two-tab header for the history screen: a stretched background, arrows in 20-pixel
 * strips at each end, and a middle split into a left and a right label area. The highlight goes on
 * the left part when the first page is selected and on the right part for any other index. The
 * left label is a fixed string and the right label is the second page's TipText, so the control
 * needs at least two pages whenever it paints.
 */
using System.Drawing;
using Imps.Client.Mobile.Utility;
using fg;
namespace TabControlEx
{
    public class TabControlSpInfo : TabControl
    {
        Bitmap m_bmpleftarrow;
        Bitmap m_bmprightarrow;
        Bitmap m_bmpbg;
        Bitmap m_bmphighlightleft;
        Bitmap m_bmphighlightbg;
        Bitmap m_bmphighlightright;
        /// <summary>
        /// Uses the history header height; the bitmaps are loaded once and reused on every paint.
        /// </summary>
        public TabControlSpInfo()
        {
            this.iTabPageHeight1 = ToolsUtility.TabControlHeight_History;
            this.iTabPageHeight2 = 0;
            m_bmpleftarrow = (Bitmap)ToolsUtility.GetResourceImage("T_SP_LeftArrow");
            m_bmprightarrow = (Bitmap)ToolsUtility.GetResourceImage("T_SP_RightArrow");
            m_bmpbg = (Bitmap)ToolsUtility.GetResourceImage("T_SP_InfoBg");
            m_bmphighlightleft = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightLeft");
            m_bmphighlightbg = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightBg");
            m_bmphighlightright = (Bitmap)ToolsUtility.GetResourceImage("T_SP_HightLightRight");
        }

        protected override void DrawLayout()
        { }

        protected override void OnPaintOffScreen(MyGraphics mg, Rectangle ClipRectangle)
        {
            MyRect mrAll = new MyRect(this.ClientRectangle);
            mrAll = mrAll.TopRect(iTabPageHeight1);
            mg.DrawImageStretch(m_bmpbg, mrAll, false);
            MyRect mrLeftSide = mrAll.LeftRect(20);
            MyRect mrRightSide = mrAll.RightRect(20);
            MyRect mrContentAll = mrAll.ShrinkH(20);
            MyRect mrContentLeft, mrContentRight;
            mrContentAll.SplitH(out mrContentLeft, out mrContentRight);
            mg.DrawImageAlign(m_bmpleftarrow, mrLeftSide, AlignH.Center, AlignV.Center, true);
            mg.DrawImageAlign(m_bmprightarrow, mrRightSide, AlignH.Center, AlignV.Center, true);
            MyRect mrhighlight;
            if (this.SelectedIndex == 0)
                mrhighlight = mrContentLeft;
            else
                mrhighlight = mrContentRight;
            // The middle image is stretched first, then the end caps are aligned to its top
            // corners.
            mg.DrawImageStretch(m_bmphighlightbg, mrhighlight, false);
            mg.DrawImageAlign(m_bmphighlightleft, mrhighlight, AlignH.Left, AlignV.Top, true);
            mg.DrawImageAlign(m_bmphighlightright, mrhighlight, AlignH.Right, AlignV.Top, true);
            mg.SolidBrush.Color = System.Drawing.Color.Black;
            // Labels start 3 pixels below the top of each half and are centred horizontally.
            mg.DrawString("通话记录", mrContentLeft.ShrinkTop(3), AlignH.Center);
            mg.DrawString(TabPages[1].TipText, mrContentRight.ShrinkTop(3), AlignH.Center);
        }

    }
}
