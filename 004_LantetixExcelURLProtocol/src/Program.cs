/*
 * Handles a custom URL launch by turning its argument into a JSON file for an engine process. Main
 * drops the first 12 characters of the first argument and splits the rest at '=' into a command
 * and a value. It makes sure FenraLin.exe is running, starting it from the bin folder if needed.
 * It then writes the JSON under a random name in the json_IfEngine folder, either from inline
 * text, a local file copy or a download. Errors are logged through the shared log4net logger and
 * shown in a message box.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using Lantetix.Excel.Common.Business;
using log4net;
using System.Net;
using System.Windows.Forms;
using Lantetix.Excel.Common;

namespace Lantetix.Excel.URL.Protocol
{
    class Program
    {
        /// <summary>
        /// The logger is keyed to the Program type, so log4net configuration for that name controls
        /// what WriteLog records.
        /// </summary>
        public static readonly ILog log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        public const string COMMAND_INLINE = "inline";
        public const string COMMAND_LOCAL = "localfile";
        public const string COMMAND_REMOTE = "remotefile";
        
        static void Main(string[] args)
        {
            var rand = new Random();
            WriteLog("starting Lantetix.Excel.URL.Protocol");
            if (args !=null && args.Length > 0)
            {
                // Only the first argument is read; any further arguments are ignored.
                String param = args[0].Substring(12);
                

                try
                {
                    bool isProcessActive = ProcessInfo.IsAlreadyRunning("FenraLin.exe");
                    if (!isProcessActive)
                    {
                        Process p= Process.Start(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.bin), "FenraLin.exe"), "/openexcel:no");
                        // This waits at most 2.5 seconds for the launched process, then checks
                        // again by process name instead of trusting the Process handle.
                        p.WaitForExit(2500);
                        isProcessActive = ProcessInfo.IsAlreadyRunning("FenraLin.exe");
                        if (!isProcessActive)
                        {
                            WriteLog("Could not start IfEngine.");
                            ShowMessage("ERROR: could not start the Lantetix Excel Engine!\n  -  Please restart Excel and Lantetix Professional Terminal.\n  -  Please try-again after rebooting your PC.\n  -  If the problem is not solve, please download and install manually\n             new version of the Lantetix Excel Add-in.");
                            // The exit code is 0 even on this failure path.
                            Environment.Exit(0);
                            return;
                        }
                    }
                    // rand.Next(1000,10000) yields 1000 to 9999, giving names such as
                    // "4821_EfList.json"; a file with the same name can already exist, which the
                    // local branch deletes first.
                    string pathto = AppFolder.getFolder(AppFolder.folderTags.json_IfEngine)+"\\"+rand.Next(1000,10000)+"_EfList.json";

                    // With no '=', parameters[1] throws IndexOutOfRangeException, which the outer
                    // catch logs and shows; an empty value throws the same way at the next check.
                    string[] parameters = param.Split('=');
                    string command = parameters[0].ToLower();
                    string value = parameters[1];
                    string cleanValue;
                    // One trailing '/' is trimmed, e.g. "C:\data\a.json/" becomes
                    // "C:\data\a.json"; only the localfile branch uses this.
                    if (value[value.Length - 1] == '/')
                    {
                        cleanValue = value.Remove(value.Length - 1);
                    }
                    else
                    {
                        cleanValue = value;
                    }
                    // Commands match by substring, tested in the order inline, localfile,
                    // remotefile.
                    if (command.Contains(COMMAND_INLINE))
                    {
                        // Slashes are stripped before decoding, so an encoded "%2F" still becomes
                        // '/' in the JSON; e.g. "%7B%22a%22%3A1%7D/" becomes {"a":1}.
                        string jsonString = value.Replace("/", "");
                        jsonString = WebUtility.UrlDecode(jsonString);
                        WriteLog("pathTo: "+pathto);
                        WriteLog("jsonString: "+jsonString);
                        System.IO.File.WriteAllText(pathto, jsonString);
                    }
                    else if (command.Contains(COMMAND_LOCAL))
                    {
                        //command file local
                        try
                        { 
                            // A missing source file is skipped with no log or message.
                            if (System.IO.File.Exists(cleanValue))
                            {
                                string pathfrom = cleanValue;
                                if (System.IO.File.Exists(pathto))
                                {
                                    // File.Copy without overwrite throws if the target exists, so
                                    // any earlier file is removed first.
                                    System.IO.File.Delete(pathto);
                                }
                                WriteLog("pathFrom : "+pathfrom);
                                WriteLog("pathTo : "+pathto);
                                System.IO.File.Copy(pathfrom, pathto);
                            }
                        }
                        catch (Exception ex) { WriteLog("Error : "+ex.Message + Environment.NewLine +ex.StackTrace); }
                    }
                    else if (command.Contains(COMMAND_REMOTE))
                    {
                        //command file remote
                        try
                        { 
                            // The raw value is decoded here, so a trailing '/' stays part of the
                            // URL.
                            string remoteURL = WebUtility.UrlDecode(value);
                            System.Net.WebClient wc = new System.Net.WebClient();
                            wc.DownloadFile(remoteURL, pathto);
                        }
                        catch (Exception ex) { WriteLog("Error in Downloading file : " + ex.Message); ShowMessage("Error in Downloading file : " + ex.Message); }

                    }
                    else
                    {
                        WriteLog("Command not found!!!");
                        ShowMessage("Command not found!!!");
                    }
                    
                }
                catch (Exception ex)
                {
                    WriteLog("Error : "+ex.Message+Environment.NewLine+ex.StackTrace);
                    ShowMessage("Error : " + ex.Message);
                }
            }
            else
            {
                WriteLog("Closing IfProtocol - no args");
            }
        }
        static private void WriteLog(String msg)
        {
            // Messages go out at Debug level, so they appear only when that level is enabled.
            log.Debug(msg);
        }
        static private void ShowMessage(String msg)
        {
            MessageBox.Show(msg, "Lantetix Analytics | Lantetix XL Protocol", MessageBoxButtons.OK);
        }
    }

}
