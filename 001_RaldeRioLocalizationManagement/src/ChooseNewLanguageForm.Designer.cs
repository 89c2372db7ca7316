namespace RaldeRio.LocalizationManagement
{
    partial class ChooseNewLanguageForm
    {
        /// <summary>
        /// Vyžaduje se proměnná návrháře.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.Label lbl_Cultures;
        private System.Windows.Forms.ListBox lb_Cultures;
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
            this.lbl_Cultures = new System.Windows.Forms.Label();
            this.lb_Cultures = new System.Windows.Forms.ListBox();
            this.btn_OK = new System.Windows.Forms.Button();
            this.btn_Storno = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lbl_Cultures
            // 
            this.lbl_Cultures.AutoSize = true;
            this.lbl_Cultures.Location = new System.Drawing.Point(12, 9);
            this.lbl_Cultures.Name = "lbl_Cultures";
            this.lbl_Cultures.Size = new System.Drawing.Size(150, 13);
            this.lbl_Cultures.TabIndex = 0;
            this.lbl_Cultures.Text = "Zvolte jeden či více jazyků:";
            // 
            // lb_Cultures
            // 
            this.lb_Cultures.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lb_Cultures.DisplayMember = "DisplayName";
            this.lb_Cultures.Location = new System.Drawing.Point(12, 28);
            this.lb_Cultures.Name = "lb_Cultures";
            this.lb_Cultures.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lb_Cultures.Size = new System.Drawing.Size(310, 290);
            this.lb_Cultures.TabIndex = 1;
            // 
            // btn_OK
            // 
            this.btn_OK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_OK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btn_OK.Location = new System.Drawing.Point(166, 326);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(75, 23);
            this.btn_OK.TabIndex = 2;
            this.btn_OK.Text = "OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            // 
            // btn_Storno
            // 
            this.btn_Storno.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btn_Storno.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Storno.Location = new System.Drawing.Point(247, 326);
            this.btn_Storno.Name = "btn_Storno";
            this.btn_Storno.Size = new System.Drawing.Size(75, 23);
            this.btn_Storno.TabIndex = 3;
            this.btn_Storno.Text = "Storno";
            this.btn_Storno.UseVisualStyleBackColor = true;
            // 
            // ChooseNewLanguageForm
            // 
            this.AcceptButton = this.btn_OK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Storno;
            this.ClientSize = new System.Drawing.Size(334, 361);
            this.Controls.Add(this.lbl_Cultures);
            this.Controls.Add(this.lb_Cultures);
            this.Controls.Add(this.btn_OK);
            this.Controls.Add(this.btn_Storno);
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.Name = "ChooseNewLanguageForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Přidat jazyk";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
