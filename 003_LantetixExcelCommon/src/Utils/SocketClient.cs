using Lantetix.Excel.Common.Business;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;

namespace Lantetix.Excel.Common.Utils
{
    /// <summary>
    /// The client of the IDP manager's local socket server.
    /// It starts the manager when none runs (unless RegEfFull.DisableIDPManager), connects to
    /// 127.0.0.1 on RegEfFull.GetIDPSocketPort, and connects again whenever the link is lost. Requests
    /// are JSON objects; the manager answers each with the request plus its results, back to back with
    /// no delimiter, and every answer goes to the callback registered under its query_id.
    /// </summary>
    public class SocketClient
    {
        public enum IDPSocketserverStatus
        {
            OFF,
            RUNNING,
            IDP_CONNECTED,
            ERR_LOGIN,
            ERR_LOGIN_CONTRIB,
            ERR_CONNECTION
        }

        public static IDPSocketserverStatus Status { get; set; } = IDPSocketserverStatus.OFF;

        /// <summary>Contribution answers received; the add-in's callback counts them.</summary>
        public static int contribution_receive_count;

        private const string MANAGER_EXE = "Lantetix.Excel.Manager.IDP.exe";
        private const int RETRY_DELAY = 3000;
        private const int START_WAIT = 10000;
        private const int START_RETRY_DELAY = 200;

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private readonly Dictionary<int, Action<JObject>> callbacks = new Dictionary<int, Action<JObject>>();
        private int lastQueryId;
        private volatile TcpClient client;

        public SocketClient()
        {
            Connect();
            new Thread(KeepConnected) { IsBackground = true, Name = "IDPSocketClient" }.Start();
        }

        public void SearchInstrument(string code, Action<JObject> cb, int limit = 10)
        {
            JObject query = new JObject { ["query_type"] = "code_search", ["input"] = code, ["max_results"] = limit };
            if (!Send(query, cb))
                cb(null);
        }

        /// <summary>
        /// Queues a contribution of data (a JSON object field to value) for an instrument, with the
        /// settings (a JSON object: throttling, decimaldigit) when there are any. False when it could
        /// not be sent.
        /// </summary>
        public bool SendContribution(string instrumentCode, string data, string settings, Action<JObject> cb)
        {
            try
            {
                JObject query = new JObject { ["query_type"] = "contribution", ["instrument_code"] = instrumentCode, ["data"] = JObject.Parse(data) };
                if (!string.IsNullOrWhiteSpace(settings))
                    query["settings"] = JObject.Parse(settings);
                return Send(query, cb);
            }
            catch (JsonException e)
            {
                log.Error("SendContribution " + instrumentCode, e);
                return false;
            }
        }

        /// <summary>Stops every running IDP manager.</summary>
        public static void killIDPManager()
        {
            foreach (Process manager in ProcessInfo.GetProcessesList(MANAGER_EXE))
            {
                try { manager.Kill(); }
                catch (Exception e) { log.Warn("killIDPManager", e); }
            }
        }

        private bool Send(JObject query, Action<JObject> cb)
        {
            TcpClient link = client;
            if (link == null)
                return false;

            int id = Interlocked.Increment(ref lastQueryId);
            query["host"] = Environment.MachineName;
            query["query_id"] = id;
            query["query_time"] = DateTime.Now;
            byte[] bytes = Encoding.UTF8.GetBytes(query.ToString(Formatting.None));
            lock (callbacks)
                callbacks[id] = cb;
            try
            {
                lock (link)
                    link.GetStream().Write(bytes, 0, bytes.Length);
                return true;
            }
            catch (Exception e) when (e is IOException || e is ObjectDisposedException || e is InvalidOperationException)
            {
                log.Warn("IDP manager link lost", e);
                lock (callbacks)
                    callbacks.Remove(id);
                return false;
            }
        }

        /// <summary>
        /// Connects to the manager; one just started listens only after its IDS login, so it is tried
        /// again for a while (START_WAIT) before the link counts as lost.
        /// </summary>
        private void Connect()
        {
            int tries = 1;
            if (!RegEfFull.DisableIDPManager() && !ProcessInfo.IsAlreadyRunning(MANAGER_EXE))
            {
                try
                {
                    Process.Start(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.bin), MANAGER_EXE), "false");
                    tries = START_WAIT / START_RETRY_DELAY;
                }
                catch (Exception e) { log.Error("Cannot start " + MANAGER_EXE, e); }
            }
            while (tries-- > 0)
            {
                try
                {
                    TcpClient link = new TcpClient();
                    link.Connect("127.0.0.1", RegEfFull.GetIDPSocketPort(false));
                    client = link;
                    Status = IDPSocketserverStatus.RUNNING;
                    return;
                }
                catch (SocketException e)
                {
                    log.Debug("IDP manager not reachable: " + e.Message);
                    Status = IDPSocketserverStatus.ERR_CONNECTION;
                }
                if (tries > 0)
                    Thread.Sleep(START_RETRY_DELAY);
            }
        }

        /// <summary>
        /// Reads the answers while the link holds; once it is lost, the waiting callbacks get null and
        /// the link is made again after a pause (long enough for a caller that stopped the manager to
        /// see it gone).
        /// </summary>
        private void KeepConnected()
        {
            while (true)
            {
                if (client == null)
                {
                    Thread.Sleep(RETRY_DELAY);
                    Connect();
                    continue;
                }
                try
                {
                    ReadReplies(client.GetStream());
                }
                catch (Exception e) when (e is IOException || e is ObjectDisposedException)
                {
                    // Mono ends a background thread at exit by aborting its read, which arrives here
                    if (Environment.HasShutdownStarted)
                        return;
                    log.Warn("IDP manager link lost", e);
                }
                client.Close();
                client = null;
                Status = IDPSocketserverStatus.OFF;
                List<Action<JObject>> waiting;
                lock (callbacks)
                {
                    waiting = new List<Action<JObject>>(callbacks.Values);
                    callbacks.Clear();
                }
                waiting.ForEach(cb => Answer(cb, null));
            }
        }

        private void ReadReplies(NetworkStream stream)
        {
            byte[] buffer = new byte[65536];
            char[] chars = new char[Encoding.UTF8.GetMaxCharCount(buffer.Length)];
            Decoder decoder = Encoding.UTF8.GetDecoder();
            string text = string.Empty;
            int received;
            while ((received = stream.Read(buffer, 0, buffer.Length)) > 0)
            {
                text += new string(chars, 0, decoder.GetChars(buffer, 0, received, chars, 0));
                // The answers come back to back: split them where one ends and the next begins, as
                // the manager splits its requests; an answer not yet complete waits for the next read.
                int i;
                while ((i = text.IndexOf("}{")) > 0)
                {
                    Deliver(text.Substring(0, i + 1));
                    text = text.Substring(i + 1);
                }
                if (text.EndsWith("}") && Deliver(text))
                    text = string.Empty;
            }
        }

        private bool Deliver(string text)
        {
            JObject reply;
            try
            {
                reply = JObject.Parse(text);
            }
            catch (JsonException)
            {
                return false;
            }
            Action<JObject> cb = null;
            int id = (int?)reply["query_id"] ?? 0;
            lock (callbacks)
            {
                if (callbacks.TryGetValue(id, out cb))
                    callbacks.Remove(id);
            }
            if (cb == null)
                log.Warn("IDP answer without a waiting query: " + text);
            else
                Answer(cb, reply);
            return true;
        }

        private static void Answer(Action<JObject> cb, JObject reply)
        {
            try { cb(reply); }
            catch (Exception e) { log.Error("IDP answer callback", e); }
        }
    }
}
