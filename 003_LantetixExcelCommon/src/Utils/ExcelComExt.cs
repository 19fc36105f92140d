using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using log4net;
using System.Reflection;
using System.Runtime.InteropServices.ComTypes;

namespace Lantetix.Excel.Common.Utils
{
    using Excel = Microsoft.Office.Interop.Excel;

    public static class ExcelComExt
    {
        public const string EXCEL_CLASS = "Excel.Application";

        [DllImport("ole32.dll")]
        private static extern int GetRunningObjectTable(uint reserved, out IRunningObjectTable rot);

        [DllImport("Ole32.Dll")]
        private static extern int CreateBindCtx(int reserved, out IBindCtx bindCtx);

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        static void Main(string[] args)
        {
            ExcelComExt.FindEntryInROT();
            Console.WriteLine("Press any key to continue.");
            Console.ReadKey();


            foreach (int hWnd in ExcelComExt.FindAllExcelhWnd())
            {
                Excel.Application xlApp = GetExcelFromhWnd(hWnd);
                Console.WriteLine("Excel App (" + hWnd + ") contient nb workbooks = " + xlApp.Workbooks.Count);
            }

            Console.WriteLine("Press any key to continue.");
            Console.ReadKey();
        }

        private static void FindEntryInROT()
        {
            IRunningObjectTable runningObjectTable = null;
            IBindCtx bindContext = null;
            IEnumMoniker enumMoniker = null;
            IMoniker[] mon = new IMoniker[1];
            string prevDisplayName = null;

            Type xlAppClassType = Type.GetTypeFromProgID(EXCEL_CLASS);

            try
            {
                GetRunningObjectTable(0, out runningObjectTable);
                CreateBindCtx(0, out bindContext);
               
                runningObjectTable.EnumRunning(out enumMoniker);

                IntPtr pIterationsFetched = IntPtr.Zero;

                while (enumMoniker.Next(1, mon, pIterationsFetched) == 0)
                {
                    string displayName;
                    mon[0].GetDisplayName(bindContext, null, out displayName);

                    try
                    {
                        if (displayName.ToLower().Contains(".xl"))
                        {
                            object comObject;
                            runningObjectTable.GetObject(mon[0], out comObject);
                            if (comObject != null)
                            {
                                Excel.Workbook book = comObject as Excel.Workbook;
                                Excel.Application myApp = book.Application;


                                Console.WriteLine("1 Excel Found !" + myApp.Hwnd); 


                            }
                        }
                        Console.WriteLine("Object Name: -->" + displayName);
                    }
                    catch
                    {
                        Console.WriteLine("Bad string");
                    }
                    Marshal.ReleaseComObject(mon[0]);
                    mon[0] = null;

                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failure while examining ROT: " + ex.Message);
            }
            finally
            {
                ReleaseCOMObject(mon[0]);
                ReleaseCOMObject(enumMoniker);
                ReleaseCOMObject(bindContext);
                ReleaseCOMObject(runningObjectTable);
            }
            Console.WriteLine(prevDisplayName);
        }

        private static List<int> FindAllExcelhWnd()
        {
            IRunningObjectTable runningObjectTable = null;
            IBindCtx bindContext = null;
            IEnumMoniker enumMoniker = null;
            IMoniker[] mon = new IMoniker[1];
            List<int> reslt = new List<int>();


            Type xlAppClassType = Type.GetTypeFromProgID(EXCEL_CLASS);

            try
            {
                GetRunningObjectTable(0, out runningObjectTable);
                CreateBindCtx(0, out bindContext);
                
                runningObjectTable.EnumRunning(out enumMoniker);

                IntPtr pIterationsFetched = IntPtr.Zero;

                while (enumMoniker.Next(1, mon, pIterationsFetched) == 0)
                {
                    string displayName;
                    mon[0].GetDisplayName(bindContext, null, out displayName);

                    try
                    {
                        if (displayName.ToLower().Contains(".xl"))
                        {
                            object comObject;
                            runningObjectTable.GetObject(mon[0], out comObject);
                            if (comObject != null)
                            {
                                Excel.Workbook book = comObject as Excel.Workbook;
                                Excel.Application myApp = book.Application;


                                Console.WriteLine("1 Excel Found !" + myApp.Hwnd); 
                                reslt.Add(myApp.Hwnd);


                            }
                        }
                    }
                    catch
                    {
                        Console.WriteLine("Bad string");
                    }
                    Marshal.ReleaseComObject(mon[0]);
                    mon[0] = null;

                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failure while examining ROT: " + ex.Message);
            }
            finally
            {
                ReleaseCOMObject(mon[0]);
                ReleaseCOMObject(enumMoniker);
                ReleaseCOMObject(bindContext);
                ReleaseCOMObject(runningObjectTable);
            }
            return reslt;
        }




        public static Excel.Application GetExcelFromhWnd(int hWnd, string WksName = null)
        {
            IRunningObjectTable runningObjectTable = null;
            IBindCtx bindContext = null;
            IEnumMoniker enumMoniker = null;
            IMoniker[] mon = new IMoniker[1];
            List<int> reslt = new List<int>();


            Type xlAppClassType = Type.GetTypeFromProgID(EXCEL_CLASS);

            try
            {
                GetRunningObjectTable(0, out runningObjectTable);
                CreateBindCtx(0, out bindContext);
                
                runningObjectTable.EnumRunning(out enumMoniker);

                IntPtr pIterationsFetched = IntPtr.Zero;

                while (enumMoniker.Next(1, mon, pIterationsFetched) == 0)
                {
                    string displayName;
                    mon[0].GetDisplayName(bindContext, null, out displayName);

                    try
                    {
                        if (displayName.ToLower().Contains(".xl"))
                        {
                            object comObject;
                            runningObjectTable.GetObject(mon[0], out comObject);
                            if (comObject != null)
                            {

                                Excel.Workbook book = comObject as Excel.Workbook;
                                if (book != null)
                                {
                                    Excel.Application myApp = book.Application;

                                    if (myApp.Hwnd == hWnd)
                                        return myApp;
                                    else if (WksName != "" && displayName.ToLower().Contains(WksName.ToLower()))
                                        return myApp;



                                }
                            }
                        }
                    }
                    catch
                    {

                    }
                    Marshal.ReleaseComObject(mon[0]);
                    mon[0] = null;

                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("Failure while examining ROT: " + ex.Message);
            }
            finally
            {
                ReleaseCOMObject(mon[0]);
                ReleaseCOMObject(enumMoniker);
                ReleaseCOMObject(bindContext);
                ReleaseCOMObject(runningObjectTable);
            }
            Log.Debug("GetExcelFromhWnd() failed to find the correct Excel instance!");
            return null;
        }



        private static void ReleaseCOMObject(object comObject)
        {
            if (comObject != null)
            {
                Marshal.ReleaseComObject(comObject);
                comObject = null;
            }
        }
    }
}
