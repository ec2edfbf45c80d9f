/*
 * Encrypts and decrypts strings with DES under one fixed key and IV, giving and taking Base64
 * text. The master page stores the encrypted access rights in the session, and the tests store new
 * users' login names and passwords in the form Encrypt gives. Both methods return an empty string
 * instead of throwing on bad input, so a caller cannot tell a failure from an empty value.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;
using System.Web;

namespace TalveNor
{
    /// <summary>
    /// The site's copy of the services' clsCryptography: the same key and IV, so values pass
    /// between the parts. Decrypt also takes query-string values (URL-encoded, or with '+' turned
    /// to ' '), as the server service's Decrypt_Web does.
    /// </summary>
    public class clsCryptography
    {
        private static readonly byte[] IV = { 0, 0, 0, 0, 0, 0, 0, 0 };
        private const string stringKey = "PLACEHOLDER_KEY";

        /// <summary>
        /// DES takes an 8-byte key, so only the first eight characters of the key string are used.
        /// </summary>
        private static byte[] Key { get { return Encoding.UTF8.GetBytes(stringKey.Substring(0, 8)); } }

        public static string Encrypt(string text)
        {
            // A null text makes GetBytes throw, and the catch turns that into an empty string.
            try
            {
                byte[] input = Encoding.UTF8.GetBytes(text);
                using (MemoryStream ms = new MemoryStream())
                using (CryptoStream cs = new CryptoStream(ms, new DESCryptoServiceProvider().CreateEncryptor(Key, IV), CryptoStreamMode.Write))
                {
                    cs.Write(input, 0, input.Length);
                    // FlushFinalBlock writes the padded last block; without it ms would lack the
                    // final 8 bytes.
                    cs.FlushFinalBlock();
                    return Convert.ToBase64String(ms.ToArray());
                }
            }
            catch
            {
                return string.Empty;
            }
        }

        public static string Decrypt(string text)
        {
            try
            {
                // "0" is treated like null and decrypts to an empty string.
                if (text == null || text == "0") return string.Empty;
                // UrlDecode turns '+' into ' ', and Replace turns it back, so raw Base64 and
                // query-string Base64 both decode: "ab+c" becomes "ab c", then "ab+c".
                byte[] input = Convert.FromBase64String(HttpUtility.UrlDecode(text).Replace(" ", "+"));
                using (MemoryStream ms = new MemoryStream())
                using (CryptoStream cs = new CryptoStream(ms, new DESCryptoServiceProvider().CreateDecryptor(Key, IV), CryptoStreamMode.Write))
                {
                    cs.Write(input, 0, input.Length);
                    cs.FlushFinalBlock();
                    return Encoding.UTF8.GetString(ms.ToArray());
                }
            }
            catch
            {
                return string.Empty;
            }
        }
    }
}
