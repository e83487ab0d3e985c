namespace Shared
{
    /// <summary>
    /// The suite's main program as the forms reach it through Tools.oIShowObj. The main program implements it
    /// and hands it in; here the start creates Correspondence.ShowObj. Status 1, or -1 with the error text.
    /// </summary>
    public interface IShowObj
    {
        /// <summary>bAdmin: the signed-in user is in the administrators' group.</summary>
        int UserInAdminGroup(ref bool bAdmin, ref string sErr);

        /// <summary>Stores the file in the file store; iFileId gets its new FILE_ID.</summary>
        int Add_File(ref int iFileId, string sFilePath, ref string sErr, NucleusEnumerators.Document.DocumentType eDocumentType);

        /// <summary>The upload manager: shows the queued file transfers of oDsFileTransport (Tools.CreateDSFileTransport)
        /// and performs them (without showing them when Tools.NoNeedToShowProgress).</summary>
        int ShowDownload(ref Tools oTools, System.Data.DataSet oDsFileTransport);
    }
}
