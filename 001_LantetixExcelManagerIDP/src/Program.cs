/*
 * Starts the local server process. It optionally shows or hides its console window, starts the
 * dispatcher thread, logs in, and listens for clients on a loopback TCP port. Each client socket
 * is read asynchronously, and bytes are buffered until a read ends on byte 125. The buffer is then
 * decoded as UTF-8, split into JSON objects at each "}{" boundary, and each object becomes an
 * IdpRequest tied to that socket. Replies go back through SendText. The process exits when the
 * monitored Excel process closes or, on a console, when a key is pressed.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using static Lantetix.SymbolSearch;

namespace Lantetix.Excel.Manager.IDP
{
    class Program
    {
        // Import the necessary DLL functions
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern IntPtr GetConsoleWindow();

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        private static extern bool ShowWindow(IntPtr hWnd, int nCmdShow);

        // Constants for showing/hiding the window
        const int SW_HIDE = 0;
        const int SW_SHOW = 5;

        private static readonly ILog log = LogManager.GetLogger("file");

        /// <summary>
        /// Size of each socket read buffer.
        /// </summary>
        const int BUFFER_SIZE = 65536;
        public static byte[] msgSeparator = new byte[] { 0x80, 0x81 };

        const string errMsg1 = "The TCP socket '{0}' is either already used, either blocked by the the firewall or Windows! \n"; 

        static Socket _serverSocket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
        static List<Socket> _clientsSockets = new List<Socket>();

        static bool SetupServer()
        {
          
            log.Debug("Setting up server ...");

            SelfMonitor selfMonitor = new SelfMonitor().Instance;

            try
            {
                _serverSocket.NoDelay = true;
                _serverSocket.Bind(new IPEndPoint(IPAddress.Parse("127.0.0.1"), RegEfFull.GetIDPSocketPort(true)));
                _serverSocket.Listen(5);
            }
            catch (SocketException se)
            {
                return false;
            }

            
            _serverSocket.BeginAccept(new AsyncCallback(AcceptCallBack), BUFFER_SIZE);

            return true;
        }

    
        /// <summary>
        /// Each accepted socket gets its own buffer and pending byte list, passed along as state.
        /// Accepting is armed again so more clients can connect.
        /// </summary>
        private static void AcceptCallBack(IAsyncResult AR)
        {
            Socket socket = _serverSocket.EndAccept(AR);
            _clientsSockets.Add(socket);
            byte[] buffer = new byte[BUFFER_SIZE];
            socket.BeginReceive(buffer, 0, BUFFER_SIZE, SocketFlags.None, new AsyncCallback(ReceiveCallBack), Tuple.Create(socket, buffer, new List<byte>()));
            _serverSocket.BeginAccept(new AsyncCallback(AcceptCallBack), BUFFER_SIZE);
        }

        /// <summary>
        /// Reads from one client socket, rebuilds complete messages across reads, and turns each
        /// JSON object into an IdpRequest.
        /// </summary>
        private static void ReceiveCallBack(IAsyncResult AR)
        {
            int received;
            Tuple<Socket, byte[], List<byte>> state = (Tuple<Socket, byte[], List<byte>>)AR.AsyncState;
            Socket socket = state.Item1;
            byte[] buffer = state.Item2;
            List<byte> pending = state.Item3;
            
            try
            {
                received = socket.EndReceive(AR);
            }
            catch (SocketException se)
            {
                log.Debug("AcceptCallBack", se);
                
                return;
            }

            // Zero bytes means the peer closed, so reading stops.
            if (received == 0)
                return;

            for (int k = 0; k < received; k++)
                pending.Add(buffer[k]);
            // An incomplete message keeps its bytes in pending and posts another read.
            if (pending[pending.Count - 1] != 125)
            {
                socket.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, new AsyncCallback(ReceiveCallBack), state);
                return;
            }

            byte[] dataBuff = pending.ToArray();
            pending.Clear();

            string text = Encoding.UTF8.GetString(dataBuff);
            string text2;
            JObject userInfo;

            while (text.Length>0)
            {
                // For example, {"a":1}{"b":2} gives i = 6, so text2 is {"a":1} and the loop
                // continues with {"b":2}.
                int i = text.IndexOf("}{");
                if (i>0 )
                {
                    text2 = text.Substring(0, i + 1);
                }
                else
                {
                    text2 = text;                    
                }

                try
                {
                    // An object that fails to parse is skipped silently, and the remaining objects
                    // are still processed.
                    userInfo = new JObject();
                    userInfo = JObject.Parse(text2);
                    userInfo["created_at"] = DateTime.Now;

                    string.Format("from [{1}]'{0}'      query_type:'{2}' query_id:{3}.", userInfo["host"], userInfo["client_id"], userInfo["query_type"], userInfo["query_id"]);
                    Console.Write(".");
                    // The constructor registers and queues the request, which holds a reference to
                    // the socket for its reply.
                    new IdpRequest(userInfo, socket);

                }
                catch(Exception ex) { }
                if (i > 0)
                {
                    text = text.Substring(i + 1);
                    i = 0;
                }
                else
                    break;
            }
            // Arms the next read on the same state, so pending starts empty for the next message.
            socket.BeginReceive(buffer, 0, buffer.Length, SocketFlags.None, new AsyncCallback(ReceiveCallBack), state); 
        }


        private static void SendCallBack(IAsyncResult AR)
        {

            Socket socket = (Socket)AR.AsyncState;
            try
            {
                socket.EndSend(AR);
            }
            catch (Exception ex)
            {
                log.Debug("SendCallBack", ex);
            }
        }

        /// <summary>
        /// Sends the text as UTF-8 with no added framing. A send error at start is logged here; a
        /// later error is logged in SendCallBack.
        /// </summary>
        public static void SendText(string text, Socket socket)
        {
            byte[] data = Encoding.UTF8.GetBytes(text);
            try
            {
                socket.BeginSend(data, 0, data.Length, SocketFlags.None, new AsyncCallback(SendCallBack), socket);

            }
            catch (SocketException se)
            {
                log.Error(se.StackTrace);
            }
            
        }

        /// <summary>
        /// A first argument that parses as a bool hides (false) or shows (true) the console window,
        /// and any other value is ignored. A TypeLoadException from the native calls only logs a
        /// warning.
        /// </summary>
        static void Main(string[] args)
        {
             
            Console.Title = "Lantetix.Excel.Manager IDP";
            Thread.CurrentThread.Name = "Socket Server main thread";
            log.Info("Starting IPD Manager");
            // Get the handle of the console window
            try {
            IntPtr consoleWindow = GetConsoleWindow();
            if (args!=null && args.Length>0)
            {
                bool b;
                if (bool.TryParse(args[0], out b) )
                {
                    if (b == false)
                        // Hide the window
                        ShowWindow(consoleWindow, SW_HIDE);
                    else
                        // Show the window
                        ShowWindow(consoleWindow, SW_SHOW);
                }
            }
            } catch (TypeLoadException e) { log.Warn("No Windows console window to show or hide: " + e.Message); }

            // The dispatcher starts before login and before the server, so requests can queue as
            // soon as clients connect.
            LantetixLink.StartLantetixThread();

            Process[] excelProcesses;

            try
            {
                // A login failure is logged and startup continues.
                Lantetix.Excel.Common.IDP.LantetixIDP.login("");
            }
            catch (Exception e)
            {
                log.Error(e);
            }
            if (!SetupServer())
            {
                log.Error("\n\nERROR : Could not start the server ! \n");
                Console.WriteLine(errMsg1, RegEfFull.GetIDPSocketPort(false));
                Environment.Exit(0);
            }
            
            // Exits as soon as the monitored process closes.
            ProcessInfo.ProcessClosed += new EventHandler((object s, EventArgs e) =>
            {
                log.Debug("Process Closed");
                Environment.Exit(0);
                return;
            });
            // Only the first process returned is monitored.
            excelProcesses = ProcessInfo.GetProcessesList("excel");
            if (excelProcesses.Length > 0)
                ProcessInfo.MonitorForExit(excelProcesses[0]);
            else
                log.Debug("Process not running");

            Console.ReadKey(true);
            // A key ends the program; without a console (input redirected) Mono returns at once, and the server runs on.
            if (!Console.IsInputRedirected)
                Environment.Exit(0);

        }

       
    }
}
