namespace DuctSplitter
{
    partial class SpojkaForm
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
            this.lblDuctName = new System.Windows.Forms.Label();
            this.txtSpojka = new System.Windows.Forms.TextBox();
            this.btnSet = new System.Windows.Forms.Button();
            this.lblError = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblDuctName
            // 
            this.lblDuctName.AutoSize = true;
            this.lblDuctName.Location = new System.Drawing.Point(12, 12);
            this.lblDuctName.Name = "lblDuctName";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 41);
            this.label1.Name = "label1";
            this.label1.Text = "Délka spojky (mm):";
            // 
            // txtSpojka
            // 
            this.txtSpojka.Location = new System.Drawing.Point(130, 38);
            this.txtSpojka.Name = "txtSpojka";
            this.txtSpojka.Size = new System.Drawing.Size(100, 20);
            this.txtSpojka.TabIndex = 0;
            // 
            // btnSet
            // 
            this.btnSet.Location = new System.Drawing.Point(130, 64);
            this.btnSet.Name = "btnSet";
            this.btnSet.Size = new System.Drawing.Size(100, 23);
            this.btnSet.TabIndex = 1;
            this.btnSet.Text = "OK";
            this.btnSet.UseVisualStyleBackColor = true;
            this.btnSet.Click += new System.EventHandler(this.btnSet_Click);
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.lblError.ForeColor = System.Drawing.Color.Red;
            this.lblError.Location = new System.Drawing.Point(12, 69);
            this.lblError.Name = "lblError";
            this.lblError.Text = "Zadejte číslo prosím";
            this.lblError.Visible = false;
            // 
            // SpojkaForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(244, 99);
            this.Controls.Add(this.lblDuctName);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtSpojka);
            this.Controls.Add(this.btnSet);
            this.Controls.Add(this.lblError);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SpojkaForm";
            this.Text = "Spojka";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label label1;
        public System.Windows.Forms.Label lblDuctName;
        public System.Windows.Forms.TextBox txtSpojka;
        private System.Windows.Forms.Button btnSet;
        private System.Windows.Forms.Label lblError;
    }
}
