using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TabControls.Tests
{
    /// <summary>
    /// Puts controls on a shown form, each in its own parent, and paints them as a program's
    /// message loop would; an exception raised inside a handler or a paint is thrown here.
    /// </summary>
    public sealed class Shown : IDisposable
    {
        static readonly List<Exception> errors = new List<Exception>();

        static Shown()
        {
            Application.ThreadException += (sender, e) => errors.Add(e.Exception);
        }

        public readonly Form Form = new Form { ClientSize = new Size(800, 600) };

        public Shown(params Control[] controls)
        {
            foreach (Control control in controls)
            {
                Panel parent = new Panel { Size = control is UserControl ? new Size(780, 300) : new Size(240, 320) };
                Form.Controls.Add(parent);
                parent.Controls.Add(control);
            }
            Form.Show();
            Pump();
        }

        /// <summary>Paints the whole form now, then handles what is queued.</summary>
        public void Pump()
        {
            Form.Refresh();
            Application.DoEvents();
            if (errors.Count > 0)
            {
                Exception first = errors[0];
                errors.Clear();
                throw new Exception("raised in the message loop", first);
            }
        }

        /// <summary>Calls the control's protected On... method, as Windows Forms does for input.</summary>
        public static void Raise(Control control, string method, EventArgs e)
        {
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(control, new object[] { e });
        }

        public void Dispose()
        {
            Form.Dispose();
        }
    }
}
