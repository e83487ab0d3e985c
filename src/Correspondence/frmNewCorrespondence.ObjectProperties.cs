/*
 * Builds the property grid for a new correspondence from a genealogy key and a requested view id.
 * When the caller passes view id 0, a first batch of queries picks the view. That batch covers the
 * selected standard view, the user's personalized views, the cached last-used view and the
 * genealogy defaults, and each later check can override the one before. A second batch then loads
 * the field master, the view fields, the level settings, the view list, custom characteristics and
 * personalized fields. These are merged into oDsCorrespondenceProperties, filtered to the chosen
 * view and bound to grdDocProperties. Finally the method fills order, genealogy, LOV and mail-flag
 * defaults, applies the locale caption columns and runs inheritance and date setup in a fixed
 * order. Any exception stops the rest of the method and is only logged.
 */
using System;
using System.Data;
using System.Text;
using System.Windows.Forms;
using CustomProperties;

namespace Correspondence
{
    public partial class frmNewCorrespondence : Form
    {
        /// <summary>
        /// Takes the genealogy key whose properties are shown and a view id, where 0 means the view
        /// is resolved from the database. The method returns nothing. Its results are left in form
        /// fields, mainly oDsCorrespondenceProperties, oDsViewsCommon, oDsCustom, iViewType,
        /// iPersonalizeViewID and iPropertyViewValue, and in the grid's data source.
        /// </summary>
        private void ShowObjectProperties(int iGENO_KEY,int iViewID)
        {
            string[] xSQL=null; 
            StringBuilder sbSQL= new StringBuilder();
            DataSet dsProperties=null;
            string sErrorMesg=string.Empty;
            DataSet dsShowObjectProperties=new DataSet();
            DataTable dtCorrespProperties = new DataTable();
            // Resets the shared common-properties set on every call, before the key check, so
            // nothing from a previous genealogy is kept even when no queries run.
            oDsDOCpropCommon = new DataSet();
            DataTable dtCorrespondenceproperies = new DataTable();
            int iReturn = -1;
            // Selects the correspondence layout. With iMode 1 the basic rows are stamped with
            // VIEW_ID 2, the added default view is named Correspondence- Default, and the fallback
            // view id is 2.
            int iMode= 1;
           
            string sCommonWhere=string.Empty;
            string sViewName = string.Empty;
            // Both start at -1 so that an empty table 5 leaves them below the "> 0" and "== 1"
            // tests that would switch to a cached view.
            int iPreviewPersonalizedViewID=-1;
            int iIsPersonalized=-1;
            try
            {
                // Form-level state is set before anything else. iSelectedGenealogy is later passed
                // to the characteristic lookup, iViewselectAddDoc is cleared so a cached view from
                // a previous call is not reused, and the numbering option is set to 1.
                iSelectedGenealogy = iGENO_KEY;
                iViewselectAddDoc = -1;
                iCorrespNumberingOption = 1;
                // With key -1 no query runs. dsShowObjectProperties stays an empty set, so both
                // branches below find no tables, and execution moves straight to the locale and
                // grid steps.
                if (iGENO_KEY != -1)
                {
                    // A fresh set is created per call so merges below do not pile rows from
                    // earlier genealogies onto the grid.
                    oDsCorrespondenceProperties = new DataSet();


                    // View resolution only runs when no view was requested. Otherwise the caller's
                    // id is kept and dsProperties stays null, so every later step that reads the
                    // genealogy string from it is skipped.
                    if (iViewID == 0)
                    {
                        sbSQL = new StringBuilder();
                        xSQL = new string[1];
                        // The batch returns six result sets that are read by position. 0 is the
                        // selected view with its order id, 1 the non-basic views, 2 the genealogy
                        // string with GENO_CORRES, 3 this login's personalized views, 4 cached
                        // views that still have fields, and 5 all cached views for this login.
                        sbSQL.Append("*, SELECT OGV.VIEW_ID,OGV.VIEW_NAME,PV.ORDER_ID  FROM OBJECT_GENO_VIEW_LINK OGF ");
                        sbSQL.Append(" INNER JOIN OBJECT_GENO_VIEWS OGV  ON OGF.VIEW_ID = OGV.VIEW_ID ");
                        sbSQL.Append(" LEFT JOIN PROJECT_VIEW PV  ON PV.VIEW_ID = OGV.VIEW_ID ");
                        sbSQL.Append(" WHERE GENO_KEY=" + iGENO_KEY + "AND IS_SELECTED_VIEW= 1 AND OGF.CUSTOMIZE_OBJECT=0;");

                        sbSQL.Append(" SELECT VIEW_ID,VIEW_NAME FROM  OBJECT_GENO_VIEWS  WHERE IS_BASIC = 0 ;");
                        sbSQL.Append(" SELECT GENEALOGY_STRING,ISNULL(GENO_CORRES,0)as GENO_CORRES FROM GENEALOGY inner join DP_LEVEL_DOC on GENEALOGY.GENO_KEY= DP_LEVEL_DOC.GENO_KEY WHERE GENEALOGY.GENO_KEY =" + iGENO_KEY + ";");
                        // The login name passes through oTools.CompileSQL before being placed
                        // inside the N'' literal, as is done for every login-name filter in this
                        // method.
                        sbSQL.Append(" SELECT DISTINCT VIEW_ID FROM OBJECT_GENO_FIELDS_PERSONALIZE WHERE GENO_KEY=" + iGENO_KEY + " AND LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'");
                        sbSQL.Append(" AND CUSTOMIZE_OBJECT =0");
                        sbSQL.Append(";");
                        sbSQL.Append("SELECT DISTINCT V1.VIEW_ID,V1.IS_PERSONALIZE FROM OBJECT_VIEWS_CACHE V1 INNER JOIN OBJECT_GENO_FIELDS V2  ");
                        sbSQL.Append("ON V1.VIEW_ID =V2.VIEW_ID AND V1.GENO_KEY =V2.GENO_KEY ");
                        sbSQL.Append(" WHERE V1.GENO_KEY=" + iGENO_KEY + " AND V1.LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "'");
                        sbSQL.Append(" AND V1.CUSTOMIZE_OBJECT =0");
                        sbSQL.Append(" ; SELECT DISTINCT VIEW_ID,IS_PERSONALIZE FROM OBJECT_VIEWS_CACHE " +
                                            " WHERE  GENO_KEY=" + iGENO_KEY + " AND LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "' AND CUSTOMIZE_OBJECT =0");
                        xSQL[0] = sbSQL.ToString();
                        // Only a return of exactly 1 is treated as success here. On any other
                        // value the view stays 0 and the later fallbacks decide it.
                        if (oTools.GetData(oTools.Native, xSQL, ref dsProperties, ref sErrorMesg) == 1)
                        {
                            if (dsProperties != null && dsProperties.Tables.Count > 0)
                            {
                                if (dsProperties.Tables[0].Rows.Count > 0)
                                {
                                    // A value that does not parse sets iViewID to 0, which keeps
                                    // it eligible for the fallbacks below because they test
                                    // "!(iViewID > 0)".
                                    int.TryParse(dsProperties.Tables[0].Rows[0]["VIEW_ID"].ToString(), out iViewID);
                                    sViewName = dsProperties.Tables[0].Rows[0]["VIEW_NAME"].ToString();
                                    // The order id is stored in a form field. It later drives the
                                    // ORDER_NO lookup and the ORDER_ID default.
                                    if (dsProperties.Tables[0].Columns.Contains("ORDER_ID"))
                                        int.TryParse(dsProperties.Tables[0].Rows[0]["ORDER_ID"].ToString(), out iOrder_id);
                                }
                                if (dsProperties.Tables.Count > 2 && dsProperties.Tables[2].Rows.Count > 0)
                                    sGENEALOGYSTRING = dsProperties.Tables[2].Rows[0]["GENEALOGY_STRING"].ToString();
                                // The checks below run in sequence and each later match overwrites
                                // iViewID and iViewType. So the cached view in table 5 beats table
                                // 0, and table 4 beats both.
                                if (dsProperties.Tables.Count > 3)
                                {
                                    if (dsProperties.Tables.Count > 5 && dsProperties.Tables[5].Rows.Count > 0)
                                    {
                                        // This early read of table 5 only feeds the -2 test below.
                                        // Table 5 is parsed again after this block together with
                                        // IS_PERSONALIZE.
                                        int.TryParse(dsProperties.Tables[5].Rows[0]["VIEW_ID"].ToString(), out iPreviewPersonalizedViewID);
                                       
                                    }
                                    if (dsProperties.Tables[3].Rows.Count > 0)
                                    {
                                        // A positive personalized view id switches to the
                                        // personalized field rows (view type 1), unless the cached
                                        // preview id read just above is -2. A zero or unparsable
                                        // value, or no row at all, resets the form to the standard
                                        // rows with id -1.
                                        int.TryParse(dsProperties.Tables[3].Rows[0]["VIEW_ID"].ToString(), out iPersonalizeViewID);
                                        if (iPersonalizeViewID > 0)
                                        {
                                            if (iPreviewPersonalizedViewID != -2)
                                                iViewType = 1;
                                        }
                                        else
                                        {
                                            iPersonalizeViewID = -1;
                                            iViewType = 0;
                                        }
                                    }
                                    else
                                    {
                                        iPersonalizeViewID = -1;
                                        iViewType = 0;
                                    }
                                }
                                // Example: if table 3 gave view 7 and table 5 holds VIEW_ID 7 with
                                // IS_PERSONALIZE 1, then iViewType becomes 1 and iViewID becomes
                                // 7. With IS_PERSONALIZE 0, the same view 7 is shown from the
                                // standard rows with iViewType 0.
                                if (dsProperties.Tables.Count > 5 && dsProperties.Tables[5].Rows.Count > 0)
                                {
                                    int.TryParse(dsProperties.Tables[5].Rows[0]["VIEW_ID"].ToString(), out iPreviewPersonalizedViewID);
                                    int.TryParse(dsProperties.Tables[5].Rows[0]["IS_PERSONALIZE"].ToString(), out iIsPersonalized);
                                    if (iPreviewPersonalizedViewID > 0)
                                    {
                                        if (iPersonalizeViewID == iPreviewPersonalizedViewID && iIsPersonalized == 1)
                                            iViewType = 1;
                                        else
                                            iViewType = 0;
                                        iViewID = iPreviewPersonalizedViewID;
                                    }
                                }
                                // Table 4 only lists cached views that still have rows in
                                // OBJECT_GENO_FIELDS, so a match here is preferred over the plain
                                // cache row in table 5.
                                if (dsProperties.Tables.Count > 4)
                                {
                                    bool bPersonalizedviewDeleted = false;
                                    int iIsViewPersonalized = -1;
                                    if (dsProperties.Tables[4].Rows.Count > 0)
                                    {
                                        // The parsed id is kept in the form field
                                        // iViewselectAddDoc, so it outlives this call and is reset
                                        // to -1 at the start of the next one.
                                        int.TryParse(dsProperties.Tables[4].Rows[0]["VIEW_ID"].ToString(), out iViewselectAddDoc);
                                        int.TryParse(dsProperties.Tables[4].Rows[0]["IS_PERSONALIZE"].ToString(), out iIsViewPersonalized);
                                        if (iViewselectAddDoc > 0)
                                        {
                                            //if current view is either default or basic and not personalized, 
                                            //ignore personalized view and do not fetch properties of personalized view to display.
                                            if ((iViewselectAddDoc == 1 || iViewselectAddDoc == 2) && iIsViewPersonalized != 1)
                                            {
                                                bPersonalizedviewDeleted = false;
                                            }
                                            else if (iViewselectAddDoc > 2)
                                            {
                                                //since personalized view has only one record for all objects and uses a separate table for storing properties
                                                //ignore requested personalized view and fetch basic view from header view list if no record had standard view
                                                if (!(dsProperties != null && dsProperties.Tables.Count > 0 && dsProperties.Tables[0].Rows.Count > 0))
                                                {
                                                    // Reached only when table 0 returned no selected
                                                    // view. If the login also has no personalized view,
                                                    // the cached id is dropped and iViewID keeps
                                                    // whatever earlier steps set.
                                                    if (dsProperties.Tables[3].Rows.Count == 0)
                                                    {
                                                        bPersonalizedviewDeleted = true;
                                                        iViewselectAddDoc = -1; //revert to basic view
                                                        iIsViewPersonalized = -1;
                                                    }
                                                }
                                            }
                                            if (bPersonalizedviewDeleted == false)
                                            {
                                                //if current view is personalized and if personalized view is still exist then fetch view from personalized view table
                                                if (iPersonalizeViewID == iViewselectAddDoc && iIsViewPersonalized == 1)
                                                    iViewType = 1;
                                                else
                                                    //if current view is personalized and personalized view deleted in admin then fetch default or basic properties
                                                    iViewType = 0;
                                                // Example: a cached row VIEW_ID 5 with
                                                // IS_PERSONALIZE 1, where the personalized view id
                                                // is also 5, ends with iViewType 1 and iViewID 5.
                                                iViewID = iViewselectAddDoc;
                                            }
                                        }
                                    }
                                }

                                if (dsProperties != null && dsProperties.Tables.Count > 2 && dsProperties.Tables[2].Rows.Count > 0)
                                {
                                    // Last fallback: if neither the selected view nor a cached
                                    // view was found, or the id is still not positive, the view
                                    // comes from GENO_CORRES plus one. GENO_CORRES 1 gives view 2
                                    // (correspondence default), and 0 or null, which ISNULL turns
                                    // into 0, gives view 1.
                                    if ((dsProperties.Tables[0].Rows.Count == 0 && dsProperties.Tables[4].Rows.Count == 0) || !(iViewID > 0))
                                    {
                                        int.TryParse(dsProperties.Tables[2].Rows[0]["GENO_CORRES"].ToString(), out iViewID);
                                        iViewID++;
                                    }
                                }
                            }
                        }

                    }
                    sbSQL = new StringBuilder();
                    // First statement of the main batch, read back as table 0. Its constant
                    // columns (IS_CUSTOM, VIEW_ID, GENO_KEY, default values, VIEW_TYPE 0) give it
                    // the same shape as table 1, so basic rows can later be merged into it.
                    sbSQL.Append(" *,SELECT 0 as  IS_CUSTOM,0 AS IS_LOV,0 as VIEW_ID,0 as  GENO_KEY,'' as  DEFAULT_VALUE_INTERNAL , 0 as DEFAULT_VALUE_INTERNAL_ID ,");
                    sbSQL.Append("'' DEFAULT_VALUE ,FIELD_NAME,FIELD_DESCRIPTION, OFM.FIELD_DESCRIPTION_ES,OFM.FIELD_DESCRIPTION_JA,OFM.FIELD_DESCRIPTION_RU,");
                    sbSQL.Append("OFM.FIELD_DESCRIPTION_PT,OFM.FIELD_DESCRIPTION_DE,OFM.FIELD_DESCRIPTION_FR,OFM.FIELD_DESCRIPTION_HI,OFM.FIELD_DESCRIPTION_ZH_CN,OFM.DATA_TYPE,");
                    // For the ORDER_ID field, IS_MANDATORY is forced to 1 when this level's
                    // PROJ_MANDATORY is 1. Every other field keeps its master flag.
                    sbSQL.Append("case when ISNULL((select PROJ_MANDATORY from DP_LEVEL_DOC where geno_key=" + iGENO_KEY + "),'') =  1 and FIELD_NAME ='ORDER_ID' then 1 else IS_MANDATORY end AS IS_MANDATORY,");
                    sbSQL.Append(" IS_CORRESPONDENCE,DOC_BASIC,CORR_BASIC, 0  IS_GROUP_EDITED ,OGD.GROUP_ID,OGD.GROUP_DESCRIPTION,OGD.GROUP_DESCRIPTION_ES,OGD.GROUP_DESCRIPTION_JA,OGD.GROUP_DESCRIPTION_RU,");
                    sbSQL.Append("OGD.GROUP_DESCRIPTION_PT,OGD.GROUP_DESCRIPTION_DE,OGD.GROUP_DESCRIPTION_FR,OGD.GROUP_DESCRIPTION_HI,OGD.GROUP_DESCRIPTION_ZH_CN, 0 AS VIEW_TYPE  ");
                    sbSQL.Append(" FROM OBJECT_FIELD_MSTR OFM LEFT JOIN OBJECT_GENO_GROUP OGD ON OFM.GROUP_ID=OGD.GROUP_ID where CUSTOMIZE_OBJECT=0 and CORR_SOURCE=1;");
                    // Table 1 holds this genealogy's displayed, selected fields for every view
                    // except -1, 1 and 2, ordered by SL_NO and tagged VIEW_TYPE 0.
                    sbSQL.Append(" SELECT OFM.FIELD_DESCRIPTION, OFM.FIELD_DESCRIPTION_ES,OFM.FIELD_DESCRIPTION_JA,OFM.FIELD_DESCRIPTION_RU,OFM.FIELD_DESCRIPTION_PT,");
                    sbSQL.Append("OFM.FIELD_DESCRIPTION_DE,OFM.FIELD_DESCRIPTION_FR,OFM.FIELD_DESCRIPTION_HI,OFM.FIELD_DESCRIPTION_ZH_CN,OFM.DATA_TYPE,OGF.FIELD_NAME,");
                    sbSQL.Append("OGG.GROUP_DESCRIPTION,OGG.GROUP_DESCRIPTION_ES,OGG.GROUP_DESCRIPTION_JA,OGG.GROUP_DESCRIPTION_RU,OGG.GROUP_DESCRIPTION_PT,");
                    sbSQL.Append("OGG.GROUP_DESCRIPTION_DE,OGG.GROUP_DESCRIPTION_FR,OGG.GROUP_DESCRIPTION_HI,OGG.GROUP_DESCRIPTION_ZH_CN,GENO_KEY,OGG.GROUP_ID,OGF.IS_MANDATORY,");
                    sbSQL.Append(" DEFAULT_VALUE,OGF.IS_CORRESPONDENCE,VIEW_ID,IS_SELECTED_VIEW,IS_MODIFIED,DEFAULT_VALUE_INTERNAL,DEFAULT_VALUE_INTERNAL_ID,IS_CUSTOM,OGF.SL_NO,0 AS VIEW_TYPE ");
                    sbSQL.Append(" FROM OBJECT_GENO_FIELDS OGF ");
                    sbSQL.Append(" LEFT OUTER JOIN OBJECT_GENO_GROUP OGG ON OGG.GROUP_ID = OGF.GROUP_ID ");
                    sbSQL.Append(" LEFT OUTER JOIN OBJECT_FIELD_MSTR OFM ON OGF.FIELD_NAME = OFM.FIELD_NAME  and CORR_SOURCE=1");
                    sbSQL.Append("  AND OGF.CUSTOMIZE_OBJECT = OFM.CUSTOMIZE_OBJECT  ");
                    sbSQL.Append(" WHERE GENO_KEY=" + iGENO_KEY + " AND DISPLAY = 1 AND OGF.VIEW_ID NOT IN (-1 , 1 , 2) AND IS_SELECTED_VIEW=1 AND OGF.CUSTOMIZE_OBJECT=0  ORDER BY OGF.SL_NO;");
                    // Table 2 holds level settings such as workflow team, revision series and the
                    // numbering template switch. It is read below for CAN_CHANGE_NUM_LOGIC and
                    // DOC_NUM_TMPL_ID.
                    sbSQL.Append(" SELECT WF.WF_TEAM_NAME,ADD_AS_RELEASED,WORK_FLOW_TEAM_ID,START_WORKFLOW,CORRESPONDENCE_TYPE,GENO_CORRES,ISNULL( REVISION_SERIES_ID,0) AS REVISION_SERIES_ID ,CAN_CHANGE_NUM_LOGIC,DOC_NUM_TMPL_ID, ");
                    sbSQL.Append(" SHEET_SIZE_ID,CORRESPONDENCE_TYPE,RM.INTERNAL_REV_NO,RM.EXTERNAL_REV_NO,RM.REV_SERIES_ID AS MASTER_REV_SERIES_ID FROM  DP_LEVEL_DOC DL ");
                    sbSQL.Append(" LEFT JOIN REV_SERIES_DTL_MSTR RM ON RM.REV_SERIES_ID= DL.REVISION_SERIES_ID");
                    sbSQL.Append(" LEFT JOIN WF_TEAM_MST WF ON DL.WORK_FLOW_TEAM_ID = WF.WF_TEAM_ID");
                    sbSQL.Append(" WHERE GENO_KEY=" + iGENO_KEY + ";");
                    // Table 3 holds the views that have field rows for this genealogy. It becomes
                    // the view list in oDsViewsCommon.
                    sbSQL.Append(" SELECT VIEW_ID, VIEW_NAME,IS_BASIC FROM OBJECT_GENO_VIEWS WHERE ");
                    sbSQL.Append(" VIEW_ID IN (SELECT VIEW_ID FROM OBJECT_GENO_FIELDS WHERE GENO_KEY =" + iGENO_KEY + " and CUSTOMIZE_OBJECT =0);");
                    xSQL = new string[3];
                    xSQL[0] = sbSQL.ToString();
                    // The procedure call forms the second command. The code reads its output at
                    // table index 4, after the four statements of the first command, and reads the
                    // personalized query in the third command at index 5.
                    xSQL[1] = " *,GET_CUSTOM_CHAR_DETAILS " + iGENO_KEY + " ,0,N'" +
                              oTools.CompileSQL(oTools.LoginName) + "'";
                    xSQL[0] = sbSQL.ToString();
                    sbSQL = new StringBuilder();
                    // The personalized rows are tagged VIEW_TYPE 1. This is how the grid filter
                    // tells them apart from standard rows that share the same VIEW_ID.
                    sbSQL.Append("*, SELECT OFM.FIELD_DESCRIPTION, OFM.FIELD_DESCRIPTION_ES,OFM.FIELD_DESCRIPTION_JA,OFM.FIELD_DESCRIPTION_RU,OFM.FIELD_DESCRIPTION_PT,");
                    sbSQL.Append(" OFM.FIELD_DESCRIPTION_DE,OFM.FIELD_DESCRIPTION_FR,OFM.FIELD_DESCRIPTION_HI,OFM.FIELD_DESCRIPTION_ZH_CN,OFM.DATA_TYPE,OGF.FIELD_NAME,");
                    sbSQL.Append(" OGG.GROUP_DESCRIPTION,OGG.GROUP_DESCRIPTION_ES,OGG.GROUP_DESCRIPTION_JA,OGG.GROUP_DESCRIPTION_RU,OGG.GROUP_DESCRIPTION_PT,\r\n                                        OGG.GROUP_DESCRIPTION_DE,OGG.GROUP_DESCRIPTION_FR,OGG.GROUP_DESCRIPTION_HI,OGG.GROUP_DESCRIPTION_ZH_CN,GENO_KEY,OGG.GROUP_ID,OGF.IS_MANDATORY,");
                    sbSQL.Append(" DEFAULT_VALUE,OGF.IS_CORRESPONDENCE,VIEW_ID,IS_SELECTED_VIEW,IS_MODIFIED,DEFAULT_VALUE_INTERNAL,DEFAULT_VALUE_INTERNAL_ID,IS_CUSTOM,OGF.SL_NO, 1 AS VIEW_TYPE ");
                    sbSQL.Append(" FROM OBJECT_GENO_FIELDS_PERSONALIZE OGF ");
                    sbSQL.Append(" LEFT OUTER JOIN OBJECT_GENO_GROUP OGG ON OGG.GROUP_ID = OGF.GROUP_ID ");
                    sbSQL.Append(" LEFT OUTER JOIN OBJECT_FIELD_MSTR OFM ON OGF.FIELD_NAME = OFM.FIELD_NAME ");
                    sbSQL.Append(" and OGF.CUSTOMIZE_OBJECT = OFM.CUSTOMIZE_OBJECT ");
                    sbSQL.Append(" WHERE GENO_KEY=" + iGENO_KEY + " AND DISPLAY = 1 AND LOGIN_NAME=N'" + oTools.CompileSQL(oTools.LoginName) + "' and OGF.CUSTOMIZE_OBJECT =0"
                                 + " and CORR_SOURCE=1 ORDER BY OGF.SL_NO;");
                    xSQL[2] = sbSQL.ToString();
                    iReturn = oTools.GetData(oTools.Native, xSQL, ref dsShowObjectProperties, ref sErrorMesg);
                    // Any failure of the main batch throws. The outer catch only logs it, so the
                    // grid is not rebound on that call.
                    if (iReturn != 1)
                        throw new Exception(sErrorMesg);
                    if (dsShowObjectProperties != null && dsShowObjectProperties.Tables.Count > 4)
                    {
                        DataTable dtCustDataType = new DataTable();
                        oDsCustom = new DataSet();
                        // The custom characteristic results are copied into their own set,
                        // oDsCustom, replacing the previous one.
                        dtCustDataType = dsShowObjectProperties.Tables[4].DefaultView.ToTable();
                        oDsCustom.Merge(dtCustDataType);
                        oDsCustom.AcceptChanges();
                        dtCustDataType = null;
                    }
                    if (dsShowObjectProperties != null && dsShowObjectProperties.Tables.Count > 5 && dsShowObjectProperties.Tables[5].Rows.Count > 0)
                    {
                        // When the login has personalized rows but the standard view query
                        // returned none, the view switches to the personalized view id found
                        // earlier.
                        if (dsShowObjectProperties.Tables.Count > 0 && dsShowObjectProperties.Tables[1].Rows.Count <= 0)
                            iViewID = iPersonalizeViewID;
                        dtCorrespProperties = new DataTable();
                        dtCorrespProperties = dsShowObjectProperties.Tables[5].Copy();
                        // Personalized rows are appended to table 1 so that one table feeds the
                        // grid. A separate copy is kept in oDtPersonalize.
                        dsShowObjectProperties.Tables[1].Merge(dtCorrespProperties);
                        oDtPersonalize = new DataTable();
                        oDtPersonalize = dtCorrespProperties.Copy();
                        dtCorrespProperties = null;
                    }
                    if (dsShowObjectProperties != null && dsShowObjectProperties.Tables.Count > 2 && dsShowObjectProperties.Tables[2].Rows.Count > 0)
                    {
                        // Example: CAN_CHANGE_NUM_LOGIC 0 takes the level's DOC_NUM_TMPL_ID as the
                        // default template. Any other value sets the default template id to 0.
                        int.TryParse(dsShowObjectProperties.Tables[2].Rows[0]["CAN_CHANGE_NUM_LOGIC"].ToString(), out iTempVariable);
                        if (iTempVariable == 0)
                            int.TryParse(dsShowObjectProperties.Tables[2].Rows[0]["DOC_NUM_TMPL_ID"].ToString(), out iDefaultNumTemplateID);
                        else
                            iDefaultNumTemplateID = 0;
                    }

                    //this condition has been put when there is no property records found for default and personalized view
                    //assign basic view and show it
                    if (dsShowObjectProperties != null && dsShowObjectProperties.Tables.Count > 1 && dsShowObjectProperties.Tables[0].Rows.Count > 0 &&
                        dsShowObjectProperties.Tables.Count > 3 && dsShowObjectProperties.Tables[3].Rows.Count <= 0 && !(iViewID > 0))
                    {
                        // Applies only when master fields exist, no view has field rows and no
                        // positive view id has been resolved.
                        if (iMode ==  1)
                            iViewID = 2; // CORRESPONDENCE - Default
                        else
                            iViewID = 1; // DOCUMENT - Default
                    }
                    if (dsShowObjectProperties != null && dsShowObjectProperties.Tables.Count > 0)
                    {
                        
                        if (iMode == 0)
                            sCommonWhere =  " AND DOC_BASIC=1 ";
                        DataView dvObjectProperties = dsShowObjectProperties.Tables[0].DefaultView;
                        // Basic correspondence fields are taken from the master table. Each is
                        // stamped with the default view id and this genealogy key, so they can sit
                        // beside real view rows in table 1.
                        dvObjectProperties.RowFilter = " CORR_BASIC = 1 " + sCommonWhere +"";
                        oDtDefaultData = dvObjectProperties.ToTable();
                        for (int i = 0; i < oDtDefaultData.Rows.Count; i++)
                        {
                            if (iMode == 1)
                                oDtDefaultData.Rows[i]["VIEW_ID"] = 2;
                            if (iMode == 0)
                                oDtDefaultData.Rows[i]["VIEW_ID"] = 1;
                            oDtDefaultData.Rows[i]["GENO_KEY"] = iGENO_KEY;
                        }
                        oDtDefaultData.AcceptChanges();
                        // Merge Default datatable with All Fields Table as to fetch the Lookup Info
                        try
                        {
                            // datatable Merging fails if there are no Common Objects in both the tables .
                            dsShowObjectProperties.Tables[1].Merge(oDtDefaultData);
                        }
                        catch { }
                        // The view list comes from table 3. The correspondence default view (id 2,
                        // IS_BASIC 1) is added when absent, and the list is then sorted by
                        // VIEW_ID.
                        DataTable dtViews = new DataTable();
                        if (dsShowObjectProperties.Tables.Count > 3 && dsShowObjectProperties.Tables[3].Rows.Count > 0)
                        {
                            dtViews = dsShowObjectProperties.Tables[3].DefaultView.ToTable();
                            if (dtViews != null && dtViews.Rows.Count > 0)
                            {
                                DataRow dr = null ;
                                
                                if (iMode == 1 && dtViews.Select("VIEW_NAME='Correspondence- Default'").Length == 0)
                                {
                                    dr = dtViews.NewRow();
                                    dr["VIEW_NAME"] ="Correspondence- Default";
                                    dr["VIEW_ID"] = 2; 
                                }
                                if (iMode == 0 && dtViews.Select("VIEW_NAME='Document- Default'").Length == 0)
                                {
                                    dr = dtViews.NewRow();
                                    dr["VIEW_NAME"] = "Document- Default";
                                    dr["VIEW_ID"] = 1; 
                                }
                                if (dr != null)
                                {
                                    dr["IS_BASIC"] = 1;
                                    dtViews.Rows.Add(dr);
                                    dtViews.AcceptChanges();
                                }
                                dtViews.DefaultView.Sort = "VIEW_ID";
                                
                                
                                oDsViewsCommon = new DataSet();
                                // The sorted view of the list is copied into a new oDsViewsCommon.
                                // The copy keeps VIEW_ID order, so row 0 has the lowest id.
                                oDsViewsCommon.Merge(dtViews.DefaultView.ToTable());
                                oDsViewsCommon.AcceptChanges();
                                // If no view has been resolved yet, the lowest-id view in the
                                // sorted list is chosen together with its name.
                                if (iViewID == 0)
                                {
                                    if (oDsViewsCommon != null && oDsViewsCommon.Tables.Count > 0 && oDsViewsCommon.Tables[0].Rows.Count > 0)
                                    {
                                        int.TryParse(oDsViewsCommon.Tables[0].Rows[0]["VIEW_ID"].ToString(), out iViewID);
                                        sViewName = oDsViewsCommon.Tables[0].Rows[0]["VIEW_NAME"].ToString();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // Without table 3 rows, the list falls back to the resolution batch's
                            // view table filtered to VIEW_ID 2. oDsViewsCommon is only replaced
                            // when that filter returns rows.
                            if (dsProperties != null && dsProperties.Tables.Count > 1 && dsProperties.Tables[1].Rows.Count > 0)
                            {
                                int iType = 1;
                                if (iMode == 1)
                                    iType = 2;
                                dsProperties.Tables[1].DefaultView.RowFilter = " VIEW_ID =" + iType + "";
                                dtViews = dsProperties.Tables[1].DefaultView.ToTable();
                                if (dtViews != null && dtViews.Rows.Count > 0)
                                {
                                    oDsViewsCommon = new DataSet();
                                    oDsViewsCommon.Merge(dtViews);
                                    oDsViewsCommon.AcceptChanges();
                                }
                            }
                        }
                    }
                }

                // Main branch, taken when the genealogy has view field rows, including rows merged
                // in above.
                if (dsShowObjectProperties.Tables.Count > 1 && dsShowObjectProperties.Tables[1].Rows.Count > 0)
                {
                    if (iMode == 0)
                        dsShowObjectProperties.Tables[1].DefaultView.RowFilter = "IS_CORRESPONDENCE =0";
                    dtCorrespondenceproperies = dsShowObjectProperties.Tables[1].Clone();
                    dtCorrespondenceproperies = dsShowObjectProperties.Tables[1].DefaultView.ToTable();
                    // The merged table becomes table 0 of oDsCorrespondenceProperties. Every later
                    // lookup, default assignment and the grid binding work on that table.
                    oDsCorrespondenceProperties.Merge(dtCorrespondenceproperies);
                    oDsCorrespondenceProperties.AcceptChanges();
                    
                    DataRow[] foundRow = null;
                    // The order number is fetched only when an order id was found and
                    // iTaskDocument is 0. Otherwise sOrderNo keeps its current value.
                    if (iOrder_id > 0)
                    {
                        if (iTaskDocument == 0)
                        {
                            string[] XSQL = new string[1];
                            DataSet dsTempDataset = new DataSet();
                            XSQL[0] = "*,SELECT ORDER_NO FROM ORDER_MASTER WHERE ORDER_ID=" + iOrder_id;
                            if (oTools.GetData(oTools.Native, XSQL, ref dsTempDataset, ref sErrorMesg) > 0)
                            {
                                if (dsTempDataset != null && dsTempDataset.Tables.Count > 0 && dsTempDataset.Tables[0].Rows.Count > 0)
                                {
                                    sOrderNo = dsTempDataset.Tables[0].Rows[0]["ORDER_NO"].ToString();
                                }
                            }
                        }
                    }
                    // Every ORDER_ID row, across all views, gets the order number as its display
                    // value and the order id as its internal value.
                    if (sOrderNo.Length > 0 && iOrder_id > 0)
                    {

                        if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                        {
                            foundRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                            if (foundRow != null && foundRow.Length > 0)
                            {
                                foreach (DataRow drRow in foundRow)
                                {
                                    drRow["DEFAULT_VALUE"] = sOrderNo.Trim();
                                    drRow["DEFAULT_VALUE_INTERNAL"] = iOrder_id;
                                }
                            }
                        }
                    }
                    // The order id is read back from the first ORDER_ID row's internal value. A
                    // blank or zero value becomes -2. For example, an empty DEFAULT_VALUE_INTERNAL
                    // parses to 0 and ends as -2.
                    foundRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                    if (foundRow != null && foundRow.Length > 0)
                    {
                        int.TryParse(foundRow[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iOrder_id);
                        if (iOrder_id == 0)
                            iOrder_id = -2;
                    }
                    // Every GENO_KEY field row shows the genealogy string while keeping the
                    // numeric key as its internal value. This only runs when the resolution batch
                    // ran and returned that string.
                    if (dsProperties != null && dsProperties.Tables.Count > 2 && dsProperties.Tables[2].Rows.Count > 0)
                    {

                        string sDefaultGenealogy = string.Empty;
                        DataRow[] foundRow2 = null;
                        sDefaultGenealogy = dsProperties.Tables[2].Rows[0]["GENEALOGY_STRING"].ToString();
                        if (sDefaultGenealogy.Length > 0)
                        {
                            foundRow2 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                            if (foundRow2 != null && foundRow2.Length > 0)
                            {
                                for (int j = 0; j < foundRow2.Length; j++)
                                {
                                    foundRow2[j]["DEFAULT_VALUE"] = sDefaultGenealogy.ToString();
                                    foundRow2[j]["DEFAULT_VALUE_INTERNAL"] = iGENO_KEY;
                                }
                            }
                        }
                        foundRow2 = null;

                    }

                    // The grid shows only one view's rows. Example: iViewType 0 and iViewID 2 give
                    // the filter " VIEW_ID =2 AND VIEW_TYPE=0", which matches the basic rows
                    // stamped with 2 above.
                    if (iViewType == 1 && iPersonalizeViewID != -1)
                        oDsCorrespondenceProperties.Tables[0].DefaultView.RowFilter = " VIEW_ID =" + iPersonalizeViewID +" AND VIEW_TYPE="+iViewType;
                    else
                        oDsCorrespondenceProperties.Tables[0].DefaultView.RowFilter = " VIEW_ID =" + iViewID +" AND VIEW_TYPE=" + iViewType;
                    // These helpers receive the final resolved view id. A change to the resolution
                    // steps above changes which view they work on.
                    FillRevisionSeries(iViewID);

                    FillCustomProperties(iViewID);

                    FillCommonProperties(iMode, iViewID, dsShowObjectProperties);
                    // below code to load Lov Value for Char DataType
                    DataSet dsCharString = new DataSet();
                    // The order id is passed to the custom-characteristic helper after being
                    // normalised above, so a missing order reaches it as -2.
                    Custom oCustom = new Custom(ref oTools);
                    oCustom.OpenShowDialogue = false;
                    oCustom.iOrderID = iOrder_id;
                    string[] sValues = null;
                    //HD: following code changed to support Lov values load at the time of Correspondence Created through  Document Creation in TASK.
                    LoadCorresPondenceLovValue();
                    if (oCustom.ShowCustomCharValues(iSelectedGenealogy, iDocID, 0, 0, ref dsCharString, 1, 1, false, ref sErrorMesg, false, false) == 1)
                    {
                        for (int i = 0; i < dsCharString.Tables[0].Rows.Count; i++)
                        {
                            string sFieldName = dsCharString.Tables[0].Rows[i]["FIELD_NAME"].ToString();
                            string sLovDefaultValue = string.Empty;
                            sValues = null;
                            //[HD]: if Lov contains , seperator then default value contains more than one LOV value
                            sValues = dsCharString.Tables[0].Rows[i]["CHAR_VALUE"].ToString().Split(new char[] { ',' },StringSplitOptions.RemoveEmptyEntries);
                            for (int j = 0; j < sValues.Length; j++)
                            {
                                DataRow[] foundRow1 = oDsAddLovID.Tables[0].Select("FIELD_NAME='" + sFieldName + "' AND LOV_DISPLAY='" + oTools.CompileSQL(sValues[j].ToString()) + "' AND OBJECT_ID='" +
                                iDocID + "'");
                                if (foundRow1 != null && foundRow1.Length > 0)
                                {
                                    if (sLovDefaultValue == "")
                                        sLovDefaultValue = foundRow1[0]["LOV_ID"].ToString();
                                    else
                                        sLovDefaultValue = sLovDefaultValue + "," + foundRow1[0]["LOV_ID"].ToString();
                                }
                            }
                            // Only the first row for the field name is updated, even when several
                            // views contain that field.
                            foundRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + dsCharString.Tables[0].Rows[i]["FIELD_NAME"] + "'");
                             
                            if (foundRow != null && foundRow.Length > 0)
                            {                                   
                                foundRow[0]["DEFAULT_VALUE"] = dsCharString.Tables[0].Rows[i]["CHAR_VALUE"].ToString();                                  
                                foundRow[0]["DEFAULT_VALUE_INTERNAL"] = sLovDefaultValue;                                   
                            }
                        }
                    }
                    #region "group captions expand option"
                    try
                    {
                        // Group-caption handling runs for each view in the list. Any exception is
                        // swallowed, so a failure here does not stop the rest of the load.
                        if (oDsViewsCommon != null && oDsViewsCommon.Tables.Count > 0 && oDsViewsCommon.Tables[0].Rows.Count > 0)
                        {
                            foreach (DataRow dr in oDsViewsCommon.Tables[0].Rows)
                            {
                                if (dr["VIEW_ID"].ToString().Length > 0)
                                    PropertiesShowBasedOnGroupCaption(Convert.ToInt32(dr["VIEW_ID"].ToString()));
                            }
                        }
                    }
                    catch { }
                    #endregion
                }
                else
                {
                    // Fallback branch when no view field rows exist. The grid is built only from
                    // basic master fields, and the view id ends as the default (2 for
                    // correspondence).
                    if (dsShowObjectProperties.Tables.Count > 0 && dsShowObjectProperties.Tables[0].Rows.Count > 0)
                    {
                        if (iMode == 0)
                            sCommonWhere =  " AND DOC_BASIC=1 ";

                        dsShowObjectProperties.Tables[0].DefaultView.RowFilter = " CORR_BASIC = 1 " + sCommonWhere + "";
                        dtCorrespondenceproperies = dsShowObjectProperties.Tables[0].Clone();
                        dtCorrespondenceproperies = dsShowObjectProperties.Tables[0].DefaultView.ToTable();
                        // Here the filtered table is added directly as table 0, instead of being
                        // merged as in the main branch.
                        oDsCorrespondenceProperties.Tables.Add(dtCorrespondenceproperies);
                        oDsCorrespondenceProperties.AcceptChanges();

                        DataRow[] foundRow = null;

                        // Unlike the main branch, no ORDER_NO query runs here. Only an order
                        // number already held in sOrderNo is applied.
                        if (sOrderNo.Length > 0 && iOrder_id > 0)
                        {

                            if (oDsCorrespondenceProperties != null && oDsCorrespondenceProperties.Tables.Count > 0 && oDsCorrespondenceProperties.Tables[0].Rows.Count > 0)
                            {
                                foundRow = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
                                if (foundRow != null && foundRow.Length > 0)
                                {
                                    foreach (DataRow drRow in foundRow)
                                    {
                                        drRow["DEFAULT_VALUE"] = sOrderNo.Trim();
                                        drRow["DEFAULT_VALUE_INTERNAL"] = iOrder_id;
                                    }
                                }
                            }
                        }
                        if (dsProperties != null && dsProperties.Tables.Count > 2 && dsProperties.Tables[2].Rows.Count > 0)
                        {
                            string sDefaultGenealogy = string.Empty;
                            DataRow[] foundRows = null;
                            sDefaultGenealogy = dsProperties.Tables[2].Rows[0]["GENEALOGY_STRING"].ToString();
                            if (sDefaultGenealogy.Length > 0)
                            {
                                foundRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='GENO_KEY'");
                                if (foundRows != null && foundRows.Length > 0)
                                {
                                    for (int j = 0; j < foundRows.Length; j++)
                                    {
                                        foundRows[j]["DEFAULT_VALUE"] = sDefaultGenealogy.ToString();
                                        foundRows[j]["DEFAULT_VALUE_INTERNAL"] = iGENO_KEY;
                                    }
                                }
                            }
                            foundRows = null;
                        }
                        if (iMode == 0)
                        {
                            foreach (DataRow dr in oDsCorrespondenceProperties.Tables[0].Rows)
                            {
                                dr["VIEW_ID"] = 1;
                                dr["GENO_KEY"] = iSelectedGenealogy;
                            }
                            FillRevisionSeries(1);
                            FillCustomProperties(1);
                            iViewID = 1;
                        }
                        else
                        {
                            // All rows are stamped with view 2 before the helpers run, so the
                            // default view filter applied elsewhere matches them.
                            foreach (DataRow dr in oDsCorrespondenceProperties.Tables[0].Rows)
                                dr["VIEW_ID"] = 2;
                            FillRevisionSeries(2);
                            FillCustomProperties(2);
                            iViewID = 2;
                        }

                        FillCommonProperties(iMode, iViewID ,dsShowObjectProperties);

                    #region "group captions expand option"
                        try
                        {
                            if (oDsViewsCommon != null && oDsViewsCommon.Tables.Count > 0 && oDsViewsCommon.Tables[0].Rows.Count > 0)
                            {
                                // Only the current view's captions are handled, and only when a
                                // view list exists.
                                PropertiesShowBasedOnGroupCaption(iViewID);
                            }
                        }
                        catch { }
                    #endregion
                    }
                }
                // Runs for both branches with the final view id, after all defaults have been
                // written.
                ConvertDateTimetoLocalDateTime(iViewID);
                
                // The resolved view is kept in a form field. A failure in the inheritance check
                // throws and skips all remaining steps.
                iPropertyViewValue = iViewID;
                if (!ShowInheritPropertyPF(ref sErrorMesg))
                    throw new Exception(sErrorMesg);

                string sLocale = oTools.Locale;
                // Chooses the description and group caption columns by locale. Example: "zh"
                // becomes "ZH" and selects the _ZH_CN columns. Any locale not listed uses the base
                // columns.
                switch (sLocale.ToUpper())
                {
                    case "ES":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_ES";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_ES";
                        break;
                    case "JA":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_JA";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_JA";
                        break;
                    case "RU":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_RU";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_RU";
                        break;
                    case "PT":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_PT";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_PT";
                        break;
                    case "DE":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_DE";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_DE";
                        break;
                    case "FR":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_FR";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_FR";
                        break;
                    case "HI":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_HI";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_HI";
                        break;
                    case "ZH":
                        gridColumn10.FieldName = "FIELD_DESCRIPTION_ZH_CN";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION_ZH_CN";
                        break;
                    default:
                        gridColumn10.FieldName = "FIELD_DESCRIPTION";
                        gridColumn9.FieldName = "GROUP_DESCRIPTION";
                        break;

                }
                // The grid is bound to the default view of table 0, so the RowFilter set earlier
                // decides which rows appear.
                grdDocProperties.DataSource = oDsCorrespondenceProperties.Tables[0].DefaultView;
                grdviewDoc.SetRowExpanded(-1, true);
                
                DataRow[] dr1 = null;
                // Mail flags are normalised to 0 or 1. A single space or "No" becomes 0 and "Yes"
                // becomes 1. The "No" check only runs when no "Yes" row was found.
                dr1 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TRACK_MAIL' AND  DEFAULT_VALUE =' '");
                if (dr1 != null && dr1.Length > 0)
                {
                    for (int i = 0; i < dr1.Length; i++)
                        dr1[i]["DEFAULT_VALUE"] = 0;
                }
                DataRow[] dr2 = null;
                dr2 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CONFIDENTIAL_MAIL' AND  DEFAULT_VALUE =' '");
                if (dr2 != null && dr2.Length > 0)
                {
                    for (int i = 0; i < dr2.Length; i++)
                        dr2[i]["DEFAULT_VALUE"] = 0;
                }
                DataRow[] dr3 = null;
                dr3 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TRACK_MAIL' AND DEFAULT_VALUE ='Yes'  ");
                if (dr3 != null && dr3.Length > 0)
                {
                    for (int i = 0; i < dr3.Length; i++)
                        dr3[i]["DEFAULT_VALUE"] = 1;
                }
                else
                {
                    dr3 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='TRACK_MAIL' AND DEFAULT_VALUE ='No' ");
                    if (dr3 != null && dr3.Length > 0)
                    {
                        for (int i = 0; i < dr3.Length; i++)
                            dr3[i]["DEFAULT_VALUE"] = 0;

                    }
                }
                DataRow[] dr4 = null;
                dr4 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CONFIDENTIAL_MAIL' AND DEFAULT_VALUE ='Yes' ");
                if (dr4 != null && dr4.Length > 0)
                {
                    for (int i = 0; i < dr4.Length; i++)
                        dr4[i]["DEFAULT_VALUE"] = 1;
                }
                else
                {
                    dr4 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='CONFIDENTIAL_MAIL' AND DEFAULT_VALUE ='No' ");
                    if (dr4 != null && dr4.Length > 0)
                    {
                        for (int i = 0; i < dr4.Length; i++)
                            dr4[i]["DEFAULT_VALUE"] = 0;

                    }
                }
                // Inheritance needs the chance flag in both cases. When the genealogy did not come
                // from the PF side, it also needs a positive document or genealogy key.
                if (bGenoFromPFExist)
                {
                    if (bChance2Inherit_PFDocProp_Exist)
                    {                            
                        InheritPFDocProps();                           
                    }
                }
                else
                {
                    if (bChance2Inherit_PFDocProp_Exist && (DocGenKey > 0 || iGENO_KEY > 0))
                    {                           
                        InheritPFDocProps();
                    }
                }
                // These run after inheritance, so they see values that inheritance may have
                // overwritten.
                SetDateForCorrespondance();
                FillDOCPropertiesBasedOnCommonVariable();

            }
            catch (Exception ex)
            {
                try
                {
                    // The log entry is tagged "showDocumentProperties". Errors raised while
                    // logging are swallowed so the form stays open.
                    oTools.ErrorLog(ex.ToString(), ex.Message, "showDocumentProperties", this.Name, "Document");
                }
                catch { }
            }
            finally
            {
                // Local sets and builders are released whether or not an error occurred. Form
                // fields filled above keep their values.
                sbSQL = null;
                dsProperties = null;
                xSQL = null;
                dsShowObjectProperties = null;
                dtCorrespProperties = null;
            }
        }
    }
}
