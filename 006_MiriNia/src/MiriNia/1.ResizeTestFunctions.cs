/*
 * Builds 2-D result arrays for Excel worksheet functions from JSON text or from an array Excel
 * passes in, then hands them to ArrayResizer.Resize so the output fits a range. MakeArrayAndResize
 * is the entry point registered with Excel. It takes its row and column counts from a cell
 * reference, and MakeMixedArrayAndResize fills an array of that size, either copying the input or
 * dropping its first row and column. Failures become error strings in the cells instead of
 * exceptions. Two disposable helpers save an Excel setting in their constructor and restore it in
 * Dispose, so they are meant for a using block.
 */
using System;

using ExcelDna.Integration;


using Newtonsoft.Json.Linq;

namespace MiriNia
{
    public static class ResizeTestFunctions
    {

        /// <summary>
        /// Cell (i, j) reads the JSON property named by i + j, so cells on the same anti-diagonal
        /// share a value: (1, 2) and (2, 1) both read "3". A missing property makes GetValue return
        /// null and ToString throw, and the catch then overwrites every cell, including ones
        /// already filled, with the error text.
        /// </summary>
        public static object[,] MakeArray(int rows, int columns, string infGetResult)
        {
            object[,] resultArray = new object[rows, columns];            
            try
            {                
                JObject vals = JObject.Parse(infGetResult);
                for (int i = 0; i < rows; i++)
                    for (int j = 0; j < columns; j++)
                        resultArray[i, j] = vals.GetValue((i + j).ToString()).ToString();
            }
            catch (Exception)
            {
              
                for (int i = 0; i < rows; i++)
                    for (int j = 0; j < columns; j++)
                        resultArray[i, j] = "#Err 3031 - AdvParam : Invalid Json";
            }
            return resultArray;

        }

        
        /// <summary>
        /// A value that is missing or not numeric costs only its own cell, which becomes 0. Text
        /// that is not valid JSON fills the array with i + j/1000 instead, so cell (2, 5) holds
        /// 2.005.
        /// </summary>
        public static double[,] MakeArrayDoubles(int rows, int columns, string infGetResult)
        {
            double[,] resultArray = new double[rows, columns];
            try
            {
                JObject vals = JObject.Parse(infGetResult);
                for (int i = 0; i < rows; i++)
                {
                    for (int j = 0; j < columns; j++)
                    {
                        try
                        {
                            resultArray[i, j] = (double)(vals.GetValue((i + j).ToString()));
                        }
                        catch (Exception)
                        {
                            resultArray[i, j] = 0;
                        }
                       
                    }

                }
            }
            catch (Exception)
            {

                for (int i = 0; i < rows; i++)
                    for (int j = 0; j < columns; j++)
                        resultArray[i, j] = i + ((double)j)/1000;
            }
            return resultArray;

        }


        
     
        /// <summary>
        /// fromModel missing or null leaves fromAddin false. Otherwise fromAddin is the inverse of
        /// fromModel, and a non-bool value throws here, before any try block.
        /// </summary>
        public static object[,] MakeMixedArrayAndResize(int rows, int columns, object infGetResult, object fromModel)
        {
            object[,] infResultArray = null;
            bool fromAddin = false;
            if (fromModel != null && !(fromModel is ExcelMissing))
            {
                fromAddin = !((bool)fromModel);
            }
            string stringHolder = string.Empty;
            if (infGetResult != null)
            {
                try
                {
                    // A string input is treated as a single value, so the result shrinks to 1x1
                    // whatever size the reference had.
                    if (infGetResult.GetType().IsAssignableFrom(string.Empty.GetType()))
                    {
                        stringHolder = (string)infGetResult;
                        rows = 1;
                        columns = 1;
                    }

                    else if (infGetResult.GetType().Name.Equals("Object[,]"))
                    {
                        infResultArray = (object[,])infGetResult;
                        // Without fromAddin the input's first row and column are skipped. A 5x4
                        // reference therefore yields a 4x3 result whose cell (0, 0) is input[1,
                        // 1].
                        if (!fromAddin)
                        {
                            rows--;
                            columns--;
                        }
                    }
                    else
                    {
                        // Inputs that are neither a string nor an object array, such as a single
                        // number, give a 1x1 error.
                        return new object[1, 1] { { "#Err 2000 - Error Getting Data" } };
                    }
                }
                catch (Exception)
                {
                    return new object[1, 1] { { "#Err 2000 - Error Getting Data" } };
                }

            }
            object[,] resultArray = new object[rows, columns];
            try
            {               

                for (int i = 0; i < rows; i++)
                {
                    for (int j = 0; j < columns; j++)
                    {
                        // If infResultArray is null here, because the input was a string or null,
                        // or if the indexes run past its bounds, the per-cell catch writes the
                        // error text. One bad cell therefore does not stop the rest from filling.
                        if (fromAddin)
                        {
                            try
                            {
                                resultArray[i, j] = infResultArray[i, j];
                            }
                            catch (Exception)
                            {
                                resultArray[i, j] = "#Err 2000 - Error Getting Data";
                            }
                            
                        }
                        else
                        {
                            // Only a string beginning with "#" is copied through as is. Any other
                            // string falls into the else branch with no array and becomes the
                            // error text.
                            if (stringHolder.Length > 0 && stringHolder.StartsWith("#"))
                            {
                                resultArray[i, j] = (string)infGetResult;
                            }
                            else
                            {
                                try
                                {
                                    resultArray[i, j] = infResultArray[i + 1, j + 1];
                                }
                                catch (Exception)
                                {
                                    resultArray[i, j] = "#Err 2000 - Error Getting Data";
                                }
                            }
                        }

                        
                    }
                }
            }
            catch (Exception)
            {

                for (int i = 0; i < rows; i++)
                    for (int j = 0; j < columns; j++)
                        if (stringHolder.Length > 0 && stringHolder.StartsWith("#"))
                        {
                            resultArray[i, j] = stringHolder;
                        }
                        else
                        {
                            resultArray[i, j] = "#Err 2000 - Error Getting Data";
                        }
            }
            return resultArray;

        }

        [ExcelFunction(Description = "MakeArrayAndResize",
            Name = "MAKEARRAYANDRESIZE",
            IsHidden = true,
            HelpTopic = "")]
        public static object MakeArrayAndResize(
                [ExcelArgument(AllowReference = true, 
                                Name = "periodReference", 
                                Description = "Excel references cells")] object periodsReference,
                [ExcelArgument(Name = "Matrix_result", 
                                Description = "results of matrix formula")] object InfGetResult,
                [ExcelArgument(Name = "format", 
                                Description = "format of matrix result : with headers / values only")]object fromModel
            
            )

        {
            // needed to resize range - first get range
            if (periodsReference != null)
            {
                ExcelReference xlRef = (ExcelReference)periodsReference;
                // With AllowReference set, Excel passes the caller's range as an ExcelReference.
                // Rows 2 to 6 give 5 rows.
                int rows = xlRef.RowLast - xlRef.RowFirst + 1;
                int columns = xlRef.ColumnLast - xlRef.ColumnFirst + 1;
                var result = MakeMixedArrayAndResize(rows, columns, InfGetResult, fromModel);
                // ArrayResizer.Resize receives the filled array, and its return value is what the
                // worksheet gets.
                return ArrayResizer.Resize(result);
            }
            else
            {
                return "#Err 2000 - Error Getting Data";
            }
        }

        /// <summary>
        /// The argument must be an object array. Anything else makes the cast throw before
        /// ArrayResizer.Resize is called.
        /// </summary>
        public static object DoResize([ExcelArgument(Name = "Matrix_result", Description = "results of matrix formula")] object InfGetResult)
        {
            return ArrayResizer.Resize((object[,])InfGetResult);
        }
    }

    public class ExcelEchoOffHelper : XlCall, IDisposable
    {
        /// <summary>
        /// Holds the value read in the constructor, which Dispose passes back to xlcEcho. Creating
        /// and disposing in pairs keeps the setting unchanged overall.
        /// </summary>
        private object oldEcho;
        public ExcelEchoOffHelper()
        {
            // Reads the current value before echo is switched off, so the earlier state can be
            // restored rather than forced on.
            oldEcho = XlCall.Excel(XlCall.xlfGetWorkspace, 40);
            XlCall.Excel(XlCall.xlcEcho, false);
        }

        public void Dispose()
        {
            XlCall.Excel(XlCall.xlcEcho, oldEcho);
        }
    }


    public class ExcelCalculationManualHelper : XlCall, IDisposable
    {
        private object oldCalculationMode;
        public ExcelCalculationManualHelper()
        {
            // Saves the current value read with xlfGetDocument 14 before applying option 3.
            // Dispose writes the saved value back through xlcOptionsCalculation.
            oldCalculationMode = XlCall.Excel(XlCall.xlfGetDocument, 14);
            XlCall.Excel(XlCall.xlcOptionsCalculation, 3);
        }

        public void Dispose()
        {
            XlCall.Excel(XlCall.xlcOptionsCalculation, oldCalculationMode);
        }
    }

}
