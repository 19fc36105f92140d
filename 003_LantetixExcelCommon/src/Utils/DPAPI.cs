using System;
using System.Security.Cryptography;
using System.Text;

namespace Lantetix.Excel.Common.Utils
{
    /// <summary>
    /// Undoes the user-bound data protection (DPAPI) of a stored password, given as Base64.
    /// </summary>
    public static class DPAPI
    {
        public static string Decrypt(string cipherText)
        {
            byte[] clear = ProtectedData.Unprotect(Convert.FromBase64String(cipherText), null, DataProtectionScope.CurrentUser);
            return Encoding.Unicode.GetString(clear);
        }
    }
}
