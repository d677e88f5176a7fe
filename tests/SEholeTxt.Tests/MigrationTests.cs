/*
 * Runs the SEholeTxt program on spreadsheets built here and checks the INV_ files it writes from
 * the output templates. The constructor writes thread.xls and clearance.xls, each with an ANSI
 * Unified sheet, to an in folder. It also writes the ANSI Inch and ANSI Metric templates, six
 * sheets each, to an out folder. Run calls the program's entry point with both folders and the
 * template names. The tests read cells back with Row, check that a target already present is not
 * rewritten, and check the console message about such a target.
 */
using System;
using System.IO;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using Xunit;

namespace SEholeTxt.Tests
{
    public class MigrationTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own folder from this
        /// GUID.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "seholetxt-" + Guid.NewGuid().ToString("N"));
        readonly string input, output;

        public MigrationTests()
        {
            input = Directory.CreateDirectory(Path.Combine(dir, "in")).FullName;
            output = Directory.CreateDirectory(Path.Combine(dir, "out")).FullName;

            var thread = new HSSFWorkbook();
            var s = thread.CreateSheet("ANSI Unified");
            // Row 1 holds each sheet's flag text; row 4 holds the one thread row.
            Put(s, 1, "IQ");
            // A null leaves its column empty, so each value keeps its position: 0.25 lands in
            // column 1, 0.2 in column 15 and 0.201 in column 21.
            Put(s, 4, 0.25, null, "1/4-20 UNC", "UNC-2B", 20, "2B", null, null, null, null, null, null, null, "2A", 0.2, null, null, null, null, null, 0.201);
            Put(thread.CreateSheet("ISO External"), 1, "X");
            Save(thread, Path.Combine(input, "thread.xls"));

            var clearance = new HSSFWorkbook();
            s = clearance.CreateSheet("ANSI Unified");
            Put(s, 1, "I");
            // Each row is one size with three clearance values and a final 1 or 0. The expected
            // output lists #10 (1) only in the counterbore sheet and 1/4 (0) only in the
            // countersink sheet.
            Put(s, 4, "#10", "10-24", 0.196, 0.201, 0.221, 0.375, 0.19, 1);
            Put(s, 5, "1/4", "1/4-20", 0.257, 0.266, 0.281, 0.5, 0.25, 0);
            Save(clearance, Path.Combine(input, "clearance.xls"));

            foreach (var name in new[] { "ANSI Inch.xlsx", "ANSI Metric.xlsx" })
            {
                var template = new XSSFWorkbook();
                // Each template sheet gets only a header row, so every later output row comes from
                // the program.
                for (int i = 1; i <= 6; i++)
                    Put(template.CreateSheet("S" + i), 1, "header");
                Save(template, Path.Combine(output, name));
            }
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        static void Put(ISheet sheet, int row, params object[] values)
        {
            // row counts from 1 as in the sheet, so Put(s, 1, ...) writes the first row. Strings
            // are stored as text, other non-null values as numbers, and a null leaves no cell.
            var r = sheet.CreateRow(row - 1);
            for (int i = 0; i < values.Length; i++)
                if (values[i] is string s)
                    r.CreateCell(i).SetCellValue(s);
                else if (values[i] != null)
                    r.CreateCell(i).SetCellValue(Convert.ToDouble(values[i]));
        }

        static void Save(IWorkbook wb, string path)
        {
            using (var fs = File.Create(path))
                wb.Write(fs);
        }

        void Run()
        {
            // The argument array holds the input folder, the output folder and the two template
            // file names, passed to the entry point of the loaded SEholeTxt assembly.
            System.Reflection.Assembly.Load("SEholeTxt").EntryPoint.Invoke(null, new object[] { new[] { input, output, "ANSI Inch.xlsx", "ANSI Metric.xlsx" } });
        }

        static string Row(ISheet sheet, int row)
        {
            var r = sheet.GetRow(row - 1);
            if (r == null)
                return null;
            var cells = new System.Collections.Generic.List<string>();
            foreach (var c in r)
                cells.Add(c.ColumnIndex + 1 + "=" + (c.CellType == CellType.Numeric ? c.NumericCellValue.ToString("R") : c.StringCellValue));
            return string.Join(" ", cells);
        }

        [Fact]
        public void ThreadsAndHolesGoToTheTemplateSheets()
        {
            Run();

            // The sheet flagged X makes no INV_ISO file.
            Assert.Equal(new[] { "INV_ANSI Inch.xlsx" }, Array.ConvertAll(Directory.GetFiles(output, "INV_*"), Path.GetFileName));
            IWorkbook wb;
            using (var fs = File.OpenRead(Path.Combine(output, "INV_ANSI Inch.xlsx")))
                wb = new XSSFWorkbook(fs);
            // Sheet indexes start at 0, so index 3 is the fourth sheet, S4 in the template.
            var thread = wb.GetSheetAt(3);
            Assert.Equal("1=1 2=Standard Thread 3=UNC 4=UNC-2B 5=0.25 6=0.201 7=0.2 22=0.05", Row(thread, 2));
            Assert.Null(Row(thread, 3));
            var simple = wb.GetSheetAt(2);
            // The expected rows give three rows per size: #10 in rows 2 to 4 and 1/4 in rows 5 to
            // 7. Row 2 has 0.196 as Close and row 7 has 0.281 as Loose.
            Assert.Equal("1=#10 2=10-24 3=Close 4=0.196", Row(simple, 2));
            Assert.Equal("1=1/4 2=1/4-20 3=Loose 4=0.281", Row(simple, 7));
            Assert.Null(Row(simple, 8));
            var counterbore = wb.GetSheetAt(4);
            Assert.Equal("1=#10 2=10-24 3=Normal 4=0.201 5=0.375 6=0.19", Row(counterbore, 3));
            Assert.Null(Row(counterbore, 5));
            var countersink = wb.GetSheetAt(5);
            Assert.Equal("1=1/4 2=1/4-20 3=Close 4=0.257 5=0.5 6=0.25 7=-1", Row(countersink, 2));
            Assert.Null(Row(countersink, 5));
        }

        [Fact]
        public void TargetThatExistedBeforeIsLeftAlone()
        {
            var target = Path.Combine(output, "INV_ANSI Inch.xlsx");
            // A template copy placed under the target name before the run must keep its exact
            // bytes.
            File.Copy(Path.Combine(output, "ANSI Inch.xlsx"), target);
            var before = File.ReadAllBytes(target);

            Run();

            Assert.Equal(before, File.ReadAllBytes(target));
        }

        [Fact]
        public void HolePassTellsOfATargetThatExistedBefore()
        {
            var clearance = new HSSFWorkbook();
            // Replaces clearance.xls with a single ISO Metric sheet flagged M; its target, INV_ISO
            // Metric.xlsx, is created beforehand.
            Put(clearance.CreateSheet("ISO Metric"), 1, "M");
            Save(clearance, Path.Combine(input, "clearance.xls"));
            File.Copy(Path.Combine(output, "ANSI Metric.xlsx"), Path.Combine(output, "INV_ISO Metric.xlsx"));
            var console = Console.Out;
            var log = new StringWriter();
            // Console output is captured, and restored in finally even when Run throws.
            Console.SetOut(log);
            try { Run(); } finally { Console.SetOut(console); }

            Assert.Contains("INV_ISO Metric.xlsx", log.ToString());
        }
    }
}
