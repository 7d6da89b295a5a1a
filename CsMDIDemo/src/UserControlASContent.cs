/*
 * Content control for a dock/float panel whose two buttons move that panel between MDI-child and
 * dock/float modes by setting its CurrentType. The panel is supplied after construction through
 * SetMyDF; until then both buttons do nothing.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace MDIDemo
{
	/// <summary>
	/// Summary description for UserControlASContent.
	/// </summary>
	public class UserControlASContent : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// The panel hosting this control, or null until SetMyDF runs.
		/// </summary>
		private SOLVETOR.DockFloatNet.DockFloatControl m_DF;
		private System.Windows.Forms.Button swithToMDIButton;
		private System.Windows.Forms.Button switchToDFButton;
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.TextBox textBox2;
		private System.Windows.Forms.CheckBox checkBox1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public UserControlASContent()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.swithToMDIButton = new System.Windows.Forms.Button();
			this.switchToDFButton = new System.Windows.Forms.Button();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.textBox2 = new System.Windows.Forms.TextBox();
			this.checkBox1 = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// swithToMDIButton
			// 
			this.swithToMDIButton.Location = new System.Drawing.Point(40, 16);
			this.swithToMDIButton.Name = "swithToMDIButton";
			this.swithToMDIButton.Size = new System.Drawing.Size(80, 40);
			this.swithToMDIButton.TabIndex = 0;
			this.swithToMDIButton.Text = "Switch To MDI Child";
			this.swithToMDIButton.Click += new System.EventHandler(this.swithToMDIButton_Click);
			// 
			// switchToDFButton
			// 
			this.switchToDFButton.Location = new System.Drawing.Point(144, 16);
			this.switchToDFButton.Name = "switchToDFButton";
			this.switchToDFButton.Size = new System.Drawing.Size(80, 40);
			this.switchToDFButton.TabIndex = 1;
			this.switchToDFButton.Text = "Swtch To Dock/Float";
			this.switchToDFButton.Click += new System.EventHandler(this.switchToDFButton_Click);
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(176, 88);
			this.textBox1.Name = "textBox1";
			this.textBox1.Size = new System.Drawing.Size(56, 20);
			this.textBox1.TabIndex = 2;
			this.textBox1.Text = "textBox1";
			// 
			// textBox2
			// 
			this.textBox2.Location = new System.Drawing.Point(184, 144);
			this.textBox2.Name = "textBox2";
			this.textBox2.Size = new System.Drawing.Size(88, 20);
			this.textBox2.TabIndex = 3;
			this.textBox2.Text = "textBox2";
			// 
			// checkBox1
			// 
			this.checkBox1.Location = new System.Drawing.Point(184, 192);
			this.checkBox1.Name = "checkBox1";
			this.checkBox1.Size = new System.Drawing.Size(72, 32);
			this.checkBox1.TabIndex = 4;
			this.checkBox1.Text = "checkBox1";
			// 
			// UserControlASContent
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.checkBox1,
																		  this.textBox2,
																		  this.textBox1,
																		  this.switchToDFButton,
																		  this.swithToMDIButton});
			this.Name = "UserControlASContent";
			this.Size = new System.Drawing.Size(292, 273);
			this.Load += new System.EventHandler(this.FormASContent_Load);
			this.ResumeLayout(false);

		}
		#endregion

		private void FormASContent_Load(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// MainFrame first makes this control the panel's content, then passes the same panel here
		/// so the buttons can reach it.
		/// </summary>
		internal void SetMyDF( SOLVETOR.DockFloatNet.DockFloatControl df )
		{
			this.m_DF = df ;
		}

		private void swithToMDIButton_Click(object sender, System.EventArgs e)
		{
			// A click before SetMyDF has run is ignored rather than throwing.
			if( m_DF != null )
				m_DF.CurrentType = SOLVETOR.DockFloatNet.ControlType.MDIDockFloatControl;
		}

		private void switchToDFButton_Click(object sender, System.EventArgs e)
		{
			// Undoes the MDI switch above, returning the panel to dock/float mode.
			if( m_DF != null )
				m_DF.CurrentType = SOLVETOR.DockFloatNet.ControlType.DockFloatControl;
		}
	}
}
