namespace CaltaFen.Library.UIClient
{
    partial class TabControlExtend
    {
        /// <summary>
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为true；否则为false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 组件设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TabControlExtend));
            this.panel1 = new System.Windows.Forms.Panel();
            this.panelTabPages = new System.Windows.Forms.Panel();
            this.panelTabItem = new System.Windows.Forms.Panel();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.panelGroupButton = new System.Windows.Forms.Panel();
            this.btnLast = new System.Windows.Forms.Button();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.btnFirst = new System.Windows.Forms.Button();
            this.btnMiddle = new System.Windows.Forms.Button();
            this.panel1.SuspendLayout();
            this.panelTabItem.SuspendLayout();
            this.panelGroupButton.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panelTabPages);
            this.panel1.Controls.Add(this.panelTabItem);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(690, 271);
            this.panel1.TabIndex = 0;
            // 
            // panelTabPages
            // 
            this.panelTabPages.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panelTabPages.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelTabPages.Location = new System.Drawing.Point(0, 25);
            this.panelTabPages.Name = "panelTabPages";
            this.panelTabPages.Size = new System.Drawing.Size(690, 246);
            this.panelTabPages.TabIndex = 1;
            // 
            // panelTabItem
            // 
            this.panelTabItem.Controls.Add(this.tabControl1);
            this.panelTabItem.Controls.Add(this.panelGroupButton);
            this.panelTabItem.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelTabItem.Location = new System.Drawing.Point(0, 0);
            this.panelTabItem.Name = "panelTabItem";
            this.panelTabItem.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.panelTabItem.Size = new System.Drawing.Size(690, 25);
            this.panelTabItem.TabIndex = 0;
            // 
            // tabControl1
            // 
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.ItemSize = new System.Drawing.Size(60, 20);
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(613, 25);
            this.tabControl1.TabIndex = 1;
            this.tabControl1.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(tabControl1_Selecting);
            this.tabControl1.Selected += new System.Windows.Forms.TabControlEventHandler(tabControl1_Selected);
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);

            // 
            // panelGroupButton
            // 
            this.panelGroupButton.Controls.Add(this.btnLast);
            this.panelGroupButton.Controls.Add(this.btnFirst);
            this.panelGroupButton.Controls.Add(this.btnMiddle);
            this.panelGroupButton.Dock = System.Windows.Forms.DockStyle.Right;
            this.panelGroupButton.Location = new System.Drawing.Point(613, 0);
            this.panelGroupButton.Margin = new System.Windows.Forms.Padding(0);
            this.panelGroupButton.Name = "panelGroupButton";
            this.panelGroupButton.Size = new System.Drawing.Size(77, 25);
            this.panelGroupButton.TabIndex = 1;
            // 
            // btnLast
            // 
            this.btnLast.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnLast.ImageIndex = 1;
            this.btnLast.ImageList = this.imageList1;
            this.btnLast.Location = new System.Drawing.Point(50, 0);
            this.btnLast.Margin = new System.Windows.Forms.Padding(0);
            this.btnLast.Name = "btnLast";
            this.btnLast.Size = new System.Drawing.Size(25, 25);
            this.btnLast.TabIndex = 2;
            this.btnLast.UseVisualStyleBackColor = true;
            this.btnLast.Click += new System.EventHandler(this.btnLast_Click_1);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));

            this.imageList1.TransparentColor = System.Drawing.Color.Magenta;
            this.imageList1.Images.SetKeyName(0, "1.bmp");
            this.imageList1.Images.SetKeyName(1, "2.bmp");
            this.imageList1.Images.SetKeyName(2, "3.bmp");
            // 
            // btnFirst
            // 
            this.btnFirst.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFirst.ImageIndex = 0;
            this.btnFirst.ImageList = this.imageList1;
            this.btnFirst.Location = new System.Drawing.Point(2, 0);
            this.btnFirst.Margin = new System.Windows.Forms.Padding(0);
            this.btnFirst.Name = "btnFirst";
            this.btnFirst.Size = new System.Drawing.Size(25, 25);
            this.btnFirst.TabIndex = 0;
            this.btnFirst.Tag = "";
            this.btnFirst.UseVisualStyleBackColor = true;
            this.btnFirst.Click += new System.EventHandler(this.btnFirst_Click_1);
            // 
            // btnMiddle
            // 
            this.btnMiddle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMiddle.ImageIndex = 2;
            this.btnMiddle.ImageList = this.imageList1;
            this.btnMiddle.Location = new System.Drawing.Point(26, 0);
            this.btnMiddle.Margin = new System.Windows.Forms.Padding(0);
            this.btnMiddle.Name = "btnMiddle";
            this.btnMiddle.Size = new System.Drawing.Size(25, 25);
            this.btnMiddle.TabIndex = 1;
            this.btnMiddle.UseVisualStyleBackColor = true;
            this.btnMiddle.Click += new System.EventHandler(this.btnMiddle_Click);
            // 
            // TabControlExtend
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "TabControlExtend";
            this.Size = new System.Drawing.Size(690, 271);
            this.panel1.ResumeLayout(false);
            this.panelTabItem.ResumeLayout(false);
            this.panelGroupButton.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panelTabPages;
        private System.Windows.Forms.Panel panelTabItem;
        private System.Windows.Forms.Panel panelGroupButton;
        private System.Windows.Forms.Button btnLast;
        private System.Windows.Forms.Button btnMiddle;
        private System.Windows.Forms.Button btnFirst;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.ImageList imageList1;
    }
}
