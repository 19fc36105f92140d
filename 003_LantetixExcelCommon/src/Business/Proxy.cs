/*
 * Decides how outgoing web requests reach the network. IsProxyUsed probes a URL over a direct
 * connection and reports true only on a 407 reply. getWebProxy builds a proxy from values read
 * through RegEfFull.GetProxyValue when an address is configured, and otherwise returns the system
 * proxy. Incomplete or failing custom settings yield null rather than falling back to the system
 * proxy.
 */
using log4net;
using System;
using System.Net;
using System.Reflection;
using System.Net.NetworkInformation;
using Lantetix.Global.Utils;
using Lantetix.Excel.Common.Utils;

namespace Lantetix.Excel.Common.Business
{
    public static class Proxy
    {

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);


        /// <summary>
        /// Given an url, this function returns true or false if the url needs proxy to be resolved or not
        /// Important NOTE: the link, e.g www.google.com, must be resovable as otherwise we will always get WebExceptions
        /// </summary>
        /// <param name="url"></param>
        /// <returns></returns>
        public static Boolean IsProxyUsed(String url)
        {
            Boolean proxyUsed = false;


            try
            {
                HttpWebRequest httpRequest = (HttpWebRequest)WebRequest.Create(url);
                // A WebProxy with no address sends the request directly, bypassing any system
                // proxy.
                WebProxy noProxy = new WebProxy { UseDefaultCredentials = true };
                httpRequest.Proxy = noProxy;
                // GetResponse throws WebException for error statuses such as 407, so that case is
                // normally handled in the catch below. Any status other than 407 that arrives here
                // yields false.
                HttpWebResponse response = (HttpWebResponse)httpRequest.GetResponse();

                if (response.StatusCode == HttpStatusCode.OK)
                {
                    proxyUsed = false;
                }
                else if (response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                {
                    proxyUsed = true;
                }
                response.Close();

                return proxyUsed;
            }
            catch (WebException e)
            {
                log.Info("isProxyUsed", e);
                // Only a 407 reply counts as proxy use; timeouts, name-resolution failures and
                // other HTTP errors leave the result false.
                HttpWebResponse errorResponse = e.Response as HttpWebResponse;
                if (errorResponse != null && errorResponse.StatusCode == HttpStatusCode.ProxyAuthenticationRequired)
                {
                    proxyUsed = true;
                }
                if (e.Response != null)
                {
                    // Closing the error response releases its connection.
                    e.Response.Close();
                }
                return proxyUsed;
            }
            catch (Exception e)
            {
                log.Info("isProxyUsed", e);
                // Other failures, such as a malformed URL, also report false.
                return proxyUsed;
            }

        }


        /// <summary>
        /// Planner for Working proxy WIndows
        /// strategy for first version:
        /// 1) If a personalized proxy is configured, we use it
        /// 2) Otherwise we use the system proxy
        /// </summary>
        public static IWebProxy getWebProxy()
        {
            //Personalized proxy
            if (RegEfFull.GetProxyValue("HTTPProxyIP").IsNotEmpty()) { return setPersonalizedHTTPProxy(); }
            // System wide Proxy
            else { log.Info("getWebProxy-> Try using System Web Proxy "); return WebRequest.GetSystemWebProxy(); }
        }

        /// <summary>
        /// An unparsable port becomes 0 and an unparsable credentials flag becomes false. The
        /// method returns null when the port is 0, or when Windows credentials are off and the
        /// username or password is empty.
        /// </summary>
        private static IWebProxy setPersonalizedHTTPProxy()
        {
            try
            {                
                //Get the Proxy configuration
                String HTTPProxyIP = RegEfFull.GetProxyValue("HTTPProxyIP");
                int HTTPProxyPort;
                Int32.TryParse(RegEfFull.GetProxyValue("HTTPProxyPort"), out HTTPProxyPort);
                string HTTPProxyUsername = RegEfFull.GetProxyValue("HTTPProxyUsername");
                string HTTPProxyPassword = RegEfFull.GetProxyValue("HTTPProxyPassword");
                Boolean HTTPProxyUseWindowsCredentials;
                Boolean.TryParse(RegEfFull.GetProxyValue("HTTPProxyUseWindowsCredentials"), out HTTPProxyUseWindowsCredentials);

                //If there is a proxy, then set the proxy
                if (HTTPProxyIP.IsNotEmpty() && HTTPProxyPort != 0)
                {
                    WebProxy myProxy = new WebProxy(HTTPProxyIP, HTTPProxyPort);

                    // A port of "8080" with flag "True" gives a proxy that uses the logged-in
                    // user's credentials. A flag of "false" or an unreadable flag requires an
                    // explicit username and password.
                    if (HTTPProxyUseWindowsCredentials)
                    {
                        myProxy.UseDefaultCredentials = true;
                    }
                    else
                    {
                        myProxy.UseDefaultCredentials = false;

                        if (HTTPProxyUsername.IsNotEmpty() && HTTPProxyPassword.IsNotEmpty())
                        {
                            ICredentials credentials = new NetworkCredential(HTTPProxyUsername, HTTPProxyPassword);
                            myProxy.Credentials = credentials;
                        }
                        else
                        {
                            log.Error("setPersonalizedHTTPProxy -> No Proxy username or Password");
                            return null;
                        }
                    }

                    return myProxy;

                }
                else
                {
                    return null;
                }
            }
            catch (WebException e)
            {
                log.Error(e);
                return null;
            }
            catch (Exception e)
            {
                log.Error(e);
                return null;
            }
        }
    }


}
