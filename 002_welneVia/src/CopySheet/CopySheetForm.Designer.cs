namespace CopySheet
{
    partial class CopySheetForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CopySheetForm));
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.txtPrefix = new System.Windows.Forms.TextBox();
            this.btnCopy = new System.Windows.Forms.Button();
            this.dgVykresy = new System.Windows.Forms.DataGridView();
            this.Select = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.Name = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Rozpiska = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.ID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.txtSheetPrefix = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtSheetNum = new System.Windows.Forms.TextBox();
            this.label5 = new System.Windows.Forms.Label();
            this.txtSheetSufix = new System.Windows.Forms.TextBox();
            this.lblErrorNum = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.txtprefixSheet = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.lblErrorPrefixView = new System.Windows.Forms.Label();
            this.lblErrorPrefixSheet = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dgVykresy)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(19, 20);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(85, 13);
            this.label1.TabIndex = 4;
            this.label1.Text = "Vyberte výkresy:";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(28, 334);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(77, 13);
            this.label4.TabIndex = 9;
            this.label4.Text = "Prefix pohledů:";
            // 
            // txtPrefix
            // 
            this.txtPrefix.Location = new System.Drawing.Point(110, 331);
            this.txtPrefix.Name = "txtPrefix";
            this.txtPrefix.Size = new System.Drawing.Size(396, 20);
            this.txtPrefix.TabIndex = 10;
            // 
            // btnCopy
            // 
            this.btnCopy.Location = new System.Drawing.Point(510, 437);
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Size = new System.Drawing.Size(75, 23);
            this.btnCopy.TabIndex = 11;
            this.btnCopy.Text = "Kopírovat";
            this.btnCopy.UseVisualStyleBackColor = true;
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // dgVykresy
            // 
            this.dgVykresy.AllowUserToAddRows = false;
            this.dgVykresy.AllowUserToDeleteRows = false;
            this.dgVykresy.AllowUserToResizeRows = false;
            this.dgVykresy.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgVykresy.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Select,
            this.Name,
            this.Rozpiska,
            this.ID});
            this.dgVykresy.Location = new System.Drawing.Point(110, 20);
            this.dgVykresy.Name = "dgVykresy";
            this.dgVykresy.Size = new System.Drawing.Size(474, 296);
            this.dgVykresy.TabIndex = 12;
            // 
            // Select
            // 
            this.Select.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells;
            this.Select.HeaderText = "Vybrat";
            this.Select.Name = "Select";
            this.Select.Width = 43;
            // 
            // Name
            // 
            this.Name.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.Name.DataPropertyName = "Name";
            this.Name.HeaderText = "Jméno";
            this.Name.Name = "Name";
            // 
            // Rozpiska
            // 
            this.Rozpiska.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.Rozpiska.DataPropertyName = "TitleBlockID";
            this.Rozpiska.HeaderText = "Rozpiska";
            this.Rozpiska.Name = "Rozpiska";
            // 
            // ID
            // 
            this.ID.DataPropertyName = "ID";
            this.ID.HeaderText = "ID";
            this.ID.Name = "ID";
            this.ID.Visible = false;
            // 
            // txtSheetPrefix
            // 
            this.txtSheetPrefix.Location = new System.Drawing.Point(111, 400);
            this.txtSheetPrefix.Name = "txtSheetPrefix";
            this.txtSheetPrefix.Size = new System.Drawing.Size(118, 20);
            this.txtSheetPrefix.TabIndex = 13;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(68, 403);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(36, 13);
            this.label2.TabIndex = 14;
            this.label2.Text = "Prefix:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(235, 403);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(34, 13);
            this.label3.TabIndex = 15;
            this.label3.Text = "Číslo:";
            // 
            // txtSheetNum
            // 
            this.txtSheetNum.Location = new System.Drawing.Point(275, 400);
            this.txtSheetNum.Name = "txtSheetNum";
            this.txtSheetNum.Size = new System.Drawing.Size(103, 20);
            this.txtSheetNum.TabIndex = 16;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(384, 403);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(33, 13);
            this.label5.TabIndex = 17;
            this.label5.Text = "Sufix:";
            // 
            // txtSheetSufix
            // 
            this.txtSheetSufix.Location = new System.Drawing.Point(423, 400);
            this.txtSheetSufix.Name = "txtSheetSufix";
            this.txtSheetSufix.Size = new System.Drawing.Size(162, 20);
            this.txtSheetSufix.TabIndex = 18;
            // 
            // lblErrorNum
            // 
            this.lblErrorNum.AutoSize = true;
            this.lblErrorNum.ForeColor = System.Drawing.Color.Red;
            this.lblErrorNum.Location = new System.Drawing.Point(272, 423);
            this.lblErrorNum.Name = "lblErrorNum";
            this.lblErrorNum.Size = new System.Drawing.Size(67, 13);
            this.lblErrorNum.TabIndex = 19;
            this.lblErrorNum.Text = "zadejte číslo";
            this.lblErrorNum.Visible = false;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(28, 359);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(76, 13);
            this.label7.TabIndex = 20;
            this.label7.Text = "Prefix výkresů:";
            // 
            // txtprefixSheet
            // 
            this.txtprefixSheet.Location = new System.Drawing.Point(110, 359);
            this.txtprefixSheet.Name = "txtprefixSheet";
            this.txtprefixSheet.Size = new System.Drawing.Size(396, 20);
            this.txtprefixSheet.TabIndex = 21;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.label8.Location = new System.Drawing.Point(29, 385);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(110, 13);
            this.label8.TabIndex = 22;
            this.label8.Text = "Číslování výkresů";
            // 
            // lblErrorPrefixView
            // 
            this.lblErrorPrefixView.AutoSize = true;
            this.lblErrorPrefixView.ForeColor = System.Drawing.Color.Red;
            this.lblErrorPrefixView.Location = new System.Drawing.Point(516, 334);
            this.lblErrorPrefixView.Name = "lblErrorPrefixView";
            this.lblErrorPrefixView.Size = new System.Drawing.Size(69, 13);
            this.lblErrorPrefixView.TabIndex = 23;
            this.lblErrorPrefixView.Text = "zadejte prefix";
            this.lblErrorPrefixView.Visible = false;
            // 
            // lblErrorPrefixSheet
            // 
            this.lblErrorPrefixSheet.AutoSize = true;
            this.lblErrorPrefixSheet.ForeColor = System.Drawing.Color.Red;
            this.lblErrorPrefixSheet.Location = new System.Drawing.Point(516, 362);
            this.lblErrorPrefixSheet.Name = "lblErrorPrefixSheet";
            this.lblErrorPrefixSheet.Size = new System.Drawing.Size(69, 13);
            this.lblErrorPrefixSheet.TabIndex = 24;
            this.lblErrorPrefixSheet.Text = "zadejte prefix";
            this.lblErrorPrefixSheet.Visible = false;
            // 
            // CopySheetForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(608, 468);
            this.Controls.Add(this.lblErrorPrefixSheet);
            this.Controls.Add(this.lblErrorPrefixView);
            this.Controls.Add(this.label8);
            this.Controls.Add(this.txtprefixSheet);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.lblErrorNum);
            this.Controls.Add(this.txtSheetSufix);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.txtSheetNum);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.txtSheetPrefix);
            this.Controls.Add(this.dgVykresy);
            this.Controls.Add(this.btnCopy);
            this.Controls.Add(this.txtPrefix);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Text = "Kopírování výkresů";
            ((System.ComponentModel.ISupportInitialize)(this.dgVykresy)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtPrefix;
        private System.Windows.Forms.Button btnCopy;
        private System.Windows.Forms.DataGridView dgVykresy;
        private System.Windows.Forms.TextBox txtSheetPrefix;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtSheetNum;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtSheetSufix;
        private System.Windows.Forms.Label lblErrorNum;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.TextBox txtprefixSheet;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label lblErrorPrefixView;
        private System.Windows.Forms.Label lblErrorPrefixSheet;
        private System.Windows.Forms.DataGridViewCheckBoxColumn Select;
        private System.Windows.Forms.DataGridViewTextBoxColumn Name;
        private System.Windows.Forms.DataGridViewComboBoxColumn Rozpiska;
        private System.Windows.Forms.DataGridViewTextBoxColumn ID;
    }
}
