using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace Desktop.Tests
{
    /// <summary>Answers the modal dialogs (message boxes, frmSignName) that a form opens while an action runs.</summary>
    static class Dialogs
    {
        /// <summary>Runs oAction; each modal dialog it opens is handed to oAnswer. Returns the dialogs' texts in order.</summary>
        public static List<string> While(Action oAction, Action<Form> oAnswer)
        {
            List<string> lstTexts = new List<string>();
            List<Form> lstSeen = new List<Form>();
            using (Timer oTimer = new Timer { Interval = 50 })
            {
                oTimer.Tick += delegate
                {
                    foreach (Form oForm in Application.OpenForms)
                    {
                        if (!oForm.Modal || lstSeen.Contains(oForm)) continue;
                        lstSeen.Add(oForm);
                        FieldInfo oText = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        lstTexts.Add(oText != null ? (string)oText.GetValue(oForm) : oForm.Text);
                        try { oAnswer(oForm); }
                        catch (Exception ex) { lstTexts.Add(ex.Message); oForm.Close(); }
                        break;
                    }
                };
                oTimer.Start();
                oAction();
            }
            return lstTexts;
        }

        /// <summary>Clicks the first of the dialog's buttons captioned as given.</summary>
        public static void Click(Form oDialog, params string[] sCaptions)
        {
            foreach (string sCaption in sCaptions)
                foreach (Control oControl in oDialog.Controls)
                    if (oControl is Button && oControl.Text.Replace("&", "") == sCaption)
                    {
                        ((Button)oControl).PerformClick();
                        return;
                    }
            throw new InvalidOperationException("no button " + string.Join("/", sCaptions));
        }
    }
}
