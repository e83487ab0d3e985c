#region |Using directives|

using System.Windows.Forms;

#endregion

namespace Shared
{
    /// <summary>What the suite does with its windows.</summary>
    public class UIOperations
    {
        /// <summary>
        /// Called as window oForm (titled sCaption) closes: the windows it opened without waiting for them
        /// (the forms it owns) close with it.
        /// </summary>
        public static void Close(string sCaption, Form oForm)
        {
            foreach (Form oOwned in oForm.OwnedForms)
                oOwned.Close();
        }
    }
}
