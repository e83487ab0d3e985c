#region |Using directives|

using System;
using System.Collections.Generic;
using Npgsql;

#endregion

namespace WMsg
{
    /// <summary>
    /// The suite's message texts by id (M_1025 ...): table MSG_MASTER of the session's database (each new
    /// Shared.Tools hands its database in), read once and kept.
    /// </summary>
    public static class MsgManager
    {
        #region |Class level variables|

        static string sNative;
        static Dictionary<string, string> oMessages;

        #endregion

        /// <summary>The database the texts come from.</summary>
        public static string Native
        {
            get { return sNative; }
            set
            {
                if (value != sNative)
                    oMessages = null;
                sNative = value;
            }
        }

        /// <summary>The text of message sMsgId; the id itself if there is none.</summary>
        public static string GetMessage(string sMsgId)
        {
            string sText;
            return Messages().TryGetValue(sMsgId, out sText) ? sText : sMsgId;
        }

        /// <summary>A caption (a label's or a placeholder's text) by id; captions share the messages' ids and table.</summary>
        public static string GetCaptions(string sCaptionId)
        {
            return GetMessage(sCaptionId);
        }

        static Dictionary<string, string> Messages()
        {
            if (oMessages != null)
                return oMessages;
            Dictionary<string, string> oTexts = new Dictionary<string, string>();
            try
            {
                using (NpgsqlConnection oCon = new NpgsqlConnection(sNative))
                {
                    oCon.Open();
                    using (NpgsqlCommand oCmd = new NpgsqlCommand("SELECT MSG_ID, MSG_TEXT FROM MSG_MASTER", oCon))
                    using (NpgsqlDataReader oReader = oCmd.ExecuteReader())
                        while (oReader.Read())
                            oTexts[oReader.GetString(0)] = oReader.GetString(1);
                }
                oMessages = oTexts;
            }
            catch (Exception)
            {
                // no database: ids stand for the texts until one is reachable
            }
            return oTexts;
        }
    }
}
