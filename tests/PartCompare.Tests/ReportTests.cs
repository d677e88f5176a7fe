/*
 * Writes comparison reports as HTML, Word and 3D PDF, and checks the files produced. The Report
 * helper builds two parts, sends a ComparisonRequest and looks up an exporter by its description.
 * It then builds the report model with GenerateReportRequest and saves it with SaveReportCommand.
 * Plot supplies the images a viewer would render. The last test holds the target file open so that
 * saving is refused.
 */
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using DocumentFormat.OpenXml.Packaging;
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;
using Xunit;

namespace PartCompare.Tests
{
    public class ReportTests
    {
        /// <summary>Compares two parts as the compare form does and writes the report with the exporter of that description.</summary>
        private static async Task<bool> Report(Cad cad, string exporterName, string path)
        {
            var reference = cad.Part("reference", new[] { 0, 0, 0, 0.1, 0.1, 0.1 });
            // The half-overlapping cubes and the changed title give the report both volume
            // differences and a property difference to show.
            var working = cad.Part("working", new[] { 0.05, 0, 0, 0.15, 0.1, 0.1 });
            cad.SetProperty(working, "SummaryInformation", "Title", "Changed");
            var factory = cad.Factory(DocumentType.PartDocument);
            var settings = Cad.Settings(reference, working, DocumentType.PartDocument);
            // A static value, given the same value as in PropertiesTests before the comparison
            // runs.
            AppConstants.GlassStyleId = 4;
            var result = await BridgeCQRS.Send(new ComparisonRequest
            {
                DocumentFactory = factory,
                Legend = Cad.Legend(),
                Settings = settings,
                ReportOptions = settings.ReportOptions,
                refTree = new Dictionary<string, string>(),
                modTree = new Dictionary<string, string>()
            });
            // The exporters are keyed by description; HTML, Word and 3D PDF are the keys used
            // here.
            var exporter = SaveReportCommand.GetReportExporters()[exporterName];
            var model = await BridgeCQRS.Send(new GenerateReportRequest
            {
                Factory = factory,
                Path = path,
                Result = result,
                Exporter = exporter,
                ReferenceImageGenerator = Plot,
                ResultImageGenerator = Plot
            });
            // The tests expect this result to be true once the file is written.
            return await BridgeCQRS.Send(new SaveReportCommand { Path = path, Exporter = exporter, ReportModel = model });
        }

        /// <summary>What the viewer does: an image of the view in the file.</summary>
        private static void Plot(string path, string view, float rx, float ry, float rz, float zoom)
        {
            // Ignores the view, rotation and zoom arguments and writes a 64 × 48 bitmap of one
            // color to the requested path.
            using (var bitmap = new Bitmap(64, 48))
            {
                using (var graphics = Graphics.FromImage(bitmap))
                {
                    graphics.Clear(Color.SteelBlue);
                }
                bitmap.Save(path);
            }
        }

        [Fact]
        public async Task HtmlReport_IsWrittenWithItsFilesFolder()
        {
            using (var cad = new Cad())
            {
                var path = Path.Combine(cad.Folder, "report.html");

                Assert.True(await Report(cad, "HTML", path));

                var html = File.ReadAllText(path);
                Assert.Contains("reference.par", html);
                Assert.Contains("Changed", html);
                // The HTML sits next to a report_files folder named after it and links its images
                // relative to that folder.
                Assert.Contains("report_files/reference_ISO.png", html);
                Assert.True(File.Exists(Path.Combine(cad.Folder, "report_files", "style.css")));
                Assert.True(File.Exists(Path.Combine(cad.Folder, "report_files", "result_FrontView.png")));
            }
        }

        [Fact]
        public async Task WordReport_FillsTheTemplate()
        {
            using (var cad = new Cad())
            {
                var path = Path.Combine(cad.Folder, "report.docx");

                Assert.True(await Report(cad, "Word", path));

                using (var document = WordprocessingDocument.Open(path, false))
                {
                    var body = document.MainDocumentPart.Document.Body;
                    var text = body.InnerText;
                    Assert.Contains("reference.par", text);
                    Assert.Contains("Changed", text);
                    Assert.Contains("Part", text);
                    // The placeholder text must not survive in the filled template.
                    Assert.DoesNotContain("STRID_Assemblies_Compare_at_Part_Level", text);
                    // Integer division, so 8 or 9 image parts pass this check.
                    Assert.Equal(4, document.MainDocumentPart.ImageParts.Count() / 2);
                    // 008000 is the hex of Color.Green, the AddedVolume color in Cad.Legend.
                    Assert.Contains(body.Descendants<DocumentFormat.OpenXml.Wordprocessing.Shading>(), x => x.Fill == "008000");
                }
            }
        }

        [Fact]
        public async Task Pdf3DReport_IsSavedByTheCad()
        {
            using (var cad = new Cad())
            {
                var path = Path.Combine(cad.Folder, "report.pdf");

                Assert.True(await Report(cad, "3D PDF", path));

                // A PDF file starts with the %PDF header.
                Assert.StartsWith("%PDF", File.ReadAllText(path));
            }
        }

        [Fact]
        public async Task SaveReport_LockedFile_IsRefused()
        {
            using (var cad = new Cad())
            {
                var path = Path.Combine(cad.Folder, "report.html");
                // FileShare.None makes every other open of the file fail while this handle is
                // held, so saving inside the using block must throw ReportFileIsLockedException.
                using (File.Open(path, FileMode.Create, FileAccess.ReadWrite, FileShare.None))
                {
                    await Assert.ThrowsAsync<ReportFileIsLockedException>(() => Report(cad, "HTML", path));
                }
            }
        }
    }
}
