/*
 * Reads project data for the gateway: GetProjectDetails builds a new DataSet holding one table for
 * each property it handles, here the external resources ordered by e-mail address.
 */
#region |Using directives|

using System.Collections.Generic;
using System.Data;
using Shared;

#endregion

namespace Nucleus_GateWay
{
    /// <summary>The gateway's project (ORDER_MASTER) calls.</summary>
    public class cProject
    {
        #region |Class level variables|

        Tools oTools;

        #endregion

        #region |Constructor|

        public cProject(ref Tools roTools)
        {
            oTools = roTools;
        }

        #endregion

        /// <summary>The properties lstProperties of project iOrderId, a table each: ExtResources, its external resources
        /// (ORDER_RESOURCES_EXT: ORDER_ID, RESOURCE_NAME, EMAIL_ADDRESS). sLoginName: who asks.</summary>
        public NucleusEnumerators.ReturnCode_Nucleus GetProjectDetails(int iOrderId, string sLoginName, ref DataSet oDs, List<NucleusEnumerators.Project.ProjectProperties> lstProperties, ref string sErr)
        {
            oDs = new DataSet();
            // Properties other than ExtResources add nothing, and an empty list gives an empty
            // DataSet and Success.
            if (lstProperties.Contains(NucleusEnumerators.Project.ProjectProperties.ExtResources))
            {
                DataSet oResources = null;
                if (oTools.Query("SELECT ORDER_ID, RESOURCE_NAME, EMAIL_ADDRESS FROM ORDER_RESOURCES_EXT WHERE ORDER_ID = @p0 ORDER BY EMAIL_ADDRESS",
                                 new object[] { iOrderId }, ref oResources, ref sErr) != 1)
                    return NucleusEnumerators.ReturnCode_Nucleus.Failure;
                DataTable oTable = oResources.Tables[0];
                // A DataTable can belong to only one DataSet, so it is taken out of the query's
                // result before it is renamed and added to oDs.
                oResources.Tables.Remove(oTable);
                oTable.TableName = "ORDER_RESOURCES_EXT";
                oDs.Tables.Add(oTable);
            }
            return NucleusEnumerators.ReturnCode_Nucleus.Success;
        }
    }
}
