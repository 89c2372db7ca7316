namespace Optimal
{
    partial class AnnotationForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AnnotationForm));
            this.cmbSystem = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.btnCreate = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.cmbSymbols = new System.Windows.Forms.ComboBox();
            this.txtVzdalenost = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.cbKanalizace = new System.Windows.Forms.CheckBox();
            this.txtPrumer = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.lblErrorVzdalenost = new System.Windows.Forms.Label();
            this.lblErrorPrumer = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // cmbSystem
            // 
            this.cmbSystem.FormattingEnabled = true;
            this.cmbSystem.Location = new System.Drawing.Point(96, 6);
            this.cmbSystem.Name = "cmbSystem";
            this.cmbSystem.Size = new System.Drawing.Size(356, 21);
            this.cmbSystem.TabIndex = 12;
            this.cmbSystem.SelectedIndexChanged += new System.EventHandler(this.cmbSystem_SelectedIndexChanged);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(81, 13);
            this.label1.TabIndex = 11;
            this.label1.Text = "Vyberte systém:";
            // 
            // btnCreate
            // 
            this.btnCreate.Location = new System.Drawing.Point(96, 136);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new System.Drawing.Size(100, 23);
            this.btnCreate.TabIndex = 10;
            this.btnCreate.Text = "Vytvořit symboly";
            this.btnCreate.UseVisualStyleBackColor = true;
            this.btnCreate.Click += new System.EventHandler(this.btnCreate_Click);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(202, 136);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(100, 23);
            this.button1.TabIndex = 15;
            this.button1.Text = "Odstranit symboly";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // cmbSymbols
            // 
            this.cmbSymbols.FormattingEnabled = true;
            this.cmbSymbols.Location = new System.Drawing.Point(96, 33);
            this.cmbSymbols.Name = "cmbSymbols";
            this.cmbSymbols.Size = new System.Drawing.Size(356, 21);
            this.cmbSymbols.TabIndex = 18;
            // 
            // txtVzdalenost
            // 
            this.txtVzdalenost.Location = new System.Drawing.Point(96, 61);
            this.txtVzdalenost.Name = "txtVzdalenost";
            this.txtVzdalenost.Size = new System.Drawing.Size(100, 20);
            this.txtVzdalenost.TabIndex = 19;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(9, 36);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(81, 13);
            this.label2.TabIndex = 20;
            this.label2.Text = "Vyberte symbol:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(28, 64);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(62, 13);
            this.label3.TabIndex = 21;
            this.label3.Text = "Vzdálenost:";
            // 
            // cbKanalizace
            // 
            this.cbKanalizace.AutoSize = true;
            this.cbKanalizace.Location = new System.Drawing.Point(96, 87);
            this.cbKanalizace.Name = "cbKanalizace";
            this.cbKanalizace.Size = new System.Drawing.Size(170, 17);
            this.cbKanalizace.TabIndex = 22;
            this.cbKanalizace.Text = "Vytvořit symboly pro kanalizaci";
            this.cbKanalizace.UseVisualStyleBackColor = true;
            // 
            // txtPrumer
            // 
            this.txtPrumer.Location = new System.Drawing.Point(96, 110);
            this.txtPrumer.Name = "txtPrumer";
            this.txtPrumer.Size = new System.Drawing.Size(100, 20);
            this.txtPrumer.TabIndex = 23;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(47, 113);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(43, 13);
            this.label4.TabIndex = 24;
            this.label4.Text = "Průměr:";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(199, 64);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(23, 13);
            this.label5.TabIndex = 25;
            this.label5.Text = "mm";
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(202, 113);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(23, 13);
            this.label6.TabIndex = 26;
            this.label6.Text = "mm";
            // 
            // lblErrorVzdalenost
            // 
            this.lblErrorVzdalenost.AutoSize = true;
            this.lblErrorVzdalenost.ForeColor = System.Drawing.Color.Red;
            this.lblErrorVzdalenost.Location = new System.Drawing.Point(231, 64);
            this.lblErrorVzdalenost.Name = "lblErrorVzdalenost";
            this.lblErrorVzdalenost.Size = new System.Drawing.Size(69, 13);
            this.lblErrorVzdalenost.TabIndex = 27;
            this.lblErrorVzdalenost.Text = "Zadejte číslo";
            this.lblErrorVzdalenost.Visible = false;
            // 
            // lblErrorPrumer
            // 
            this.lblErrorPrumer.AutoSize = true;
            this.lblErrorPrumer.ForeColor = System.Drawing.Color.Red;
            this.lblErrorPrumer.Location = new System.Drawing.Point(231, 113);
            this.lblErrorPrumer.Name = "lblErrorPrumer";
            this.lblErrorPrumer.Size = new System.Drawing.Size(69, 13);
            this.lblErrorPrumer.TabIndex = 28;
            this.lblErrorPrumer.Text = "Zadejte číslo";
            this.lblErrorPrumer.Visible = false;
            // 
            // AnnotationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(476, 174);
            this.Controls.Add(this.lblErrorPrumer);
            this.Controls.Add(this.lblErrorVzdalenost);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.txtPrumer);
            this.Controls.Add(this.cbKanalizace);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtVzdalenost);
            this.Controls.Add(this.cmbSymbols);
            this.Controls.Add(this.cmbSystem);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnCreate);
            this.Controls.Add(this.button1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AnnotationForm";
            this.Text = "Popis potrubí";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.ComboBox cmbSystem;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnCreate;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.ComboBox cmbSymbols;
        private System.Windows.Forms.TextBox txtVzdalenost;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox cbKanalizace;
        private System.Windows.Forms.TextBox txtPrumer;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label lblErrorVzdalenost;
        private System.Windows.Forms.Label lblErrorPrumer;
    }
}
