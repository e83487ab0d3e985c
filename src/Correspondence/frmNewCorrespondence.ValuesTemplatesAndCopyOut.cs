/*
 * Handles the property-grid, template and copy-out actions of the new-correspondence form. Edits
 * in the focused grid row flow into oDsCorrespondenceProperties. Date properties are rewritten in
 * oTools.sLocalDateTimeFormat, and the ageing-days priority text becomes a number in
 * DEFAULT_VALUE_INTERNAL. SetDateForCorrespondance reads that column on the AGEING_DAYS_PRIORITY
 * row to compute EXPECTED_REPLY_RECEIPT_DATE. Choosing a template copies its stored HTML file to
 * disk and loads it into htmlMessage, through HandleHtmlEditor for new messages, which also adds
 * the user's signature. CopyOut asks the Nucleus gateway for one stored file and downloads it to a
 * path the user picks.
 */
using System;
using System.IO;
using System.Data;
using System.Text;
using System.Reflection;
using System.Windows.Forms;

using WSecurity;
using Shared;

namespace Correspondence
{
	public partial class frmNewCorrespondence : System.Windows.Forms.Form
	{
		/// <summary>
		/// To show the LOV search window for the selected property and put the chosen value into the grid.
		/// </summary>
		private void ShowWrenchLovValues()
		{
			// iClassId and iCharId reach the LOV form as -1 only when no custom row matches; if a
			// row matches but a column fails to parse, TryParse leaves 0 instead.
			int				iClassId		= -1;
			int				iCharId			= -1;
			System.Data.DataRow		[]	oSelectedRows	= null;
			
			try
			{
				// Looks up the custom-property definition of the property being edited; only the
				// first matching row supplies the class and characteristic ids.
				oSelectedRows			=	oDsCustom.Tables[0].Select("FIELD_NAME='"+oTools.CompileSQL(sPropertyFieldName)+"'");
				if(oSelectedRows != null && oSelectedRows.Length > 0)
				{
					int.TryParse(oSelectedRows[0]["CLASS_ID"].ToString(),out iClassId);
					int.TryParse(oSelectedRows[0]["CHAR_ID"].ToString(),out iCharId);
				}
				
				CustomProperties.frmSearchWrenchLOV	ofrmSearchWrenchLOV=new CustomProperties.frmSearchWrenchLOV(ref oTools,iClassId,iCharId);
				ofrmSearchWrenchLOV.StartPosition	=	FormStartPosition.CenterScreen;
				ofrmSearchWrenchLOV.ShowDialog();
				
				// Only an OK result writes back; cancelling leaves the grid row and editor
				// untouched.
				if(ofrmSearchWrenchLOV.DialogResult== DialogResult.OK)
				{
					if(oSelectedDataRows != null)
					{
						// The row and the open editor are both updated, because the editor over
						// the cell holds its own text and would otherwise still show the old
						// value.
						oSelectedDataRows[0]["DEFAULT_VALUE"] = ofrmSearchWrenchLOV.sSelectedValue;
						grdviewDoc.ActiveEditor.Text = oSelectedDataRows[0]["DEFAULT_VALUE"].ToString();
					}
					
				}

			}
			catch(Exception ex)
			{
				try
				{
					// Logging sits in its own try so that a failure while logging cannot stop the
					// warning below from being shown.
					oTools.ErrorLog(ex.ToString(),ex.Message,MethodBase.GetCurrentMethod().Name,this.Name,this.GetType().Namespace);
				}
				catch
				{
				}

				// A blank exception message is logged but produces no message box.
				if(ex.Message.ToString().Trim().Length>0)
					MessageBox.Show(ex.Message,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Warning);
			}
			finally
			{
				if(oSelectedRows!=null)
					oSelectedRows	=	null;
			}

		}//End Function ShowWrenchLovValues

		/// <summary>
		/// To Save The DateTime values in Corrospondance Before Sending.
		/// </summary>
		private void SaveDateValue()
		{
			DataTable		oDtEdit		= new DataTable();
			System.Data.DataRow	[]	oRows		= null;
			try
			{	
				// PostEditor pushes the value still in the cell editor into the data source before
				// it is read. BeginUpdate suspends grid repainting until the EndUpdate in finally.
				grdviewDoc.PostEditor() ;
				grdviewDoc.BeginUpdate();
				grdviewDoc.RefreshData();
				oDsDOCpropCommon.AcceptChanges();
				
				bool bDataTypeMatched = false;
				System.Data.DataRow	[] oDrCustomData = null;
				// ToTable copies the focused view's columns; clearing the rows and importing only
				// the focused row leaves oDtEdit holding just the row being edited.
				oDtEdit	= ((System.Data.DataView)grdDocProperties.FocusedView.DataSource).ToTable();//Convert To Table to Edit the DataTable object
				oDtEdit.Rows.Clear();
				oDtEdit.ImportRow(((DevExpress.XtraGrid.Views.Base.ColumnView)grdDocProperties.FocusedView).GetDataRow(((DevExpress.XtraGrid.Views.Base.ColumnView)grdDocProperties.FocusedView).FocusedRowHandle));
				if(oDtEdit==null)
					return;
				if(oDtEdit.Rows.Count>0)
				{
					// An empty grid value leaves the stored property as it is.
					if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Length>0)
					{
						// The rewrite is applied to the property's row in
						// oDsCorrespondenceProperties, using the DEFAULT_VALUE stored there rather
						// than the grid copy.
						oRows=oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='"+sPropertyFieldName+"'");
						if(oRows!=null && oRows.Length>0)
						{
							if(oRows[0]["DEFAULT_VALUE"].ToString().Length>0)
							{
								// DATA_TYPE 3 marks a date here. Custom properties (IS_CUSTOM = 1)
								// take their type from the matching oDsCustom row; all others use
								// their own DATA_TYPE column.
								if(oTools.ConvertToInt(oRows[0]["IS_CUSTOM"].ToString())==1)
								{
									if(oDsCustom!=null && oDsCustom.Tables.Count>0 && oDsCustom.Tables[0].Rows.Count>0)
									{
										oDrCustomData	= oDsCustom.Tables[0].Select("FIELD_NAME='"+sPropertyFieldName+"'AND DATA_TYPE=3");		
										if(oDrCustomData.Length>0)
										{
											bDataTypeMatched = true;
										}
									}
								}
								else if(oTools.ConvertToInt(oRows[0]["DATA_TYPE"].ToString())==3)
								{
									bDataTypeMatched = true;
								}
								
								if(bDataTypeMatched)
								{
									DateTime	tmpDateTime	= DateTime.MinValue;
									// If the stored text does not parse, TryParse leaves
									// DateTime.MinValue, and that value is what gets formatted and
									// written back.
									DateTime.TryParse(oRows[0]["DEFAULT_VALUE"].ToString(),out tmpDateTime);
									//For Char Properties,DBColumnname startswith Char_,not a part of Common PAth
									//so oTools.sLocalDateTimeFormat Date Time Format is applying here
									if(sPropertyFieldName.StartsWith("CHAR_")||iIsCustom==1)
									{
										// The en-US culture fixes separators and month names,
										// whatever the machine's culture is. CHAR_ columns and
										// custom properties (iIsCustom = 1) take this branch.
										oRows[0]["DEFAULT_VALUE"] = tmpDateTime.ToString(oTools.sLocalDateTimeFormat,System.Globalization.CultureInfo.CreateSpecificCulture("en-US"));
									}
									else
									{
										// The round trip through ToString() and Convert.ToDateTime
										// drops fractional seconds before formatting; for example
										// 12:30:45.500 becomes 12:30:45.
										oRows[0]["DEFAULT_VALUE"] = Convert.ToDateTime(tmpDateTime.ToString()).ToString(oTools.sLocalDateTimeFormat,System.Globalization.CultureInfo.CreateSpecificCulture("en-US"));							
									}
								}
							}
						}
					}
				}
			}
			catch(Exception e)
			{
				try
				{
					oTools.ErrorLog(e.ToString(),e.Message,"SaveDateValue",this.Name,"Correspondence");
				}
				catch
				{
				}
			}
			finally
			{
				// Runs on every exit from the try, including the early return, so the grid's
				// update lock is released.
				grdviewDoc.EndUpdate();
			}
		}//End SaveDateValue

		/// <summary>
		/// To Save The Combo values in Corrospondance Before Sending.
		/// </summary>
		private void SaveComboValue(bool bCalledFromValueChange)
		{
			DataTable		oDtEdit				= new DataTable();
			DataRow			[]	oRows		= null;

			try
			{	
				grdviewDoc.PostEditor() ;
				grdviewDoc.RefreshData();
				oDsCorrespondenceProperties.AcceptChanges();
				oDtEdit							= ((System.Data.DataView)grdDocProperties.FocusedView.DataSource).ToTable();//Convert To Table to Edit the DataTable object
				oDtEdit.Rows.Clear();
				oDtEdit.ImportRow(((DevExpress.XtraGrid.Views.Base.ColumnView)grdDocProperties.FocusedView).GetDataRow(((DevExpress.XtraGrid.Views.Base.ColumnView)grdDocProperties.FocusedView).FocusedRowHandle));
				if(oDtEdit==null)
					return;
				if(oDtEdit.Rows.Count>0)
				{
					// Only the ageing-days priority property is mapped here; any other combo
					// property leaves its rows unchanged.
					if(sPropertyFieldName == "AGEING_DAYS_PRIORITY")
					{
						if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Length > 0)
						{
							DataRow oSelectedRow = null;
							// The mapping is written to every selected grid row, not only the
							// focused one.
							foreach(int iRowHandle in grdviewDoc.GetSelectedRows())
							{
								oSelectedRow = grdviewDoc.GetDataRow(iRowHandle);
								if(oSelectedRow != null)
								{
									// The chosen text is compared with the enumerator names P1,
									// P2, P3 and P0, which map to 1, 2, 3 and 0. For example, "P2"
									// stores 2, and any other text leaves DEFAULT_VALUE_INTERNAL
									// as it was.
									if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Equals(Shared.Enumerators.eAgeingDaysPriority.P1.ToString())) oSelectedRow["DEFAULT_VALUE_INTERNAL"] = 1;
									else if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Equals(Shared.Enumerators.eAgeingDaysPriority.P2.ToString())) oSelectedRow["DEFAULT_VALUE_INTERNAL"] = 2;
									else if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Equals(Shared.Enumerators.eAgeingDaysPriority.P3.ToString())) oSelectedRow["DEFAULT_VALUE_INTERNAL"] = 3;
									else if(oDtEdit.Rows[0]["DEFAULT_VALUE"].ToString().Equals(Shared.Enumerators.eAgeingDaysPriority.P0.ToString())) oSelectedRow["DEFAULT_VALUE_INTERNAL"] = 0;
								}
							}
						}
					}
				}
			}
			catch(Exception e)
			{
				try
				{
					oTools.ErrorLog(e.ToString(),e.Message,"SaveComboValue",this.Name,"Correspondence");
				}
				catch
				{
				}
			}
			finally
			{
			}
		}//End SaveComboValue

		/// <summary>
		/// Setting the Date for the Correspondance,value which is to be send.
		/// </summary>
		private void SetDateForCorrespondance()
		{
			DataRow[]		oSelectedDatarows		= null;
			DataRow[]		oMapDatarows			= null;
			Utilities.DocumentTools	oDocumentTools	= null;
			try
			{
				// Starts from the form's iAGEINGDAYSPRIORITY, but TryParse below overwrites it,
				// with 0 if the stored value is not a number.
				int				iAGEINGDAYS				= iAGEINGDAYSPRIORITY;
				string			sDirection				= "OUTGOING";
				string			sDocEntryDate			= string.Empty;
				string			sReplyReqDate			= string.Empty;
				string			sExpectedReplyRecDate	= string.Empty;

				// Fills the form field sDate with the current date that is used below as both the
				// entry date and the reply-required date.
				oTools.GetDate(ref sDate, ref sErr);
				oSelectedDatarows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + "REPLY_REQUIRED" + "'");
				if(oSelectedDatarows.Length > 0)
				{
					// Continues only when REPLY_REQUIRED holds 1 internally. A non-numeric value
					// makes Convert.ToInt32 throw, and the catch shows that message.
					if((oSelectedDatarows[0]["DEFAULT_VALUE_INTERNAL"] != null && oSelectedDatarows[0]["DEFAULT_VALUE_INTERNAL"].ToString() != string.Empty) && Convert.ToInt32(oSelectedDatarows[0]["DEFAULT_VALUE_INTERNAL"].ToString()) == 1)
					{
						oMapDatarows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + "AGEING_DAYS_PRIORITY" + "'");
						if(oMapDatarows.Length > 0)
						{
							Int32.TryParse(oMapDatarows[0]["DEFAULT_VALUE_INTERNAL"].ToString(), out iAGEINGDAYS);
							// A priority of 0, whether P0 or an unparsable value, leaves
							// EXPECTED_REPLY_RECEIPT_DATE untouched.
							if(iAGEINGDAYS != 0)
							{
								sDocEntryDate = sDate;
								sReplyReqDate = sDate;
								oDocumentTools = new Utilities.DocumentTools(ref oTools);
								// The direction is fixed as OUTGOING. The computed date comes back
								// through sExpectedReplyRecDate.
								oDocumentTools.GetCorrespondanceReplyDate(iOrder_id, iSelectedGenealogy, sDirection, iAGEINGDAYS, sDocEntryDate, sReplyReqDate, ref sExpectedReplyRecDate);
								oMapDatarows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='" + "EXPECTED_REPLY_RECEIPT_DATE" + "'");
								if(oMapDatarows.Length > 0)
								{
									// Both columns get the same locally formatted text. If the
									// call above leaves sExpectedReplyRecDate empty,
									// Convert.ToDateTime throws and the catch shows the message.
									oMapDatarows[0]["DEFAULT_VALUE"] = Convert.ToDateTime(sExpectedReplyRecDate).ToString(oTools.sLocalDateTimeFormat);
									oMapDatarows[0]["DEFAULT_VALUE_INTERNAL"] = Convert.ToDateTime(sExpectedReplyRecDate).ToString(oTools.sLocalDateTimeFormat);
								}
							}
						}
					}
				}
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Warning);
			}
			finally
			{
				oSelectedDatarows = null;
				oMapDatarows = null;
				oDocumentTools = null;
			}
		}

		/// <summary>
		/// Index 0 is treated as the Blank entry: it only resets iTEMPLATEID to -1 and leaves the
		/// editor as it is.
		/// </summary>
		private void cmbTemplates_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			string			sContent = string.Empty;
			try
			{
				if(cmbTemplates.SelectedIndex > 0)
				{
					string		sSelectedTemplateName	= cmbTemplates.Text;
					DataRowView	oSelectedTemplateRows	= (System.Data.DataRowView) cmbTemplates.SelectedItem;
					DataTable	oDtParentDocument		= oSelectedTemplateRows.DataView.ToTable();
					// The template row is found by name in the combo's own data view; the first
					// match supplies TEMPLATE_ID and EXT_FILE_ID.
					DataRow[]	iTemplateRows			= oDtParentDocument.Select("TEMPLATE_NAME='"+ sSelectedTemplateName +"'");
					if(iTemplateRows.Length > 0)
					{
						int			iTemplate_ID		=	0;
						int			iExt_File_ID		=	0;

						Int32.TryParse(iTemplateRows[0]["TEMPLATE_ID"].ToString(),out iTemplate_ID);
						// A TEMPLATE_ID of -1 clears the editor before anything else happens.
						if(iTemplate_ID == -1)//When he selects "Blank" we need to TERMINATE properly.. IMP1.
						{
							htmlMessage.ResetText();
						}
						Int32.TryParse(iTemplateRows[0]["EXT_FILE_ID"].ToString(),out iExt_File_ID);
						iTEMPLATEID	= iTemplate_ID;
				
						// Only templates with an external file are loaded. The file is copied to
						// sMainCorrespondencePath plus the template name plus ".html", and
						// File.Exists is the check that the copy produced it.
						if(iExt_File_ID > 0)
						{
							string sPath							= sMainCorrespondencePath + sSelectedTemplateName +".html";
							string	sMessage						= string.Empty;

							FileManager.FileManager ofileManager	=	new FileManager.FileManager(ref oTools);
							ofileManager.Copy(iExt_File_ID,  sPath, ref sMessage, 0);
							if(File.Exists(sPath))
							{
								// When replying, the template is placed in front of the existing
								// HTML so the quoted message stays. For a new message,
								// HandleHtmlEditor replaces the content and appends the signature.
								if(bReply || bReplyAll)
								{
									byte[]data = File.ReadAllBytes(sPath);
									// The template bytes are decoded with the system default
									// encoding, unlike the signature in HandleHtmlEditor, which is
									// decoded as UTF-8.
									sContent = System.Text.Encoding.Default.GetString(data);
									htmlMessage.Html = sContent + htmlMessage.Html;
								}else{
									byte[] _data = File.ReadAllBytes(sPath);
									sContent = System.Text.Encoding.Default.GetString(_data);
									HandleHtmlEditor(false,sContent,string.Empty,string.Empty,string.Empty,string.Empty,string.Empty,string.Empty);
								}
							}
						}
					}
				}
				else if(cmbTemplates.SelectedIndex == 0)////When he selects "Blank" we need to TERMINATE properly.. IMP2.
				{
					iTEMPLATEID	= -1;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Inside this method, bReply is the parameter, which hides the form field of the same
		/// name, while bReplyAll is still the form field.
		/// </summary>
		private void HandleHtmlEditor(bool bReply, string sReplyContent, string sSubject, string sFrom, string sTo, string sCC, string sDate, string sDocNo)
		{
			try
			{
				// data starts as a single zero byte, so a signature that stays empty or begins
				// with a zero byte counts as no signature.
				byte[] data						= new byte[1];
				GetSignatureTemplate(ref data);
				string sSignatureContent		= string.Empty;
				if (data.Length > 0 && data[0] != 0)
				{
					sSignatureContent			= System.Text.Encoding.UTF8.GetString(data);
				}

				if(bReply || bReplyAll)
				{
					// Builds the quoted-message header from the given sender, date and recipients,
					// inserted as they are into the HTML.
					string sHtmlHeaderContent	= @"                                         
                                        <hr/>
                                        <p class=MailHeader style=mso-outline-level: 1>
                                        <b>From:</b><span lang='EN-US'> " + sFrom + @"
                                        <br />
                                        <b>Sent:</b>" + sDate+@" <br />
                                        <b>To:</b> " + sTo + @"
                                        <br />";
					// The Cc line is added only when sCC is non-empty.
					if(sCC.Length>0)
					{					
						sHtmlHeaderContent		+= @"<b>Cc:</b> " + sCC + @"
                                        <br />";
					}

					// Reply layout, from the top: three blank lines for the new text, the
					// signature, the header, then the quoted content. sHtmlCss is not added in
					// this branch.
					string sReplyMsg= "<br /><br /><br />" + sSignatureContent + "<br>" + sHtmlHeaderContent + sReplyContent;
					htmlMessage.Html = sReplyMsg;
				}
				else
				{
					if(sReplyContent != string.Empty)
					{
						// Template text comes first, then the signature, all after the shared
						// sHtmlCss block.
						htmlMessage.Html = sHtmlCss + sReplyContent + sSignatureContent;
					}
					else
					{
						// With no content, three blank lines are left for typing above the
						// signature.
						string sHtmlMessage			= sHtmlCss + @"<br /><br /><br />" + sSignatureContent;
						htmlMessage.Html			= sHtmlMessage;
					}
				}
			}
			catch(Exception)
			{
			}
		}

		private void txtSubject_TextChanged(object sender, System.EventArgs e)
		{
			// Runs on every keystroke, so DOC_DESCRIPTION always mirrors the current subject.
			MapDescription();
		}

		private void MapDescription()
		{
			try
			{	
				System.Data.DataRow []oRows = oDsCorrespondenceProperties.Tables[0].Select("FIELD_NAME='DOC_DESCRIPTION'");
				if(oRows.Length>0)
				{
					oRows[0]["DEFAULT_VALUE"] = txtSubject.Text;
				}
				// AcceptChanges marks the edit as unchanged in the dataset.
				oDsCorrespondenceProperties.AcceptChanges();
			}
			catch
			{
			}
		}
		
		/// <summary>
		/// Returns the CREATED_BY login of the DOC_INFO row with this IDOC_ID, or an empty string
		/// when no row is found, the query fails or an exception occurs.
		/// </summary>
		private string CheckCreator(int iObjId)
		{
			string		sLoginName			= string.Empty;
			try
			{
				string[]	sSqlQuery		= new string[1];
				DataSet		ODs				= new DataSet();

				sSqlQuery[0]				= "*,SELECT CREATED_BY FROM DOC_INFO WHERE IDOC_ID="+iObjId;
				if(oTools.GetData(oTools.Native, sSqlQuery, ref ODs, ref sErr) == 1)
				{
					if(ODs != null && ODs.Tables.Count > 0 && ODs.Tables[0].Rows.Count > 0)
					{
						sLoginName		= ODs.Tables[0].Rows[0]["CREATED_BY"].ToString();
					}
					else sLoginName		= string.Empty;
				}
				
				return sLoginName;
			}
			catch(Exception)
			{
				return sLoginName			= string.Empty;
			}
		}

		/// <summary>
		/// Copies one stored file out to disk. It reads the file's name and type and the user's
		/// default path, and checks the path rule. It then runs the Nucleus COPYOUT operation, lets
		/// the user pick a target and downloads the file from the returned URL. Status rows that
		/// are not copyable are shown in a help window.
		/// </summary>
		private void CopyOut(int iFileId)
		{
			string[]		iQuery					= new string[3];
			string			sErrorMessage			= string.Empty;
			string			sMessage				= string.Empty;
			
			DataSet			oDs						= new DataSet();

			string			sCopyPath				= string.Empty;
			string			sSfileName				= string.Empty;

			try
			{
				// The UNION gathers the file's original name and type from the version, revision,
				// current-document and association tables, so the name is found wherever the file
				// is linked. Rows are ordered by GENO_KEY descending.
				iQuery[0]		=	@"*, SELECT DIV.IDOC_ID,0 GENO_KEY,0 ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE FROM FILE_INDEX FI LEFT JOIN DOC_INFO_VER DIV ON FI.FILE_ID = DIV.FILE_ID WHERE FI.FILE_ID IN (" + iFileId +@")AND FILE_COMPOSITION IS NOT NULL UNION SELECT  DIR.IDOC_ID,GENO_KEY,ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE FROM FILE_INDEX FI LEFT JOIN DOC_INFO_REV DIR ON FI.FILE_ID = DIR.FILE_ID WHERE FI.FILE_ID IN ( " + iFileId +@")AND FILE_COMPOSITION IS NOT NULL UNION SELECT DI.IDOC_ID,GENO_KEY,ORDER_ID, FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION,FI.FILE_TYPE FROM FILE_INDEX FI LEFT JOIN DOC_INFO DI ON FI.FILE_ID = DI.FILE_ID WHERE FI.FILE_ID IN (" + iFileId +@")AND FILE_COMPOSITION IS NOT NULL UNION SELECT DIA.LINK_OBJECT_ID as IDOC_ID,0 GENO_KEY,0 ORDER_ID,FI.FILE_ID,FI.ORIGINAL_F_NAME,FILE_COMPOSITION=NULL,FI.FILE_TYPE FROM FILE_INDEX FI INNER JOIN DOC_INFO_ASSO DIA ON FI.FILE_ID = DIA.FILE_ID WHERE FI.FILE_ID IN (" + iFileId +@") order by GENO_KEY desc";
				iQuery[1]		=	"*,SELECT S_COPY_OPT,DEFAULT_COPY_OUT_PATH FROM USER_MSTR WHERE LOGIN_NAME = N'"+ oTools.LoginName.Trim().Replace("'", "''") +" '" ;
				iQuery[2]		=	"*,SELECT M__COPY_OPT FROM USER_MSTR WHERE LOGIN_NAME = N'"+ oTools.LoginName.Trim().Replace("'", "''") +" '" ;
				
				iRet			=	oTools.GetData(oTools.Native, iQuery,ref oDs,ref sErrorMessage);
				if(iRet != 1)
				{
					MessageBox.Show(sErrorMessage,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Warning);
					return;
				}

				// sCopyPath stays empty when the user has no USER_MSTR row.
				if(oDs != null && oDs.Tables.Count > 1 && oDs.Tables[1].Rows.Count > 0)
					sCopyPath	=	oDs.Tables[1].Rows[0]["DEFAULT_COPY_OUT_PATH"].ToString().Trim();

				bool		bPickFromConfig			= false;
				Utilities.DocumentTools oDocTools	= new Utilities.DocumentTools(ref oTools);
				// The validation may replace sCopyPath and sets bPickFromConfig. A -1 result with
				// no message does not stop the copy.
				iRet								= oDocTools.ValidateCommonCopyOutPath(iSelectedGenealogy, iOrder_id, ref bPickFromConfig, ref sCopyPath, ref sErrorMessage);
				if(iRet == -1)
				{
					if(sErrorMessage.Length > 0)
					{
						throw (new Exception(sErrorMessage));
					}
				}

				int																							iReturnValue				=-1;
				string																						sSingleMessage				=string.Empty;
				string																						sSfileUrl					=string.Empty;
                DataSet																						oDsCopyOut					=new DataSet();
				DataSet																						oDsError					=new DataSet();

				DataRow																						oNewRow						=null;

				Nucleus_GateWay.cDocument																	oDocument					= new Nucleus_GateWay.cDocument(ref oTools);
				Shared.NucleusEnumerators.ReturnCode_Nucleus												ReturnCode					= NucleusEnumerators.ReturnCode_Nucleus.FAILED;

				if(oDocument.GetSchema_Document(Shared.NucleusEnumerators.Document.Operations.COPYOUT,ref oDsCopyOut, ref sMessage)!=Shared.NucleusEnumerators.ReturnCode_Nucleus.SUCCESS)
				{
					throw(new Exception(sMessage));
				}

				oNewRow = oDsCopyOut.Tables["INPUT_MAIN"].NewRow();
				// Exactly one input row is added, for the requested file.
				oNewRow["PROCESS_ID"]		=	1;
				oNewRow["FILE_ID"]			=	iFileId;
				oDsCopyOut.Tables["INPUT_MAIN"].Rows.Add(oNewRow);
				oDsCopyOut.AcceptChanges();

				ReturnCode	= oDocument.CopyDocument(ref oDsCopyOut, ref sMessage);
				if(ReturnCode==(Shared.NucleusEnumerators.ReturnCode_Nucleus)Shared.NucleusEnumerators.ReturnCode_Nucleus.FAILED)
				{
					throw(new Exception(sMessage));
				}

				if(oDsCopyOut==null || oDsCopyOut.Tables.Count<1 || oDsCopyOut.Tables[0].Rows.Count<1)
				{
					throw(new Exception("Failed to get document details"));
				}

				// The FILE_ID key makes Merge add ORIGINAL_F_NAME to the existing result row
				// instead of appending rows. The distinct ToTable collapses the repeated UNION
				// rows to one per file and name.
				oDsCopyOut.Tables["INPUT_MAIN"].PrimaryKey	=	new DataColumn[]{oDsCopyOut.Tables["INPUT_MAIN"].Columns["FILE_ID"]};
				oDsCopyOut.Tables["INPUT_MAIN"].Merge(new DataView(oDs.Tables[0]).ToTable(true,new string[] { "FILE_ID", "ORIGINAL_F_NAME" }));
				
				//Success Rows
				DataRow[] oDrSuccess=oDsCopyOut.Tables[0].Select(" _PROCESS_STATUS_=1 AND CAN_COPY = 1");
				if(oDrSuccess!=null && oDrSuccess.Length==1)
				{
					if(sSingleMessage==string.Empty)
					{
						// sSingleMessage starts empty, so the suggested file name is the original
						// file name.
						sSingleMessage				= oDrSuccess[0]["ORIGINAL_F_NAME"].ToString();
					}
					sSingleMessage				= oTools.RemoveIllegalCharacters_In_FileNames(sSingleMessage);
 
					SaveFileDialog	sfd				= new SaveFileDialog();
					sfd.Filter						= "All files (*.*)|*.*";
					sfd.OverwritePrompt				= true;
					if(Directory.Exists(sCopyPath))
						sfd.InitialDirectory		= sCopyPath;
					sfd.FileName					= sSingleMessage;

					sfd.AddExtension				= true;
				
					if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						// Unless the path came from configuration, the chosen file must start with
						// sCopyPath. The comparison is case-sensitive, so with sCopyPath D:\Out a
						// choice of C:\x.doc is rejected.
						if(!bPickFromConfig)
						{	
							if(!sfd.FileName.StartsWith(sCopyPath))
							{
								sErrorMessage				=	"Copy Out path should begin with " + sCopyPath;
								MessageBox.Show(sErrorMessage,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Warning);
								return;
							}
						}
						sCopyPath = sfd.FileName;

						sSfileName = Path.GetFileName(sCopyPath);//Get FileName
						// When the chosen name differs from the original one, the stored FILE_TYPE
						// is appended. Keeping the suggested name adds nothing, but renaming it to
						// Final appends FILE_TYPE, even if an extension was typed.
						if(oDs.Tables[0].Rows[0]["ORIGINAL_F_NAME"].ToString()!= sSfileName)// If already has extension,compare FileName
						{
							sCopyPath +=oDs.Tables[0].Rows[0]["FILE_TYPE"].ToString();// If it is TEMp,GIF_OLE,AGS etc,get FileType
						}
					}
					else
					{
						// Cancelling the save dialog ends the copy-out without downloading
						// anything.
						sErrorMessage = WMsg.MsgManager.GetMessage("M_6610");
						return;
					}

					sSfileUrl					=	oDsCopyOut.Tables["INPUT_MAIN"].Rows[0]["FILE_URL"].ToString();

					// iFileId is reread from the result row before the download.
					int.TryParse(oDsCopyOut.Tables[0].Rows[0]["FILE_ID"].ToString(),out iFileId);
					Nucleus_GateWay.cFileManager	oFileManager	= new Nucleus_GateWay.cFileManager(ref oTools);
					if(oFileManager.DownloadFile(sSfileUrl,sCopyPath, ref sMessage,iFileId,null)!=1)
					{
						throw(new Exception(sMessage));
					}
				}
				
				//Failed Rows
				DataRow[] oDrFailed=oDsCopyOut.Tables[0].Select(" _PROCESS_STATUS_<>1 OR (_PROCESS_STATUS_ = 1 AND ISNULL(CAN_COPY, 0) <> 1)");
				if(oDrFailed==null || oDrFailed.Length==0 )//Nothing to do
				{
					return;
				}

				Nucleus_GateWay.cUtilities					oUtilities			=new Nucleus_GateWay.cUtilities(ref oTools);
				if(ReturnCode==Shared.NucleusEnumerators.ReturnCode_Nucleus.FAILED && oDsCopyOut!=null && oDsCopyOut.Tables.Count>1 && oDsCopyOut.Tables[1].Rows.Count>1 )
				{
					oDsError=new DataSet();
					oDsError.Merge(oDsCopyOut.Tables[1]);
					sSingleMessage				=	"Copy Out operation failed for the following documents";					
					iRet						=	oUtilities.CreateErrorTable(ref oDsError,ref sErrorMessage);//Formatting the Error Dataset
					if(iRet==-1 && sErrorMessage.Length>0 )//Formatting Failed
					{
						MessageBox.Show(sErrorMessage,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Error);
						return;
					}

					if(oDsError!=null && oDsError.Tables.Count>0 && oDsError.Tables[0].Rows.Count>0)//We ahve errors
					{
						oUtilities.ShowHelpWindow(oDsError,sSingleMessage,0,ref iReturnValue);
					}
					return;
				}
				else if(ReturnCode==Shared.NucleusEnumerators.ReturnCode_Nucleus.PROCESS_IN_PROGRESS && oDsCopyOut!=null && oDsCopyOut.Tables.Count>1 && oDsCopyOut.Tables[1].Rows.Count>0)
				{
					oDsError=new DataSet();
					oDsError.Merge(oDsCopyOut.Tables[1]);
					sSingleMessage				=	"Copy Out operation status for the following documents.";
					iRet						=	oUtilities.CreateErrorTable(ref oDsError,ref sErrorMessage);//Formatting the Error Dataset
					if(iRet==-1 && sErrorMessage.Length>0 )//Formatting Failed
					{
						MessageBox.Show(sErrorMessage,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Error);
						return;
					}

					if(oDsError!=null && oDsError.Tables.Count>0 && oDsError.Tables[0].Rows.Count>0)//We ahve errors
					{
						oUtilities.ShowHelpWindow(oDsError,sSingleMessage,0,ref iReturnValue);
					}
					return;
				}
				else
				{
					if(ReturnCode==Shared.NucleusEnumerators.ReturnCode_Nucleus.FAILED && sMessage.Length>0)
					{
						MessageBox.Show(sMessage,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Information);
						return;
					}
				}
            }
			catch(Exception ex)
			{
				// Gateway failures and messages thrown above all end here as a warning box.
				MessageBox.Show(ex.Message,oTools.ApplicationName,MessageBoxButtons.OK,MessageBoxIcon.Warning);
			}
		}
	}
}
