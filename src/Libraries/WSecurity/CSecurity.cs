#region |Using directives|

using System.Data;
using Shared;

#endregion

namespace WSecurity
{
    /// <summary>
    /// Rights on the suite's objects: table OBJECT_RIGHTS grants a user group an access (SecurityAccess) to an object
    /// (OBJECT_TYPE = NucleusEnumerators.Nucleus_Objects, OBJECT_ID, e.g. a document's IDOC_ID). An object without rows
    /// is open to everyone; one with rows only to the members of the groups they name for that access.
    /// </summary>
    public class CSecurity
    {
        public enum SecurityAccess { Read = 1, ReadOnly = 2, Send = 3, EditMode = 4 }

        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public CSecurity(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        #region |Rights|

        /// <summary>
        /// True if sLoginName has access eAccess to object iObjectId of type eObject. False with the reason in sErr
        /// otherwise; "Program error. Invalid parameters." for no object or no login.
        /// </summary>
        public bool SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects eObject, int iObjectId, string sLoginName, SecurityAccess eAccess, ref string sErr)
        {
            if (iObjectId <= 0 || string.IsNullOrEmpty(sLoginName))
            {
                sErr = "Program error. Invalid parameters.";
                return false;
            }
            DataSet oDs = null;
            if (oTools.Query("SELECT COUNT(*) AS N_RIGHTS, COUNT(UIG.LOGIN_NAME) AS N_GRANTED FROM OBJECT_RIGHTS R " +
                             "LEFT JOIN USERS_IN_GROUP UIG ON UIG.GROUP_CODE = R.GROUP_CODE AND UIG.LOGIN_NAME = @p3 AND R.ACCESS_TYPE = @p2 " +
                             "WHERE R.OBJECT_TYPE = @p0 AND R.OBJECT_ID = @p1",
                             new object[] { (int)eObject, iObjectId, (int)eAccess, sLoginName }, ref oDs, ref sErr) != 1)
                return false;
            DataRow oRow = oDs.Tables[0].Rows[0];
            if ((long)oRow["N_RIGHTS"] == 0 || (long)oRow["N_GRANTED"] > 0)
                return true;
            sErr = sLoginName + " has no " + eAccess + " access to " + eObject + " " + iObjectId + ".";
            return false;
        }

        /// <summary>True if sLoginName has access eAccess to genealogy iGenoKey (eObject: Nucleus_Objects.GENEALOGY), as
        /// SM_CheckSecurity decides for any object.</summary>
        public bool SM_CheckGenealogySecurity(NucleusEnumerators.Nucleus_Objects eObject, int iGenoKey, string sLoginName, SecurityAccess eAccess, ref string sErr)
        {
            return SM_CheckSecurity(eObject, iGenoKey, sLoginName, eAccess, ref sErr);
        }

        /// <summary>SM_CheckSecurity for the callers that pass the error as out (C# cannot overload on ref and out
        /// alone, so this one takes the object id as long).</summary>
        public bool SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects eObject, long iObjectId, string sLoginName, SecurityAccess eAccess, out string sErr)
        {
            sErr = string.Empty;
            return SM_CheckSecurity(eObject, (int)iObjectId, sLoginName, eAccess, ref sErr);
        }

        #endregion
    }
}
