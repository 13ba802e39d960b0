/*
 * Lets the user pick an XML file, shows its raw text read-only, and hands the file path to the
 * R2Api import. The open-file handler searches several folders for faktury.xml, falls back to a
 * file dialog, and stores the chosen path in fFileName. The import handler reads that same field,
 * so Import stays disabled until a non-empty file has been loaded.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.IO;

namespace EvvoVan
{
    public partial class frmImportFakturXML : Form
    {
        /// <summary>
        /// Injected through the constructor and used only by the import handler.
        /// </summary>
        R2Api fApi;
        string fFileName;
        
        public frmImportFakturXML(R2Api aApi)
            : base()
        {
            InitializeComponent();
            fApi = aApi;
        }

        private void frmImportFakturXML_Load(object sender, EventArgs e)
        {
        }

        private void btnOpenFile_Click(object sender, EventArgs e)
        {
            string filePath = "";
            // The key is opened read-only, and a missing key leaves filePath empty.
            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\Quarebex\\EvvoVan", false);
            if (rk != null)
                {
                    try
                    {
                        // A value that is not a string throws on the cast and falls back to the
                        // startup folder.
                        filePath = (string)rk.GetValue("DemoXLSLastPath") ?? "";
                    } catch
                    {
                        filePath = Application.StartupPath;
                    }
                    rk.Close();
                }
            // Ensures exactly one trailing separator, so both "C:\data" and "C:\data\" become
            // "C:\data\" before the file name is appended.
            filePath = filePath.TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            if (!System.IO.File.Exists(filePath + "faktury.xml"))
            {
                filePath = Application.ExecutablePath;
                filePath = Directory.GetParent(filePath).FullName;
                filePath += Path.DirectorySeparatorChar + "DEMOS" + Path.DirectorySeparatorChar + "FILES" + Path.DirectorySeparatorChar;
                if (!System.IO.File.Exists(filePath + "faktury.xml"))
                {
                    // Second fallback is the DEMOS\FILES folder one level above the executable's
                    // folder; it is not checked here.
                    filePath = Directory.GetParent(Application.ExecutablePath).FullName;
                    filePath = Directory.GetParent(filePath).FullName;
                    filePath += Path.DirectorySeparatorChar + "DEMOS" + Path.DirectorySeparatorChar + "FILES" + Path.DirectorySeparatorChar;
                }
            }
            fFileName = filePath + "faktury.xml";
            // The dialog opens only when no candidate exists; a cancelled dialog leaves a missing
            // path, which the else branch clears.
            if (!System.IO.File.Exists(fFileName))
                if (FileOpenDialog.ShowDialog() == DialogResult.OK) fFileName = FileOpenDialog.FileName;
            if (System.IO.File.Exists(fFileName))
            {
                btnOpenFile.Text = fFileName;
                mmoXML.Text = File.ReadAllText(fFileName);
                btnImport.Enabled = mmoXML.Text.Length > 0;
            } else fFileName = "";   
        }

        private void btnImport_Click(object sender, EventArgs e)
        {
            // Does nothing if no file was chosen or it was deleted after opening.
            if (System.IO.File.Exists(fFileName))
            {
                fApi.ApiSetDates(DateTime.MinValue, DateTime.MinValue, 2016, 11);
                if (fApi.ImportFakturFromXML(fFileName) != 0)
                {
                    // A nonzero result counts as failure, and the exception escapes the click
                    // handler.
                    throw new Exception(fApi.GetLastError());
                }
                MessageBox.Show("Import faktur z XMLa zakończony powodzeniem.", "Informacja", 
                                    MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }
    }
}
