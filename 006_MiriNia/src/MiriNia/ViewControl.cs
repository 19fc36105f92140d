/*
 * Windows Forms user control, exposed to COM, that hosts one WPF control in an ElementHost filling
 * its whole area; the view is passed in at construction, and HasType and GetChild let callers
 * inspect it.
 */
#region

using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Controls;
using System.Windows.Forms;

#endregion

namespace MiriNia
{
    [ComVisible(true)]
    public class ViewControl : System.Windows.Forms.UserControl
    {
        private IContainer components;
        private System.Windows.Forms.Integration.ElementHost elementHost1;

        public ViewControl(System.Windows.Controls.Control view)
        {
            InitializeComponent();
            // InitializeComponent must run first because it creates elementHost1, which receives
            // the view.
            this.elementHost1.Child = view;
        }

        public bool HasType<T>()
        {
            return this.elementHost1.Child is T;
        }

        public object GetChild()
        {
            return this.elementHost1.Child;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.elementHost1 = new System.Windows.Forms.Integration.ElementHost();
            this.SuspendLayout();
            // 
            // elementHost1
            // 
            this.elementHost1.Dock = DockStyle.Fill;
            this.elementHost1.Location = new System.Drawing.Point(0, 0);
            this.elementHost1.Name = "elementHost1";
            this.elementHost1.Size = new System.Drawing.Size(398, 677);
            this.elementHost1.TabIndex = 0;
            this.elementHost1.Text = "elementHost1";
            // 
            // ViewControl
            // 
            this.Controls.Add(this.elementHost1);
            this.Name = "InfGetControl";
            this.Size = new System.Drawing.Size(398, 677);
            this.ResumeLayout(false);
        }
    }
}
