/*
 * Collects wall dimension options in a small dialog and hands them to a listener through the onSet
 * event. The constructor replaces the designer captions with localized text and hooks the
 * title-bar help button. The Create button's click handler checks the two number boxes, closes the
 * form, pumps pending messages and only then raises onSet. Handlers read the options from the
 * public checkbox and text box properties. ReferenceTempArray bundles a line, a reference on it
 * and a measured extent.
 */
using Autodesk.Revit.DB;
using System;
using System.Drawing;
using System.Text;
using System.Threading;
using System.Windows.Forms;

namespace Dimension
{
    /// <summary>
    /// Holds a curve, a reference on it and a measured extent together.
    /// </summary>
    class ReferenceTempArray
    {
        public Line line;
        public Reference reference;
        public double max;
    }

	/// <summary>
	/// Dialog that collects the wall dimension options and raises onSet once both numbers are
	/// accepted.
	/// </summary>
	public class Setup : System.Windows.Forms.Form
	{
        /// <summary>
        /// Raised only after valid input, and after the dialog has closed. The sender is this form,
        /// so handlers read the options from its public controls.
        /// </summary>
        public event EventHandler onSet;
		private System.ComponentModel.IContainer components = null;
		private TextBox _txtVzdalenost;

		/// <summary>
		/// The setters replace only the backing field; the control already placed in Controls stays
		/// on the form, so the dialog keeps showing and editing the old control.
		/// </summary>
		public TextBox txtMezera
		{
			get { return _txtMezera; }
			set { _txtMezera = value; }
		}

		public TextBox txtVzdalenost
		{
			get { return _txtVzdalenost; }
			set { _txtVzdalenost = value; }
		}
		private Label label1;
		private Button _btnSet;
		private Label label2;
		private Label label3;
		private Label label4;
		private CheckBox _cbHrany;
		private CheckBox _cbOtvory;
		private CheckBox _cbZdi;

		public CheckBox cbZdi
		{
			get { return _cbZdi; }
			set { _cbZdi = value; }
		}

		public CheckBox cbOtvory
		{
			get { return _cbOtvory; }
			set { _cbOtvory = value; }
		}

		public CheckBox cbHrany
		{
			get { return _cbHrany; }
			set { _cbHrany = value; }
		}
		private Label label5;
		private TextBox _txtMezera;

		public CheckBox cbOdsazeni
		{
			get { return _cbOdsazeni; }
			set { _cbOdsazeni = value; }
		}
		private CheckBox _cbOdsazeni;
		private Label lblError;
		private Label label6;
		private Label label7;

		public Setup()
		{
			InitializeComponent();
			// The error label stays hidden until a click on the Create button fails validation.
			lblError.Visible = false;
            #region Localization
            // Replaces the designer's default captions with text for the current culture.
            this.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi DialogHeadline", WelneVia.Application.currentCulture);
            label6.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Setup1", WelneVia.Application.currentCulture);
            _btnSet.Text = WelneVia.Application.LocalizationManager.GetString("Legenda podlahy form5", WelneVia.Application.currentCulture);
            label1.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Celková kóta", WelneVia.Application.currentCulture);
            label2.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Otvory", WelneVia.Application.currentCulture);
            label3.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Připojené zdi", WelneVia.Application.currentCulture);
            label5.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Mezera", WelneVia.Application.currentCulture);
            label4.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Odsazení ode zdi", WelneVia.Application.currentCulture);
            label7.Text = WelneVia.Application.LocalizationManager.GetString("Koty zdi Použít odsazení", WelneVia.Application.currentCulture);
            lblError.Text = WelneVia.Application.LocalizationManager.GetString("Error Number ZERO", WelneVia.Application.currentCulture);
            #endregion
            // With HelpButton set and the minimize and maximize boxes off, WinForms shows the "?"
            // caption button that raises this event.
            HelpButtonClicked += Setup_HelpButtonClicked;
		}
        private void Setup_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Opens the help address with the "#DimensionWall" anchor appended, through the
            // shell's default handler.
            System.Diagnostics.Process.Start(WelneVia.Application.HelpURL + "#DimensionWall");
        }

		/// <summary>
		/// Accepts only when both text boxes parse as numbers greater than zero. A parse failure
		/// and a value of zero or less both leave the dialog open with lblError shown.
		/// </summary>
		private void _btnSet_Click(object sender, EventArgs e)
		{
			// For example, the defaults "600" and "1000" pass, "0" parses but fails the check, and
			// "abc" throws and lands in the catch.
			bool isValid = true;
			try
			{
				// double.Parse uses the current culture, so whether "0,5" or "0.5" parses depends
				// on the user's settings.
				if (double.Parse(txtMezera.Text) <= 0)
				{
					isValid = false;
				}
				if (double.Parse(txtVzdalenost.Text) <= 0)
				{
					isValid = false;
				}
			}
			catch
			{
				// A parse failure skips the second check, because control jumps straight to this
				// block.
				lblError.Visible = true;
				isValid = false;
			}
			if (isValid)
			{
				lblError.Visible = false;
				// Closes the dialog and lets pending window messages run before the event fires.
				// This way the handler's work starts after the form is gone.
				Close();
				System.Windows.Forms.Application.DoEvents();
				Thread.Sleep(1);
				// The event arguments are null, so handlers must take everything they need from
				// the sender.
				if (onSet != null) onSet(this, null);
			}
			else
			{
				lblError.Visible = true;
			}
		 }

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Sets the default texts, the checked states and the icon taken from the form's resources;
		/// the constructor overwrites the captions afterwards.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Setup));
			this._txtVzdalenost = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this._btnSet = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this._cbHrany = new System.Windows.Forms.CheckBox();
			this._cbOtvory = new System.Windows.Forms.CheckBox();
			this._cbZdi = new System.Windows.Forms.CheckBox();
			this.label5 = new System.Windows.Forms.Label();
			this._txtMezera = new System.Windows.Forms.TextBox();
			this._cbOdsazeni = new System.Windows.Forms.CheckBox();
			this.lblError = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// _txtVzdalenost
			// 
			this._txtVzdalenost.Location = new System.Drawing.Point(114, 115);
			this._txtVzdalenost.Name = "_txtVzdalenost";
			this._txtVzdalenost.Size = new System.Drawing.Size(44, 20);
			this._txtVzdalenost.TabIndex = 0;
			this._txtVzdalenost.Text = "1000";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(12, 29);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(73, 13);
			this.label1.TabIndex = 1;
			this.label1.Text = "Celková kóta:";
			// 
			// _btnSet
			// 
			this._btnSet.Location = new System.Drawing.Point(15, 166);
			this._btnSet.Name = "_btnSet";
			this._btnSet.Size = new System.Drawing.Size(53, 23);
			this._btnSet.TabIndex = 2;
			this._btnSet.Text = "Vytvořit";
			this._btnSet.UseVisualStyleBackColor = true;
			this._btnSet.Click += new System.EventHandler(this._btnSet_Click);
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(12, 49);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(41, 13);
			this.label2.TabIndex = 3;
			this.label2.Text = "Otvory:";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(12, 69);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(71, 13);
			this.label3.TabIndex = 4;
			this.label3.Text = "Připojené zdi:";
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(12, 118);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(93, 13);
			this.label4.TabIndex = 5;
			this.label4.Text = "Odsazení ode zdi:";
			// 
			// _cbHrany
			// 
			this._cbHrany.AutoSize = true;
			this._cbHrany.Checked = true;
			this._cbHrany.CheckState = System.Windows.Forms.CheckState.Checked;
			this._cbHrany.Location = new System.Drawing.Point(114, 29);
			this._cbHrany.Name = "_cbHrany";
			this._cbHrany.Size = new System.Drawing.Size(15, 14);
			this._cbHrany.TabIndex = 6;
			this._cbHrany.UseVisualStyleBackColor = true;
			// 
			// _cbOtvory
			// 
			this._cbOtvory.AutoSize = true;
			this._cbOtvory.Checked = true;
			this._cbOtvory.CheckState = System.Windows.Forms.CheckState.Checked;
			this._cbOtvory.Location = new System.Drawing.Point(114, 49);
			this._cbOtvory.Name = "_cbOtvory";
			this._cbOtvory.Size = new System.Drawing.Size(15, 14);
			this._cbOtvory.TabIndex = 7;
			this._cbOtvory.UseVisualStyleBackColor = true;
			// 
			// _cbZdi
			// 
			this._cbZdi.AutoSize = true;
			this._cbZdi.Checked = true;
			this._cbZdi.CheckState = System.Windows.Forms.CheckState.Checked;
			this._cbZdi.Location = new System.Drawing.Point(114, 69);
			this._cbZdi.Name = "_cbZdi";
			this._cbZdi.Size = new System.Drawing.Size(15, 14);
			this._cbZdi.TabIndex = 8;
			this._cbZdi.UseVisualStyleBackColor = true;
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(12, 92);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(45, 13);
			this.label5.TabIndex = 9;
			this.label5.Text = "Mezera:";
			// 
			// _txtMezera
			// 
			this._txtMezera.Location = new System.Drawing.Point(114, 89);
			this._txtMezera.Name = "_txtMezera";
			this._txtMezera.Size = new System.Drawing.Size(44, 20);
			this._txtMezera.TabIndex = 10;
			this._txtMezera.Text = "600";
			// 
			// _cbOdsazeni
			// 
			this._cbOdsazeni.AutoSize = true;
			this._cbOdsazeni.Checked = true;
			this._cbOdsazeni.CheckState = System.Windows.Forms.CheckState.Checked;
			this._cbOdsazeni.Location = new System.Drawing.Point(114, 141);
			this._cbOdsazeni.Name = "_cbOdsazeni";
			this._cbOdsazeni.Size = new System.Drawing.Size(15, 14);
			this._cbOdsazeni.TabIndex = 11;
			this._cbOdsazeni.UseVisualStyleBackColor = true;
			// 
			// lblError
			// 
			this.lblError.AutoSize = true;
			this.lblError.ForeColor = System.Drawing.Color.Red;
			this.lblError.Location = new System.Drawing.Point(12, 199);
			this.lblError.Name = "lblError";
			this.lblError.Size = new System.Drawing.Size(104, 13);
			this.lblError.TabIndex = 12;
			this.lblError.Text = "Zadejte prosím číslo";
			this.lblError.Visible = false;
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(12, 9);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(167, 13);
			this.label6.TabIndex = 13;
			this.label6.Text = "Vyberte kóty které chcete vytvořit";
			// 
			// label7
			// 
			this.label7.AutoSize = true;
			this.label7.Location = new System.Drawing.Point(12, 141);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(88, 13);
			this.label7.TabIndex = 14;
			this.label7.Text = "Použít odsazení:";
			// 
			// Setup
			// 
			this.AcceptButton = this._btnSet;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(208, 221);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.lblError);
			this.Controls.Add(this._cbOdsazeni);
			this.Controls.Add(this._txtMezera);
			this.Controls.Add(this.label5);
			this.Controls.Add(this._cbZdi);
			this.Controls.Add(this._cbOtvory);
			this.Controls.Add(this._cbHrany);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label2);
			this.Controls.Add(this._btnSet);
			this.Controls.Add(this.label1);
			this.Controls.Add(this._txtVzdalenost);
			this.HelpButton = true;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Setup";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Nastavení kóty";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
	}
}
