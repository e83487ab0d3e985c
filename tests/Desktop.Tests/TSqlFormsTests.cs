/*
 * Runs T-SQL statements of several shapes through Db.Get and Tools.ExecuteSQL against rows seeded
 * under reserved keys, then checks each result. The constructor deletes any rows under those keys
 * and seeds users, a group, signatures, a genealogy level, a view and a file. Dispose deletes them
 * again. One Db.Get call returns one DataSet whose tables follow the statements in order. A loop
 * then runs a conditional update-or-insert twice.
 */
using System;
using System.Data;
using Shared;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>The first commit's own T-SQL forms, in the shapes its statements have, through GetData and ExecuteSQL.</summary>
    public class TSqlFormsTests : IDisposable
    {
        /// <summary>
        /// Each seeded row falls under a 9901 key or a tsql_ login prefix, including the signature
        /// the test inserts with SIGN_ID 990203.
        /// </summary>
        const string sCleanup =
            "DELETE FROM USERS_IN_GROUP WHERE GROUP_CODE=9901; DELETE FROM USER_GROUP_MSTR WHERE GROUP_CODE=9901;" +
            "DELETE FROM USER_MSTR WHERE LOGIN_NAME LIKE 'tsql_%'; DELETE FROM CORRESPONDENCE_SIGNATURE WHERE LOGIN_NAME LIKE 'tsql_%';" +
            "DELETE FROM USER_PERSONAL_SETTINGS WHERE LOGIN_NAME LIKE 'tsql_%'; DELETE FROM DP_LEVEL_DOC WHERE GENO_KEY=9901;" +
            "DELETE FROM GENEALOGY WHERE GENO_KEY=9901; DELETE FROM OBJECT_GENO_VIEW_LINK WHERE GENO_KEY=9901;" +
            "DELETE FROM OBJECT_GENO_VIEWS WHERE VIEW_ID=9901; DELETE FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO=9901; DELETE FROM FILE_INDEX WHERE FILE_ID=9901";

        public TSqlFormsTests()
        {
            // Running the cleanup first clears rows left by a run that stopped before Dispose,
            // which would otherwise collide with these inserts.
            Db.Exec(sCleanup,
                "INSERT INTO USER_MSTR (LOGIN_NAME,LOGIN_ID,USER_NAME,USERDISABLED,S_COPY_OPT) VALUES ('tsql_a',9901,'Ann',0,1),('tsql_b',9902,'Bob',0,2)",
                "INSERT INTO USER_GROUP_MSTR VALUES (9901,'TSQL Group'); INSERT INTO USERS_IN_GROUP VALUES ('tsql_a',9901),('tsql_b',9901)",
                "INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990201,'tsql_a',11,1),(990202,'tsql_a',12,1)",
                "INSERT INTO GENEALOGY (GENO_KEY,GENEALOGY_STRING) VALUES (9901,'Letters'); INSERT INTO DP_LEVEL_DOC (GENO_KEY,GENO_CORRES) VALUES (9901,NULL)",
                "INSERT INTO OBJECT_GENO_VIEWS VALUES (9901,'Correspondence- Default',0); INSERT INTO OBJECT_GENO_VIEW_LINK VALUES (9901,9901,1,0)",
                "INSERT INTO FILE_INDEX VALUES (9901,'a.txt','.txt',0); INSERT INTO DOC_INFO_ASSO VALUES (9901,9901,77)");
        }

        public void Dispose()
        {
            Db.Exec(sCleanup);
        }

        [Fact]
        public void The_first_commits_TSql_forms_run()
        {
            // Entries become tables in order, but the third entry holds two statements, so the
            // nine tables run from 0 to 8. Table 2 is the view query and table 3 the genealogy
            // query.
            DataSet oDs = Db.Get(
                // TOP n (N4:640)
                "*, SELECT TOP 1 CORR_MODE,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=1 and LOGIN_NAME=N'tsql_a'",
                // trailing blank inside a compared literal (MP:898)
                "*,SELECT S_COPY_OPT,DEFAULT_COPY_OUT_PATH FROM USER_MSTR WHERE LOGIN_NAME = N'tsql_a '",
                // several statements in one entry, a number run into AND, ISNULL (N15:43)
                "*, SELECT OGV.VIEW_ID,OGV.VIEW_NAME,PV.ORDER_ID  FROM OBJECT_GENO_VIEW_LINK OGF  INNER JOIN OBJECT_GENO_VIEWS OGV  ON OGF.VIEW_ID = OGV.VIEW_ID " +
                "  LEFT JOIN PROJECT_VIEW PV  ON PV.VIEW_ID = OGV.VIEW_ID  WHERE GENO_KEY=9901AND IS_SELECTED_VIEW= 1 AND OGF.CUSTOMIZE_OBJECT=0;" +
                " SELECT GENEALOGY_STRING,ISNULL(GENO_CORRES,0)as GENO_CORRES FROM GENEALOGY inner join DP_LEVEL_DOC on GENEALOGY.GENO_KEY= DP_LEVEL_DOC.GENO_KEY WHERE GENEALOGY.GENO_KEY =9901;",
                // ISNULL(int, '') compared with a number (N15:173)
                "*,SELECT case when ISNULL((select PROJ_MANDATORY from DP_LEVEL_DOC where geno_key=9901),'') =  1 then 1 else 0 end AS IS_MANDATORY",
                // a stored procedure called by name (N15:196)
                " *,GET_CUSTOM_CHAR_DETAILS 9901 ,0,N'tsql_a'",
                // text + (MP:135)
                "*, SELECT LOGIN_NAME + '(' + USER_NAME + ')' AS DISPLAY_TEXT , LOGIN_NAME FROM USER_MSTR U WHERE U.LOGIN_NAME IN (N'tsql_b','tsql_a') ORDER BY U.LOGIN_NAME",
                // alias = expression in a select list (MP:894)
                "*, SELECT DIA.LINK_OBJECT_ID as IDOC_ID,0 GENO_KEY,0 ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION=NULL,FI.FILE_TYPE " +
                "FROM FILE_INDEX FI INNER JOIN DOC_INFO_ASSO DIA ON FI.FILE_ID = DIA.FILE_ID WHERE FI.FILE_ID IN (9901) order by GENO_KEY desc",
                // FOR XML PATH('') aggregation (N9:441-488)
                "*,SELECT(  SELECT (';'+USER_NAME)  FROM  ( SELECT  UN.USER_NAME FROM  (SELECT DISTINCT UM.LOGIN_NAME+'('+UM.USER_NAME+')' AS USER_NAME " +
                " FROM USER_MSTR UM LEFT OUTER JOIN USERS_IN_GROUP UG ON UG.LOGIN_NAME = UM.LOGIN_NAME \t LEFT OUTER JOIN USER_GROUP_MSTR UGM ON UG.GROUP_CODE = UGM.GROUP_CODE " +
                " WHERE UM.USERDISABLED =0 AND UGM.GROUP_DESC in (N'TSQL Group') )AS UN )as TBL ORDER BY USER_NAME  FOR XML PATH (''))USER_NAME");

            // Two mode 1 signatures are seeded for tsql_a, so a single row shows that TOP 1 took
            // effect.
            Assert.Single(oDs.Tables[0].Rows);
            // The literal with a trailing blank still finds tsql_a, since T-SQL ignores trailing
            // spaces when comparing strings. Assert.Equal compares boxed values, so here and below
            // the column must also come back as an int.
            Assert.Equal(1, oDs.Tables[1].Rows[0]["S_COPY_OPT"]);
            Assert.Equal("Correspondence- Default", oDs.Tables[2].Rows[0]["VIEW_NAME"]);
            // GENO_CORRES is seeded NULL, so ISNULL turns it into 0.
            Assert.Equal(0, oDs.Tables[3].Rows[0]["GENO_CORRES"]);
            // If PROJ_MANDATORY is NULL, ISNULL yields an empty string, which T-SQL converts to 0
            // for the comparison with 1, so the case gives 0.
            Assert.Equal(0, oDs.Tables[4].Rows[0]["IS_MANDATORY"]);
            // Only the shape of the procedure's result is checked, not its rows.
            Assert.True(oDs.Tables[5].Columns.Contains("CHAR_ID") && oDs.Tables[5].Columns.Contains("DECIMAL_SIZE"));
            // ORDER BY LOGIN_NAME puts tsql_a first, and the + joins tsql_a and Ann into
            // tsql_a(Ann).
            Assert.Equal("tsql_a(Ann)", oDs.Tables[6].Rows[0]["DISPLAY_TEXT"]);
            // FILE_COMPOSITION=NULL names a column that holds NULL, which reaches the DataTable as
            // DBNull.Value.
            Assert.Equal(DBNull.Value, oDs.Tables[7].Rows[0]["FILE_COMPOSITION"]);
            // IDOC_ID is the 77 carried by the seeded association row.
            Assert.Equal(77, oDs.Tables[7].Rows[0]["IDOC_ID"]);
            // FOR XML PATH('') joins the ordered ';'+name values into one string, so the result
            // keeps its leading semicolon.
            Assert.Equal(";tsql_a(Ann);tsql_b(Bob)", oDs.Tables[8].Rows[0]["USER_NAME"]);

            // IF EXISTS (...) UPDATE ... ELSE INSERT ..., with no blank before ELSE (SG:271): first inserts, then updates
            Tools oTools = Db.NewTools();
            string[] sOut = new string[1];
            string sErr = string.Empty;
            // The first pass finds no mode 2 signature and inserts one with FILE_ID 21. The second
            // pass finds that row and updates FILE_ID to 22.
            for (int iFileId = 21; iFileId <= 22; iFileId++)
            {
                string[] sSql = { "IF EXISTS (SELECT * FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE= 2 AND LOGIN_NAME= N'tsql_a') UPDATE CORRESPONDENCE_SIGNATURE SET FILE_ID=" + iFileId +
                                  " WHERE  CORR_MODE= 2 AND LOGIN_NAME= N'tsql_a'ELSE INSERT INTO CORRESPONDENCE_SIGNATURE (SIGN_ID,LOGIN_NAME,FILE_ID,CORR_MODE) VALUES (990203,N'tsql_a'," + iFileId + ",2)" };
                // A return of 1 is taken as success, and sErr is shown when it is not.
                Assert.True(oTools.ExecuteSQL(oTools.Native, sSql, ref sOut, ref sErr) == 1, sErr);
            }
            DataTable oSign = Db.Get("*,SELECT SIGN_ID,FILE_ID FROM CORRESPONDENCE_SIGNATURE WHERE CORR_MODE=2 AND LOGIN_NAME=N'tsql_a'").Tables[0];
            // A single row holding 22 proves the second pass updated the row rather than inserting
            // another.
            Assert.Single(oSign.Rows);
            Assert.Equal(22, oSign.Rows[0]["FILE_ID"]);
        }
    }
}
