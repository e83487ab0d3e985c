using System.IO;
using System.Windows.Forms;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>What the tests of the forms share: opening a form, a form's controls and tool strip buttons, the forms' temp folder,
    /// files in the file store.</summary>
    public abstract class FormTests
    {
        /// <summary>Opens the form that the program's start opens with these arguments, as oTools's user, and shows it.</summary>
        protected static Form Open(Tools oTools, params string[] args)
        {
            Form oForm = Correspondence.Program.OpenForm(ref oTools, args);
            oForm.Show();
            Application.DoEvents();
            return oForm;
        }

        protected static T Find<T>(Form oForm, string sName) where T : Control
        {
            return (T)oForm.Controls.Find(sName, true)[0];
        }

        protected static ToolStripItem Button(Form oForm, string sName)
        {
            return Find<ToolStrip>(oForm, "toolStrip1").Items[sName];
        }

        /// <summary>A form's temp folder (the forms write it below the program's folder with "\" paths).</summary>
        protected static string TempFolder(string sLoginName)
        {
            return Path.Combine(Application.StartupPath, "WRENCH TEMP", sLoginName + "_Correspondence");
        }

        /// <summary>Writes sText to the file sPath and stores it in the file store: its FILE_ID.</summary>
        protected static int Store(string sPath, string sText)
        {
            File.WriteAllText(sPath, sText);
            Tools oTools = Db.NewTools();
            int iFileId = 0;
            string sErr = string.Empty;
            Assert.True(new FileManager.FileManager(ref oTools).Add(ref iFileId, sPath, ref sErr) == 1, sErr);
            return iFileId;
        }

        /// <summary>The content of stored file iFileId.</summary>
        protected static string Stored(int iFileId)
        {
            return File.ReadAllText(Path.Combine(Db.NewTools().FileStorePath, iFileId.ToString()));
        }
    }
}
