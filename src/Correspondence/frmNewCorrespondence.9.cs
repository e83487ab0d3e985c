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
		private void LoadActiveUser(ref DataSet roDsActUsers)
		{
			string[] strArray = new string[1];
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
			var str = string.Empty;
			try
			{
				stringBuilder.Append("*,SELECT ID, LOGIN_NAME,USER_NAME,DISPLAY_NAME from (SELECT DISTINCT USER_MSTR.LOGIN_ID ID  ,USER_MSTR.LOGIN_NAME,USER_MSTR.USER_NAME,USER_MSTR.LOGIN_NAME +'('+ USER_MSTR.USER_NAME +')' AS DISPLAY_NAME   FROM USER_MSTR INNER JOIN USERS_IN_GROUP ON");
				stringBuilder.Append(" USERS_IN_GROUP.LOGIN_NAME = USER_MSTR.LOGIN_NAME  WHERE USER_MSTR.USERDISABLED =0 ");
				stringBuilder.Append(" UNION");
				stringBuilder.Append(" SELECT DISTINCT GM.GROUP_CODE ID ,GM.GROUP_DESC LOGIN_NAME,'1' as USER_NAME, '+' +GM.GROUP_DESC  AS DISPLAY_NAME   FROM USER_GROUP_MSTR GM ");
				stringBuilder.Append("LEFT OUTER JOIN USERS_IN_GROUP  ON USERS_IN_GROUP.GROUP_CODE = GM.GROUP_CODE)TBL ");
				stringBuilder.Append(" order by LOGIN_NAME\t");
				strArray[0] = stringBuilder.ToString();
				oTools.GetData(oTools.Native, strArray, ref roDsActUsers, ref str);
			}
			finally
			{
				strArray = null;
				stringBuilder = null;
			}
		}

		private void LoadActiveGroupUser(ref DataSet roDsGroupUser)
		{
			string[] strArray = new string[1];
			string str = string.Empty;
			try
			{
				strArray[0] = "*, SELECT DISTINCT USER_MSTR.LOGIN_ID ID  ,USER_MSTR.LOGIN_NAME,USER_MSTR.USER_NAME,USER_MSTR.LOGIN_NAME +'('+ USER_MSTR.USER_NAME +')' AS\r\n                            DISPLAY_NAME,'+' +UGM.GROUP_DESC AS USER_GROUP_DESC   FROM USER_MSTR \r\n                            INNER JOIN USERS_IN_GROUP UIG ON UIG.LOGIN_NAME = USER_MSTR.LOGIN_NAME  \r\n                            INNER JOIN USER_GROUP_MSTR UGM ON UGM.GROUP_CODE= UIG.GROUP_CODE\r\n                            WHERE USER_MSTR.USERDISABLED =0 order by USER_GROUP_DESC ";
				oTools.GetData(oTools.Native, strArray, ref roDsGroupUser, ref str);
			}
			finally
			{
				strArray = null;
			}
		}

		private void DetachDocument()
		{
			string str = string.Empty;
			int num = 0;
			string str1 = string.Empty;
			try
			{
				if ((int)lsvAttachment.SelectedItems.Count > 0)
				{
					DataRow[] dataRowArray = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
					DataRow item = dataRowArray[0];
					if (item != null)
					{
						if (item["ROW_STATUS"].ToString() == "A")
						{
							oDsAttachments.Tables[0].Rows.Remove(item);
							lsvAttachment.SelectedItems[0].Remove();
						}
						else if (item["ROW_STATUS"].ToString() == "O" && item["ATTACH_TYPE"].ToString() == "WRENCH")
						{
							if (MessageBox.Show("Do you want to detach this document?", oTools.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
							{
								int verNo = 0;
								int revNo = 0;
								int.TryParse(item["IDOC_ID"].ToString(), out num);
								int.TryParse(item["VERSION_NO"].ToString(), out verNo);
								int.TryParse(item["REVISION_NO"].ToString(), out revNo);
								Document.DocumentTools documentTool = new Document.DocumentTools(ref oTools);
								if (documentTool.DelinkDocument(DocumentID, num, 0, revNo, ref str1) < 1)
								{
									throw new Exception(str1);
								}
								oDsAttachments.Tables[0].Rows.Remove(item);
								lsvAttachment.SelectedItems[0].Remove();
							}
						}
					}
				}
			}
			catch (Exception exception)
			{
				MessageBox.Show(exception.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		private void RemoveAttachment()
		{
			string str = string.Empty;
			int num = 0;
			string str1 = string.Empty;
			int verNo = 0;
			int revNo = 0;
			try
			{
				if ((int)lsvAttachment.SelectedItems.Count > 0)
				{
					DataRow[] dataRowArray = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
					if (dataRowArray.Length != 0)
					{
						if (dataRowArray[0]["ROW_STATUS"].ToString() == "A")
						{
							oDsAttachments.Tables[0].Rows.Remove(dataRowArray[0]);
							lsvAttachment.SelectedItems[0].Remove();
						}
						else if (dataRowArray[0]["ROW_STATUS"].ToString() == "O")
						{
							if (dataRowArray[0]["ATTACH_TYPE"].ToString() == "DISK")
							{
								if (MessageBox.Show("Do you want to delete this attachment?", oTools.ApplicationName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
								{
									int.TryParse(dataRowArray[0]["ASSO_ID"].ToString(), out num);
									Utilities.DocumentTools documentTool = new Utilities.DocumentTools(ref oTools);
									if (documentTool.Remove_Associated(num, ref str1) < 1)
									{
										throw new Exception(str1);
									}
									oDsAttachments.Tables[0].Rows.Remove(dataRowArray[0]);
									lsvAttachment.SelectedItems[0].Remove();
								}
							}
							else if (dataRowArray[0]["ATTACH_TYPE"].ToString() == "WRENCH")
							{
								int.TryParse(dataRowArray[0]["ASSO_ID"].ToString(), out num);
								int.TryParse(dataRowArray[0]["REVISION_NO"].ToString(), out revNo);
								string str2 = string.Empty;
								oTools.oICorrObj.ShowCustomMsg(ref str2);
								if (str2.Length > 0)
								{
									if (str2 == "Detach")
									{
										DataSet dataSet = new DataSet();
										Nucleus_GateWay.cDocument nucleusGateWay = new Nucleus_GateWay.cDocument(ref oTools);
										if (nucleusGateWay.GetSchemaDelinkDocument(ref dataSet, ref str1) != NucleusEnumerators.ReturnCode_Nucleus.Success)
										{
											throw new Exception(str1);
										}
										DataRow newRow = dataSet.Tables["INPUT_MAIN"].NewRow();
										newRow["PROCESS_ID"] = 1;
										newRow["REF_IDOC_ID"] = num;
										newRow["REF_INT_REV_NO"] = revNo;
										newRow["IDOC_ID"] = iDocID;
										newRow["INT_REV_NO"] = 0;
										dataSet.Tables["INPUT_MAIN"].Rows.Add(newRow);
										dataSet.AcceptChanges();
										if (nucleusGateWay.DeLinkDocument(ref dataSet, ref str1) != NucleusEnumerators.ReturnCode_Nucleus.Success)
										{
											throw new Exception(str1);
										}
									}
									else if (str2 == "Delete")
									{
										decimal num2 = new decimal();
										int.TryParse(dataRowArray[0]["ASSO_ID"].ToString(), out num);
										int.TryParse(dataRowArray[0]["VERSION_NO"].ToString(), out verNo);
										int.TryParse(dataRowArray[0]["REVISION_NO"].ToString(), out revNo);
										Document.DocumentTools documentTool1 = new Document.DocumentTools(ref oTools);
										if (documentTool1.Remove(num, true, false, ref num2, ref str1, "remove") < 0)
										{
											throw new Exception(str1);
										}
									}
									oDsAttachments.Tables[0].Rows.Remove(dataRowArray[0]);
									lsvAttachment.SelectedItems[0].Remove();
								}
							}
						}
					}
				}
			}
			catch (Exception exception)
			{
				MessageBox.Show(exception.Message, oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
		}

		private void ShowCustomChar()
		{
			try
			{
				int num = -1;
				bool flag = false;
				string str = string.Empty;
				string[] strArray = new string[1];
				CSecurity cSecurity = new CSecurity(ref oTools);
				DataSet dataSet = null;
				DataSet dataSet1 = new DataSet();
				DataRow[] dataRowArray = null;
				Cursor.Current = Cursors.WaitCursor;
				CustomProperties.Custom custom = new CustomProperties.Custom(ref oTools);
				flag = cSecurity.SM_CheckSecurity(NucleusEnumerators.Nucleus_Objects.User_Access_Group_Role_Custom_Properties, iSelectedGenealogy, oTools.LoginName, CSecurity.SecurityAccess.EditMode, ref str);
				if (!flag)
				{
					throw new Exception(str);
				}
				str = "";
				int num1 = 0;
				try
				{
					var dataRowArray1 = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='ORDER_ID'");
					if (dataRowArray1 != null && dataRowArray1.Length != 0)
					{
						num1 = oTools.ConvertToInt(dataRowArray1[0]["DEFAULT_VALUE_INTERNAL"].ToString());
					}
				}
				catch
				{
				}
				custom.iOrderID = num1;
				num = custom.ShowCustomCharValues(iSelectedGenealogy, 0, 0, 0, ref oDsCustomCharValues, 1, 0, false, ref str, false, false);
			}
			catch (Exception exception)
			{
				try
				{
					oTools.ErrorLog(exception.ToString(), exception.Message, "", this.Name, "WorkOrder");
				}
				catch
				{
				}
			}
		}

		private void ViewAttachment()
		{
			string str = string.Empty;
			try
			{
				try
				{
					if ((int)lsvAttachment.SelectedItems.Count > 0)
					{
						DataRow[] dataRowArray = oDsAttachments.Tables[0].Select(string.Concat("FILE_NAME='", lsvAttachment.SelectedItems[0].Text.Replace("'", "''"), "'"));
						DataRow item = dataRowArray[0];
						if (item != null)
						{
							DownloadAttachment(item, ref str);
						}
                        Utilities.DocumentTools documentTool = new Utilities.DocumentTools(ref oTools);
						documentTool.OpenFile(str, ref sErr);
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

		private void DownloadAttachment(DataRow oRow, ref string sTargetPath)
		{
			string empty = string.Empty;
			int num = 0;
			string str = string.Empty;
			string str1 = string.Empty;
			int.TryParse(oRow["ASSO_ID"].ToString(), out num);
			str = oRow["FILE_NAME"].ToString();
			str1 = oRow["FILE_TYPE"].ToString();
			if (oRow["ATTACH_TYPE"].ToString() == "DISK")
			{
				sTargetPath = string.Concat(sCorrespondenceAttachmentPath, str);
				string[] strArray = new string[1];
				DataSet dataSet = new DataSet();
				int num1 = 0;
				strArray[0] = string.Concat("*,SELECT FILE_ID FROM DOC_INFO_ASSO WHERE DOC_ID_ASSO=", num);
				iRet = oTools.GetData(oTools.Native, strArray, ref dataSet, ref empty);
				if (dataSet != null && dataSet.Tables.Count > 0 && dataSet.Tables[0].Rows.Count > 0)
				{
					int.TryParse(dataSet.Tables[0].Rows[0]["FILE_ID"].ToString(), out num1);
				}
				FileManager.FileManager fileManager = new FileManager.FileManager(ref oTools);
				fileManager.Copy(num1, sTargetPath, ref empty, 0);
			}
			else if (oRow["ATTACH_TYPE"].ToString() == "WRENCH")
			{
				sTargetPath = string.Concat(sCorrespondenceAttachmentPath, str, str1);
				if (oRow["ROW_STATUS"].ToString() == "O") int.TryParse(oRow["IDOC_ID"].ToString(), out num);
				DataSet dataSet1 = new DataSet();
				NucleusEnumerators.ReturnCode_Nucleus success = NucleusEnumerators.ReturnCode_Nucleus.Success;
				Nucleus_GateWay.cDocument nucleusGateWay = new Nucleus_GateWay.cDocument(ref oTools);
				if (nucleusGateWay.GetSchema_Document(NucleusEnumerators.Document.Operations.Copy, ref dataSet1, ref empty) != NucleusEnumerators.ReturnCode_Nucleus.Success)
				{
					throw new Exception(empty);
				}
				DataRow newRow = dataSet1.Tables["INPUT_MAIN"].NewRow();
				newRow["PROCESS_ID"] = 1;
				newRow["FILE_ID"] = num;
				dataSet1.Tables["INPUT_MAIN"].Rows.Add(newRow);
				dataSet1.AcceptChanges();
				success = nucleusGateWay.CopyDocument(ref dataSet1, ref empty);
				if ((int)success == -1)
				{
					if (empty != "Physical file not yet uploaded.")
					{
						throw new Exception(empty);
					}
				}
				else
				{
					if (dataSet1 == null || dataSet1.Tables.Count < 1 || dataSet1.Tables[0].Rows.Count < 1)
					{
						throw new Exception("Failed to get document details");
					}
					string item = dataSet1.Tables[0].Rows[0]["FILE_URL"].ToString();
					Nucleus_GateWay.cFileManager nucleusGateWayFileManager = new Nucleus_GateWay.cFileManager(ref oTools);
					try
					{
						if (File.Exists(sTargetPath))
						{
							File.Delete(sTargetPath);
						}
					}
					catch
					{
					}
					if (nucleusGateWayFileManager.DownloadFile(item, sTargetPath, ref empty, num, null) != 1)
					{
						throw new Exception(empty);
					}
				}
			}
		}

		private bool Get_SendUsers_List(string sTextBox, ref string sLoginNames, ref string srErr)
		{
			string str = sTextBox;
			DataSet dataSet = new DataSet();
			DataSet dataSet1 = new DataSet();
			DataSet dataSet2 = new DataSet();
			DataTable dataTable = new DataTable();
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
			ArrayList arrayLists = new ArrayList();
			string str1 = string.Empty;
			string str2 = string.Empty;
			string[] strArray = new string[1];
			string str3 = string.Empty;
			string str4 = string.Empty;
			string str5 = string.Empty;
			string str6 = string.Empty;
			string str7 = string.Empty;
			string str8 = string.Empty;
			DataRow[] dataRowArray = null;
			DataRow[] dataRowArray1 = null;
			string[] strArray1;
			bool flag = false;
			strArray1 = str.Split(new char[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
			try
			{
				if ((int)strArray1.Length != 0)
				{
					if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
					{
						for (int i = 0; i < strArray1.Length; i++)
						{
							dataRowArray = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(strArray1[i].Trim().ToString()), "' AND USER_NAME='1' "));
							dataRowArray1 = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(strArray1[i].Trim().ToString()), "' AND USER_NAME <>'1'"));
							if (dataRowArray.Length != 0 && dataRowArray1.Length == 0)
							{
								flag = true;
								if (arrayLists.Contains(strArray1[i].Trim()))
								{
									throw new Exception(WMsg.MsgManager.GetMessage("M_17061"));
								}
								arrayLists.Capacity++;
								arrayLists.Add(strArray1[i].Trim());
							}
						}
					}
					if (flag)
					{
						if (iOrder_id != -2)
						{
							stringBuilder.Append("*,SELECT DISTINCT USER_GROUP_MSTR.GROUP_CODE,USER_GROUP_MSTR.GROUP_DESC ");
							stringBuilder.Append(" FROM ORDER_RES_GROUP INNER JOIN USERS_IN_GROUP ON ORDER_RES_GROUP.LOGIN_NAME = USERS_IN_GROUP.LOGIN_NAME");
							stringBuilder.Append(" and ORDER_RES_GROUP.USER_GROUP_ID=USERS_IN_GROUP.GROUP_CODE ");
							stringBuilder.Append(" INNER JOIN USER_GROUP_MSTR ON USERS_IN_GROUP.GROUP_CODE = USER_GROUP_MSTR.GROUP_CODE ");
							stringBuilder.Append(string.Concat(" WHERE ORDER_RES_GROUP.ORDER_ID =", iOrder_id) ?? "");
							strArray[0] = stringBuilder.ToString();
							oTools.GetData(oTools.Native, strArray, ref dataSet2, ref str3);
							if (dataSet2 != null && dataSet2.Tables.Count > 0 && dataSet2.Tables[0].Rows.Count > 0)
							{
								dataTable = dataSet2.Tables[0];
								dataTable.PrimaryKey = new DataColumn[] { dataTable.Columns["GROUP_DESC"] };
							}
							stringBuilder.Clear();
						}
						strArray[0] = string.Empty;
						for (int j = 0; j < strArray1.Length; j++)
						{
							strArray1[j] = strArray1[j].Trim();
							if (oDsActiveUsers != null && oDsActiveUsers.Tables.Count > 0 && oDsActiveUsers.Tables[0].Rows.Count > 0)
							{
								dataRowArray = oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(strArray1[j].Trim().ToString()), "' AND USER_NAME='1' "));
								if (dataRowArray.Length != 0 && oDsActiveUsers.Tables[0].Select(string.Concat("DISPLAY_NAME ='", oTools.CompileSQL(strArray1[j].Trim().ToString()), "' AND USER_NAME <>'1'")).Length == 0)
								{
									str5 = dataRowArray[0]["LOGIN_NAME"].ToString();
									if (dataTable == null || dataTable.Rows.Count <= 0)
									{
										str8 = string.Concat(str8, "N'", oTools.CompileSQL(str5), "',");
									}
									else if (dataTable.Rows.Contains(str5))
									{
										str7 = string.Concat(str7, "N'", oTools.CompileSQL(str5), "',");
									}
									else
									{
										str8 = string.Concat(str8, "N'", oTools.CompileSQL(str5), "',");
									}
								}
								else if (strArray1[j].Length > 0)
								{
									str1 = string.Concat(str1, "N'", oTools.CompileSQL(strArray1[j].ToString()), "',");
									str2 = string.Concat(str2, " ", oTools.CompileSQL(strArray1[j].ToString()), ";");
								}
							}
						}
						if (str1.Length > 0 && str1.EndsWith(","))
						{
							str1 = str1.Substring(0, str1.Length - 1);
						}
						if (str7.Length > 0 && str7.EndsWith(","))
						{
							str7 = str7.Substring(0, str7.Length - 1);
						}
						if (str8.Length > 0 && str8.EndsWith(","))
						{
							str8 = str8.Substring(0, str8.Length - 1);
						}
						if (iOrder_id != -2 && str7.Length > 0)
						{
							stringBuilder.Append(" SELECT  UN.USER_NAME FROM ");
							stringBuilder.Append(" (SELECT DISTINCT USER_MSTR.LOGIN_NAME+'('+USER_MSTR.USER_NAME+')' AS USER_NAME ");
							stringBuilder.Append(" FROM   ORDER_RES_GROUP\t");
							stringBuilder.Append(" INNER JOIN USERS_IN_GROUP ON ORDER_RES_GROUP.LOGIN_NAME = USERS_IN_GROUP.LOGIN_NAME  and  ORDER_RES_GROUP.USER_GROUP_ID=USERS_IN_GROUP.GROUP_CODE ");
							stringBuilder.Append(" INNER JOIN  USER_MSTR ON USER_MSTR.LOGIN_NAME=ORDER_RES_GROUP.LOGIN_NAME");
							stringBuilder.Append(" INNER JOIN USER_GROUP_MSTR ON USERS_IN_GROUP.GROUP_CODE = USER_GROUP_MSTR.GROUP_CODE ");
							stringBuilder.Append(string.Concat(" WHERE  USER_MSTR.USERDISABLED =0 AND ORDER_RES_GROUP.ORDER_ID =", iOrder_id, " AND USER_GROUP_MSTR.GROUP_DESC in (", str7, ") )AS UN "));
							if (str1.Length > 0)
							{
								stringBuilder.Append(string.Concat(" where UN.USER_NAME not in(", str1, ")"));
							}
							if (stringBuilder != null)
							{
								str4 = stringBuilder.ToString();
							}
						}
						stringBuilder.Clear();
						if (str8.Length > 0)
						{
							stringBuilder.Append(" SELECT  UN.USER_NAME FROM ");
							stringBuilder.Append(" (SELECT DISTINCT UM.LOGIN_NAME+'('+UM.USER_NAME+')' AS USER_NAME ");
							stringBuilder.Append(" FROM USER_MSTR UM LEFT OUTER JOIN USERS_IN_GROUP UG ON UG.LOGIN_NAME = UM.LOGIN_NAME \t");
							stringBuilder.Append(" LEFT OUTER JOIN USER_GROUP_MSTR UGM ON UG.GROUP_CODE = UGM.GROUP_CODE ");
							stringBuilder.Append(string.Concat(" WHERE UM.USERDISABLED =0 AND UGM.GROUP_DESC in (", str8, ") )AS UN "));
							if (str1.Length > 0)
							{
								stringBuilder.Append(string.Concat("  where UN.USER_NAME not in(", str1, ") "));
							}
							if (stringBuilder != null)
							{
								str6 = stringBuilder.ToString();
							}
						}
						stringBuilder.Clear();
						stringBuilder.Append("*,SELECT(  SELECT (';'+USER_NAME)  FROM  (");
						if (str4.Length > 0)
						{
							stringBuilder.Append(str4);
						}
						if (str4.Length > 0 && str6.Length > 0)
						{
							stringBuilder.Append("UNION ");
						}
						if (str6.Length > 0)
						{
							stringBuilder.Append(str6);
						}
						stringBuilder.Append(")as TBL ORDER BY USER_NAME  FOR XML PATH (''))USER_NAME");
						if (stringBuilder != null)
						{
							strArray[0] = stringBuilder.ToString();
						}
						if ((int)strArray.Length != 0)
						{
							oTools.GetData(oTools.Native, strArray, ref dataSet, ref str3);
						}
						if (dataSet != null && dataSet.Tables.Count > 0)
						{
							string str9 = string.Empty;
							if (dataSet.Tables[0].Rows.Count > 0)
							{
								str9 = string.Concat(dataSet.Tables[0].Rows[0]["USER_NAME"].ToString(), ";");
								if (str9.Length > 0 && str9.StartsWith(";"))
								{
									str9 = str9.Substring(1, str9.Length - 1);
								}
								if (str2.Length > 0)
								{
									str2 = string.Concat(str2, str9);
								}
							}
							if (str2.Length > 0)
							{
								sLoginNames = str2;
							}
							else
							{
								sLoginNames = str9;
							}
						}
					}
					else
					{
						sLoginNames = sTextBox;
					}
				}
			}
			catch (Exception exception)
			{
				srErr = exception.Message;
				flag = false;
			}
			return flag;
		}

		private void File_DragDrop(object sender, DragEventArgs e)
		{
			string str = string.Empty;
			Enumerators.AddFileType addFileType = new Enumerators.AddFileType();
			try
			{
				try
				{
					if (IsaFile(sender, e, ref str, ref addFileType))
					{
						if (addFileType != Enumerators.AddFileType.Folder)
						{
							iDocObjectType = 0;
						}
						else
						{
							iDocObjectType = 1;
						}
						if (str.Length > 0)
						{
							DataRow dataRow = oDsAttachments.Tables[0].NewRow();
							sFilePath = str;
							string fileName = Path.GetFileName(sFilePath);
							string str1 = Path.GetExtension(fileName);
							dataRow["SOURCE_LOCATION"] = sFilePath;
							dataRow["FILE_NAME"] = fileName;
							dataRow["FILE_TYPE"] = str1;
							dataRow["ASSO_ID"] = 0;
							dataRow["ROW_STATUS"] = "A";
							dataRow["ATTACH_TYPE"] = "DISK";
							oDsAttachments.Tables[0].Rows.Add(dataRow);
						}
						if (str.EndsWith(".msg"))
						{
							Document.DocumentTools documentTool = new Document.DocumentTools(ref oTools);
							documentTool.FrmCalledFrom = this;
							int num = -1;
							string empty = string.Empty;
							int num1 = -1;
							num1 = documentTool.PromptMailChoice(oDsOutlookMail, iSelectedGenealogy, ref num, ref iDocID, ref imail_ID, WBizLogics.CEnum.MultipleDocumentAccessMode.View, ref empty);
							if (num1 == -1)
							{
								throw new Exception(empty);
							}
							if (num1 == 1)
							{
								Close();
							}
							else
							{
								iMailDragDropOption = num;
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
				catch (Exception exception)
				{
					try
					{
						oTools.ErrorLog(exception.ToString(), exception.Message, "pnlFileandFolders_DragDrop", Name, "Correspondence");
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

		private bool IsaFile(object sender, DragEventArgs e, ref string filePath, ref Enumerators.AddFileType eAddFileType)
		{
			string[] data = null;
			int length = 0;
			bool dragItemType = false;
			string[] strArrays = null;
			bool flag = false;
			try
			{
				if (bDropfromApplication)
				{
					dragItemType = GetDragItemType(sender, e, ref eAddFileType, ref strArrays, ref length);
					if (strArrays != null && (int)strArrays.Length != 0)
					{
						bDropfromApplication = false;
						flag = true;
					}
				}
				if (bDropfromApplication)
				{
					return true;
				}
				if (flag)
				{
					data = strArrays;
				}
				else
				{
					data = (string[])e.Data.GetData(DataFormats.FileDrop);
				}
				int num = (int)data.Length;
				if ((int)data.Length > 1)
				{
					MessageBox.Show(WMsg.MsgManager.GetMessage("M_2015"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					return false;
				}
				string[] strArray = data;
				int num1 = 0;
				while (num1 < (int)strArray.Length)
				{
					string path = strArray[num1];
					filePath = path;
					break;
				}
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
			catch (Exception exception1)
			{
				try
				{
					oTools.ErrorLog(exception1.ToString(), exception1.Message, "IsaFile", Name, "Correspondence");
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

		private bool GetDragItemType(object sender, DragEventArgs e, ref Enumerators.AddFileType eAddFileType, ref string[] sDragItems, ref int iDragItemCount)
		{
			bool flag = false;
			bool flag1 = false;
			string empty = string.Empty;
			string str = string.Empty;
			string str1 = string.Empty;
			bool flag2;
			try
			{
				string[] data = (string[])e.Data.GetData(DataFormats.FileDrop);
				if (data != null && (int)data.Length != 0)
				{
					sDragItems = data;
					iDragItemCount = (int)data.Length;
					string[] strArray = data;
					for (int i = 0; i < (int)strArray.Length; i++)
					{
						string path = strArray[i];
						try
						{
							if (Directory.Exists(path))
							{
								flag = true;
							}
							else if (File.Exists(path))
							{
								flag1 = true;
							}
							else
							{
								flag = false;
								flag1 = false;
							}
						}
						catch (Exception exception)
						{
							try
							{
								oTools.ErrorLog(exception.ToString(), exception.Message, "GetDragItemType", Name, "Correspondence");
							}
							catch
							{
							}
							flag = false;
							flag1 = false;
							break;
						}
					}
					if (flag && flag1)
					{
						MessageBox.Show(WMsg.MsgManager.GetMessage("M_4926"), oTools.ApplicationName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						return false;
					}
					if (flag)
					{
						eAddFileType = Enumerators.AddFileType.Folder;
						return true;
					}
					if (flag1)
					{
						eAddFileType = Enumerators.AddFileType.File;
						return true;
					}
				}
				else if (!e.Data.GetDataPresent("RenPrivateMessages"))
				{
					Stream data1 = (Stream)e.Data.GetData("FileGroupDescriptor");
					byte[] numArray = new byte[512];
					data1.Read(numArray, 0, 512);
					System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder("");
					for (int j = 76; j < numArray.Length && numArray[j] != 0; j++)
					{
						stringBuilder.Append(Convert.ToChar(numArray[j]));
					}
					data1.Close();
					string tempPath = Path.GetTempPath();
					string dropFileName = Path.GetFileName(stringBuilder.ToString());
					empty = string.Concat(tempPath, dropFileName);
					if (dropFileName.Length == 0 || !string.Equals(Path.GetDirectoryName(Path.GetFullPath(empty)), Path.GetFullPath(tempPath).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar), StringComparison.OrdinalIgnoreCase))
					{
						throw new Exception("Invalid file name.");
					}
					str = dropFileName;
					MemoryStream memoryStream = (MemoryStream)e.Data.GetData("FileContents", true);
					byte[] numArray1 = new byte[memoryStream.Length];
					memoryStream.Position = (long)0;
					memoryStream.Read(numArray1, 0, (int)memoryStream.Length);
					FileStream fileStream = new FileStream(empty, FileMode.Create);
					fileStream.Write(numArray1, 0, (int)numArray1.Length);
					fileStream.Close();
					eAddFileType = Enumerators.AddFileType.File;
					iDragItemCount = 1;
					data = new string[] { empty };
					sDragItems = data;
					return true;
				}
			}
			catch (Exception exception1)
			{
				try
				{
					this.oTools.ErrorLog(exception1.ToString(), exception1.Message, "GetDragItemType", this.Name, "Correspondence");
				}
				catch
				{
				}
				return false;
			}
			flag2 = true;
			return flag2;
		}
    }
}
