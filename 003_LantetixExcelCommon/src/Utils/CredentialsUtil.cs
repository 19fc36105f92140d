using System;
using CredentialManagement;
using System.Security.Cryptography;
using System.Text;
using System.Linq;

namespace Lantetix.Excel.Common.Utils
{
    public class UserPass
    {
        private String _username;
        private String _passwordEncrypt;

        public String Username
        {
            get { return _username; }
            set { _username = value; }
        }

        public String PasswordEncrypt
        {
            get { return _passwordEncrypt; }
            set { _passwordEncrypt = value; }
        }

        public UserPass(String username, String password)
        {
            Username = username;
            _passwordEncrypt = password;
        }

        public String DecryptPassword()
        {
            string decrypted = DPAPI.Decrypt(_passwordEncrypt);

            // Remove null characters from end or returned string
            return (decrypted == null) ? String.Empty : decrypted.Replace("\0", String.Empty);
        }

        private static string UnicodeToUTF8(string from)
        {
            return new string(Encoding.UTF8.GetBytes(from).Select(b => (char)b).ToArray());
        }
    }

    public static class CredentialUtil
    {
        public static UserPass GetCredential(String target)
        {

            Credential credentials = new Credential { Target = target };

            bool ret = credentials.Load();
            if (!ret) return null;


            if (!credentials.Password.Equals("\0"))
            {
                return new UserPass(credentials.Username, credentials.Password);
            }

            return null;
        }

        public static bool SetCredentials(String target, String username, String password, PersistanceType persistenceType)
        {
            Credential credentials = new Credential { Target = target, Username = username, Password = password, PersistanceType = persistenceType};

            return credentials.Save();
        }

        public static bool RemoveCredentials(String target)
        {
            Credential credentials = new Credential { Target = target };

            return credentials.Delete();
        }

    }
}
