#region |Using directives|

using System.Data;
using Shared;

#endregion

namespace Correspondence
{
    /// <summary>
    /// What the suite's main program does for the forms (Tools.oIShowObj); the start creates it.
    /// </summary>
    public class ShowObj : IShowObj
    {
        /// <summary>USER_GROUP_MSTR.GROUP_DESC of the administrators' group.</summary>
        const string sAdminGroup = "Administrators";

        Tools oTools;

        public ShowObj(ref Tools roTools)
        {
            oTools = roTools;
        }

        public int UserInAdminGroup(ref bool bAdmin, ref string sErr)
        {
            DataSet oDs = null;
            if (oTools.Query("SELECT 1 FROM USERS_IN_GROUP UIG INNER JOIN USER_GROUP_MSTR UGM ON UGM.GROUP_CODE = UIG.GROUP_CODE " +
                             "WHERE UIG.LOGIN_NAME = @p0 AND UGM.GROUP_DESC = @p1", new object[] { oTools.LoginName, sAdminGroup }, ref oDs, ref sErr) != 1)
                return -1;
            bAdmin = oDs.Tables[0].Rows.Count > 0;
            return 1;
        }

        public int Add_File(ref int iFileId, string sFilePath, ref string sErr, NucleusEnumerators.Document.DocumentType eDocumentType)
        {
            FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
            return oFileManager.Add(ref iFileId, sFilePath, ref sErr);
        }
    }
}
