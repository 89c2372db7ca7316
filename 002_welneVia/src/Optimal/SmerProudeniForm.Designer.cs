namespace Optimal
{
    partial class SmerProudeniForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SmerProudeniForm));
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtUhel = new System.Windows.Forms.TextBox();
            this.btnCreate = new System.Windows.Forms.Button();
            this.lblError = new System.Windows.Forms.Label();
            this.cbListSystem = new System.Windows.Forms.CheckedListBox();
            this.cbListView = new System.Windows.Forms.CheckedListBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cbAllSystems = new System.Windows.Forms.CheckBox();
            this.cbAllViews = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(7, 12);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(86, 13);
            this.label1.TabIndex = 13;
            this.label1.Text = "Vyberte systémy:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(34, 212);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(59, 13);
            this.label2.TabIndex = 15;
            this.label2.Text = "Úhel šipky:";
            // 
            // txtUhel
            // 
            this.txtUhel.Location = new System.Drawing.Point(99, 212);
            this.txtUhel.Name = "txtUhel";
            this.txtUhel.Size = new System.Drawing.Size(100, 20);
            this.txtUhel.TabIndex = 16;
            this.txtUhel.Text = "60";
            // 
            // btnCreate
            // 
            this.btnCreate.Location = new System.Drawing.Point(99, 238);
            this.btnCreate.Name = "btnCreate";
            this.btnCreate.Size = new System.Drawing.Size(75, 23);
            this.btnCreate.TabIndex = 17;
            this.btnCreate.Text = "Vytvořit";
            this.btnCreate.UseVisualStyleBackColor = true;
            this.btnCreate.Click += new System.EventHandler(this.btnCreate_Click);
            // 
            // lblError
            // 
            this.lblError.AutoSize = true;
            this.lblError.ForeColor = System.Drawing.Color.Red;
            this.lblError.Location = new System.Drawing.Point(203, 220);
            this.lblError.Name = "lblError";
            this.lblError.Size = new System.Drawing.Size(104, 13);
            this.lblError.TabIndex = 18;
            this.lblError.Text = "Zadejte číslo prosím";
            this.lblError.Visible = false;
            // 
            // cbListSystem
            // 
            this.cbListSystem.CheckOnClick = true;
            this.cbListSystem.FormattingEnabled = true;
            this.cbListSystem.Location = new System.Drawing.Point(99, 12);
            this.cbListSystem.Name = "cbListSystem";
            this.cbListSystem.Size = new System.Drawing.Size(298, 94);
            this.cbListSystem.TabIndex = 19;
            // 
            // cbListView
            // 
            this.cbListView.CheckOnClick = true;
            this.cbListView.FormattingEnabled = true;
            this.cbListView.Location = new System.Drawing.Point(99, 112);
            this.cbListView.Name = "cbListView";
            this.cbListView.Size = new System.Drawing.Size(298, 94);
            this.cbListView.TabIndex = 20;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(7, 112);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(86, 13);
            this.label3.TabIndex = 21;
            this.label3.Text = "Vyberte pohledy:";
            // 
            // cbAllSystems
            // 
            this.cbAllSystems.AutoSize = true;
            this.cbAllSystems.Location = new System.Drawing.Point(13, 29);
            this.cbAllSystems.Name = "cbAllSystems";
            this.cbAllSystems.Size = new System.Drawing.Size(44, 17);
            this.cbAllSystems.TabIndex = 22;
            this.cbAllSystems.Text = "Vše";
            this.cbAllSystems.UseVisualStyleBackColor = true;
            this.cbAllSystems.CheckedChanged += new System.EventHandler(this.cbAllSystems_CheckedChanged);
            // 
            // cbAllViews
            // 
            this.cbAllViews.AutoSize = true;
            this.cbAllViews.Location = new System.Drawing.Point(13, 128);
            this.cbAllViews.Name = "cbAllViews";
            this.cbAllViews.Size = new System.Drawing.Size(44, 17);
            this.cbAllViews.TabIndex = 23;
            this.cbAllViews.Text = "Vše";
            this.cbAllViews.UseVisualStyleBackColor = true;
            this.cbAllViews.CheckedChanged += new System.EventHandler(this.cbAllViews_CheckedChanged);
            // 
            // SmerProudeniForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(482, 262);
            this.Controls.Add(this.cbAllViews);
            this.Controls.Add(this.cbAllSystems);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cbListView);
            this.Controls.Add(this.cbListSystem);
            this.Controls.Add(this.lblError);
            this.Controls.Add(this.btnCreate);
            this.Controls.Add(this.txtUhel);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SmerProudeniForm";
            this.Text = "Směr proudění";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
