namespace DuctSplitter
{
    partial class SettingsForm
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
            this.txtRectDelka = new System.Windows.Forms.TextBox();
            this.txtRoundDelka = new System.Windows.Forms.TextBox();
            this.txtPipeDelka = new System.Windows.Forms.TextBox();
            this.btnSplit = new System.Windows.Forms.Button();
            this.lblError = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Name = "label1";
            this.label1.Text = "Hranaté potrubí (mm):";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 41);
            this.label2.Name = "label2";
            this.label2.Text = "Kruhové potrubí (mm):";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 67);
            this.label3.Name = "label3";
            this.label3.Text = "Trubky (mm):";
            // 
            // txtRectDelka
            // 
            this.txtRectDelka.Location = new System.Drawing.Point(140, 12);
            this.txtRectDelka.Name = "txtRectDelka";
            this.txtRectDelka.Size = new System.Drawing.Size(100, 20);
            this.txtRectDelka.TabIndex = 0;
            // 
            // txtRoundDelka
            // 
            this.txtRoundDelka.Location = new System.Drawing.Point(140, 38);
            this.txtRoundDelka.Name = "txtRoundDelka";
            this.txtRoundDelka.Size = new System.Drawing.Size(100, 20);
            this.txtRoundDelka.TabIndex = 1;
            // 
            // txtPipeDelka
            // 
            this.txtPipeDelka.Location = new System.Drawing.Point(140, 64);
            this.txtPipeDelka.Name = "txtPipeDelka";
            this.txtPipeDelka.Size = new System.Drawing.Size(100, 20);
            this.txtPipeDelka.TabIndex = 2;
            // 
            // btnSplit
            // 
            this.btnSplit.Location = new System.Drawing.Point(140, 92);
            this.btnSplit.Name = "btnSplit";
            this.btnSplit.Size = new System.Drawing.Size(100, 23);
            this.btnSplit.TabIndex = 3;
            this.btnSplit.Text = "Rozdělit";
            this.btnSplit.UseVisualStyleBackColor = true;
            this.btnSplit.Click += new System.EventHandler(this.btnSplit_Click);
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.lblError.ForeColor = System.Drawing.Color.Red;
            this.lblError.Location = new System.Drawing.Point(12, 97);
            this.lblError.Name = "lblError";
            this.lblError.Text = "Zadejte číslo prosím";
            this.lblError.Visible = false;
            // 
            // SettingsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(254, 127);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.txtRectDelka);
            this.Controls.Add(this.txtRoundDelka);
            this.Controls.Add(this.txtPipeDelka);
            this.Controls.Add(this.btnSplit);
            this.Controls.Add(this.lblError);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SettingsForm";
            this.Text = "Dělení potrubí";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        public System.Windows.Forms.TextBox txtRectDelka;
        public System.Windows.Forms.TextBox txtRoundDelka;
        public System.Windows.Forms.TextBox txtPipeDelka;
        private System.Windows.Forms.Button btnSplit;
        private System.Windows.Forms.Label lblError;
    }
}
