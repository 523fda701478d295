/*
 * Defines an empty Windows Forms window with an 800 by 450 client area titled "Main Form"; the
 * constructor lays it out through InitializeComponent, and Dispose releases its components
 * container.
 */
using Microsoft.Win32;
using System.Xml.Serialization;
using System.Windows.Forms;
using SmartLicenseReaderProgramArg.lib;

namespace SmartLicenseReaderProgramArg
{
    public class slrpa00000 : Form
    {
        private System.ComponentModel.IContainer components = null;

        public slrpa00000()
        {
            InitializeComponent();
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
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.Name = "slrpa00000";
            this.Text = "Main Form";
            this.ResumeLayout(false);
        }
    }
}
