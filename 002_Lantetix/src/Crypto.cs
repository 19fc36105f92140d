/*
 * Turns strings into Base64 Triple DES ciphertext and back, using a key built from the MD5 hash of
 * KeyEncrypt. Both methods share one static provider and set its Key and Mode on every call before
 * creating a transform.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace Lantetix
{
    public static class Crypto
    {
        /// <summary>
        /// A single provider shared by both methods. Its Key and Mode are set again on each call
        /// rather than once.
        /// </summary>
        private static TripleDESCryptoServiceProvider DES = new TripleDESCryptoServiceProvider();
        private static MD5CryptoServiceProvider MD5 = new MD5CryptoServiceProvider();
        public static string KeyEncrypt = "ENCRYPTION_KEY_PLACEHOLDER";

        /// <summary>
        /// MD5 gives 16 bytes, which Triple DES accepts as a two-part key. The same KeyEncrypt
        /// therefore always gives the same key.
        /// </summary>
        internal static byte[] MD5Hash(string value) =>
            MD5.ComputeHash(Encoding.UTF8.GetBytes(value));

        public static string Decrypt(string encryptedString)
        {
            if (string.IsNullOrWhiteSpace(encryptedString))
            {
                // Null, empty or whitespace-only input is returned as it is, with no key check.
                return encryptedString;
            }
            if (KeyEncrypt == null)
            {
                throw new Exception("Encryption key not set");
            }
            try
            {
                DES.Key = MD5Hash(KeyEncrypt);
                DES.Mode = CipherMode.ECB;
                byte[] inputBuffer = Convert.FromBase64String(encryptedString);
                // Decoding is Base64 first, then decryption, then UTF-8, which mirrors Encrypt in
                // reverse order.
                return Encoding.UTF8.GetString(DES.CreateDecryptor().TransformFinalBlock(inputBuffer, 0, inputBuffer.Length));
            }
            catch (Exception)
            {
                // On any failure, such as text that is not Base64 or the wrong key, the input
                // comes back unchanged and no exception is thrown.
                return encryptedString;
            }
        }

        public static string Encrypt(string stringToEncrypt)
        {
            if (string.IsNullOrWhiteSpace(stringToEncrypt))
            {
                return stringToEncrypt;
            }
            if (KeyEncrypt == null)
            {
                throw new Exception("Encryption key not set");
            }
            DES.Key = MD5Hash(KeyEncrypt);
            DES.Mode = CipherMode.ECB;
            byte[] bytes = Encoding.UTF8.GetBytes(stringToEncrypt);
            // ECB with the provider's default padding. Equal plaintext with the same key always
            // gives the same Base64 output.
            return Convert.ToBase64String(DES.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length));
        }
    }
}
