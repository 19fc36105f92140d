/*
 * A WinForms UserControl with no child controls of its own; it only sets font-based auto-scaling
 * and owns a component container that Dispose releases when disposing.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace MiriNia
{
    public class InfCoomboBox : UserControl
    {
        private System.ComponentModel.IContainer components;

        public InfCoomboBox()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        }

    }
}
