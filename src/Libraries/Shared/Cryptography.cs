#region |Using directives|

using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

#endregion

namespace Shared
{
    /// <summary>
    /// The suite's encoding of values that travel outside the program, such as the parameters of the link in a
    /// notification mail (read back by the web program) and the SMTP password in SYS_CONFIG: AES with a key derived from
    /// the suite's pass phrase, a new IV per value, as Base64 text. Status 1, or -1 with the error text.
    /// </summary>
    public class Cryptography
    {
        const string sPassPhrase = "Nucleus correspondence";
        static readonly byte[] oSalt = Encoding.UTF8.GetBytes("Correspondence.Link");

        public static int Encrypt_String(string sPlain, ref string sEncrypted, ref string sErr)
        {
            try
            {
                using (Aes oAes = NewAes())
                using (MemoryStream oOut = new MemoryStream())
                {
                    oAes.GenerateIV();
                    oOut.Write(oAes.IV, 0, oAes.IV.Length);
                    using (CryptoStream oCrypto = new CryptoStream(oOut, oAes.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        byte[] oPlain = Encoding.UTF8.GetBytes(sPlain ?? string.Empty);
                        oCrypto.Write(oPlain, 0, oPlain.Length);
                    }
                    sEncrypted = Convert.ToBase64String(oOut.ToArray());
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        public static int Decrypt_String(string sEncrypted, ref string sPlain, ref string sErr)
        {
            try
            {
                byte[] oData = Convert.FromBase64String(sEncrypted ?? string.Empty);
                using (Aes oAes = NewAes())
                {
                    byte[] oIV = new byte[oAes.BlockSize / 8];
                    Array.Copy(oData, oIV, oIV.Length);
                    oAes.IV = oIV;
                    using (ICryptoTransform oDecryptor = oAes.CreateDecryptor())
                        sPlain = Encoding.UTF8.GetString(oDecryptor.TransformFinalBlock(oData, oIV.Length, oData.Length - oIV.Length));
                }
                return 1;
            }
            catch (Exception ex)
            {
                sErr = ex.Message;
                return -1;
            }
        }

        static Aes NewAes()
        {
            Aes oAes = Aes.Create();
            using (Rfc2898DeriveBytes oKey = new Rfc2898DeriveBytes(sPassPhrase, oSalt, 1000))
                oAes.Key = oKey.GetBytes(32);
            return oAes;
        }
    }
}
