namespace EvvoVan
{
    partial class frmImportFakturXML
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
            this.pnlDemoButtons = new System.Windows.Forms.Panel();
            this.btnImport = new System.Windows.Forms.Button();
            this.btnOpenFile = new System.Windows.Forms.Button();
            this.FileOpenDialog = new System.Windows.Forms.OpenFileDialog();
            this.mmoXML = new System.Windows.Forms.TextBox();
            this.pnlDemoButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlDemoButtons
            // 
            this.pnlDemoButtons.Controls.Add(this.btnImport);
            this.pnlDemoButtons.Controls.Add(this.btnOpenFile);
            this.pnlDemoButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlDemoButtons.Location = new System.Drawing.Point(0, 339);
            this.pnlDemoButtons.Name = "pnlDemoButtons";
            this.pnlDemoButtons.Size = new System.Drawing.Size(584, 33);
            this.pnlDemoButtons.TabIndex = 0;
            // 
            // btnImport
            // 
            this.btnImport.Enabled = false;
            this.btnImport.Location = new System.Drawing.Point(366, 3);
            this.btnImport.Name = "btnImport";
            this.btnImport.Size = new System.Drawing.Size(215, 23);
            this.btnImport.TabIndex = 1;
            this.btnImport.Text = "Import";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // btnOpenFile
            // 
            this.btnOpenFile.Location = new System.Drawing.Point(3, 3);
            this.btnOpenFile.Name = "btnOpenFile";
            this.btnOpenFile.Size = new System.Drawing.Size(300, 23);
            this.btnOpenFile.TabIndex = 0;
            this.btnOpenFile.Text = "Otwórz plik XML";
            this.btnOpenFile.UseVisualStyleBackColor = true;
            this.btnOpenFile.Click += new System.EventHandler(this.btnOpenFile_Click);
            // 
            // FileOpenDialog
            // 
            this.FileOpenDialog.DefaultExt = "xml";
            this.FileOpenDialog.Title = "Otwórz plik XML";
            // 
            // mmoXML
            // 
            this.mmoXML.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mmoXML.Location = new System.Drawing.Point(0, 0);
            this.mmoXML.Multiline = true;
            this.mmoXML.Name = "mmoXML";
            this.mmoXML.ReadOnly = true;
            this.mmoXML.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.mmoXML.Size = new System.Drawing.Size(584, 339);
            this.mmoXML.TabIndex = 1;
            // 
            // frmImportFakturXML
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(584, 372);
            this.Controls.Add(this.mmoXML);
            this.Controls.Add(this.pnlDemoButtons);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmImportFakturXML";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Import faktur z XML";
            this.Load += new System.EventHandler(this.frmImportFakturXML_Load);
            this.pnlDemoButtons.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Panel pnlDemoButtons;
        private System.Windows.Forms.Button btnImport;
        private System.Windows.Forms.Button btnOpenFile;
        private System.Windows.Forms.OpenFileDialog FileOpenDialog;
        private System.Windows.Forms.TextBox mmoXML;
    }
}
