namespace RaldeRio.LocalizationManagement
{
    partial class LanguageDefinitionsForm
    {
        /// <summary>
        /// Vyžaduje se proměnná návrháře.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

        private System.Windows.Forms.DataGridView dg_Languages;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        private System.Windows.Forms.Button btn_Storno;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnCountryCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnLanguageName;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnLobj;
        private System.Windows.Forms.DataGridView dg_Translations;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnKey;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnValue;
        private System.Windows.Forms.DataGridView dg_TranslationMutations;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnMutationLangugae;
        private System.Windows.Forms.DataGridViewTextBoxColumn Column1;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnMutationCultureCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn ColumnMutationKey;
        private System.Windows.Forms.MenuStrip MainMenu;
        private System.Windows.Forms.ToolStripMenuItem akceToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem MenuItemAddLanguageMutation;
        private System.Windows.Forms.ToolStripMenuItem MenuItemSynchronize;
        private System.Windows.Forms.ContextMenuStrip contextMenuLanguages;
        private System.Windows.Forms.ToolStripMenuItem MenuItemRemoveSelectedLanguage;
        private System.Windows.Forms.ToolStripMenuItem mi_SwitchLanguage;
        private System.Windows.Forms.ToolStripMenuItem mi_ImportRESX;
        private System.Windows.Forms.OpenFileDialog ofd;
        private System.Windows.Forms.Label lbl_MissingTranslations;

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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LanguageDefinitionsForm));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.btn_Storno = new System.Windows.Forms.Button();
            this.btn_OK = new System.Windows.Forms.Button();
            this.lbl_MissingTranslations = new System.Windows.Forms.Label();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.dg_Translations = new System.Windows.Forms.DataGridView();
            this.ColumnKey = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dg_Languages = new System.Windows.Forms.DataGridView();
            this.ColumnCountryCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnLanguageName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnLobj = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.contextMenuLanguages = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.MenuItemRemoveSelectedLanguage = new System.Windows.Forms.ToolStripMenuItem();
            this.dg_TranslationMutations = new System.Windows.Forms.DataGridView();
            this.ColumnMutationLangugae = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Column1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnMutationCultureCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ColumnMutationKey = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.label1 = new System.Windows.Forms.Label();
            this.MainMenu = new System.Windows.Forms.MenuStrip();
            this.akceToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemAddLanguageMutation = new System.Windows.Forms.ToolStripMenuItem();
            this.MenuItemSynchronize = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_ImportRESX = new System.Windows.Forms.ToolStripMenuItem();
            this.mi_SwitchLanguage = new System.Windows.Forms.ToolStripMenuItem();
            this.ofd = new System.Windows.Forms.OpenFileDialog();
            this.tableLayoutPanel1.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dg_Translations)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dg_Languages)).BeginInit();
            this.contextMenuLanguages.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dg_TranslationMutations)).BeginInit();
            this.MainMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel3, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.tableLayoutPanel2, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 24);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 39F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(1022, 579);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 3;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 75F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 71F));
            this.tableLayoutPanel3.Controls.Add(this.btn_Storno, 2, 0);
            this.tableLayoutPanel3.Controls.Add(this.btn_OK, 1, 0);
            this.tableLayoutPanel3.Controls.Add(this.lbl_MissingTranslations, 0, 0);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(3, 543);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 1;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Size = new System.Drawing.Size(1016, 33);
            this.tableLayoutPanel3.TabIndex = 1;
            // 
            // btn_Storno
            // 
            this.btn_Storno.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btn_Storno.Location = new System.Drawing.Point(948, 3);
            this.btn_Storno.Name = "btn_Storno";
            this.btn_Storno.Size = new System.Drawing.Size(65, 27);
            this.btn_Storno.TabIndex = 0;
            this.btn_Storno.Text = "Storno";
            this.btn_Storno.UseVisualStyleBackColor = true;
            this.btn_Storno.Click += new System.EventHandler(this.OnButtonStornoClick);
            // 
            // btn_OK
            // 
            this.btn_OK.Dock = System.Windows.Forms.DockStyle.Fill;
            this.btn_OK.Location = new System.Drawing.Point(873, 3);
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.Size = new System.Drawing.Size(69, 27);
            this.btn_OK.TabIndex = 1;
            this.btn_OK.Text = "OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            this.btn_OK.Click += new System.EventHandler(this.OnButtonOKClick);
            // 
            // lbl_MissingTranslations
            // 
            this.lbl_MissingTranslations.AutoSize = true;
            this.lbl_MissingTranslations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lbl_MissingTranslations.Location = new System.Drawing.Point(3, 0);
            this.lbl_MissingTranslations.Name = "lbl_MissingTranslations";
            this.lbl_MissingTranslations.Size = new System.Drawing.Size(864, 33);
            this.lbl_MissingTranslations.TabIndex = 2;
            this.lbl_MissingTranslations.Text = "Chybějící překlady: 0";
            this.lbl_MissingTranslations.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 27.46063F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 72.53937F));
            this.tableLayoutPanel2.Controls.Add(this.dg_Translations, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this.dg_Languages, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.dg_TranslationMutations, 1, 2);
            this.tableLayoutPanel2.Controls.Add(this.label1, 1, 1);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 3;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 172F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(1016, 534);
            this.tableLayoutPanel2.TabIndex = 0;
            // 
            // dg_Translations
            // 
            this.dg_Translations.AllowUserToAddRows = false;
            this.dg_Translations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dg_Translations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnKey,
            this.ColumnValue});
            this.dg_Translations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dg_Translations.Location = new System.Drawing.Point(282, 3);
            this.dg_Translations.MultiSelect = false;
            this.dg_Translations.Name = "dg_Translations";
            this.dg_Translations.RowHeadersWidth = 21;
            this.dg_Translations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dg_Translations.Size = new System.Drawing.Size(731, 336);
            this.dg_Translations.TabIndex = 1;
            this.dg_Translations.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dg_Translations_CellEndEdit);
            this.dg_Translations.SelectionChanged += new System.EventHandler(this.dg_Translations_SelectionChanged);
            // 
            // ColumnKey
            // 
            this.ColumnKey.HeaderText = "Jazykový klíč";
            this.ColumnKey.Name = "ColumnKey";
            this.ColumnKey.ReadOnly = true;
            this.ColumnKey.Width = 260;
            // 
            // ColumnValue
            // 
            this.ColumnValue.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.ColumnValue.HeaderText = "Jazyková hodnota";
            this.ColumnValue.Name = "ColumnValue";
            // 
            // dg_Languages
            // 
            this.dg_Languages.AllowUserToAddRows = false;
            this.dg_Languages.AllowUserToDeleteRows = false;
            this.dg_Languages.AllowUserToResizeRows = false;
            this.dg_Languages.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dg_Languages.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnCountryCode,
            this.ColumnLanguageName,
            this.ColumnLobj});
            this.dg_Languages.ContextMenuStrip = this.contextMenuLanguages;
            this.dg_Languages.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dg_Languages.Location = new System.Drawing.Point(3, 3);
            this.dg_Languages.Name = "dg_Languages";
            this.dg_Languages.ReadOnly = true;
            this.dg_Languages.RowHeadersVisible = false;
            this.tableLayoutPanel2.SetRowSpan(this.dg_Languages, 3);
            this.dg_Languages.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dg_Languages.Size = new System.Drawing.Size(273, 528);
            this.dg_Languages.TabIndex = 0;
            this.dg_Languages.SelectionChanged += new System.EventHandler(this.dg_Languages_SelectionChanged);
            // 
            // ColumnCountryCode
            // 
            this.ColumnCountryCode.HeaderText = "Kód země";
            this.ColumnCountryCode.Name = "ColumnCountryCode";
            this.ColumnCountryCode.ReadOnly = true;
            this.ColumnCountryCode.Width = 80;
            // 
            // ColumnLanguageName
            // 
            this.ColumnLanguageName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.ColumnLanguageName.HeaderText = "Jazyk";
            this.ColumnLanguageName.Name = "ColumnLanguageName";
            this.ColumnLanguageName.ReadOnly = true;
            // 
            // ColumnLobj
            // 
            this.ColumnLobj.HeaderText = "Column2";
            this.ColumnLobj.Name = "ColumnLobj";
            this.ColumnLobj.ReadOnly = true;
            this.ColumnLobj.Visible = false;
            // 
            // contextMenuLanguages
            // 
            this.contextMenuLanguages.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemRemoveSelectedLanguage});
            this.contextMenuLanguages.Name = "contextMenuLanguages";
            this.contextMenuLanguages.Size = new System.Drawing.Size(190, 26);
            // 
            // MenuItemRemoveSelectedLanguage
            // 
            this.MenuItemRemoveSelectedLanguage.Name = "MenuItemRemoveSelectedLanguage";
            this.MenuItemRemoveSelectedLanguage.Size = new System.Drawing.Size(189, 22);
            this.MenuItemRemoveSelectedLanguage.Text = "Odebrat zvolený jazyk";
            this.MenuItemRemoveSelectedLanguage.Click += new System.EventHandler(this.OnMenuItemRemoveSelectedLanguageClick);
            // 
            // dg_TranslationMutations
            // 
            this.dg_TranslationMutations.AllowUserToAddRows = false;
            this.dg_TranslationMutations.AllowUserToDeleteRows = false;
            this.dg_TranslationMutations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dg_TranslationMutations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.ColumnMutationLangugae,
            this.Column1,
            this.ColumnMutationCultureCode,
            this.ColumnMutationKey});
            this.dg_TranslationMutations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dg_TranslationMutations.Location = new System.Drawing.Point(282, 365);
            this.dg_TranslationMutations.Name = "dg_TranslationMutations";
            this.dg_TranslationMutations.Size = new System.Drawing.Size(731, 166);
            this.dg_TranslationMutations.TabIndex = 2;
            this.dg_TranslationMutations.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dg_TranslationMutations_CellEndEdit);
            // 
            // ColumnMutationLangugae
            // 
            this.ColumnMutationLangugae.HeaderText = "Jazyk";
            this.ColumnMutationLangugae.Name = "ColumnMutationLangugae";
            this.ColumnMutationLangugae.ReadOnly = true;
            this.ColumnMutationLangugae.Width = 180;
            // 
            // Column1
            // 
            this.Column1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.Column1.HeaderText = "Překlad";
            this.Column1.Name = "Column1";
            // 
            // ColumnMutationCultureCode
            // 
            this.ColumnMutationCultureCode.HeaderText = "ColumnCultureCode";
            this.ColumnMutationCultureCode.Name = "ColumnMutationCultureCode";
            this.ColumnMutationCultureCode.Visible = false;
            // 
            // ColumnMutationKey
            // 
            this.ColumnMutationKey.HeaderText = "Key";
            this.ColumnMutationKey.Name = "ColumnMutationKey";
            this.ColumnMutationKey.Visible = false;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Location = new System.Drawing.Point(282, 342);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(731, 20);
            this.label1.TabIndex = 3;
            this.label1.Text = "Překlady v ostatních jazycích";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // MainMenu
            // 
            this.MainMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.akceToolStripMenuItem});
            this.MainMenu.Location = new System.Drawing.Point(0, 0);
            this.MainMenu.Name = "MainMenu";
            this.MainMenu.Size = new System.Drawing.Size(1022, 24);
            this.MainMenu.TabIndex = 1;
            this.MainMenu.Text = "menuStrip1";
            // 
            // akceToolStripMenuItem
            // 
            this.akceToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.MenuItemAddLanguageMutation,
            this.MenuItemSynchronize,
            this.mi_ImportRESX,
            this.mi_SwitchLanguage});
            this.akceToolStripMenuItem.Name = "akceToolStripMenuItem";
            this.akceToolStripMenuItem.Size = new System.Drawing.Size(45, 20);
            this.akceToolStripMenuItem.Text = "Akce";
            // 
            // MenuItemAddLanguageMutation
            // 
            this.MenuItemAddLanguageMutation.Name = "MenuItemAddLanguageMutation";
            this.MenuItemAddLanguageMutation.Size = new System.Drawing.Size(184, 22);
            this.MenuItemAddLanguageMutation.Text = "Přidat jazyk";
            this.MenuItemAddLanguageMutation.Click += new System.EventHandler(this.OnMenuItemAddLanguageMutation);
            // 
            // MenuItemSynchronize
            // 
            this.MenuItemSynchronize.Name = "MenuItemSynchronize";
            this.MenuItemSynchronize.Size = new System.Drawing.Size(184, 22);
            this.MenuItemSynchronize.Text = "Synchronizovat klíče";
            this.MenuItemSynchronize.Click += new System.EventHandler(this.OnMenuItemSynchronizeClick);
            // 
            // mi_ImportRESX
            // 
            this.mi_ImportRESX.Name = "mi_ImportRESX";
            this.mi_ImportRESX.Size = new System.Drawing.Size(184, 22);
            this.mi_ImportRESX.Text = "Importovat RESX";
            this.mi_ImportRESX.Click += new System.EventHandler(this.OnMenuItemImportRESX_Click);
            // 
            // mi_SwitchLanguage
            // 
            this.mi_SwitchLanguage.Name = "mi_SwitchLanguage";
            this.mi_SwitchLanguage.Size = new System.Drawing.Size(184, 22);
            this.mi_SwitchLanguage.Text = "Nastavit aktivní jazyk";
            this.mi_SwitchLanguage.Click += new System.EventHandler(this.OnMenuItemSwitchLanguage_Click);
            // 
            // ofd
            // 
            this.ofd.Filter = "RESX files|*.resx";
            // 
            // LanguageDefinitionsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1022, 603);
            this.Controls.Add(this.tableLayoutPanel1);
            this.Controls.Add(this.MainMenu);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "LanguageDefinitionsForm";
            this.Text = "Definované jazyky";
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dg_Translations)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dg_Languages)).EndInit();
            this.contextMenuLanguages.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dg_TranslationMutations)).EndInit();
            this.MainMenu.ResumeLayout(false);
            this.MainMenu.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
