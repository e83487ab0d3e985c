/*
 * Handles the attachments and recipients of the new-correspondence form. Attachments live as rows
 * of oDsAttachments.Tables[0], mirrored by lsvAttachment items and matched to them by FILE_NAME.
 * ROW_STATUS "A" marks a row added in this session, which is only removed locally; "O" marks a
 * stored one, whose removal also goes to the document store, with ATTACH_TYPE "DISK" or "WRENCH"
 * choosing the service. Drops pass through IsaFile and GetDragItemType to become a new "A"/"DISK"
 * row, and .msg drops are also offered to the mail choice prompt. Get_SendUsers_List expands group
 * names typed among the recipients into their users, using the lookup that LoadActiveUser fills.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.IO;
using Shared;
using WSecurity;

namespace Correspondence
{
	public partial class frmNewCorrespondence : Form
	{
		/// <summary>
		/// Fills roDsActUsers with one lookup that unions enabled users who belong to some group
		/// with every group, as ID, LOGIN_NAME, USER_NAME and DISPLAY_NAME. Users show as
		/// LOGIN_NAME(USER_NAME). Groups carry their description in LOGIN_NAME, the literal '1' in
		/// USER_NAME, and '+' before the description in DISPLAY_NAME; that '1' is how
		/// Get_SendUsers_List tells a group from a user. Errors land in a local sErr and are not
		/// reported.
		/// </summary>
		private void LoadActiveUser(ref DataSet roDsActUsers)
		{
			string[] saSql = new string[1];
			System.Text.StringBuilder sbSQL = new System.Text.StringBuilder();
			var sErr = string.Empty;
			try
			{
				sbSQL.Append("*,SELECT ID, LOGIN_NAME,USER_NAME,DISPLAY_NAME from (SELECT DISTINCT USER_MSTR.LOGIN_ID ID  ,USER_MSTR.LOGIN_NAME,USER_MSTR.USER_NAME,USER_MSTR.LOGIN_NAME +'('+ USER_MSTR.USER_NAME +')' AS DISPLAY_NAME   FROM USER_MSTR INNER JOIN USERS_IN_GROUP ON");
				sbSQL.Append(" USERS_IN_GROUP.LOGIN_NAME = USER_MSTR.LOGIN_NAME  WHERE USER_MSTR.USERDISABLED =0 ");
				sbSQL.Append(" UNION");
				sbSQL.Append(" SELECT DISTINCT GM.GROUP_CODE ID ,GM.GROUP_DESC LOGIN_NAME,'1' as USER_NAME, '+' +GM.GROUP_DESC  AS DISPLAY_NAME   FROM USER_GROUP_MSTR GM ");
				sbSQL.Append("LEFT OUTER JOIN USERS_IN_GROUP  ON USERS_IN_GROUP.GROUP_CODE = GM.GROUP_CODE)TBL ");
				sbSQL.Append(" order by LOGIN_NAME\t");
				saSql[0] = sbSQL.ToString();
				oTools.GetData(oTools.Native, saSql, ref roDsActUsers, ref sErr);
			}
			finally
			{
				saSql = null;
				sbSQL = null;
			}
		}

		/// <summary>
		/// Lists every enabled user once per group they belong to, with DISPLAY_NAME as
		/// LOGIN_NAME(USER_NAME) and USER_GROUP_DESC as '+' plus the group description, sorted by
		/// that group column.
		/// </summary>
		private void LoadActiveGroupUser(ref DataSet roDsGroupUser)
		{
			string[] saSql = new string[1];
			string sErr = string.Empty;
			try
			{
				saSql[0] = "*, SELECT DISTINCT USER_MSTR.LOGIN_ID ID  ,USER_MSTR.LOGIN_NAME,USER_MSTR.USER_NAME,USER_MSTR.LOGIN_NAME +'('+ USER_MSTR.USER_NAME +')' AS\r\n                            DISPLAY_NAME,'+' +UGM.GROUP_DESC AS USER_GROUP_DESC   FROM USER_MSTR \r\n                            INNER JOIN USERS_IN_GROUP UIG ON UIG.LOGIN_NAME = USER_MSTR.LOGIN_NAME  \r\n                            INNER JOIN USER_GROUP_MSTR UGM ON UGM.GROUP_CODE= UIG.GROUP_CODE\r\n                            WHERE USER_MSTR.USERDISABLED =0 order by USER_GROUP_DESC ";
				oTools.GetData(oTools.Native, saSql, ref roDsGroupUser, ref sErr);
			}
			finally
			{
				saSql = null;
			}
		}

		/// <summary>
		/// Works on the first selected list item, whose text is looked up as FILE_NAME with single
		/// quotes doubled for the row filter. An unsaved row is simply dropped. A saved WRENCH row
		/// is unlinked from this correspondence after a Yes. Saved DISK rows are left alone. Any
		/// failure is shown in a message box.
		/// </summary>
		private void DetachDocument()
		{
			int iDocId = 0;
			string sErr = string.Empty;
			try
			{
				if (lsvAttachment.SelectedItems.Count > 0)
				{
					DataRow[] drRows = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
					DataRow drAttachment = drRows[0];
					if (drAttachment != null)
					{
						if (drAttachment["ROW_STATUS"].ToString() == "A")
						{
							oDsAttachments.Tables[0].Rows.Remove(drAttachment);
							lsvAttachment.SelectedItems[0].Remove();
						}
						else if (drAttachment["ROW_STATUS"].ToString() == "O" && drAttachment["ATTACH_TYPE"].ToString() == "WRENCH")
						{
							if (MessageBox.Show("Do you want to detach this document?", oTools.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
							{
								int verNo = 0;
								int revNo = 0;
								int.TryParse(drAttachment["IDOC_ID"].ToString(), out iDocId);
								int.TryParse(drAttachment["VERSION_NO"].ToString(), out verNo);
								int.TryParse(drAttachment["REVISION_NO"].ToString(), out revNo);
								Document.DocumentTools oDocTools = new Document.DocumentTools(ref oTools);
								// A result below 1 counts as failure. Throwing here skips the
								// removal below, so the list and table stay as they were when the
								// store call fails.
								if (oDocTools.DelinkDocument(DocumentID, iDocId, 0, revNo, ref sErr) < 1)
								{
									throw new Exception(sErr);
								}
								oDsAttachments.Tables[0].Rows.Remove(drAttachment);
								lsvAttachment.SelectedItems[0].Remove();
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		/// <summary>
		/// Looks up the selected item as DetachDocument does. Saved rows branch on ATTACH_TYPE:
		/// DISK rows are deleted by association id after a Yes, and WRENCH rows ask Detach, Delete
		/// or Cancel through ShowCustomMsg. When no row matches, nothing happens.
		/// </summary>
		private void RemoveAttachment()
		{
			int iAssoId = 0;
			string sErr = string.Empty;
			int verNo = 0;
			int revNo = 0;
			try
			{
				if (lsvAttachment.SelectedItems.Count > 0)
				{
					DataRow[] drRows = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
					if (drRows.Length != 0)
					{
						if (drRows[0]["ROW_STATUS"].ToString() == "A")
						{
							oDsAttachments.Tables[0].Rows.Remove(drRows[0]);
							lsvAttachment.SelectedItems[0].Remove();
						}
						else if (drRows[0]["ROW_STATUS"].ToString() == "O")
						{
							if (drRows[0]["ATTACH_TYPE"].ToString() == "DISK")
							{
								// DISK removals delete the association by ASSO_ID; a result below
								// 1 throws before the local row and item are removed.
								if (MessageBox.Show("Do you want to delete this attachment?", oTools.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
								{
									int.TryParse(drRows[0]["ASSO_ID"].ToString(), out iAssoId);
									Utilities.DocumentTools oDocTools = new Utilities.DocumentTools(ref oTools);
									if (oDocTools.Remove_Associated(iAssoId, ref sErr) < 1)
									{
										throw new Exception(sErr);
									}
									oDsAttachments.Tables[0].Rows.Remove(drRows[0]);
									lsvAttachment.SelectedItems[0].Remove();
								}
							}
							else if (drRows[0]["ATTACH_TYPE"].ToString() == "WRENCH")
							{
								int.TryParse(drRows[0]["ASSO_ID"].ToString(), out iAssoId);
								int.TryParse(drRows[0]["REVISION_NO"].ToString(), out revNo);
								string sChoice = string.Empty;
								// An empty choice means Cancel and changes nothing. Either other
								// choice ends with the row and item removed, but only once its
								// store call has succeeded.
								oTools.oICorrObj.ShowCustomMsg(ref sChoice);
								if (sChoice.Length > 0)
								{
									if (sChoice == "Detach")
									{
										DataSet oDsDelink = new DataSet();
										Nucleus_GateWay.cDocument oDocument = new Nucleus_GateWay.cDocument(ref oTools);
										if (oDocument.GetSchemaDelinkDocument(ref oDsDelink, ref sErr) != NucleusEnumerators.ReturnCode_Nucleus.Success)
										{
											throw new Exception(sErr);
										}
										// The delink request is built on the service's own schema:
										// one INPUT_MAIN row that names ASSO_ID and its revision
										// as the referenced document and iDocID at internal
										// revision 0 as the linking one. The row is accepted
										// before DeLinkDocument runs.
										DataRow newRow = oDsDelink.Tables["INPUT_MAIN"].NewRow();
										newRow["PROCESS_ID"] = 1;
										newRow["REF_IDOC_ID"] = iAssoId;
										newRow["REF_INT_REV_NO"] = revNo;
										newRow["IDOC_ID"] = iDocID;
										newRow["INT_REV_NO"] = 0;
										oDsDelink.Tables["INPUT_MAIN"].Rows.Add(newRow);
										oDsDelink.AcceptChanges();
										if (oDocument.DeLinkDocument(ref oDsDelink, ref sErr) != NucleusEnumerators.ReturnCode_Nucleus.Success)
										{
											throw new Exception(sErr);
										}
									}
									else if (sChoice == "Delete")
									{
										decimal dRemoved = new decimal();
										int.TryParse(drRows[0]["ASSO_ID"].ToString(), out iAssoId);
										int.TryParse(drRows[0]["VERSION_NO"].ToString(), out verNo);
										int.TryParse(drRows[0]["REVISION_NO"].ToString(), out revNo);
										Document.DocumentTools oDocumentTools = new Document.DocumentTools(ref oTools);
										// Only a negative result counts as failure here, so a
										// result of 0 still removes the row below.
										if (oDocumentTools.Remove(iAssoId, true, false, ref dRemoved, ref sErr, "remove") < 0)
										{
											throw new Exception(sErr);
										}
									}
									oDsAttachments.Tables[0].Rows.Remove(drRows[0]);
									lsvAttachment.SelectedItems[0].Remove();
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		/// <summary>
		/// Opens the custom-property values for the selected genealogy into oDsCustomCharValues
		/// once the security check passes; a refused check throws its message. The order id comes
		/// from the DEFAULT_VALUE_INTERNAL of the ORDER_ID row in oDsCorrespondenceProperties, and
		/// stays 0 when that row is absent or cannot be read. Failures are written to the error
		/// log, not shown to the user.
		/// </summary>
		private void ShowCustomChar()
		{
			try
			{
				int iResult = -1;
				bool bAllowed = false;
				string sErr = string.Empty;
				CSecurity oSecurity = new CSecurity(ref oTools);
				Cursor.Current = Cursors.WaitCursor;
				CustomProperties.Custom oCustom = new CustomProperties.Custom(ref oTools);
				// Checks edit access to the custom-properties object in the selected genealogy for
				// the current login.
				bAllowed = oSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.User_Access_Group_Role_Custom_Properties, iSelectedGenealogy, oTools.LoginName, CSecurity.SecurityAccess.EditMode, ref sErr);
				if (!bAllowed)
				{
					throw new Exception(sErr);
				}
				sErr = "";
				int iOrderId = 0;
				try
				{
					var drOrder = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
					if (drOrder != null && drOrder.Length != 0)
					{
						iOrderId = oTools.ConvertToInt(drOrder[0]["DEFAULT_VALUE_INTERNAL"].ToString());
					}
				}
				catch
				{
				}
				oCustom.iOrderID = iOrderId;
				iResult = oCustom.ShowCustomCharValues(iSelectedGenealogy, 0, 0, 0, ref oDsCustomCharValues, 1, 0, false, ref sErr, false, false);
			}
			catch (Exception ex)
			{
				try
				{
					oTools.ErrorLog(ex.ToString(), ex.Message, "", this.Name, "WorkOrder");
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// Downloads the first selected attachment to a local path through DownloadAttachment, then
		/// opens that file. Any exception ends the attempt silently.
		/// </summary>
		private void ViewAttachment()
		{
			string sTargetPath = string.Empty;
			try
			{
				try
				{
					if (lsvAttachment.SelectedItems.Count > 0)
					{
						DataRow[] drRows = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
						DataRow drAttachment = drRows[0];
						if (drAttachment != null)
						{
							DownloadAttachment(drAttachment, ref sTargetPath);
						}
                        Utilities.DocumentTools oDocTools = new Utilities.DocumentTools(ref oTools);
						oDocTools.OpenFile(sTargetPath, ref sErr);
					}
				}
				catch (Exception)
				{
				}
			}
			finally
			{
			}
		}

		/// <summary>
		/// Sets sTargetPath under sCorrespondenceAttachmentPath and copies the attachment there.
		/// DISK rows look up FILE_ID in DOC_INFO_ASSO for ASSO_ID and copy through the file
		/// manager. WRENCH rows ask the document service for a copy and download its FILE_URL.
		/// Other attach types leave sTargetPath unchanged.
		/// </summary>
		private void DownloadAttachment(DataRow oRow, ref string sTargetPath)
		{
			string sErr = string.Empty;
			int iAssoId = 0;
			string sFileName = string.Empty;
			string sFileType = string.Empty;
			int.TryParse(oRow["ASSO_ID"].ToString(), out iAssoId);
			sFileName = oRow["FILE_NAME"].ToString();
			sFileType = oRow["FILE_TYPE"].ToString();
			if (oRow["ATTACH_TYPE"].ToString() == "DISK")
			{
				sTargetPath = string.Concat(sCorrespondenceAttachmentPath, sFileName);
				string[] saSql = new string[1];
				DataSet oDs = new DataSet();
				int iFileId = 0;
				saSql[0] = string.Concat("*,SELECT FILE_ID FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO=", iAssoId);
				iRet = oTools.GetData(oTools.Native, saSql, ref oDs, ref sErr);
				// With no DOC_INFO_ASSO row for the association, FILE_ID stays 0 for the copy
				// below.
				if (oDs != null && oDs.Tables.Count > 0 && oDs.Tables[0].Rows.Count > 0)
				{
					int.TryParse(oDs.Tables[0].Rows[0]["FILE_ID"].ToString(), out iFileId);
				}
				FileManager.FileManager oFileManager = new FileManager.FileManager(ref oTools);
				oFileManager.Copy(iFileId, sTargetPath, ref sErr, 0);
			}
			else if (oRow["ATTACH_TYPE"].ToString() == "WRENCH")
			{
				// WRENCH targets append FILE_TYPE to FILE_NAME. DISK rows made by File_DragDrop
				// already carry the extension in FILE_NAME (for example "report.pdf" with
				// FILE_TYPE ".pdf"), so the DISK path above adds nothing.
				sTargetPath = string.Concat(sCorrespondenceAttachmentPath, sFileName, sFileType);
				// For saved rows, the id sent to the service is IDOC_ID rather than ASSO_ID.
				if (oRow["ROW_STATUS"].ToString() == "O") int.TryParse(oRow["IDOC_ID"].ToString(), out iAssoId);
				DataSet oDsCopy = new DataSet();
				NucleusEnumerators.ReturnCode_Nucleus eReturnCode = NucleusEnumerators.ReturnCode_Nucleus.Success;
				Nucleus_GateWay.cDocument oDocument = new Nucleus_GateWay.cDocument(ref oTools);
				if (oDocument.GetSchema_Document(NucleusEnumerators.Document.Operations.Copy, ref oDsCopy, ref sErr) != NucleusEnumerators.ReturnCode_Nucleus.Success)
				{
					throw new Exception(sErr);
				}
				DataRow newRow = oDsCopy.Tables["INPUT_MAIN"].NewRow();
				newRow["PROCESS_ID"] = 1;
				newRow["FILE_ID"] = iAssoId;
				oDsCopy.Tables["INPUT_MAIN"].Rows.Add(newRow);
				oDsCopy.AcceptChanges();
				eReturnCode = oDocument.CopyDocument(ref oDsCopy, ref sErr);
				// A failure whose message is exactly "Physical file not yet uploaded." is
				// tolerated: nothing is downloaded, and the method returns normally with
				// sTargetPath already set.
				if (eReturnCode == NucleusEnumerators.ReturnCode_Nucleus.Failure)
				{
					if (sErr != "Physical file not yet uploaded.")
					{
						throw new Exception(sErr);
					}
				}
				else
				{
					// A success with no result row throws, because FILE_URL is read from the first
					// row of the first table.
					if (oDsCopy == null || oDsCopy.Tables.Count < 1 || oDsCopy.Tables[0].Rows.Count < 1)
					{
						throw new Exception("Failed to get document details");
					}
					string sFileUrl = oDsCopy.Tables[0].Rows[0]["FILE_URL"].ToString();
					Nucleus_GateWay.cFileManager oNucFileManager = new Nucleus_GateWay.cFileManager(ref oTools);
					try
					{
						// Any existing file at the target is removed first. A failure to delete it
						// is ignored and left for the download to meet.
						if (File.Exists(sTargetPath))
						{
							File.Delete(sTargetPath);
						}
					}
					catch
					{
					}
					if (oNucFileManager.DownloadFile(sFileUrl, sTargetPath, ref sErr, iAssoId, null) != 1)
					{
						throw new Exception(sErr);
					}
				}
			}
		}

		/// <summary>
		/// Expands a semicolon-separated recipient text. A trimmed entry counts as a group when its
		/// DISPLAY_NAME matches only group rows (USER_NAME '1'). With no group among the entries,
		/// sLoginNames gets the text unchanged and false is returned. Otherwise the groups are
		/// turned into their enabled users, leaving out users typed directly, and sLoginNames
		/// becomes the typed users followed by the group users, each ending in ';'; true is
		/// returned. On an exception, srErr is set and false is returned.
		/// </summary>
		private bool Get_SendUsers_List(string sTextBox, ref string sLoginNames, ref string srErr)
		{
			DataSet oDsUsers = new DataSet();
			DataSet oDsProjectGroups = new DataSet();
			DataTable oDtProjectGroups = new DataTable();
			System.Text.StringBuilder sbSQL = new System.Text.StringBuilder();
			ArrayList alGroups = new ArrayList();
			string sUserEntries = string.Empty;
			string sLoginList = string.Empty;
			string[] saSql = new string[1];
			string sErr = string.Empty;
			string sProjectGroupUsersSQL = string.Empty;
			string sGroupName = string.Empty;
			string sGroupUsersSQL = string.Empty;
			string sProjectGroups = string.Empty;
			string sOtherGroups = string.Empty;
			DataRow[] drGroups = null;
			DataRow[] drUsers = null;
			string[] saEntries;
			bool bHasGroups = false;
			// RemoveEmptyEntries drops the blank piece after a trailing ';', so "a(A);+Sales;"
			// gives two entries.
			saEntries = sTextBox.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			try
			{
				if (saEntries.Length != 0)
				{
					if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < saEntries.Length; i++)
						{
							drGroups = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(saEntries[i].Trim().ToString()), "' AND USER_NAME='1' "));
							drUsers = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(saEntries[i].Trim().ToString()), "' AND USER_NAME <>'1'"));
							if (drGroups.Length != 0 && drUsers.Length == 0)
							{
								bHasGroups = true;
								// Naming the same group twice throws the M_17061 message, which
								// makes the method return false.
								if (alGroups.Contains(saEntries[i].Trim()))
								{
									throw new Exception(WMsg.MsgManager.GetMessage("M_17061"));
								}
								alGroups.Capacity++;
								alGroups.Add(saEntries[i].Trim());
							}
						}
					}
					if (bHasGroups)
					{
						// An iOrder_id of -2 skips the order lookup, so every group goes to the
						// other-groups query.
						if (iOrder_id != -2)
						{
							sbSQL.Append("*,SELECT DISTINCT USER_GROUP_MSTR.GROUP_CODE,USER_GROUP_MSTR.GROUP_DESC ");
							sbSQL.Append(" FROM ORDER_RES_GROUP INNER JOIN USERS_IN_GROUP ON ORDER_RES_GROUP.LOGIN_NAME = USERS_IN_GROUP.LOGIN_NAME");
							sbSQL.Append(" and ORDER_RES_GROUP.USER_GROUP_ID=USERS_IN_GROUP.GROUP_CODE ");
							sbSQL.Append(" INNER JOIN USER_GROUP_MSTR ON USERS_IN_GROUP.GROUP_CODE = USER_GROUP_MSTR.GROUP_CODE ");
							sbSQL.Append(string.Concat(" WHERE ORDER_RES_GROUP.ORDER_ID =", iOrder_id));
							saSql[0] = sbSQL.ToString();
							oTools.GetData(oTools.Native, saSql, ref oDsProjectGroups, ref sErr);
							if (oDsProjectGroups != null && oDsProjectGroups.Tables.Count > 0 && oDsProjectGroups.Tables[0].Rows.Count > 0)
							{
								oDtProjectGroups = oDsProjectGroups.Tables[0];
								// GROUP_DESC becomes the key so that Rows.Contains below can test
								// a group name. When there are no order groups the key is not set,
								// and the empty-table test before Contains catches that case
								// first.
								oDtProjectGroups.PrimaryKey = new DataColumn[] { oDtProjectGroups.Columns["GROUP_DESC"] };
							}
							sbSQL.Clear();
						}
						saSql[0] = string.Empty;
						for (int j = 0; j < saEntries.Length; j++)
						{
							saEntries[j] = saEntries[j].Trim();
							if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
							{
								drGroups = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(saEntries[j].Trim().ToString()), "' AND USER_NAME='1' "));
								if (drGroups.Length != 0 && oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(saEntries[j].Trim().ToString()), "' AND USER_NAME <>'1'")).Length == 0)
								{
									sGroupName = drGroups[0]["LOGIN_NAME"].ToString();
									// Groups go to sProjectGroups when they are among the order's
									// groups and to sOtherGroups otherwise, each as an N'...'
									// literal followed by a comma that is cut off afterwards.
									// Example: +Sales and +QA with only Sales on the order give
									// sProjectGroups N'Sales' and sOtherGroups N'QA'.
									if (oDtProjectGroups == null || oDtProjectGroups.Rows.Count <= 0)
									{
										sOtherGroups = string.Concat(sOtherGroups, "N'", oTools.CompileSQL(sGroupName), "',");
									}
									else if (oDtProjectGroups.Rows.Contains(sGroupName))
									{
										sProjectGroups = string.Concat(sProjectGroups, "N'", oTools.CompileSQL(sGroupName), "',");
									}
									else
									{
										sOtherGroups = string.Concat(sOtherGroups, "N'", oTools.CompileSQL(sGroupName), "',");
									}
								}
								else if (saEntries[j].Length > 0)
								{
									// Plain users are kept twice: as N'...' literals that exclude
									// them from the group queries, and as " name;" pieces for the
									// final list.
									sUserEntries = string.Concat(sUserEntries, "N'", oTools.CompileSQL(saEntries[j].ToString()), "',");
									sLoginList = string.Concat(sLoginList, " ", oTools.CompileSQL(saEntries[j].ToString()), ";");
								}
							}
						}
						if (sUserEntries.Length > 0 && sUserEntries.EndsWith(","))
						{
							sUserEntries = sUserEntries.Substring(0, sUserEntries.Length - 1);
						}
						if (sProjectGroups.Length > 0 && sProjectGroups.EndsWith(","))
						{
							sProjectGroups = sProjectGroups.Substring(0, sProjectGroups.Length - 1);
						}
						if (sOtherGroups.Length > 0 && sOtherGroups.EndsWith(","))
						{
							sOtherGroups = sOtherGroups.Substring(0, sOtherGroups.Length - 1);
						}
						// Members of the order's groups are taken through ORDER_RES_GROUP, so a
						// user counts only when assigned to that order under that group. The
						// other-groups query below takes every enabled member.
						if (iOrder_id != -2 && sProjectGroups.Length > 0)
						{
							sbSQL.Append(" SELECT  UN.USER_NAME FROM ");
							sbSQL.Append(" (SELECT DISTINCT USER_MSTR.LOGIN_NAME+'('+USER_MSTR.USER_NAME+')' AS USER_NAME ");
							sbSQL.Append(" FROM   ORDER_RES_GROUP\t");
							sbSQL.Append(" INNER JOIN USERS_IN_GROUP ON ORDER_RES_GROUP.LOGIN_NAME = USERS_IN_GROUP.LOGIN_NAME  and  ORDER_RES_GROUP.USER_GROUP_ID=USERS_IN_GROUP.GROUP_CODE ");
							sbSQL.Append(" INNER JOIN  USER_MSTR ON USER_MSTR.LOGIN_NAME=ORDER_RES_GROUP.LOGIN_NAME");
							sbSQL.Append(" INNER JOIN USER_GROUP_MSTR ON USERS_IN_GROUP.GROUP_CODE = USER_GROUP_MSTR.GROUP_CODE ");
							sbSQL.Append(string.Concat(" WHERE  USER_MSTR.USERDISABLED =0 AND ORDER_RES_GROUP.ORDER_ID =", iOrder_id, " AND USER_GROUP_MSTR.GROUP_DESC in (", sProjectGroups, ") )AS UN "));
							if (sUserEntries.Length > 0)
							{
								sbSQL.Append(string.Concat(" where UN.USER_NAME not in(", sUserEntries, ")"));
							}
							if (sbSQL != null)
							{
								sProjectGroupUsersSQL = sbSQL.ToString();
							}
						}
						sbSQL.Clear();
						if (sOtherGroups.Length > 0)
						{
							sbSQL.Append(" SELECT  UN.USER_NAME FROM ");
							sbSQL.Append(" (SELECT DISTINCT UM.LOGIN_NAME+'('+UM.USER_NAME+')' AS USER_NAME ");
							sbSQL.Append(" FROM USER_MSTR UM LEFT OUTER JOIN USERS_IN_GROUP UG ON UG.LOGIN_NAME = UM.LOGIN_NAME \t");
							sbSQL.Append(" LEFT OUTER JOIN USER_GROUP_MSTR UGM ON UG.GROUP_CODE = UGM.GROUP_CODE ");
							sbSQL.Append(string.Concat(" WHERE UM.USERDISABLED =0 AND UGM.GROUP_DESC in (", sOtherGroups, ") )AS UN "));
							if (sUserEntries.Length > 0)
							{
								sbSQL.Append(string.Concat("  where UN.USER_NAME not in(", sUserEntries, ") "));
							}
							if (sbSQL != null)
							{
								sGroupUsersSQL = sbSQL.ToString();
							}
						}
						sbSQL.Clear();
						// FOR XML PATH('') joins the unioned names into one value, each prefixed
						// with ';' and sorted by USER_NAME, e.g. ";a(A);b(B)".
						sbSQL.Append("*,SELECT(  SELECT (';'+USER_NAME)  FROM  (");
						if (sProjectGroupUsersSQL.Length > 0)
						{
							sbSQL.Append(sProjectGroupUsersSQL);
						}
						if (sProjectGroupUsersSQL.Length > 0 && sGroupUsersSQL.Length > 0)
						{
							sbSQL.Append("UNION ");
						}
						if (sGroupUsersSQL.Length > 0)
						{
							sbSQL.Append(sGroupUsersSQL);
						}
						sbSQL.Append(")as TBL ORDER BY USER_NAME  FOR XML PATH (''))USER_NAME");
						if (sbSQL != null)
						{
							saSql[0] = sbSQL.ToString();
						}
						if (saSql.Length != 0)
						{
							oTools.GetData(oTools.Native, saSql, ref oDsUsers, ref sErr);
						}
						if (oDsUsers != null && oDsUsers.Tables.Count > 0)
						{
							string sGroupUsers = string.Empty;
							if (oDsUsers.Tables[0].Rows.Count > 0)
							{
								// A ';' is appended and the leading one removed, so ";a(A);b(B)"
								// becomes "a(A);b(B);".
								sGroupUsers = string.Concat(oDsUsers.Tables[0].Rows[0]["USER_NAME"].ToString(), ";");
								if (sGroupUsers.Length > 0 && sGroupUsers.StartsWith(";"))
								{
									sGroupUsers = sGroupUsers.Substring(1, sGroupUsers.Length - 1);
								}
								// Typed users come first, e.g. " x(X);" followed by "a(A);b(B);".
								// When no user was typed, sLoginList stays empty and the group
								// users alone are returned.
								if (sLoginList.Length > 0)
								{
									sLoginList = string.Concat(sLoginList, sGroupUsers);
								}
							}
							if (sLoginList.Length > 0)
							{
								sLoginNames = sLoginList;
							}
							else
							{
								sLoginNames = sGroupUsers;
							}
						}
					}
					else
					{
						sLoginNames = sTextBox;
					}
				}
			}
			catch (Exception ex)
			{
				srErr = ex.Message;
				bHasGroups = false;
			}
			return bHasGroups;
		}

		/// <summary>
		/// Turns a drop into a new unsaved DISK attachment row with the dropped path as
		/// SOURCE_LOCATION and ASSO_ID 0. A folder sets iDocObjectType to 1 and arrives from
		/// IsaFile with ".zip" appended. A path ending in .msg also goes to the mail choice prompt
		/// with oDsOutlookMail: a result of -1 is an error, 1 closes this form, and otherwise
		/// option 1 clears SELECTATTACHMENT on every mail attachment row. Errors are logged only.
		/// </summary>
		private void File_DragDrop(object sender, DragEventArgs e)
		{
			string sDropPath = string.Empty;
			Enumerators.AddFileType eAddFileType = new Enumerators.AddFileType();
			try
			{
				try
				{
					if (IsaFile(sender, e, ref sDropPath, ref eAddFileType))
					{
						if (eAddFileType != Enumerators.AddFileType.Folder)
						{
							iDocObjectType = 0;
						}
						else
						{
							iDocObjectType = 1;
						}
						if (sDropPath.Length > 0)
						{
							DataRow drAttachment = oDsAttachments.Tables[0].NewRow();
							sFilePath = sDropPath;
							string fileName = Path.GetFileName(sFilePath);
							string sFileType = Path.GetExtension(fileName);
							drAttachment["SOURCE_LOCATION"] = sFilePath;
							drAttachment["FILE_NAME"] = fileName;
							drAttachment["FILE_TYPE"] = sFileType;
							drAttachment["ASSO_ID"] = 0;
							drAttachment["ROW_STATUS"] = "A";
							drAttachment["ATTACH_TYPE"] = "DISK";
							oDsAttachments.Tables[0].Rows.Add(drAttachment);
						}
						if (sDropPath.EndsWith(".msg"))
						{
							Document.DocumentTools oDocTools = new Document.DocumentTools(ref oTools);
							oDocTools.FrmCalledFrom = this;
							int iMailOption = -1;
							string sErr = string.Empty;
							int iResult = -1;
							iResult = oDocTools.PromptMailChoice(oDsOutlookMail, iSelectedGenealogy, ref iMailOption, ref iDocID, ref imail_ID, WBizLogics.CEnum.MultipleDocumentAccessMode.View, ref sErr);
							if (iResult == -1)
							{
								throw new Exception(sErr);
							}
							if (iResult == 1)
							{
								Close();
							}
							else
							{
								iMailDragDropOption = iMailOption;
								if (iMailDragDropOption == 1)
								{
									for (int i = 0; i < oDsOutlookMail.Tables["Attachments"].Rows.Count; i++)
									{
										oDsOutlookMail.Tables["Attachments"].Rows[i]["SELECTATTACHMENT"] = 0;
									}
								}
							}
						}
					}
				}
				catch (Exception ex)
				{
					try
					{
						oTools.ErrorLog(ex.ToString(), ex.Message, "pnlFileandFolders_DragDrop", Name, "Correspondence");
					}
					catch
					{
					}
				}
			}
			finally
			{
			}
		}

		/// <summary>
		/// Resolves the dropped item into filePath and reports whether it is a file or a folder.
		/// While bDropfromApplication is set, the items come from GetDragItemType and the flag is
		/// cleared; if that yields none, the flag stays set and true is returned with filePath
		/// unchanged. More than one item shows M_2015 and returns false.
		/// </summary>
		private bool IsaFile(object sender, DragEventArgs e, ref string filePath, ref Enumerators.AddFileType eAddFileType)
		{
			string[] data = null;
			int iDragItemCount = 0;
			bool bDragItemType = false;
			string[] saDragItems = null;
			bool bDragItems = false;
			try
			{
				if (bDropfromApplication)
				{
					bDragItemType = GetDragItemType(sender, e, ref eAddFileType, ref saDragItems, ref iDragItemCount);
					if (saDragItems != null && saDragItems.Length != 0)
					{
						bDropfromApplication = false;
						bDragItems = true;
					}
				}
				if (bDropfromApplication)
				{
					return true;
				}
				if (bDragItems)
				{
					data = saDragItems;
				}
				else
				{
					data = (string[])e.Data.GetData(DataFormats.FileDrop);
				}
				if (data.Length > 1)
				{
					MessageBox.Show(WMsg.MsgManager.GetMessage("M_2015"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return false;
				}
				int iIndex = 0;
				// Takes the first item only; the loop breaks at once.
				while (iIndex < data.Length)
				{
					string path = data[iIndex];
					filePath = path;
					break;
				}
				// A path whose subdirectories can be listed counts as a folder and gets ".zip"
				// appended, so "C:\Docs" becomes "C:\Docs.zip". When GetDirectories throws, as it
				// does for a path that is not a directory, the item counts as a file.
				DirectoryInfo directoryInfo = new DirectoryInfo(data[0]);
				try
				{
					DirectoryInfo[] directories = directoryInfo.GetDirectories();
					filePath = string.Concat(filePath, ".zip");
				}
				catch (Exception)
				{
					eAddFileType = Enumerators.AddFileType.File;
					return true;
				}
				eAddFileType = Enumerators.AddFileType.Folder;
				return true;
			}
			catch (Exception ex)
			{
				try
				{
					oTools.ErrorLog(ex.ToString(), ex.Message, "IsaFile", Name, "Correspondence");
				}
				catch
				{
				}
				return false;
			}
			finally
			{
			}
		}

		/// <summary>
		/// Classifies a drop. With file paths, a mix of folders and files shows M_4926 and returns
		/// false; otherwise Folder or File is reported and all paths go to sDragItems. A path that
		/// is neither clears both flags, so only the paths after it count.
		/// </summary>
		private bool GetDragItemType(object sender, DragEventArgs e, ref Enumerators.AddFileType eAddFileType, ref string[] sDragItems, ref int iDragItemCount)
		{
			bool bFolder = false;
			bool bFile = false;
			string sTempFile = string.Empty;
			try
			{
				string[] data = (string[])e.Data.GetData(DataFormats.FileDrop);
				if (data != null && data.Length != 0)
				{
					sDragItems = data;
					iDragItemCount = data.Length;
					for (int i = 0; i < data.Length; i++)
					{
						string path = data[i];
						try
						{
							if (Directory.Exists(path))
							{
								bFolder = true;
							}
							else if (File.Exists(path))
							{
								bFile = true;
							}
							else
							{
								bFolder = false;
								bFile = false;
							}
						}
						catch (Exception ex)
						{
							try
							{
								oTools.ErrorLog(ex.ToString(), ex.Message, "GetDragItemType", Name, "Correspondence");
							}
							catch
							{
							}
							bFolder = false;
							bFile = false;
							break;
						}
					}
					if (bFolder && bFile)
					{
						MessageBox.Show(WMsg.MsgManager.GetMessage("M_4926"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						return false;
					}
					if (bFolder)
					{
						eAddFileType = Enumerators.AddFileType.Folder;
						return true;
					}
					if (bFile)
					{
						eAddFileType = Enumerators.AddFileType.File;
						return true;
					}
				}
				else if (!e.Data.GetDataPresent("RenPrivateMessages"))
				{
					Stream oDescriptor = (Stream)e.Data.GetData("FileGroupDescriptor");
					byte[] baDescriptor = new byte[512];
					oDescriptor.Read(baDescriptor, 0, 512);
					System.Text.StringBuilder sbFileName = new System.Text.StringBuilder("");
					// Bytes from offset 76 up to the first zero byte are taken one per char as the
					// file name.
					for (int j = 76; j < baDescriptor.Length && baDescriptor[j] != 0; j++)
					{
						sbFileName.Append(Convert.ToChar(baDescriptor[j]));
					}
					oDescriptor.Close();
					string tempPath = Path.GetTempPath();
					// Only the last path component is kept, and the full temp path must sit
					// directly in the temp folder. An empty name, or one that resolves elsewhere,
					// throws and makes the method return false.
					string dropFileName = Path.GetFileName(sbFileName.ToString());
					sTempFile = string.Concat(tempPath, dropFileName);
					if (dropFileName.Length == 0 || !string.Equals(Path.GetDirectoryName(Path.GetFullPath(sTempFile)), Path.GetFullPath(tempPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), StringComparison.OrdinalIgnoreCase))
					{
						throw new Exception("Invalid file name.");
					}
					MemoryStream memoryStream = (MemoryStream)e.Data.GetData("FileContents", true);
					byte[] baContents = new byte[memoryStream.Length];
					memoryStream.Position = 0;
					memoryStream.Read(baContents, 0, (int)memoryStream.Length);
					// FileMode.Create overwrites any earlier temp file of the same name.
					FileStream fileStream = new FileStream(sTempFile, FileMode.Create);
					fileStream.Write(baContents, 0, baContents.Length);
					fileStream.Close();
					eAddFileType = Enumerators.AddFileType.File;
					iDragItemCount = 1;
					data = new string[] { sTempFile };
					sDragItems = data;
					return true;
				}
			}
			catch (Exception ex)
			{
				try
				{
					this.oTools.ErrorLog(ex.ToString(), ex.Message, "GetDragItemType", this.Name, "Correspondence");
				}
				catch
				{
				}
				return false;
			}
			// Also reached when the drop has RenPrivateMessages data or when no path was set as a
			// file or folder. Callers then get true, with eAddFileType unchanged and, in the
			// RenPrivateMessages case, sDragItems not set.
			return true;
		}
    }
}
