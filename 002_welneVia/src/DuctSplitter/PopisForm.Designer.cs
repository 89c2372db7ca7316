namespace DuctSplitter
{
    partial class PopisForm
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
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtIndex = new System.Windows.Forms.TextBox();
            this.tbxPrefix = new System.Windows.Forms.TextBox();
            this.tbxSuffix = new System.Windows.Forms.TextBox();
            this.numPadding = new System.Windows.Forms.NumericUpDown();
            this.btnSelect = new System.Windows.Forms.Button();
            this.lblError = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.numPadding)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Name = "label1";
            this.label1.Text = "Počáteční číslo:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 41);
            this.label2.Name = "label2";
            this.label2.Text = "Předpona:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 67);
            this.label3.Name = "label3";
            this.label3.Text = "Přípona:";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(12, 93);
            this.label4.Name = "label4";
            this.label4.Text = "Počet číslic:";
            // 
            // txtIndex
            // 
            this.txtIndex.Location = new System.Drawing.Point(110, 12);
            this.txtIndex.Name = "txtIndex";
            this.txtIndex.Size = new System.Drawing.Size(100, 20);
            this.txtIndex.TabIndex = 0;
            // 
            // tbxPrefix
            // 
            this.tbxPrefix.Location = new System.Drawing.Point(110, 38);
            this.tbxPrefix.Name = "tbxPrefix";
            this.tbxPrefix.Size = new System.Drawing.Size(100, 20);
            this.tbxPrefix.TabIndex = 1;
            // 
            // tbxSuffix
            // 
            this.tbxSuffix.Location = new System.Drawing.Point(110, 64);
            this.tbxSuffix.Name = "tbxSuffix";
            this.tbxSuffix.Size = new System.Drawing.Size(100, 20);
            this.tbxSuffix.TabIndex = 2;
            // 
            // numPadding
            // 
            this.numPadding.Location = new System.Drawing.Point(110, 90);
            this.numPadding.Maximum = new decimal(new int[] { 10, 0, 0, 0 });
            this.numPadding.Name = "numPadding";
            this.numPadding.Size = new System.Drawing.Size(100, 20);
            this.numPadding.TabIndex = 3;
            this.numPadding.Value = new decimal(new int[] { 1, 0, 0, 0 });
            // 
            // btnSelect
            // 
            this.btnSelect.Location = new System.Drawing.Point(110, 116);
            this.btnSelect.Name = "btnSelect";
            this.btnSelect.Size = new System.Drawing.Size(100, 23);
            this.btnSelect.TabIndex = 4;
            this.btnSelect.Text = "Očíslovat";
            this.btnSelect.UseVisualStyleBackColor = true;
            this.btnSelect.Click += new System.EventHandler(this.btnSelect_Click);
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.lblError.ForeColor = System.Drawing.Color.Red;
            this.lblError.Location = new System.Drawing.Point(12, 121);
            this.lblError.Name = "lblError";
            this.lblError.Text = "Zadejte číslo prosím";
            this.lblError.Visible = false;
            // 
            // PopisForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(224, 151);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.txtIndex);
            this.Controls.Add(this.tbxPrefix);
            this.Controls.Add(this.tbxSuffix);
            this.Controls.Add(this.numPadding);
            this.Controls.Add(this.btnSelect);
            this.Controls.Add(this.lblError);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PopisForm";
            this.Text = "Popis potrubí";
            ((System.ComponentModel.ISupportInitialize)(this.numPadding)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        public System.Windows.Forms.TextBox txtIndex;
        public System.Windows.Forms.TextBox tbxPrefix;
        public System.Windows.Forms.TextBox tbxSuffix;
        public System.Windows.Forms.NumericUpDown numPadding;
        private System.Windows.Forms.Button btnSelect;
        private System.Windows.Forms.Label lblError;
    }
}
