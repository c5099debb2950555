namespace LIJSTEN
{
    partial class LIJSTEN_M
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
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.M_LIJSTEN = new System.Windows.Forms.ToolStripMenuItem();
            this.M_LIJSTEN_OPEN = new System.Windows.Forms.ToolStripMenuItem();
            this.M_LIJSTEN_CLOSE = new System.Windows.Forms.ToolStripMenuItem();
            this.M_LIJSTEN_ENCRYPTED = new System.Windows.Forms.ToolStripMenuItem();
            this.M_LIJSTEN_IMPORTEXCEL = new System.Windows.Forms.ToolStripMenuItem();
            this.M_TERUG = new System.Windows.Forms.ToolStripMenuItem();
            this.M_SETUP = new System.Windows.Forms.ToolStripMenuItem();
            this.M_SETUP_TOKENCOL = new System.Windows.Forms.ToolStripMenuItem();
            this.M_SETUP_EMAILCOL = new System.Windows.Forms.ToolStripMenuItem();
            this.M_SETUP_EXCELFILE = new System.Windows.Forms.ToolStripMenuItem();
            this.TABEL = new System.Windows.Forms.DataGridView();
            this.DataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.M_SETUP_SHEETNR = new System.Windows.Forms.ToolStripMenuItem();
            this.menuStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.TABEL)).BeginInit();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.M_LIJSTEN,
            this.M_TERUG,
            this.M_SETUP});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(800, 24);
            this.menuStrip1.TabIndex = 1;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // M_LIJSTEN
            // 
            this.M_LIJSTEN.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.M_LIJSTEN_OPEN,
            this.M_LIJSTEN_CLOSE,
            this.M_LIJSTEN_ENCRYPTED,
            this.M_LIJSTEN_IMPORTEXCEL});
            this.M_LIJSTEN.Name = "M_LIJSTEN";
            this.M_LIJSTEN.Size = new System.Drawing.Size(53, 20);
            this.M_LIJSTEN.Text = "Lijsten";
            // 
            // M_LIJSTEN_OPEN
            // 
            this.M_LIJSTEN_OPEN.Name = "M_LIJSTEN_OPEN";
            this.M_LIJSTEN_OPEN.Size = new System.Drawing.Size(249, 22);
            this.M_LIJSTEN_OPEN.Text = "OpenLijst";
            this.M_LIJSTEN_OPEN.Click += new System.EventHandler(this.M_LIJSTEN_OPEN_Click);
            // 
            // M_LIJSTEN_CLOSE
            // 
            this.M_LIJSTEN_CLOSE.Name = "M_LIJSTEN_CLOSE";
            this.M_LIJSTEN_CLOSE.Size = new System.Drawing.Size(249, 22);
            this.M_LIJSTEN_CLOSE.Text = "SluitLijst";
            this.M_LIJSTEN_CLOSE.Click += new System.EventHandler(this.M_LIJSTEN_CLOSE_Click);
            // 
            // M_LIJSTEN_ENCRYPTED
            // 
            this.M_LIJSTEN_ENCRYPTED.Name = "M_LIJSTEN_ENCRYPTED";
            this.M_LIJSTEN_ENCRYPTED.Size = new System.Drawing.Size(249, 22);
            this.M_LIJSTEN_ENCRYPTED.Text = "Veiligheid";
            this.M_LIJSTEN_ENCRYPTED.Click += new System.EventHandler(this.M_LIJSTEN_ENCRYPTED_Click);
            // 
            // M_LIJSTEN_IMPORTEXCEL
            // 
            this.M_LIJSTEN_IMPORTEXCEL.Name = "M_LIJSTEN_IMPORTEXCEL";
            this.M_LIJSTEN_IMPORTEXCEL.Size = new System.Drawing.Size(249, 22);
            this.M_LIJSTEN_IMPORTEXCEL.Text = "Import velden uit EXCEL (xlsx) file";
            this.M_LIJSTEN_IMPORTEXCEL.Click += new System.EventHandler(this.M_LIJSTEN_IMPORTEXCEL_Click);
            // 
            // M_TERUG
            // 
            this.M_TERUG.Name = "M_TERUG";
            this.M_TERUG.Size = new System.Drawing.Size(49, 20);
            this.M_TERUG.Text = "Terug";
            this.M_TERUG.Click += new System.EventHandler(this.M_TERUG_Click);
            // 
            // M_SETUP
            // 
            this.M_SETUP.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.M_SETUP_TOKENCOL,
            this.M_SETUP_EMAILCOL,
            this.M_SETUP_SHEETNR,
            this.M_SETUP_EXCELFILE});
            this.M_SETUP.Name = "M_SETUP";
            this.M_SETUP.Size = new System.Drawing.Size(148, 20);
            this.M_SETUP.Text = "Lijst instellingen (EXCEL)";
            // 
            // M_SETUP_TOKENCOL
            // 
            this.M_SETUP_TOKENCOL.Name = "M_SETUP_TOKENCOL";
            this.M_SETUP_TOKENCOL.Size = new System.Drawing.Size(216, 22);
            this.M_SETUP_TOKENCOL.Text = "Nummer Token kolom";
            this.M_SETUP_TOKENCOL.Click += new System.EventHandler(this.M_SETUP_TOKENCOL_Click);
            // 
            // M_SETUP_EMAILCOL
            // 
            this.M_SETUP_EMAILCOL.Name = "M_SETUP_EMAILCOL";
            this.M_SETUP_EMAILCOL.Size = new System.Drawing.Size(216, 22);
            this.M_SETUP_EMAILCOL.Text = "Nummer E-mail kolom";
            this.M_SETUP_EMAILCOL.Click += new System.EventHandler(this.M_SETUP_EMAILCOL_Click);
            // 
            // M_SETUP_EXCELFILE
            // 
            this.M_SETUP_EXCELFILE.Name = "M_SETUP_EXCELFILE";
            this.M_SETUP_EXCELFILE.Size = new System.Drawing.Size(216, 22);
            this.M_SETUP_EXCELFILE.Text = "Load/Reload EXCEL data";
            this.M_SETUP_EXCELFILE.Click += new System.EventHandler(this.M_SETUP_EXCELFILE_Click);
            // 
            // TABEL
            // 
            this.TABEL.AllowUserToAddRows = false;
            this.TABEL.AllowUserToDeleteRows = false;
            this.TABEL.AllowUserToResizeRows = false;
            this.TABEL.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.TABEL.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.DataGridViewTextBoxColumn3});
            this.TABEL.Location = new System.Drawing.Point(0, 26);
            this.TABEL.Margin = new System.Windows.Forms.Padding(2);
            this.TABEL.Name = "TABEL";
            this.TABEL.RowHeadersVisible = false;
            this.TABEL.RowTemplate.Height = 24;
            this.TABEL.Size = new System.Drawing.Size(255, 117);
            this.TABEL.TabIndex = 168;
            this.TABEL.Visible = false;
            // 
            // DataGridViewTextBoxColumn3
            // 
            this.DataGridViewTextBoxColumn3.HeaderText = "Column1";
            this.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3";
            // 
            // M_SETUP_SHEETNR
            // 
            this.M_SETUP_SHEETNR.Name = "M_SETUP_SHEETNR";
            this.M_SETUP_SHEETNR.Size = new System.Drawing.Size(216, 22);
            this.M_SETUP_SHEETNR.Text = "Nummer Sheet(start van 0)";
            this.M_SETUP_SHEETNR.Click += new System.EventHandler(this.M_SETUP_SHEETNR_Click);
            // 
            // LIJSTEN_M
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(800, 450);
            this.ControlBox = false;
            this.Controls.Add(this.TABEL);
            this.Controls.Add(this.menuStrip1);
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "LIJSTEN_M";
            this.Text = "LIJSTEN_M";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.TABEL)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem M_LIJSTEN;
        private System.Windows.Forms.ToolStripMenuItem M_TERUG;
        internal System.Windows.Forms.DataGridView TABEL;
        private System.Windows.Forms.ToolStripMenuItem M_LIJSTEN_OPEN;
        private System.Windows.Forms.ToolStripMenuItem M_LIJSTEN_CLOSE;
        private System.Windows.Forms.ToolStripMenuItem M_LIJSTEN_ENCRYPTED;
        private System.Windows.Forms.DataGridViewTextBoxColumn DataGridViewTextBoxColumn3;
        private System.Windows.Forms.ToolStripMenuItem M_LIJSTEN_IMPORTEXCEL;
        private System.Windows.Forms.ToolStripMenuItem M_SETUP;
        private System.Windows.Forms.ToolStripMenuItem M_SETUP_TOKENCOL;
        private System.Windows.Forms.ToolStripMenuItem M_SETUP_EMAILCOL;
        private System.Windows.Forms.ToolStripMenuItem M_SETUP_EXCELFILE;
        private System.Windows.Forms.ToolStripMenuItem M_SETUP_SHEETNR;
    }
}
