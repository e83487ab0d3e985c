#region |Using directives|

using System.Data;

#endregion

namespace Shared
{
    /// <summary>
    /// The suite's correspondence module as the forms reach it through Tools.oICorrObj. The main program implements
    /// it and hands it in; here the start creates Correspondence.CorrObj. Status 1, or -1 with the error text.
    /// </summary>
    public interface ICorrObj
    {
        /// <summary>Opens correspondence iDocId (IDOC_ID) in a new preview window; iReturn gets the status.</summary>
        int LoadCorrespondenceDetails(int iDocId, int iIntRevNo, DataSet oCorrDetails, ref int iReturn, int iOperation, ref string sErr);

        /// <summary>Asks whether a referenced document is to be detached or deleted: sChoice gets "Detach",
        /// "Delete", or "" when the user cancels.</summary>
        int ShowCustomMsg(ref string sChoice);
    }
}
