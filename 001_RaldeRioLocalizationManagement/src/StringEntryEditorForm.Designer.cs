namespace RaldeRio.LocalizationManagement
{
    partial class StringEntryEditorForm
    {
        /// <summary>
        /// Vyžaduje se proměnná návrháře.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Label lbl_CultureCode;
        private System.Windows.Forms.TextBox txt_CultureCode;
        private System.Windows.Forms.Label lbl_Key;
        private System.Windows.Forms.TextBox txt_Key;
        private System.Windows.Forms.Label lbl_Value;
        private System.Windows.Forms.TextBox txt_Value;
        private System.Windows.Forms.CheckBox chb_SupressEditorWindow;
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
            this.lbl_CultureCode = new System.Windows.Forms.Label();
            this.txt_CultureCode = new System.Windows.Forms.TextBox();
            this.lbl_Key = new System.Windows.Forms.Label();
            this.txt_Key = new System.Windows.Forms.TextBox();
            this.lbl_Value = new System.Windows.Forms.Label();
            this.txt_Value = new System.Windows.Forms.TextBox();
            this.chb_SupressEditorWindow = new System.Windows.Forms.CheckBox();
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_Storno = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lbl_CultureCode
            // 
            this.lbl_CultureCode.AutoSize = true;
            this.lbl_CultureCode.Location = new System.Drawing.Point(12, 15);
            this.lbl_CultureCode.Name = "lbl_CultureCode";
            this.lbl_CultureCode.Size = new System.Drawing.Size(58, 13);
            this.lbl_CultureCode.TabIndex = 0;
            this.lbl_CultureCode.Text = "Kód země:";
            // 
            // txt_CultureCode
            // 
            this.txt_CultureCode.Location = new System.Drawing.Point(90, 12);
            this.txt_CultureCode.Name = "txt_CultureCode";
            this.txt_CultureCode.ReadOnly = true;
            this.txt_CultureCode.Size = new System.Drawing.Size(100, 20);
            this.txt_CultureCode.TabIndex = 1;
            // 
            // lbl_Key
            // 
            this.lbl_Key.AutoSize = true;
            this.lbl_Key.Location = new System.Drawing.Point(12, 41);
            this.lbl_Key.Name = "lbl_Key";
            this.lbl_Key.Size = new System.Drawing.Size(72, 13);
            this.lbl_Key.TabIndex = 2;
            this.lbl_Key.Text = "Jazykový klíč:";
            // 
            // txt_Key
            // 
            this.txt_Key.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txt_Key.Location = new System.Drawing.Point(90, 38);
            this.txt_Key.Name = "txt_Key";
            this.txt_Key.ReadOnly = true;
            this.txt_Key.Size = new System.Drawing.Size(382, 20);
            this.txt_Key.TabIndex = 3;
            // 
            // lbl_Value
            // 
            this.lbl_Value.AutoSize = true;
            this.lbl_Value.Location = new System.Drawing.Point(12, 67);
            this.lbl_Value.Name = "lbl_Value";
            this.lbl_Value.Size = new System.Drawing.Size(50, 13);
            this.lbl_Value.TabIndex = 4;
            this.lbl_Value.Text = "Hodnota:";
            // 
            // txt_Value
            // 
            this.txt_Value.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txt_Value.Location = new System.Drawing.Point(90, 64);
            this.txt_Value.Multiline = true;
            this.txt_Value.Name = "txt_Value";
            this.txt_Value.Size = new System.Drawing.Size(382, 80);
            this.txt_Value.TabIndex = 5;
            // 
            // chb_SupressEditorWindow
            // 
            this.chb_SupressEditorWindow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.chb_SupressEditorWindow.AutoSize = true;
            this.chb_SupressEditorWindow.Location = new System.Drawing.Point(12, 158);
            this.chb_SupressEditorWindow.Name = "chb_SupressEditorWindow";
            this.chb_SupressEditorWindow.Size = new System.Drawing.Size(200, 17);
            this.chb_SupressEditorWindow.TabIndex = 6;
            this.chb_SupressEditorWindow.Text = "Další chybějící klíče již nezobrazovat";
            this.chb_SupressEditorWindow.UseVisualStyleBackColor = true;
            // 
            // btn_OK
            // 
            this.btn_OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_OK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btn_OK.Location = new System.Drawing.Point(316, 154);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(75, 23);
            this.btn_OK.TabIndex = 7;
            this.btn_OK.Text = "OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            // 
            // btn_Storno
            // 
            this.btn_Storno.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_Storno.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Storno.Location = new System.Drawing.Point(397, 154);
            this.btn_Storno.Name = "btn_Storno";
            this.btn_Storno.Size = new System.Drawing.Size(75, 23);
            this.btn_Storno.TabIndex = 8;
            this.btn_Storno.Text = "Storno";
            this.btn_Storno.UseVisualStyleBackColor = true;
            // 
            // StringEntryEditorForm
            // 
            this.AcceptButton = this.btn_OK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Storno;
            this.ClientSize = new System.Drawing.Size(484, 189);
            this.Controls.Add(this.lbl_CultureCode);
            this.Controls.Add(this.txt_CultureCode);
            this.Controls.Add(this.lbl_Key);
            this.Controls.Add(this.txt_Key);
            this.Controls.Add(this.lbl_Value);
            this.Controls.Add(this.txt_Value);
            this.Controls.Add(this.chb_SupressEditorWindow);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.btn_Storno);
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Name = "StringEntryEditorForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Chybějící překlad";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
