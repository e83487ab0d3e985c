#region |Using directives|

using System;
using System.Configuration;
using System.IO;
using System.Windows.Forms;

using Shared;

#endregion

namespace Correspondence
{
    /// <summary>
    /// The program's start: signs in with the settings of App.config (LoginName stands in for the
    /// suite's sign-in) and opens the form named on the command line.
    /// </summary>
    public static partial class Program
    {
        const string sUsage = "usage: Correspondence.exe tracking <CORR_ID> | signatures [LOGIN] | preview <IDOC_ID>";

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
            oTools.LogOnServerID = Convert.ToInt32(oSettings["LogOnServerID"]);
            oTools.FileStorePath = Path.Combine(Application.StartupPath, oSettings["FileStorePath"]);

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
        /// objects (ShowObj; CorrObj in OpenPreview) here. "signatures LOGIN" opens LOGIN's signatures as the user master does: only an
        /// administrator may change them.</summary>
        public static Form OpenForm(ref Tools oTools, string[] args)
        {
            int iId = 0;
            oTools.oIShowObj = new ShowObj(ref oTools);
            Form oForm = null;
            OpenPreview(ref oTools, args, ref oForm);
            if (oForm != null)
                return oForm;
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

        /// <summary>The preview's part of the start (PreviewStart.cs): sets Tools.oICorrObj and opens "preview IDOC_ID".
        /// It joins the build with frmMailPreview (README, files left out).</summary>
        static partial void OpenPreview(ref Tools oTools, string[] args, ref Form oForm);
    }
}
