using Microsoft.Office.Interop.Excel;
using System;
using System.IO;
using System.Reflection;

namespace SEholeTxt
{
    enum WriteMode { Append, Overwrite }
    enum UnitSystem { English, Metric }
    // The order follows size_designation_header in MigrateThreadSheet.
    enum ThreadType { All_Type, Standard_Thread, Straight_Pipe, Tapered_Thread }
    enum HoleType { Simple, CounterBore, CounterSink }

    partial class DBUtils
    {
        // Copies the template to newFile and opens it; a file made earlier in this run is opened
        // again as it is. Returns "1" (with Message set) when newFile existed before the run, "" when
        // the workbook is open, and anything else (with Message set) on an error.
        static string OpenSEExcelTemplate(ref string template, ref string newFile, out Workbook wb)
        {
            wb = null;
            try
            {
                if (!ProcessedFiles.Contains(newFile))
                {
                    if (File.Exists(newFile))
                    {
                        Message = "The file :\t" + newFile + " existed even before starting migration!";
                        return "1";
                    }
                    File.Copy(template, newFile);
                    ProcessedFiles.Add(newFile);
                }
                wb = xlApp.Workbooks.Open(newFile, Missing.Value,
                                   Missing.Value, Missing.Value,
                                   Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value,
                                   Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
            }
            catch (Exception ex)
            {
                Message = "Failed to create the file :\t" + newFile + " \n from the template " + template + "!\n" + ex.Message;
                return Message;
            }
            return "";
        }
    }
}
