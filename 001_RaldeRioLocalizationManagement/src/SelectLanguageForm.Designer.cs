namespace RaldeRio.LocalizationManagement
{
    partial class SelectLanguageForm
    {
        /// <summary>
        /// Vyžaduje se proměnná návrháře.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Label lbl_Languages;
        private System.Windows.Forms.ComboBox cb_Languages;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.Button btn_Storno;

        #region Windows Form Designer generated code

        /// <summary>
        /// Uvolněte všechny používané prostředky.
        /// </summary>
        /// <param name="disposing">hodnota true, když by se měl spravovaný prostředek odstranit; jinak false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Metoda vyžadovaná pro podporu Návrháře – neupravovat
        /// obsah této metody v editoru kódu.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbl_Languages = new System.Windows.Forms.Label();
            this.cb_Languages = new System.Windows.Forms.ComboBox();
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_Storno = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lbl_Languages
            // 
            this.lbl_Languages.AutoSize = true;
            this.lbl_Languages.Location = new System.Drawing.Point(12, 15);
            this.lbl_Languages.Name = "lbl_Languages";
            this.lbl_Languages.Size = new System.Drawing.Size(70, 13);
            this.lbl_Languages.TabIndex = 0;
            this.lbl_Languages.Text = "Aktivní jazyk:";
            // 
            // cb_Languages
            // 
            this.cb_Languages.DisplayMember = "CountryName";
            this.cb_Languages.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cb_Languages.Location = new System.Drawing.Point(90, 12);
            this.cb_Languages.Name = "cb_Languages";
            this.cb_Languages.Size = new System.Drawing.Size(232, 21);
            this.cb_Languages.TabIndex = 1;
            // 
            // btn_OK
            // 
            this.btn_OK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btn_OK.Location = new System.Drawing.Point(166, 46);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(75, 23);
            this.btn_OK.TabIndex = 2;
            this.btn_OK.Text = "OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            // 
            // btn_Storno
            // 
            this.btn_Storno.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Storno.Location = new System.Drawing.Point(247, 46);
            this.btn_Storno.Name = "btn_Storno";
            this.btn_Storno.Size = new System.Drawing.Size(75, 23);
            this.btn_Storno.TabIndex = 3;
            this.btn_Storno.Text = "Storno";
            this.btn_Storno.UseVisualStyleBackColor = true;
            // 
            // SelectLanguageForm
            // 
            this.AcceptButton = this.btn_OK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Storno;
            this.ClientSize = new System.Drawing.Size(334, 81);
            this.Controls.Add(this.lbl_Languages);
            this.Controls.Add(this.cb_Languages);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.btn_Storno);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Name = "SelectLanguageForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Výběr jazyka";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
