namespace CaltaFen.Library.UIClient
{
    partial class SpeedTabControl
    {
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        System.Windows.Forms.Panel panelTabItem;
        System.Windows.Forms.Panel panelGroupButton;
        System.Windows.Forms.TabControl tabControl1;
        System.Windows.Forms.ToolStrip toolStrip1;
        System.Windows.Forms.ToolStripButton tsbLast;
        System.Windows.Forms.ToolStripButton tsbNext;
        System.Windows.Forms.ToolStripButton tsbSel;
        System.Windows.Forms.ToolStripButton tsbPre;
        System.Windows.Forms.ToolStripButton tsbFirst;
        System.Windows.Forms.Timer timer1;
        /// <summary> 
        /// 清理所有正在使用的資源。
        /// </summary>
        /// <param name="disposing">如果應該處置 Managed 資源則為 true，否則為 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 組件設計器產生的程式碼

        /// <summary> 
        /// 此為設計工具支援所必須的方法 - 請勿使用程式碼編輯器
        /// 修改這個方法的內容。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SpeedTabControl));
            panelTabItem = new System.Windows.Forms.Panel();
            panelGroupButton = new System.Windows.Forms.Panel();
            toolStrip1 = new System.Windows.Forms.ToolStrip();
            tsbLast = new System.Windows.Forms.ToolStripButton();
            tsbNext = new System.Windows.Forms.ToolStripButton();
            tsbSel = new System.Windows.Forms.ToolStripButton();
            tsbPre = new System.Windows.Forms.ToolStripButton();
            tsbFirst = new System.Windows.Forms.ToolStripButton();
            tabControl1 = new System.Windows.Forms.TabControl();
            timer1 = new System.Windows.Forms.Timer();
            panelTabItem.SuspendLayout();
            panelGroupButton.SuspendLayout();
            toolStrip1.SuspendLayout();
            SuspendLayout();
            // 
            // panelTabItem
            // 
            panelTabItem.Controls.Add(panelGroupButton);
            panelTabItem.Controls.Add(tabControl1);
            panelTabItem.Dock = System.Windows.Forms.DockStyle.Top;
            panelTabItem.Location = new System.Drawing.Point(0, 0);
            panelTabItem.Name = "panelTabItem";
            panelTabItem.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            panelTabItem.Size = new System.Drawing.Size(690, 25);
            panelTabItem.TabIndex = 0;
            // 
            // panelGroupButton
            // 
            panelGroupButton.Controls.Add(toolStrip1);
            panelGroupButton.Dock = System.Windows.Forms.DockStyle.Right;
            panelGroupButton.Location = new System.Drawing.Point(569, 0);
            panelGroupButton.Margin = new System.Windows.Forms.Padding(0);
            panelGroupButton.Name = "panelGroupButton";
            panelGroupButton.Size = new System.Drawing.Size(121, 25);
            panelGroupButton.TabIndex = 1;
            // 
            // toolStrip1
            // 
            toolStrip1.AutoSize = false;
            toolStrip1.BackgroundImage = (System.Drawing.Image)resources.GetObject("toolStrip1.BackgroundImage");
            toolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { tsbLast, tsbNext, tsbSel, tsbPre, tsbFirst });
            toolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow;
            toolStrip1.Location = new System.Drawing.Point(0, 2);
            toolStrip1.Name = "toolStrip1";
            toolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
            toolStrip1.ShowItemToolTips = false;
            toolStrip1.Size = new System.Drawing.Size(119, 22);
            toolStrip1.TabIndex = 1;
            toolStrip1.Text = "toolStrip1";
            // 
            // tsbLast
            // 
            tsbLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbLast.Image = (System.Drawing.Image)resources.GetObject("tsbLast.Image");
            tsbLast.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            tsbLast.ImageTransparentColor = System.Drawing.Color.Magenta;
            tsbLast.Name = "tsbLast";
            tsbLast.Size = new System.Drawing.Size(23, 19);
            tsbLast.Text = "toolStripButton4";
            // 
            // tsbNext
            // 
            tsbNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbNext.Image = (System.Drawing.Image)resources.GetObject("tsbNext.Image");
            tsbNext.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            tsbNext.ImageTransparentColor = System.Drawing.Color.Magenta;
            tsbNext.Name = "tsbNext";
            tsbNext.Size = new System.Drawing.Size(23, 19);
            tsbNext.Text = "toolStripButton3";
            // 
            // tsbSel
            // 
            tsbSel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbSel.Image = (System.Drawing.Image)resources.GetObject("tsbSel.Image");
            tsbSel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            tsbSel.ImageTransparentColor = System.Drawing.Color.Magenta;
            tsbSel.Name = "tsbSel";
            tsbSel.Size = new System.Drawing.Size(23, 19);
            tsbSel.Text = "toolStripButton5";
            // 
            // tsbPre
            // 
            tsbPre.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbPre.Image = (System.Drawing.Image)resources.GetObject("tsbPre.Image");
            tsbPre.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            tsbPre.ImageTransparentColor = System.Drawing.Color.Magenta;
            tsbPre.Name = "tsbPre";
            tsbPre.Size = new System.Drawing.Size(23, 19);
            tsbPre.Text = "toolStripButton2";
            // 
            // tsbFirst
            // 
            tsbFirst.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            tsbFirst.Image = (System.Drawing.Image)resources.GetObject("tsbFirst.Image");
            tsbFirst.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            tsbFirst.ImageTransparentColor = System.Drawing.Color.Magenta;
            tsbFirst.Name = "tsbFirst";
            tsbFirst.Size = new System.Drawing.Size(23, 19);
            tsbFirst.Text = "toolStripButton1";
            // 
            // tabControl1
            // 
            tabControl1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right));
            tabControl1.ItemSize = new System.Drawing.Size(60, 20);
            tabControl1.Location = new System.Drawing.Point(0, 0);
            tabControl1.Name = "tabControl1";
            tabControl1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            tabControl1.SelectedIndex = 0;
            tabControl1.Size = new System.Drawing.Size(690, 25);
            tabControl1.TabIndex = 1;
            // 
            // timer1
            // 
            timer1.Interval = 200;
            timer1.Tick += new System.EventHandler(timer1_Tick);
            // 
            // TabControlRo
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(panelTabItem);
            Name = "TabControlRo";
            Size = new System.Drawing.Size(690, 26);
            panelTabItem.ResumeLayout(false);
            panelGroupButton.ResumeLayout(false);
            toolStrip1.ResumeLayout(false);
            toolStrip1.PerformLayout();
            ResumeLayout(false);
        }

        #endregion
    }
}
