/*
 * Builds a Word report by filling a template through Office interop. GenerateReport copies the
 * embedded template to a temp file, opens it in a new Word instance and replaces localization
 * keys. It then fills each bookmarked section from the model, or clears the ones the model
 * switches off, and SaveReport saves and closes the document. wordApp, _reportDoc and
 * _templateFilePath carry the open instance from one call to the other. CleanUp runs after a save
 * or a failed generation, quitting Word and deleting the temp template. Images reach table cells
 * through the clipboard, sized by the shared maxWidth.
 */
using Microsoft.Office.Interop.Word;
using Microsoft.Win32;
using PartCompare.Domain.Enumerations;
using PartCompare.Utils;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.IO;
using System.ComponentModel;
using System.Threading.Tasks;
using System.Reflection;
using Windows = System.Windows.Forms;
using Document = Microsoft.Office.Interop.Word.Document;
using System.Threading;

namespace PartCompare.Application.Reports
{
    [Description("Word")]
    public class WordReport : BaseReport
    {
        #region static memmbers

        /// <summary>
        /// True when the Word application key exists under HKEY_CLASSES_ROOT; nothing is started.
        /// </summary>
        public static bool WordIsInstalled
        {
            get
            {
                using (var wordApp = Registry.ClassesRoot.OpenSubKey(AppConstants.WordReport_WordApplicationRegistryKey))
                {
                    return wordApp != null;
                }
            }
        }

        #endregion //"static memmbers"
        #region Constructors

        public WordReport()
        { }

        #endregion // Constructors

        #region Member variables

        /// <summary>
        /// The Word instance started by GenerateReport; CleanUp quits it and sets it to null.
        /// </summary>
        Microsoft.Office.Interop.Word.Application wordApp;
        private Document _reportDoc;
        /// <summary>
        /// The temp copy of the template that _reportDoc is opened from. Its existence is what lets
        /// CleanUp quit Word.
        /// </summary>
        private string _templateFilePath;
        // To save max width of the pasted images in it and avoid skewed images and backgrounds
        private float maxWidth;

        #endregion //Member variables

        #region Public members

        public override void Open(string path)
        {
            // A missing report file is ignored rather than started.
            if (!File.Exists(path)) return;
            System.Diagnostics.Process.Start(path);
        }

        #endregion //Public members

        #region Methods

        protected override async Task GenerateReport(ReportModel model, string path)
        {
            // The template path is stored before Word starts, so CleanUp in the catch below can
            // find and delete the copy.
            _templateFilePath = await GetWordTemplate();
            try
            {
                wordApp = new Microsoft.Office.Interop.Word.Application();
                _reportDoc = wordApp.Documents.Open(_templateFilePath);
                _reportDoc.Activate();
                // Localization runs before any model values are written, so text from the model is
                // never taken for a key.
                LocalizeTemplate(_reportDoc);

                // title
                CompileTabledSection(AppConstants.WordReport_Section_Title, model.Title, postProcess: i => (i.Key == AppConstants.ReportTitleModel_ReportName) ? System.IO.Path.GetFileNameWithoutExtension(i.Value) : i.Value);
                // properties
                if (model.ShowProperties)
                {
                    // The casts pick the overload: property groups get a merged heading row each,
                    // while mass properties get a flat table.
                    CompilePropertiesSection(AppConstants.WordReport_Section_PropertiesComparison, (List<ComparisonGroup>)model.PropertiesComparison);
                    CompilePropertiesSection(AppConstants.WordReport_Section_MassProperties, (List<ComparisonItem>)model.MassProperties);
                }
                else
                {
                    ClearSection(AppConstants.WordReport_Section_PropertiesComparison);
                    ClearSection(AppConstants.WordReport_Section_MassProperties);
                }
                // assemblies
                if (model.ShowAssemblyCompare)
                {
                    CompileAssemblyCompareSection(AppConstants.WordReport_Section_AssembliesComparePartLevel, model.AssemblyCompare);
                }
                else
                {
                    // Unlike ClearSection, this removes the whole bookmarked range, and a template
                    // without the bookmark is accepted.
                    var bm = _reportDoc.Bookmarks.OfType<Bookmark>().SingleOrDefault(x => x.Name == AppConstants.WordReport_Section_AssembliesComparePartLevel);
                    if (bm != null)
                    {
                        object start = bm.Start;
                        object end = bm.End;
                        var rng = _reportDoc.Range(ref start, ref end);
                        object unit = Type.Missing;
                        object count = Type.Missing;
                        rng.Delete(ref unit, ref count);
                    }
                }
                // views
                if (model.Show3DViews)
                {
                    CompileViews(model);
                }
                else
                {
                    ClearSection(AppConstants.WordReport_Section_ModelViews);
                }
                // options used
                CompileTabledSection(AppConstants.WordReport_Section_OptionsUsed, model.OptionsUsed);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                // Word is quit and the temp template deleted before the exception goes on to the
                // caller.
                CleanUp();
                throw;
            }
            finally
            {
                // This also runs after a failure, when no document may have been opened.
                _reportDoc?.Activate();
                _reportDoc?.Application.ShowMe();
            }
        }

        private void LocalizeTemplate(Document doc)
        {
            // Longer keys go first, so a key that contains a shorter one is replaced whole before
            // the shorter one can match inside it.
            foreach (var template in AppConstants.ReportsTemplateSTRIDs.OrderByDescending(x=>x.Key.Length))
            {
                FindAndReplace(doc, template.Key, template.Value);
            }
        }

        /// <summary>
        /// Replaces every case-sensitive, whole-word occurrence of findText in the document's main
        /// text (Content). Wildcards and formatting are off, and the search wraps over the whole
        /// range.
        /// </summary>
        private void FindAndReplace(Document doc, object findText,object replaceWithText)
        {
            object matchCase = true;
            object matchWholeWord = true;
            object matchWildCards = false;
            object matchSoundsLike = false;
            object matchAllWordForms = false;
            object forward = true;
            object format = false;
            object matchKashida = false;
            object matchControl = false;
            object matchDiacritics = false;
            object matchAlefHamza = false;

            object replaceAll = WdReplace.wdReplaceAll;
            object wrap = WdFindWrap.wdFindContinue;



            doc.Content.Find.Execute(ref findText, ref matchCase, ref matchWholeWord, ref matchWildCards, ref matchSoundsLike, ref matchAllWordForms, ref forward, ref wrap, ref format, ref replaceWithText, ref replaceAll, ref matchKashida, ref matchDiacritics, ref matchAlefHamza, ref matchControl);
        }


        protected override async Task SaveReport(string path)
        {
            try
            {
                // Saving and closing run as a separate task. Only the file name is given to
                // SaveAs2; every other option is left at Word's default.
                await Task.Factory.StartNew(() =>
                {
                    if (System.IO.File.Exists(path))
                    {
                        System.IO.File.Delete(path);
                    }

                    object objectOfFilePath = path;
                    object missingType = Type.Missing;

                    _reportDoc.SaveAs2(ref objectOfFilePath, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType
                        , ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType, ref missingType);

                    _reportDoc.Close(ref missingType, ref missingType, ref missingType);
                });
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                throw;
            }
            finally
            {
                // http://social.msdn.microsoft.com/Forums/en-US/3c4f23ab-a8c8-4e0c-92bc-23d689894bad/still-word-applicationexe-processes-still-in-memory-after-concluding-app?forum=worddev
                // Close must be always executes, so the Word instance is closed completely during certain scenarios.
                CleanUp();
            }
        }

        private void CompileViews(ReportModel model)
        {
            // The template's first table holds the legend colors in row 2; its second table gets
            // the images.
            var section = GetSection(AppConstants.WordReport_Section_ModelViews, true);
            var colorsTable = section.Range.Tables[1];
            var colorsRow = colorsTable.Rows[2];
            // ColorTranslator.ToOle gives the BGR order Word expects: Color.Red (255, 0, 0)
            // becomes 0x0000FF, which is wdColorRed.
            colorsRow.Cells[1].Shading.BackgroundPatternColor = (WdColor)ColorTranslator.ToOle(model.Legend.Source.AddedVolume.Color);
            colorsRow.Cells[2].Shading.BackgroundPatternColor = (WdColor)ColorTranslator.ToOle(model.Legend.Source.CommonVolume.Color);

            if (model.ShowAssemblyCompare)
            {
                colorsRow.Cells[3].Shading.BackgroundPatternColor = (WdColor)ColorTranslator.ToOle(model.Legend.Source.TranslatedVolume.Color);
            }
            else
            {
                // Without assembly comparison, the translated-volume column is removed rather than
                // left blank.
                colorsTable.Columns[3].Delete();
            }

            // Concat below puts reference views before working ones, so in each group index 0 is
            // the reference bitmap and index 1 the working one. Every view must appear in both
            // sets and have an entry in the view-name table.
            var table = section.Range.Tables[2];

            // group by the geometry view name. The value is the array of bitmaps for ref and working part (in this order)
            var groupedBitmaps = model.ReferenceViews3D.Concat(model.WorkingViews3D)
                .GroupBy(x => x.Key)
                .ToDictionary(x => MapViewName(x.Key), x => x.Select(i => i.Value).ToArray());

            object missing = System.Reflection.Missing.Value;

            // add header row
            var header = table.Rows.Add(ref missing);
            // The header row labels the reference and result image columns; column 1 stays empty
            // above the view names.
            header.Cells[2].Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
            header.Cells[2].Range.Text = AppConstants.ReportTitleModel_ReferenceDocument;
            header.Cells[3].Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphCenter;
            header.Cells[3].Range.Text = AppConstants.StrResultGeometry;

            foreach (var group in groupedBitmaps)
            {
                Row newRow;

                // Each view gets a row appended below the existing ones: name in cell 1, reference
                // image in cell 2, working image in cell 3.
                newRow = table.Rows.Add(ref missing);
                newRow.Cells[1].Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphLeft;
                newRow.Cells[1].Range.Text = group.Key;
                InsertImage(newRow.Cells[2], group.Value[0]);
                InsertImage(newRow.Cells[3], group.Value[1]);
            }
            // remove empty row
            table.Rows[1].Delete();
        }

        private string MapViewName(CommonViews key)
        {
            return AppConstants.WordReport_View_Names[key];
        }

        /// <summary>
        /// Goes through the clipboard, replacing its contents. The pasted picture, taken as the
        /// cell's first inline shape, is set to the widest cell width seen so far in this report.
        /// Example: cells of 150 then 200 points give the first image 150 and the second 200, and
        /// every later image is at least 200.
        /// </summary>
        private void InsertImage(Cell cell, System.Drawing.Bitmap image)
        {
            Windows.Clipboard.SetImage(image);
            if (cell.Width > maxWidth)
            {
                maxWidth = cell.Width;
            }
            cell.Range.Paste();
            cell.Range.InlineShapes[1].Width = maxWidth;
        }

        /// <summary>
        /// A section is the template's bookmark of that name; a required one must be there.
        /// </summary>
        private Bookmark GetSection(string sectionName, bool required)
        {
            var section = _reportDoc.Bookmarks.OfType<Bookmark>().SingleOrDefault(x => x.Name == sectionName);
            if (section == null && required)
            {
                throw new InvalidOperationException($"The report template has no '{sectionName}' section.");
            }
            return section;
        }

        private void ClearSection(string sectionName)
        {
            var section = GetSection(sectionName, false);
            section.Range.Text = string.Empty;
        }

        private void CompilePropertiesSection(string sectionName, List<ComparisonGroup> data)
        {
            var section = GetSection(sectionName, true);
            var sectionTable = section.Range.Tables[1];
            // The table is fixed at 100 percent of the available width with each column at 33
            // percent, so three columns fill it.
            sectionTable.AllowAutoFit = false;
            sectionTable.PreferredWidthType = WdPreferredWidthType.wdPreferredWidthPercent;
            sectionTable.PreferredWidth = 100f;
            foreach (Column col in sectionTable.Columns)
            {
                col.PreferredWidthType = WdPreferredWidthType.wdPreferredWidthPercent;
                col.PreferredWidth = 33f;
            }

            object missing = System.Reflection.Missing.Value;
            foreach (var group in data)
            {
                // A heading row holding the group name comes first. The group's items are appended
                // below it, and only then is the heading row merged into one cell.
                Row newRow = sectionTable.Rows.Add(ref missing);
                newRow.Range.HighlightColorIndex = WdColorIndex.wdAuto;
                newRow.Alignment = WdRowAlignment.wdAlignRowCenter;
                newRow.Range.Text = group.Name;

                CompilePropertiesTable(sectionTable, group.Items);

                newRow.Range.Cells.Merge();
            }
        }

        private void CompilePropertiesSection(string sectionName, List<ComparisonItem> data)
        {
            var section = GetSection(sectionName, true);
            CompilePropertiesTable(section.Range.Tables[1], data);
        }

        /// <summary>
        /// Appends one row per item: key, reference value and modified value go in cells 1 to 3.
        /// The row is highlighted yellow when the item is marked, and the values are not bold.
        /// </summary>
        private void CompilePropertiesTable(Table table, List<ComparisonItem> data)
        {
            object missing = System.Reflection.Missing.Value;
            foreach (var item in data)
            {
                Row newRow = table.Rows.Add(ref missing);

                newRow.Range.HighlightColorIndex = (item.Highlight) ? WdColorIndex.wdYellow : WdColorIndex.wdAuto;
                newRow.Cells[1].Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphLeft;
                newRow.Cells[1].Range.Text = item.Key;
                newRow.Cells[2].Range.Text = item.ReferenceValue;
                newRow.Cells[2].Range.Bold = 0;
                newRow.Cells[3].Range.Text = item.ModifiedValue;
                newRow.Cells[3].Range.Bold = 0;
            }
        }

        /// <summary>
        /// Same pattern with two columns, key and value, both not bold.
        /// </summary>
        private void CompileAssemblyCompareSection(string sectionName, List<Item> data)
        {
            var section = GetSection(sectionName, true);
            var table = section.Range.Tables[1];

            object missing = System.Reflection.Missing.Value;
            foreach (var item in data)
            {
                Row newRow = table.Rows.Add(ref missing);

                newRow.Cells[1].Range.ParagraphFormat.Alignment = WdParagraphAlignment.wdAlignParagraphLeft;
                newRow.Cells[1].Range.Text = item.Key;
                newRow.Cells[1].Range.Bold = 0;
                newRow.Cells[2].Range.Text = item.Value;
                newRow.Cells[2].Range.Bold = 0;
            }
        }

        /// <summary>
        /// Fills an existing two-column table instead of adding rows. For each template row, the
        /// first item whose key occurs anywhere in the row's first cell supplies cell 2, optionally
        /// rewritten by postProcess. Rows with no matching key keep their template text, and items
        /// matching no row are not written. For the title, the report-name value C:\out\Cmp.docx
        /// becomes Cmp.
        /// </summary>
        private void CompileTabledSection(string sectionName, List<Item> data, Func<Item, string> postProcess = null)
        {
            var section = GetSection(sectionName, true);
            var headerWithDataTable = section.Range.Tables[1];

            foreach (Row row in headerWithDataTable.Rows)
            {
                var data2Insert = data.FirstOrDefault(x => row.Cells[1].Range.Text.Contains(x.Key));
                if (data2Insert == null)
                    continue;
                var valueToInsert = data2Insert.Value;
                if (postProcess != null)
                {
                    valueToInsert = postProcess(data2Insert);
                }

                row.Cells[2].Range.Text = valueToInsert;
            }
        }

        /// <summary>
        /// Word is quit only when the template copy exists, and the copy is deleted after that, so a
        /// second call finds no file and does nothing.
        /// </summary>
        private void CleanUp()
        {
            if (!string.IsNullOrEmpty(_templateFilePath) && System.IO.File.Exists(_templateFilePath))
            {
                try
                {
                    // Quit(false) closes Word without saving changes to open documents.
                    wordApp?.Quit(false);
                    wordApp = null;
                    // The pause gives Word time to release the file after quitting before the delete.
                    Thread.Sleep(2000);
                    System.IO.File.Delete(_templateFilePath);
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                }
            }
        }

        private async Task<string> GetWordTemplate()
        {
            var executingAssembly = Assembly.GetExecutingAssembly();
            var resource = AppConstants.WordReport_Template;
            // GetTempFileName creates an empty .tmp file, which FileMode.Create then overwrites
            // with the template; CleanUp later deletes it.
            var tmpFilename = System.IO.Path.GetTempFileName();
            //Copy file resource from EXE resource into file
            using (Stream stream = executingAssembly.GetManifestResourceStream(resource))
            using (FileStream fs = File.Open(tmpFilename, FileMode.Create))
            {
                await stream.CopyToAsync(fs);
                Windows.Cursor.Current = Windows.Cursors.WaitCursor;
            }
            return tmpFilename;
        }
        #endregion // Methods
    }
}
