/*
 * Captures a WinForms TabPage's text, name, tab index, enabled state and tag, with implicit
 * conversions both ways. Each conversion builds a new object from those five values only, so a
 * page rebuilt from a TabInfo has none of the original page's controls. The values are set only
 * through the constructor.
 */
using System.Windows.Forms;

namespace CaltaFen.Library.UIClient
{
    public class TabInfo
    {
        #region Function

        /// <summary>
        /// TabPage標題名與狀態暫存
        /// </summary>
        public TabInfo(string title, string name, int tabIndex, bool enable, object tag)
        {
            SetTabInfo(title, name, tabIndex, enable, tag);
        }

        private void SetTabInfo(string title, string name, int tabIndex, bool enable, object tag)
        {
            Title = title;
            Name = name;
            TabIndex = tabIndex;
            Enable = enable;
            Tag = tag;
        }

        #endregion

        #region Operator
        /// <summary>
        /// 轉型由TabPage回TabInfo
        /// </summary>
        /// <param name="tabPage"></param>
        public static implicit operator TabInfo(TabPage tabPage)
        {
            // The tabPage argument is dereferenced directly, so converting a null TabPage throws a
            // NullReferenceException.
            return new TabInfo(tabPage.Text, tabPage.Name, tabPage.TabIndex, tabPage.Enabled, tabPage.Tag);
        }


        /// <summary>
        /// 轉型由TabInfo回TabPage
        /// </summary>
        /// <param name="tabInfo"></param>
        public static implicit operator TabPage(TabInfo tabInfo)
        {
            // The result is a new TabPage, not the page the info came from.
            return new TabPage
            {
                Name = tabInfo.Name,
                Text = tabInfo.Title,
                Enabled = tabInfo.Enable,
                TabIndex = tabInfo.TabIndex,
                Tag = tabInfo.Tag,
            };
        }


        #endregion

        #region Public Member


        //TabPage 標題名稱
        public string Title
        {
            // The private setter means the value cannot change after construction.
            private set;
            get;
        }

        //TabPage 名稱
        public string Name
        {
            private set;
            get;
        }

        /// <summary>
        /// TabPage所在Tab位置
        /// </summary>
        public int TabIndex
        {
            private set;
            get;
        }

        /// <summary>
        /// TabPage能否使用
        /// </summary>
        public bool Enable
        {
            private set;
            get;
        }

        /// <summary>
        /// Tag is assigned by reference in both conversions, so both objects share the same tag
        /// instance.
        /// </summary>
        public object Tag
        {
            private set;
            get;
        }
        #endregion

    }
}
