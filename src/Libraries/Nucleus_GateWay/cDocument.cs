#region |Using directives|

using System.Data;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The Nucleus gateway's document and correspondence calls.</summary>
    public class cDocument
    {
        Tools oTools;

        public cDocument(ref Tools roTools)
        {
            oTools = roTools;
        }

        /// <summary>
        /// The recipients of correspondence iCorrId (To, then Cc) with the time each one read it:
        /// Tables[0] RECIPIENTS, READ_ON (null while unread). No rows for an unknown CORR_ID.
        /// </summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetMailTrackingDetails(int iCorrId, ref DataSet oDs, ref string sErr)
        {
            if (oTools.Query("SELECT RECIPIENTS, READ_ON FROM CORRESPONDENCE_RECIPIENTS WHERE CORR_ID = @p0 ORDER BY RECIPIENTS_TYPE, RECIPIENTS",
                             new object[] { iCorrId }, ref oDs, ref sErr) != 1)
                return NucleusEnumerators.ReturnCode_Nucleus.Error;
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }
    }
}
