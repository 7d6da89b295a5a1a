/*
 * A fixed-size dialog with a toolbar tab (a list and New, Rename, Delete and Reset buttons), two
 * more tabs and a Reset All button; none of the buttons has a click handler. The static m_bOpened
 * flag tells other code whether the dialog is open: Load sets it, and disposal clears it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	internal class CustomizeForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.ListBox listBox1;
		private System.Windows.Forms.Button ButtonNew;
		private System.Windows.Forms.Button ButtonRename;
		private System.Windows.Forms.Button ButtonDelete;
		private System.Windows.Forms.Button ButtonReset;
		private System.Windows.Forms.Button ButtonResetAll;
		
		private void InitializeComponent()
		{
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.tabPage3 = new System.Windows.Forms.TabPage();
            this.listBox1 = new System.Windows.Forms.ListBox();
            this.ButtonNew = new System.Windows.Forms.Button();
            this.ButtonRename = new System.Windows.Forms.Button();
            this.ButtonDelete = new System.Windows.Forms.Button();
            this.ButtonReset = new System.Windows.Forms.Button();
            this.ButtonResetAll = new System.Windows.Forms.Button();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Controls.Add(this.tabPage3);
            this.tabControl1.Location = new System.Drawing.Point(8, 8);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(296, 248);
            this.tabControl1.TabIndex = 0;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            // 
            // tabPage1
            // 
            this.tabPage1.Controls.Add(this.ButtonReset);
            this.tabPage1.Controls.Add(this.ButtonDelete);
            this.tabPage1.Controls.Add(this.ButtonRename);
            this.tabPage1.Controls.Add(this.ButtonNew);
            this.tabPage1.Controls.Add(this.listBox1);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Size = new System.Drawing.Size(288, 222);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "ToolBar";
            // 
            // tabPage2
            // 
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Size = new System.Drawing.Size(288, 222);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Command";
            // 
            // tabPage3
            // 
            this.tabPage3.Location = new System.Drawing.Point(4, 22);
            this.tabPage3.Name = "tabPage3";
            this.tabPage3.Size = new System.Drawing.Size(288, 222);
            this.tabPage3.TabIndex = 2;
            this.tabPage3.Text = "tabPage3";
            // 
            // listBox1
            // 
            this.listBox1.Location = new System.Drawing.Point(8, 16);
            this.listBox1.Name = "listBox1";
            this.listBox1.Size = new System.Drawing.Size(136, 199);
            this.listBox1.TabIndex = 0;
            // 
            // ButtonNew
            // 
            this.ButtonNew.Location = new System.Drawing.Point(184, 48);
            this.ButtonNew.Name = "ButtonNew";
            this.ButtonNew.Size = new System.Drawing.Size(72, 24);
            this.ButtonNew.TabIndex = 1;
            this.ButtonNew.Text = "New";
            // 
            // ButtonRename
            // 
            this.ButtonRename.Location = new System.Drawing.Point(184, 80);
            this.ButtonRename.Name = "ButtonRename";
            this.ButtonRename.Size = new System.Drawing.Size(72, 24);
            this.ButtonRename.TabIndex = 2;
            this.ButtonRename.Text = "Rename";
            // 
            // ButtonDelete
            // 
            this.ButtonDelete.Location = new System.Drawing.Point(184, 112);
            this.ButtonDelete.Name = "ButtonDelete";
            this.ButtonDelete.Size = new System.Drawing.Size(72, 24);
            this.ButtonDelete.TabIndex = 3;
            this.ButtonDelete.Text = "Delete";
            // 
            // ButtonReset
            // 
            this.ButtonReset.Location = new System.Drawing.Point(184, 144);
            this.ButtonReset.Name = "ButtonReset";
            this.ButtonReset.Size = new System.Drawing.Size(72, 24);
            this.ButtonReset.TabIndex = 4;
            this.ButtonReset.Text = "Reset";
            // 
            // ButtonResetAll
            // 
            this.ButtonResetAll.Location = new System.Drawing.Point(88, 272);
            this.ButtonResetAll.Name = "ButtonResetAll";
            this.ButtonResetAll.Size = new System.Drawing.Size(136, 24);
            this.ButtonResetAll.TabIndex = 1;
            this.ButtonResetAll.Text = "Reset All";
            // 
            // CustomizeForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(314, 303);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.ButtonResetAll,
                                                                          this.tabControl1});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CustomizeForm";
            this.ShowInTaskbar = false;
            this.Text = "Customize";
            this.Load += new System.EventHandler(this.CustomizeForm_Load);
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		/// <summary>
		/// Static, so it reflects one dialog at a time; opening a second dialog and disposing
		/// either one clears it.
		/// </summary>
		internal static bool m_bOpened=false;

		private System.ComponentModel.Container components = null;

		public CustomizeForm()
		{
			//
			// Required for Windows Form Designer support
			//

            InitializeComponent();
            this.MaximizeBox = false;
            this.MinimizeBox = false;
		}
        
        private void CustomizeForm_Load(object sender, System.EventArgs e)
        {
            m_bOpened=true;
        }

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if(disposing)
			{
                // Cleared only on explicit disposal, not by the finalizer path.
                m_bOpened=false;
			}
			base.Dispose( disposing );
		}
        private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
        {
        
        }

	}
}
