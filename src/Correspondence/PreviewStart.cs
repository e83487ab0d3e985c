#region |Using directives|

using System.Data;
using System.Windows.Forms;
using Shared;

#endregion

namespace Correspondence
{
    public static partial class Program
    {
        /// <summary>Every session gets the main program's CorrObj; "preview IDOC_ID" shows correspondence IDOC_ID, to its
        /// sender as its creator (no Reply, Reply All).</summary>
        static partial void OpenPreview(ref Tools oTools, string[] args, ref Form oForm)
        {
            int iId = 0;
            oTools.oICorrObj = new CorrObj(ref oTools);
            if (args.Length == 2 && args[0] == "preview" && int.TryParse(args[1], out iId))
            {
                DataSet oDs = null;
                string sErr = string.Empty;
                frmMailPreview oPreview = new frmMailPreview(ref oTools) { iCorrespondenceId = iId };
                if (oTools.Query("SELECT 1 FROM DOC_CORRESPONDENCE WHERE IDOC_ID = @p0 AND MAIL_FROM = @p1", new object[] { iId, oTools.LoginName }, ref oDs, ref sErr) == 1)
                    oPreview.bIsCreator = oDs.Tables[0].Rows.Count > 0;
                oForm = oPreview;
            }
        }
    }
}
