#region |Using directives|

using System;
using System.Configuration;
using System.Data;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;

using Shared;

#endregion

namespace Correspondence
{
    /// <summary>
    /// The program's start: signs in with the settings of App.config (LoginName stands in for the
    /// suite's sign-in) and opens the form named on the command line.
    /// </summary>
    public static class Program
    {
        const string sUsage = "usage: Correspondence.exe new [GENO_KEY] | open <IDOC_ID> | preview <IDOC_ID> | tracking <CORR_ID> | signatures [LOGIN]";

        [STAThread]
        static int Main(string[] args)
        {
            System.Collections.Specialized.NameValueCollection oSettings = ConfigurationManager.AppSettings;
            Tools oTools = new Tools(ConfigurationManager.ConnectionStrings["Correspondence"].ConnectionString,
                                     oSettings["LoginName"],
                                     oSettings["ApplicationName"],
                                     Path.Combine(Application.StartupPath, oSettings["ApplicationPath"]));
            oTools.Locale = oSettings["Locale"];
            oTools.sLocalDateTimeFormat = oSettings["LocalDateTimeFormat"];
            Thread.CurrentThread.CurrentCulture = new CultureInfo(oSettings["Culture"]);
            oTools.LogOnServerID = Convert.ToInt32(oSettings["LogOnServerID"]);
            oTools.FileStorePath = Path.Combine(Application.StartupPath, oSettings["FileStorePath"]);
            if (!string.IsNullOrEmpty(oSettings["MailPickupDirectory"]))
                oTools.MailPickupDirectory = Path.Combine(Application.StartupPath, oSettings["MailPickupDirectory"]);
            oTools.ShowUploadManager = oTools.ConvertToInt(oSettings["ShowUploadManager"]);

            Application.EnableVisualStyles();
            Form oForm = OpenForm(ref oTools, args);
            if (oForm == null)
            {
                Console.Error.WriteLine(sUsage);
                return 1;
            }
            Application.Run(oForm);
            return 0;
        }

        /// <summary>The form that the command line names, or null. The session gets the main program's
        /// objects (ShowObj, CorrObj) here. "new [GENO_KEY]" composes a correspondence (in that genealogy), "open IDOC_ID"
        /// reopens a saved draft; "preview IDOC_ID" shows one, to its sender as its creator (no Reply, Reply All).
        /// "signatures LOGIN" opens LOGIN's signatures as the user master does: only an administrator may change them.</summary>
        public static Form OpenForm(ref Tools oTools, string[] args)
        {
            int iId = 0;
            oTools.oIShowObj = new ShowObj(ref oTools);
            oTools.oICorrObj = new CorrObj(ref oTools);
            if (args.Length >= 1 && args.Length <= 2 && args[0] == "new" && (args.Length == 1 || int.TryParse(args[1], out iId)))
                return new frmNewCorrespondence(ref oTools) { DocGenKey = iId };
            if (args.Length == 2 && args[0] == "open" && int.TryParse(args[1], out iId))
                return new frmNewCorrespondence(ref oTools) { DocumentID = iId };
            if (args.Length == 2 && args[0] == "preview" && int.TryParse(args[1], out iId))
            {
                DataSet oDs = null;
                string sErr = string.Empty;
                frmMailPreview oPreview = new frmMailPreview(ref oTools) { iCorrespondenceId = iId };
                if (oTools.Query("SELECT 1 FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0 AND MAIL_FROM = @p1", new object[] { iId, oTools.LoginName }, ref oDs, ref sErr) == 1)
                    oPreview.bIsCreator = oDs.Tables[0].Rows.Count > 0;
                return oPreview;
            }
            if (args.Length == 2 && args[0] == "tracking" && int.TryParse(args[1], out iId))
                return new frmCorrespondenceTracking(ref oTools, iId);
            if ((args.Length == 1 || args.Length == 2) && args[0] == "signatures")
            {
                frmSignatures oSignatures = new frmSignatures(ref oTools);
                if (args.Length == 2)
                {
                    oSignatures.bUserMaster = true;
                    oSignatures.sLoginName = args[1];
                }
                return oSignatures;
            }
            return null;
        }
    }
}
