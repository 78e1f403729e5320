/*
 * Shows a small window that reports the trial days left and checks a typed serial key. When
 * started with the writeregistry argument, it instead records the trial start in the registry and
 * shows no window. Both paths go through the static License class, and the form keeps no license
 * state of its own.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace PowUploadLicense
{
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label lblLicenseType;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.TextBox txtKey;
		private System.Windows.Forms.Button btnCheck;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public Form1()
		{	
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
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
            this.label1 = new System.Windows.Forms.Label();
            this.lblLicenseType = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtKey = new System.Windows.Forms.TextBox();
            this.btnCheck = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(200, 32);
            this.label1.TabIndex = 1;
            this.label1.Text = "Days remaining (if Trial license used!): ";
            // 
            // lblLicenseType
            // 
            this.lblLicenseType.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblLicenseType.Location = new System.Drawing.Point(208, 8);
            this.lblLicenseType.Name = "lblLicenseType";
            this.lblLicenseType.Size = new System.Drawing.Size(152, 24);
            this.lblLicenseType.TabIndex = 0;
            // 
            // label3
            // 
            this.label3.Location = new System.Drawing.Point(8, 64);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(96, 16);
            this.label3.TabIndex = 3;
            this.label3.Text = "Check Serial key:";
            // 
            // txtKey
            // 
            this.txtKey.Location = new System.Drawing.Point(112, 64);
            this.txtKey.Name = "txtKey";
            this.txtKey.Size = new System.Drawing.Size(240, 20);
            this.txtKey.TabIndex = 4;
            this.txtKey.Text = "";
            // 
            // btnCheck
            // 
            this.btnCheck.Location = new System.Drawing.Point(168, 96);
            this.btnCheck.Name = "btnCheck";
            this.btnCheck.Size = new System.Drawing.Size(112, 24);
            this.btnCheck.TabIndex = 5;
            this.btnCheck.Text = "Check Key!";
            this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
            // 
            // Form1
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(360, 273);
            this.Controls.Add(this.btnCheck);
            this.Controls.Add(this.txtKey);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblLicenseType);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "PowUpload 1.x License";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main(string[] args) 
		{
            // The argument is compared after ToLower, so WriteRegistry works as well; any other
            // first argument opens the window, just as no argument does.
            if (args.Length == 0) Application.Run(new Form1());
            else if (args[0].ToLower() == "writeregistry")
            {
                License.WriteToRegistry();
                // No message loop has been started on this path, so Main simply returns after the
                // registry write and no window is ever shown.
                Application.Exit();
            }
            else Application.Run(new Form1());
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{
			// Shows 0 both when the trial has run out and when the registry record is missing or
			// unreadable, since DaysRemaining folds both cases into 0.
			lblLicenseType.Text = License.DaysRemaining.ToString();
		}

		private void btnCheck_Click(object sender, System.EventArgs e)
		{
			// IsValidSerial also returns false for empty text, so an empty box reports a wrong
			// key.
			if (License.IsValidSerial(txtKey.Text)) MessageBox.Show("Key is correct.","Checking result",MessageBoxButtons.OK);
            else MessageBox.Show("Key is wrong!","Checking result",MessageBoxButtons.OK);
		}
	}
}
