/*
 * Converts thread and clearance-hole tables from the source workbooks thread.xls and clearance.xls
 * into new .xlsx workbooks in an output folder, each built from one of two template workbooks
 * chosen by unit system. Main checks the four arguments, starts one shared Excel instance through
 * OpenExcelApp, runs a thread pass that calls MigrateThreadSheet for each source sheet, and then
 * runs a hole pass that calls MigrateHoleSheet, which writes its rows through CopyCells. The
 * static SkipFile set carries target paths from the thread pass into the hole pass, so the thread
 * pass has to run first. Any failure sets Message and jumps to the shared exit, which prints
 * Message and quits Excel through CloseExcelApp.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.IO;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Security;

namespace SEholeTxt
{
    partial class DBUtils
    {
        /// <summary>
        /// The single Excel instance used by every method here. OpenExcelApp creates it when it is
        /// null, and CloseExcelApp quits it and resets it to null.
        /// </summary>
        static Application xlApp;
        static Dictionary<Worksheet, FileInfo> SheetFileMapping = new Dictionary<Worksheet, FileInfo>();
        /// <summary>
        /// Output folder, set by Main from the second argument after the trailing backslash has
        /// been added.
        /// </summary>
        static DirectoryInfo SE = null;
        /// <summary>
        /// Holds either an error text or the final success text. The shared exit in Main prints it
        /// once, and only when it is non-empty.
        /// </summary>
        static string Message = "";
        /// <summary>
        /// Target paths for which OpenSEExcelTemplate returned "1" during the thread pass. The hole
        /// pass checks this set so that those files are left alone in both passes.
        /// </summary>
        static HashSet<string> SkipFile = new HashSet<string>();
        /// <summary>
        /// Records each target path the thread pass has filled and saved.
        /// </summary>
        static HashSet<string> ProcessedFiles = new HashSet<string>();
        /// <summary>
        /// Quits Excel only if it was started, and clears the reference so a later OpenExcelApp
        /// call creates a new instance. GC.Collect then forces a collection so that unreferenced
        /// interop wrappers can be finalized.
        /// </summary>
        public static void CloseExcelApp()
        {
            if (xlApp != null)
            {
                xlApp.Quit();
                xlApp = null;
            }
            GC.Collect();
        }
        /// <summary>
        /// Appends a backslash when the path lacks one and returns true only in that case. "C:\Out"
        /// becomes "C:\Out\" and returns true, while "C:\Out\" is left unchanged and returns false.
        /// Main ignores the return value.
        /// </summary>
        public static bool addTrailingSlash(ref string path)
        {
            var res = !path.EndsWith("\\");
            if (res)
                path += "\\";
            return res;
        }
        static void Main(string[] args)
        {
            // Echoes each argument with a 1-based index so the user can check the order before the
            // run starts.
            int i = 0;
            foreach (var x in args)
            {
                i++;
                Console.WriteLine("\nArgument #{0} = {1}", i, x);
            }
            Console.WriteLine("\n\n");
            string folderPath = "", SEFolderpath = "", SeAnsiInches = "", SeAnsiMetric = "";
            Workbook HoleFile = null, ThreadFile = null, SeXlsxInch = null;
            // Append mode makes the hole pass add rows after the data already in each target
            // sheet.
            const WriteMode copymode = WriteMode.Append;
            DirectoryInfo d = null;


            // Exactly four arguments are required. Any other count sets the usage text and goes
            // straight to the exit, so Excel is never started, and CloseExcelApp does nothing
            // because xlApp is null.
            if (args.Length == 4)
            {
                folderPath = args[0];
                addTrailingSlash(ref folderPath);
                SEFolderpath = args[1];
                addTrailingSlash(ref SEFolderpath);
                SeAnsiInches = args[2];
                // A value without a backslash is treated as a file name inside the output folder.
                // For example, "ANSI Inch.xlsx" with output folder "D:\SE\" becomes "D:\SE\ANSI
                // Inch.xlsx".
                if (!SeAnsiInches.Contains("\\"))
                    SeAnsiInches = SEFolderpath + SeAnsiInches;
                SeAnsiMetric = args[3];
                if (!SeAnsiMetric.Contains("\\"))
                    SeAnsiMetric = SEFolderpath + SeAnsiMetric;


            }
            else
            {
                Message = "Arguments are incorrect!\nKindly provide the arguments in the order:\n1)Inventor Folder Path containing both thread and clearance files\n2)Output folder path where all the Excel files will be created\n3)FullFileName or the filename in Output Folder (mentioned above) of the Solid Edge \"ANSI Inch.xlsx\" or any other file with inch units in the Hole and Thread Data File\n4)FullFileName or the filename in Output Folder (mentioned above) of the Solid Edge \"ANSI Metric.xlsx\"or any other file with mm units in the Hole and Thread Data File\n";
                goto label;
            }
            // Excel is started before the folders are checked, and every exit after this point
            // passes through the label, where Excel is quit. If creation fails and xlApp stays
            // null, the first Workbooks.Open call throws inside its try block and the run ends
            // with the failed-to-open message.
            OpenExcelApp();

            try
            {
                // Only a SecurityException is caught here. The DirectoryInfo constructor does not
                // check whether the folder exists.
                d = new System.IO.DirectoryInfo(folderPath);

            }
            catch (SecurityException)
            {
                Message = "Folder Path for Inventor Excel Files is inaccessible!";
                goto label;
            }

            if (d == null)
            {
                Message = "Invalid Folder Path for Inventor";
                goto label;
            }
            try
            {
                SE = new System.IO.DirectoryInfo(SEFolderpath);

            }
            catch (SecurityException)
            {
                Message = "Folder Path for Solid Edge Excel Files is inaccessible!";
                goto label;
            }
            if (SE == null)
            {
                Message = "Invalid Folder Path for Solid Edge";
                goto label;
            }


            // folderPath already ends in a backslash, so these are full paths to the two fixed
            // source file names.
            string thread_excel = folderPath + "thread.xls", clearance_excel = folderPath + "clearance.xls";

            try
            {
                // Missing.Value fills every optional parameter of Workbooks.Open, which leaves
                // Excel's defaults in place.
                ThreadFile = xlApp.Workbooks.Open(thread_excel, Missing.Value,//UpDateLinks 
                                   Missing.Value, Missing.Value,              //ReadOnly, Format 
                                   Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value,
                                   Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
            }
            catch (Exception)
            {
                Message = "Failed to open the file :\t" + thread_excel + " \n in Microsoft Excel! \nPlease check whether the file exists at the given path or not!";
                goto label;
            }
            // Standard names matched against the first word of each sheet name to build the target
            // file name. A sheet named "ISO Metric" gives "INV_ISO", while a sheet named "Acme
            // Screw" gives "ACME", which is not in the set, so the full sheet name is used and the
            // result is "INV_Acme Screw".
            HashSet<string> metric_threads = new HashSet<string>();
            metric_threads.Add("ANSI");
            metric_threads.Add("ISO");
            metric_threads.Add("DIN");
            metric_threads.Add("JIS");
            metric_threads.Add("BSP");
            metric_threads.Add("GB");
            metric_threads.Add("GOST");

            Console.WriteLine("\nPlease Wait...{0} File is Migrating..", thread_excel);
            foreach (Worksheet worksheet in ThreadFile.Worksheets)
            {
                // Cell A1 of each thread sheet holds a code that drives the conversion. "I"
                // selects inch units and anything else selects metric, "X" skips the sheet, and
                // "T" marks it as tapered.
                string head = worksheet.Cells[1, 1].Value;
                UnitSystem units = (head.Contains("I")) ? UnitSystem.English : UnitSystem.Metric;
                if (head.Contains("X"))
                {
                    Console.WriteLine("\n{0} contains External Threads Data only.\nIgnoring Migration for the threads in {0}", worksheet.Name);
                    continue;
                }
                // Tapered wins first. Otherwise a sheet name containing "pipe" in any case gives a
                // straight pipe thread, and everything else gives a standard thread.
                ThreadType T = (head.Contains("T")) ? ThreadType.Tapered_Thread : (worksheet.Name.ToLower().Contains("pipe")) ? ThreadType.Straight_Pipe : ThreadType.Standard_Thread;

                string new_file = worksheet.Name.Split(' ')[0].ToUpper();
                if (metric_threads.Contains(new_file))
                    new_file = "INV_" + new_file.ToUpper();
                else
                    new_file = "INV_" + worksheet.Name;

                string SE_Excel;
                // The unit system picks both the file suffix and the template. A metric sheet
                // yielding "INV_ISO" targets "<output>\INV_ISO Metric.xlsx" and is built from the
                // metric template argument.
                if (units == UnitSystem.English)
                {
                    new_file = SEFolderpath + new_file + " Inch.xlsx";
                    SE_Excel = SeAnsiInches;
                }
                else {
                    new_file = SEFolderpath + new_file + " Metric.xlsx";
                    SE_Excel = SeAnsiMetric;
                }
                // A result of "1" means the target existed before the run: it is recorded in
                // SkipFile and the sheet is skipped. Any other non-empty result ends the whole
                // run. An empty result means SeXlsxInch is open and ready to be filled.
                string res = OpenSEExcelTemplate(ref SE_Excel, ref new_file, out SeXlsxInch);

                if (res.CompareTo("1") == 0)
                {
                    Console.WriteLine("\nOmitting the migration of threads to the file {0} as it existed even before starting migration!", new_file);
                    SkipFile.Add(new_file);
                    continue;
                }
                else if (res.CompareTo("") != 0)
                    goto label;
                Console.WriteLine("\nStarting Migration of {0}...", worksheet.Name);
                // Thread rows always go to the fourth worksheet of the target workbook. Excel's
                // worksheet index starts at 1.
                var sheet = SeXlsxInch.Worksheets[4] as Worksheet;
                MigrateThreadSheet(SeXlsxInch, worksheet, sheet, WriteMode.Append, units, T);
                // Passing true saves the filled target before it is closed, so each target is
                // written once per sheet.
                SeXlsxInch.Close(true, Missing.Value, Missing.Value);
                ProcessedFiles.Add(new_file);
                Console.WriteLine("\nFinished Migrating {0}...", worksheet.Name);

            }
            // Closes every workbook still open, including the thread source workbook, without
            // saving, so the source is never changed.
            foreach (Workbook WkB in xlApp.Workbooks)
            {
                Console.WriteLine("\nClosing File {0} without saving...", WkB.Name);
                WkB.Close(false, Missing.Value, Missing.Value);
            }
            Console.WriteLine("\nThread Data Migration Completed!!!\n");

            try
            {
                HoleFile = xlApp.Workbooks.Open(clearance_excel, Missing.Value,//UpDateLinks 
                                Missing.Value, Missing.Value,                  //ReadOnly, Format 
                                Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value,
                                Missing.Value, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
            }
            catch (System.Exception)
            {
                Message = "Failed to open the file :\t" + clearance_excel + " \n in Microsoft Excel! \nPlease check whether the file exists at the given path or not!";
                goto label;
            }
            Console.WriteLine("\n\n\nPlease wait...{0} File Migartion Starts.. ", clearance_excel);
            foreach (Worksheet worksheet in HoleFile.Worksheets)
            {
                string new_file = worksheet.Name.Split(' ')[0].ToUpper();
                if (metric_threads.Contains(new_file))
                    new_file = "INV_" + new_file;
                else
                    new_file = "INV_" + worksheet.Name;

                // Despite its name, this holds the A1 code of the hole sheet. Only "I" is tested,
                // and it selects inch units.
                string Seworkbook_path = worksheet.Cells[1, 1].Value;
                UnitSystem units = (Seworkbook_path.Contains("I")) ? UnitSystem.English : UnitSystem.Metric;
                string SE_Excel;
                if (units == UnitSystem.English)
                {
                    new_file = SEFolderpath + new_file + " Inch.xlsx";
                    SE_Excel = SeAnsiInches;
                }
                else
                {
                    new_file = SEFolderpath + new_file + " Metric.xlsx";
                    SE_Excel = SeAnsiMetric;
                }
                // The path is built exactly as in the thread pass, so a file marked there matches
                // here. In this pass any non-empty result from the template helper, including "1",
                // ends the run.
                if (SkipFile.Contains(new_file))
                {
                    Console.WriteLine("\nOmitting the migration of holes to the file {0} as it existed even before starting migration!", new_file);
                    continue;
                }
                else if (OpenSEExcelTemplate(ref SE_Excel, ref new_file, out SeXlsxInch).CompareTo("") != 0)
                    goto label;
                Console.WriteLine("\nStarting Migration of {0}...", worksheet.Name);

                // One target workbook is opened, filled and saved for each source hole sheet.
                MigrateHoleSheet(SeXlsxInch, worksheet, copymode, units);
                SeXlsxInch.Close(true, Missing.Value, Missing.Value);
                Console.WriteLine("\nFinished Migrating {0}...", worksheet.Name);
            }

            foreach (Workbook WkB in xlApp.Workbooks)
            {
                Console.WriteLine("\nClosing File {0} without saving...", WkB.Name);
                WkB.Close(false, Missing.Value, Missing.Value);
            }
            // This line is reached only when both passes finish without jumping to the label.
            Message = "Hole Data is successfully Migrated in " + SEFolderpath;
        // Every exit path meets here: the message is printed, Excel is quit, and the console waits
        // for a key before closing.
        label:;
            if (!Message.Equals(""))
                Console.WriteLine(Message);
            CloseExcelApp();

            Console.ReadKey();
        }
        public static void OpenExcelApp()
        {
            try
            {
                if (xlApp == null)
                {
                    // Excel is created from its application class. If creation fails, the error is only
                    // printed and xlApp stays null.
                    xlApp = (Application)Activator.CreateInstance(typeof(Application));
                }
            }
            catch (SystemException ex)
            {
                Console.WriteLine(ex.Message);
            }
        }
        /// <summary>
        /// Reads source rows from row 4 through the last non-empty cell in column A and appends one
        /// target row for each kept source row, starting below the target's last non-empty cell in
        /// column A. Rows with an empty column 21 are skipped, but only for non-tapered sheets.
        /// </summary>
        public static void MigrateThreadSheet(Workbook SEWorkBook, Worksheet ThreadWorksheet, Worksheet SEWorksheet, WriteMode copymode, UnitSystem units, ThreadType thread_type)
        {
            string contents = ThreadWorksheet.Cells[1, 1].Value;
            const int current_writeRow = 1;

            // A Find for "*" with xlPrevious, starting from the first cell, searches backwards and
            // returns the last non-empty cell in the column. The constant current_writeRow, which
            // is 1, serves as a column index here. If the source's last row is 20 and the target's
            // is 10, rows 4 to 20 are read and writing starts at target row 11.
            int cur_Read_row = 4, maxThreadRow = ThreadWorksheet.Cells[1, current_writeRow].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row,
                        minThreadRow = 4, current_writerow2 = SEWorksheet.Cells[maxThreadRow, current_writeRow].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row + 1;

            ///data to be extracted
            string[] size_designation_header = { "All Type", "Standard Thread", "Straight Pipe Thread", "Tapered Pipe Thread" };
            // The first match wins, so longer family names come before their suffixes. For inch
            // units "...UNS" matches "UNS" before "NS" is tried, and "...UNEF" is tested only
            // after UNM, UNC, M and UNF fail.
            string[] threadFamiliesArr = { "UNM", "UNC", "M", "UNF", "UNEF", "UNS", "UN", "NS", "TR", "G", "Rp", "Rd" };
            string[] TaperThreadFamilies = { "NPT", "Rc", "M" };
            string current_ThreadFamily = null;
            bool flag = false, flag1 = false;
            double threadpitch = 0;
            ////////////////////////////
            for (; cur_Read_row <= maxThreadRow; showProgress(cur_Read_row++, minThreadRow, maxThreadRow))
            {
                threadpitch = ThreadWorksheet.Cells[cur_Read_row, 5].Value;
                // When the A1 code contains "Q", column 5 is inverted, and for metric units the
                // result is also scaled by 25.4. A value of 20 becomes 0.05, or 1.27 for metric.
                if (contents.Contains("Q"))
                {
                    threadpitch = 1 / threadpitch;
                    if (units == UnitSystem.Metric)
                        threadpitch *= 25.4;
                }

                // The tapered designation comes from column 2. It is matched by prefix for metric
                // units and by suffix for inch units. A metric match gets "x" plus the converted
                // pitch appended, so "Rc..." with pitch 0.907 gives "Rcx0.907". If no family
                // matches, the else branch leaves the full designation as the family.
                if (thread_type == ThreadType.Tapered_Thread) // tap thread
                {
                    string thread_pitch = (ThreadWorksheet.Cells[cur_Read_row, 2].Value.ToString());
                    for (int j = 0; j < TaperThreadFamilies.Length; j++)
                    {
                        if (units == UnitSystem.Metric)
                            flag1 = thread_pitch.StartsWith(TaperThreadFamilies[j]);
                        else
                            flag1 = thread_pitch.EndsWith(TaperThreadFamilies[j]);
                        if (flag1)
                        {
                            if (units == UnitSystem.Metric)
                                current_ThreadFamily = TaperThreadFamilies[j] + "x" + threadpitch;

                            else
                                current_ThreadFamily = TaperThreadFamilies[j];
                            break;
                        }
                        else
                            current_ThreadFamily = thread_pitch;
                    }
                    // The text format is set before the value so that Excel stores designations
                    // such as "1/8" as text and does not turn them into dates or numbers.
                    SEWorksheet.Cells[current_writerow2, 4].NumberFormat = "@"; //SE Designation
                    SEWorksheet.Cells[current_writerow2, 4].Value = thread_pitch; //Inventor Tap thread Designation
                    SEWorksheet.Cells[current_writerow2, 5] = ThreadWorksheet.Cells[cur_Read_row, 3].Value; //OD
                    SEWorksheet.Cells[current_writerow2, 6] = ThreadWorksheet.Cells[cur_Read_row, 19].Value; //pitch diameter
                    SEWorksheet.Cells[current_writerow2, 9] = ThreadWorksheet.Cells[cur_Read_row, 3].Value; //Int OD
                    SEWorksheet.Cells[current_writerow2, 10] = ThreadWorksheet.Cells[cur_Read_row, 14].Value; //Int Effective thread length
                    SEWorksheet.Cells[current_writerow2, 11] = ThreadWorksheet.Cells[cur_Read_row, 12].Value; //Chamfer
                    SEWorksheet.Cells[current_writerow2, 12] = ThreadWorksheet.Cells[cur_Read_row, 21].Value; // Drill Size
                    SEWorksheet.Cells[current_writerow2, 13] = ThreadWorksheet.Cells[cur_Read_row, 17].Value; //Int Drill Size

                    SEWorksheet.Cells[current_writerow2, 14].NumberFormat = "@"; //Int Desigantion
                    SEWorksheet.Cells[current_writerow2, 14].Value = thread_pitch; //Int Desigantion
                    SEWorksheet.Cells[current_writerow2, 15].NumberFormat = "@"; //Int thread Designation
                    SEWorksheet.Cells[current_writerow2, 15] = thread_pitch;//Int thread Designation
                }
                else
                {

                    // Non-tapered rows take the designation from column 3 and class strings from
                    // columns 6 and 14. The continue still runs the loop's iterator, so the read
                    // row and the progress advance while the write row does not, and no blank
                    // target row is left.
                    string designation = ThreadWorksheet.Cells[cur_Read_row, 3].Value.ToString();
                    string major_thread_pitch = ThreadWorksheet.Cells[cur_Read_row, 6].Value;

                    string minor_thread_pitch = ThreadWorksheet.Cells[cur_Read_row, 14].Value;
                    if (ThreadWorksheet.Cells[cur_Read_row, 21].Value == null)
                        continue;

                    ThreadType major_thread_pitch_type;
                    // A class of "A" or "B" in either class column marks the row as straight pipe.
                    // This affects only family naming and the extra columns 8 and 9. Column 1
                    // still receives the sheet-level thread_type.
                    if (major_thread_pitch == "A" || minor_thread_pitch == "A" || major_thread_pitch == "B" || minor_thread_pitch == "B")
                        major_thread_pitch_type = ThreadType.Straight_Pipe;
                    else
                        major_thread_pitch_type = ThreadType.Standard_Thread;


                    current_ThreadFamily = null;
                    // For metric standard threads, the family gets "x" plus the raw column-5
                    // value, not the converted pitch.
                    for (int j = 0; j < threadFamiliesArr.Length; j++)
                    {
                        if (units == UnitSystem.Metric)
                            flag = designation.StartsWith(threadFamiliesArr[j]);
                        else
                            flag = designation.EndsWith(threadFamiliesArr[j]);
                        if (flag)
                        {
                            if (units == UnitSystem.Metric && major_thread_pitch_type == ThreadType.Standard_Thread)
                                current_ThreadFamily = threadFamiliesArr[j] + "x" + ThreadWorksheet.Cells[cur_Read_row, 5].Value;
                            else
                                current_ThreadFamily = threadFamiliesArr[j];
                            break;
                        }

                    }
                    // If no known family matched, the family is built from column 4: it is cleaned
                    // by the pattern for standard threads, falling back to the unmodified text
                    // when the cleaning leaves nothing. A pitch suffix is then added for metric
                    // standard threads, and "_Class" plus column 6 is always appended. For
                    // example, an inch pipe row with "1/8-28" in column 4 and "A" in column 6
                    // gives "1/8-28_ClassA".
                    if (current_ThreadFamily == null)
                    {
                        if (major_thread_pitch_type == ThreadType.Standard_Thread)
                        {
                            current_ThreadFamily = ThreadWorksheet.Cells[cur_Read_row, 4].Value.ToString();
                            current_ThreadFamily = Regex.Replace(current_ThreadFamily, @"[\d-x]", string.Empty);

                            if (current_ThreadFamily == "")
                                current_ThreadFamily = ThreadWorksheet.Cells[cur_Read_row, 4].Value.ToString();
                        }
                        else
                            current_ThreadFamily = ThreadWorksheet.Cells[cur_Read_row, 4].Value;

                        if (units == UnitSystem.Metric && major_thread_pitch_type == ThreadType.Standard_Thread)
                            current_ThreadFamily = current_ThreadFamily + "x" + ThreadWorksheet.Cells[cur_Read_row, 5].Value;

                        current_ThreadFamily = current_ThreadFamily + "_Class" + ThreadWorksheet.Cells[cur_Read_row, 6].Value;
                        flag = true;

                    }
                    // Target columns 4 to 7 take the source designation, size, column 21 and
                    // column 15 in that order.
                    SEWorksheet.Cells[current_writerow2, 4] = ThreadWorksheet.Cells[cur_Read_row, 4].Value;
                    SEWorksheet.Cells[current_writerow2, 5] = ThreadWorksheet.Cells[cur_Read_row, 1].Value;
                    SEWorksheet.Cells[current_writerow2, 6] = ThreadWorksheet.Cells[cur_Read_row, 21].Value;
                    SEWorksheet.Cells[current_writerow2, 7] = ThreadWorksheet.Cells[cur_Read_row, 15].Value;

                    if (major_thread_pitch_type == ThreadType.Straight_Pipe)
                    {
                        SEWorksheet.Cells[current_writerow2, 8] = ThreadWorksheet.Cells[cur_Read_row, 11].Value;
                        SEWorksheet.Cells[current_writerow2, 9] = ThreadWorksheet.Cells[cur_Read_row, 7].Value;
                    }
                }

                // Written for both branches. The header array is indexed by the numeric value of
                // thread_type, so its order has to line up with ThreadType. Column 22 receives the
                // pitch after any conversion.
                SEWorksheet.Cells[current_writerow2, 1] = thread_type;
                SEWorksheet.Cells[current_writerow2, 2] = size_designation_header[(int)thread_type];
                SEWorksheet.Cells[current_writerow2, 3] = current_ThreadFamily;
                SEWorksheet.Cells[current_writerow2, 22] = threadpitch;

                // The write row advances only after a full row has been written, which is why
                // skipped source rows leave no gap.
                current_writerow2++;

            }

        }
        /// <summary>
        /// Each source row from row 4 through the last used row in column A gives three rows on the
        /// third worksheet and three rows on either the fifth worksheet (when column 8 is "1") or
        /// the sixth. Two source rows therefore add six rows to the third worksheet. Append mode
        /// starts writing below each sheet's last used cell, and Overwrite mode starts all three
        /// sheets at row 2.
        /// </summary>
        public static void MigrateHoleSheet(Workbook SEWorkBook, Worksheet INVworksheet, WriteMode copymode, UnitSystem units)
        {

            var SE_Inch_worksheet = SEWorkBook.Worksheets[3] as Worksheet;
            var SE_CbShld_Metric_worksheet = SEWorkBook.Worksheets[5] as Worksheet;
            var SE_CsShld_Metric_worksheet = SEWorkBook.Worksheets[6] as Worksheet;

            int current_Column = 1;
            int rows = INVworksheet.Cells[1, current_Column].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row;
            int lastRow_SE_Inch_Worksheet = SE_Inch_worksheet.Cells[1, current_Column].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row + 1;
            int cursize_header = 4;
            int lastRow_SE_CbShld_Metric_worksheet = SE_CbShld_Metric_worksheet.Cells[1, current_Column].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row + 1;
            int lastRow_SE_CsShld_Metric_worksheet = SE_CsShld_Metric_worksheet.Cells[1, current_Column].EntireColumn.Find("*", Missing.Value, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlPrevious, false, Missing.Value, Missing.Value).Row + 1;
            if (copymode == WriteMode.Overwrite)
                lastRow_SE_Inch_Worksheet = lastRow_SE_CbShld_Metric_worksheet = lastRow_SE_CsShld_Metric_worksheet = 2;
            int current_Whiterow = 0;
            for (current_Whiterow = cursize_header; current_Whiterow <= rows; current_Whiterow++)
            {
                if (INVworksheet.Cells[current_Whiterow, 8].Value.ToString() == "1")
                {
                    // The write-row counter is passed by ref, so CopyCells advances it by three
                    // for the next source row. The read row passes through unchanged.
                    CopyCells(ref SE_CbShld_Metric_worksheet, ref INVworksheet, ref lastRow_SE_CbShld_Metric_worksheet, ref current_Whiterow, HoleType.CounterBore);
                }
                else
                    CopyCells(ref SE_CsShld_Metric_worksheet, ref INVworksheet, ref lastRow_SE_CsShld_Metric_worksheet, ref current_Whiterow, HoleType.CounterSink);

                CopyCells(ref SE_Inch_worksheet, ref INVworksheet, ref lastRow_SE_Inch_Worksheet, ref current_Whiterow, HoleType.Simple);

                showProgress(current_Whiterow, cursize_header, rows);

            }

        }
        /// <summary>
        /// Writes three consecutive rows, one for each fit. Column 4 takes source column 3 for
        /// Close, 4 for Normal and 5 for Loose. Starting at write row 10, rows 10 to 12 are written
        /// and the counter comes back as 13.
        /// </summary>
        public static void CopyCells(ref Worksheet SEworksheet, ref Worksheet INVworksheet, ref int current_writeRow, ref int current_Readrow, HoleType type)
        {
            string[] fits = { "Close", "Normal", "Loose" };
            for (int curfit_Index = 0; curfit_Index < 3; curfit_Index++)
            {
                // Counterbore and countersink rows also copy source columns 6 and 7 into target
                // columns 5 and 6. Countersink rows also get -1 in column 7.
                if (type != HoleType.Simple)
                {
                    SEworksheet.Cells[current_writeRow, 5] = INVworksheet.Cells[current_Readrow, 6];
                    SEworksheet.Cells[current_writeRow, 6] = INVworksheet.Cells[current_Readrow, 7];
                }
                if (type == HoleType.CounterSink)
                    SEworksheet.Cells[current_writeRow, 7] = -1;

                SEworksheet.Cells[current_writeRow, 1] = INVworksheet.Cells[current_Readrow, 1];
                SEworksheet.Cells[current_writeRow, 2] = INVworksheet.Cells[current_Readrow, 2];
                SEworksheet.Cells[current_writeRow, 3] = fits[curfit_Index];
                SEworksheet.Cells[current_writeRow, 4] = INVworksheet.Cells[current_Readrow, 3 + curfit_Index];
                current_writeRow++;
            }

        }
        /// <summary>
        /// Both migrate methods call this once per source row. In MigrateThreadSheet the call sits
        /// in the for-loop's iterator, so it also runs for rows that the loop skips with continue.
        /// </summary>
        public static void showProgress(int current_Readrow, int first_readRow, int lastRow)
        {
            // Rounds the share of rows done to the nearest percent. With first_readRow 4, lastRow
            // 104 and current_Readrow 54, this gives 51 * (100.0 / 101) + 0.5 = 50.99, which
            // truncates to 50%. The "\r" below rewrites the same console line on each call.
            int progress = (int)(((current_Readrow - first_readRow + 1) * (100.0 / (lastRow - first_readRow + 1))) + 0.5);
            System.Console.Write(string.Format("\r{0}% Migration Completed...", progress));
        }
    }


}
