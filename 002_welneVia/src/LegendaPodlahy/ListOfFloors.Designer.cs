namespace LegendaPodlahy
{
	partial class ListOfFloors
	{
		private System.ComponentModel.IContainer components = null;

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
			this.dataGridView = new System.Windows.Forms.DataGridView();
			this.dgViewLegend = new System.Windows.Forms.DataGridView();
			this.lblFloors = new System.Windows.Forms.Label();
			this.lblFloorCount = new System.Windows.Forms.Label();
			this.cbMoreViews = new System.Windows.Forms.CheckBox();
			this.lblRadky = new System.Windows.Forms.Label();
			this.cbRadky = new System.Windows.Forms.ComboBox();
			this.lblSloupce = new System.Windows.Forms.Label();
			this.cbSloupce = new System.Windows.Forms.ComboBox();
			this.btnGenerate = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dgViewLegend)).BeginInit();
			this.SuspendLayout();
			// 
			// dataGridView
			// 
			this.dataGridView.AllowUserToAddRows = false;
			this.dataGridView.AllowUserToDeleteRows = false;
			this.dataGridView.ReadOnly = true;
			this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dataGridView.Location = new System.Drawing.Point(12, 32);
			this.dataGridView.Name = "dataGridView";
			this.dataGridView.Size = new System.Drawing.Size(360, 250);
			// 
			// dgViewLegend
			// 
			this.dgViewLegend.AllowUserToAddRows = false;
			this.dgViewLegend.AllowUserToDeleteRows = false;
			this.dgViewLegend.ReadOnly = true;
			this.dgViewLegend.Location = new System.Drawing.Point(384, 32);
			this.dgViewLegend.Name = "dgViewLegend";
			this.dgViewLegend.Size = new System.Drawing.Size(220, 250);
			// 
			// lblFloors
			// 
			this.lblFloors.AutoSize = true;
			this.lblFloors.Location = new System.Drawing.Point(12, 12);
			this.lblFloors.Name = "lblFloors";
			this.lblFloors.Text = "Typy podlah a střech:";
			// 
			// lblFloorCount
			// 
			this.lblFloorCount.AutoSize = true;
			this.lblFloorCount.Location = new System.Drawing.Point(140, 12);
			this.lblFloorCount.Name = "lblFloorCount";
			// 
			// cbMoreViews
			// 
			this.cbMoreViews.AutoSize = true;
			this.cbMoreViews.Location = new System.Drawing.Point(12, 296);
			this.cbMoreViews.Name = "cbMoreViews";
			this.cbMoreViews.Text = "Více legend";
			// 
			// lblRadky
			// 
			this.lblRadky.AutoSize = true;
			this.lblRadky.Location = new System.Drawing.Point(130, 298);
			this.lblRadky.Name = "lblRadky";
			this.lblRadky.Text = "Řádky:";
			// 
			// cbRadky
			// 
			this.cbRadky.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbRadky.Location = new System.Drawing.Point(180, 294);
			this.cbRadky.Name = "cbRadky";
			this.cbRadky.Size = new System.Drawing.Size(50, 21);
			// 
			// lblSloupce
			// 
			this.lblSloupce.AutoSize = true;
			this.lblSloupce.Location = new System.Drawing.Point(250, 298);
			this.lblSloupce.Name = "lblSloupce";
			this.lblSloupce.Text = "Sloupce:";
			// 
			// cbSloupce
			// 
			this.cbSloupce.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSloupce.Location = new System.Drawing.Point(310, 294);
			this.cbSloupce.Name = "cbSloupce";
			this.cbSloupce.Size = new System.Drawing.Size(50, 21);
			// 
			// btnGenerate
			// 
			this.btnGenerate.Location = new System.Drawing.Point(504, 292);
			this.btnGenerate.Name = "btnGenerate";
			this.btnGenerate.Size = new System.Drawing.Size(100, 25);
			this.btnGenerate.Text = "Vytvořit";
			this.btnGenerate.Click += new System.EventHandler(this.btnGenerate_Click);
			// 
			// ListOfFloors
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(616, 330);
			this.Controls.Add(this.dataGridView);
			this.Controls.Add(this.dgViewLegend);
			this.Controls.Add(this.lblFloors);
			this.Controls.Add(this.lblFloorCount);
			this.Controls.Add(this.cbMoreViews);
			this.Controls.Add(this.lblRadky);
			this.Controls.Add(this.cbRadky);
			this.Controls.Add(this.lblSloupce);
			this.Controls.Add(this.cbSloupce);
			this.Controls.Add(this.btnGenerate);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ListOfFloors";
			this.Text = "Legenda podlah";
			((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dgViewLegend)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		public System.Windows.Forms.DataGridView dataGridView;
		public System.Windows.Forms.DataGridView dgViewLegend;
		private System.Windows.Forms.Label lblFloors;
		public System.Windows.Forms.Label lblFloorCount;
		public System.Windows.Forms.CheckBox cbMoreViews;
		private System.Windows.Forms.Label lblRadky;
		public System.Windows.Forms.ComboBox cbRadky;
		private System.Windows.Forms.Label lblSloupce;
		public System.Windows.Forms.ComboBox cbSloupce;
		private System.Windows.Forms.Button btnGenerate;
	}
}
