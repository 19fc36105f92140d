using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Notification;
using Lantetix.IDP.Wrapper;
using log4net;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;

namespace Lantetix.Excel.Common.IDP
{
    public static class LantetixIDP
    {
        public static bool firstConnection = true;

        private static LantetixComms _comms = null;

        private static Dictionary<int, LantetixComms.Feed> _MapIdFeed = new Dictionary<int, LantetixComms.Feed>();
        public static Dictionary<int, LantetixComms.Feed> MapIdFeed { get { return _MapIdFeed; } set { _MapIdFeed = value; } }

        private static Dictionary<string, LantetixComms.Feed> _MapCodeFeed = new Dictionary<string, LantetixComms.Feed>();
        public static Dictionary<string, LantetixComms.Feed> MapCodeFeed { get { return _MapCodeFeed; } set { _MapCodeFeed = value; } }

        private static SocketClient.IDPSocketserverStatus _IDPConnectionStatus = SocketClient.IDPSocketserverStatus.OFF;
        private const string KEY_ENCRYPT = "YOUR_ENCRYPTION_KEY";

        public static SocketClient.IDPSocketserverStatus IDPConnectionStatus
        {
            get
            {
                return _IDPConnectionStatus;
            }
            set
            {
                _IDPConnectionStatus = value;
            }
        }

        public static LantetixComms Comms
        {
            get
            {
                if (_comms == null || _comms.errorLogin == true)
                    login();

                return _comms;
            }
        }



        public static void login(string access_token = "")
        {
            // This method (re-)starts the connection if it's either failed or lost already.
            // If the communications layer (DLL) is still connected don't interfere:
            if (_comms != null && _comms.loginOk == true)
                return;

            try
            {
                string psw;
                string login;

                UserPass userPass = CredentialUtil.GetCredential("Lantetix login credentials");

                //Checks if there is an lantetix credential, if exists uses that, if not use the config file
                if (userPass != null)
                {
                    login = userPass.Username;

                    if (userPass.PasswordEncrypt.IsEmpty())
                    {
                        string passwordCredential = RegEfFull.GetLantetixValue("lantetixPwd");
                        Crypto.KeyEncrypt = KEY_ENCRYPT;
                        psw = Crypto.Decrypt(passwordCredential);
                    }
                    else
                    {
                        psw = userPass.DecryptPassword();
                    }
                }
                else
                {
                    login = RegEfFull.GetLantetixValue("lantetixLogin");
                    string passwordCredential = RegEfFull.GetLantetixValue("lantetixPwd");
                    Crypto.KeyEncrypt = KEY_ENCRYPT;
                    psw = Crypto.Decrypt(passwordCredential);
                }

                string ip            = RegEfFull.GetLantetixValue("lantetix_ip");
                int port             = 0;

                if (!Int32.TryParse(RegEfFull.GetLantetixValue("lantetix_port"), out port))
                   port = 80;

                _comms = new LantetixComms();

                if (!string.IsNullOrWhiteSpace(access_token))
                    _comms.Init("", access_token, AppFolder.getFolder(AppFolder.folderTags.log), ip, port, 0, 0);

                //Try with Credential
                else 
                {
                    if (login.IsEmpty())
                    {
                        log.Warn("CONNECTION IDP ERROR: username empty");
                        _comms.errorLogin = true;
                        IDPConnectionStatus = SocketClient.IDPSocketserverStatus.ERR_LOGIN;
                        return;
                    }

                    if (psw.IsEmpty())
                    {
                        log.Warn("CONNECTION IDP ERROR: No Credentials or password");
                        _comms.errorLogin = true;
                        IDPConnectionStatus = SocketClient.IDPSocketserverStatus.ERR_LOGIN;
                        return;
                    }
                    _comms.Init(login, psw, AppFolder.getFolder(AppFolder.folderTags.log), ip, port, 0, 0);
                }

                for (int tries = 0; tries < 1000; tries++)
                {
                    if (_comms.loginOk == true || _comms.errorLogin == true)
                        break;

                    Thread.Sleep(50);
                }
                if (_comms.errorLogin)
                {
                    log.Error("CONNECTION IDP: Invalid Credentials");
                    _comms.errorLogin = true;
                    IDPConnectionStatus = SocketClient.IDPSocketserverStatus.ERR_LOGIN;
                    return;
                }

                else if (_comms.loginOk == true)
                {
                    log.Info("CONNECTION IDP: success");
                    IDPConnectionStatus = SocketClient.IDPSocketserverStatus.IDP_CONNECTED;


                    if (!string.IsNullOrWhiteSpace(access_token))
                        Contribution.IsConnected = Contribution.Start("", access_token);
                    else
                        Contribution.IsConnected = Contribution.Start(login, psw);
                    if (Contribution.IsConnected)
                    {
                        log.Info("CONNECTION IDP Contribution: success");
                        IDPConnectionStatus = SocketClient.IDPSocketserverStatus.IDP_CONNECTED;
                    }
                    else
                    {
                        log.Info("CONNECTION IDP Contribution: error");
                        IDPConnectionStatus = SocketClient.IDPSocketserverStatus.ERR_LOGIN_CONTRIB;
                    }
                    GetFeeds();

                }
                else
                {
                    log.Info("CONNECTION IDP: error");
                    IDPConnectionStatus = SocketClient.IDPSocketserverStatus.ERR_CONNECTION;
                    Notifier.ShowError("IDP Connection Error - invalid credentials", 3000);
                }



            }

            catch (Exception ex)
            {
                log.Error(ex);
            }
        }




        public static bool IDPLoggedIn()
        {
            return SocketClient.Status == SocketClient.IDPSocketserverStatus.RUNNING;
        }

        public static void GetFeeds()
        {
            if (Comms != null)
            {
                lock (MapIdFeed)
                {
                    if (MapIdFeed != null && MapIdFeed.Count > 0) return;

                    Hashtable feeds = Comms.feeds;
                    Hashtable feedsCode = Comms.feedsCode;

                    MapIdFeed = Hashtable2Dictionary<int, LantetixComms.Feed>(feeds);
                    MapCodeFeed = Hashtable2Dictionary<string, LantetixComms.Feed>(feedsCode);
                }
            }
        }

        public static Dictionary<TKey, TValue> Hashtable2Dictionary<TKey, TValue>(Hashtable ht)
        {
            if (ht == null) return null;

            Dictionary<TKey, TValue> d = new Dictionary<TKey, TValue>(ht.Count);
            foreach (DictionaryEntry entry in ht)
            {
                d.Add((TKey) entry.Key, (TValue) entry.Value);
            }
            return d;
        }

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
