/*
 * A Windows Forms dialog that shows tracked time records in a grid, a total-time label, a field
 * for inactive minutes, a save button, an Excel button and a tracking checkbox. The dialog does no
 * work itself: the host fills the grid and labels through the public properties and listens to
 * onSaveTime, onViewExcel and onEnabled. Input is checked only on save, where anything that is not
 * a positive whole number is rejected. Demo mode disables time entry and the Excel button, and
 * Escape closes the form.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using Autodesk.Revit.UI;

namespace TimeCount
{
	
	public class TimeDetail : Form
	{
		private Label label1;
		private DataGridView _dgView;
		private Label _lblTotalTime;
		private Label label2;
		private TextBox _txtTime;
		private Button btnSave;
		private Label label3;
		private Button btnViewExcel;
		private Label label4;
		private CheckBox _cbEnabled;
		private DataGridViewTextBoxColumn Den;
		private DataGridViewTextBoxColumn Cas;
		private DataGridViewTextBoxColumn OperationPerformed;

		private System.ComponentModel.IContainer components = null;

		public TimeDetail()
		{
			this.KeyPress += new KeyPressEventHandler(TimeDetail_KeyPress);
			// The InitializeComponent() call is required for Windows Forms designer support.
			InitializeComponent();

			// This check runs after InitializeComponent because txtTime and btnViewExcel are null
			// before it.
			if (WelneVia.Application.isDemo)
			{
				txtTime.Enabled = false;
				this.Text += " - TRIAL";
                btnViewExcel.Enabled = false;
			}
			HelpButtonClicked += new System.ComponentModel.CancelEventHandler(TimeDetail_HelpButtonClicked);
		}

        private void TimeDetail_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Process.Start(WelneVia.Application.HelpURL + "#JobTrack");
        }

		/// <summary>
		/// KeyPreview is not set, so this fires only while the form itself has focus. Keys typed in
		/// the grid go to _dgView_KeyPress.
		/// </summary>
		private void TimeDetail_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == (char)Keys.Escape)
			{
				Close();
			}
		}
        #region getter
        public Label lbl1
        {
            get { return label1; }
            set { label1 = value; }
        }
        public Label lbl2
        {
            get { return label2; }
            set { label2 = value; }
        }
        public Label lbl3
        {
            get { return label3; }
            set { label3 = value; }
        }
        public Label lbl4
        {
            get { return label4; }
            set { label4 = value; }
        }

        public DataGridView dataGridView
        {
            get { return _dgView; }
            set { _dgView = value; }
        }

        public Label lblTotalTime
        {
            get { return _lblTotalTime; }
            set { _lblTotalTime = value; }
        }

        public CheckBox cbEnabled
        {
            get { return _cbEnabled; }
            set { _cbEnabled = value; }
        }

        public TextBox txtTime
        {
            get { return _txtTime; }
            set { _txtTime = value; }
        }

        public Button btSave
        {
            get { return btnSave; }
            set { btnSave = value; }
        }

        public Button btExpor
        {
            get { return btnViewExcel; }
            set { btnViewExcel = value; }
        }
        #endregion

        /// <summary>
        /// A failed parse leaves time at 0, so "abc", "1.5" and "" all show the warning, just like
        /// "-3". An input of "15" gives 15, which raises onSaveTime with this form as the sender,
        /// and the handler can read the field through txtTime.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            int time;
            int.TryParse(_txtTime.Text, out time);
            if (time <= 0)
            {
                TaskDialog td = new TaskDialog("Northwind Design - Job Time Tracker");
                td.TitleAutoPrefix = false;
                td.MainInstruction = "You XXX have enter wrong time.\nTime must be greater then 0 and must be whole number.";
                td.CommonButtons = TaskDialogCommonButtons.Ok;
                td.DefaultButton = TaskDialogResult.Ok;
                td.Show();
            }
            else
            {
                if (onSaveTime != null)
                    onSaveTime(this, null);
            }
        }

        public event EventHandler onSaveTime;
        public event EventHandler onViewExcel;
        public event EventHandler onEnabled;

        private void _dgView_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Escape)
            {
                Close();
            }

        }

        private void btnViewExcel_Click(object sender, EventArgs e)
        {
            if (onViewExcel != null)
                onViewExcel(this, null);
        }

        /// <summary>
        /// The sender here is the checkbox, not the form, so handlers must cast it to CheckBox to
        /// read Checked.
        /// </summary>
        private void _cbEnabled_CheckedChanged(object sender, EventArgs e)
        {
            if (onEnabled != null)
                onEnabled(_cbEnabled, null);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// When the grid gets a DataSource, the three columns bind to items by DataPropertyName:
        /// startTime, timeSpend and operationPerformed.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TimeDetail));
            this.label1 = new Label();
            this._dgView = new DataGridView();
            this.Den = new DataGridViewTextBoxColumn();
            this.Cas = new DataGridViewTextBoxColumn();
            this.OperationPerformed = new DataGridViewTextBoxColumn();
            this._lblTotalTime = new Label();
            this.label2 = new Label();
            this._txtTime = new TextBox();
            this.btnSave = new Button();
            this.label3 = new Label();
            this.btnViewExcel = new Button();
            this.label4 = new Label();
            this._cbEnabled = new CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this._dgView)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold);
            this.label1.Location = new System.Drawing.Point(12, 13);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(89, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Celkový čas:";
            // 
            // _dgView
            // 
            this._dgView.AllowUserToAddRows = false;
            this._dgView.AllowUserToDeleteRows = false;
            this._dgView.AllowUserToResizeColumns = false;
            this._dgView.AllowUserToResizeRows = false;
            this._dgView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this._dgView.Columns.AddRange(new DataGridViewColumn[] {
            this.Den,
            this.Cas,
            this.OperationPerformed});
            this._dgView.Location = new System.Drawing.Point(12, 35);
            this._dgView.Name = "_dgView";
            this._dgView.Size = new System.Drawing.Size(383, 229);
            this._dgView.TabIndex = 2;
            this._dgView.KeyPress += new KeyPressEventHandler(this._dgView_KeyPress);
            // 
            // Den
            // 
            this.Den.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.Den.DataPropertyName = "startTime";
            this.Den.HeaderText = "Čas začátku";
            this.Den.Name = "Den";
            this.Den.ReadOnly = true;
            this.Den.Width = 94;
            // 
            // Cas
            // 
            this.Cas.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.Cas.DataPropertyName = "timeSpend";
            this.Cas.HeaderText = "Stravený čas";
            this.Cas.Name = "Cas";
            this.Cas.ReadOnly = true;
            this.Cas.ToolTipText = "dny:hodiny:minuty:sekundy";
            this.Cas.Width = 98;
            // 
            // OperationPerformed
            // 
            this.OperationPerformed.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
            this.OperationPerformed.DataPropertyName = "operationPerformed";
            this.OperationPerformed.HeaderText = "Provedeno operací";
            this.OperationPerformed.Name = "OperationPerformed";
            this.OperationPerformed.ReadOnly = true;
            this.OperationPerformed.Width = 127;
            // 
            // _lblTotalTime
            // 
            this._lblTotalTime.AutoSize = true;
            this._lblTotalTime.Location = new System.Drawing.Point(107, 13);
            this._lblTotalTime.Name = "_lblTotalTime";
            this._lblTotalTime.Size = new System.Drawing.Size(61, 13);
            this._lblTotalTime.TabIndex = 3;
            this._lblTotalTime.Text = "total time";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(9, 279);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(88, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "Neaktivní čas:";
            // 
            // _txtTime
            // 
            this._txtTime.Location = new System.Drawing.Point(103, 276);
            this._txtTime.Name = "_txtTime";
            this._txtTime.Size = new System.Drawing.Size(29, 21);
            this._txtTime.TabIndex = 5;
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(197, 274);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(66, 23);
            this.btnSave.TabIndex = 6;
            this.btnSave.Text = "Uložit";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new EventHandler(this.btnSave_Click);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(138, 279);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(39, 13);
            this.label3.TabIndex = 7;
            this.label3.Text = "minut";
            // 
            // btnViewExcel
            // 
            this.btnViewExcel.Image = WelneVia.Properties.Resources.excel16;
            this.btnViewExcel.Location = new System.Drawing.Point(197, 303);
            this.btnViewExcel.Name = "btnViewExcel";
            this.btnViewExcel.Size = new System.Drawing.Size(153, 26);
            this.btnViewExcel.TabIndex = 8;
            this.btnViewExcel.Text = "Zobrazit v Excelu";
            this.btnViewExcel.TextImageRelation = TextImageRelation.ImageBeforeText;
            this.btnViewExcel.UseVisualStyleBackColor = true;
            this.btnViewExcel.Click += new EventHandler(this.btnViewExcel_Click);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(9, 310);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(108, 13);
            this.label4.TabIndex = 9;
            this.label4.Text = "Povolit sledování:";
            // 
            // _cbEnabled
            // 
            this._cbEnabled.AutoSize = true;
            this._cbEnabled.Checked = true;
            this._cbEnabled.CheckState = CheckState.Checked;
            this._cbEnabled.Location = new System.Drawing.Point(117, 310);
            this._cbEnabled.Name = "_cbEnabled";
            this._cbEnabled.Size = new System.Drawing.Size(15, 14);
            this._cbEnabled.TabIndex = 10;
            this._cbEnabled.UseVisualStyleBackColor = true;
            this._cbEnabled.CheckedChanged += new EventHandler(this._cbEnabled_CheckedChanged);
            // 
            // TimeDetail
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(407, 337);
            this.Controls.Add(this._cbEnabled);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.btnViewExcel);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this._txtTime);
            this.Controls.Add(this.label2);
            this.Controls.Add(this._lblTotalTime);
            this.Controls.Add(this._dgView);
            this.Controls.Add(this.label1);
            this.Font = new System.Drawing.Font("Verdana", 8.25F);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "TimeDetail";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Sledování času";
            ((System.ComponentModel.ISupportInitialize)(this._dgView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
	}
}
